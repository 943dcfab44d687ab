Imports System.Reflection
Imports DevExpress.LookAndFeel
Imports gssComponents
Imports gssComponents.Controls
Imports gssComponents.CourierEmail
Imports gssComponents.Theme
Imports gssComponents.Utils
Imports gssComponents.Popups
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Module M_Main
    '************************************************************************
    '* M_Main - Module that holds main() sub and global variables/functions
    '************************************************************************

    Friend mainForm As F_Main

    Friend LayoutOpt As New BOMLayouts

    Friend WithEvents DefaultLookAndFeel As DevExpress.LookAndFeel.DefaultLookAndFeel
    Friend WithEvents popupController As gssPopupController

    ''' <summary>
    ''' Windows Forms requires a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread()> _
    Sub Main()

        'Set the handler to something custom
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledExceptionEventRaised

        'Do we need to do dev app setup?
        If InIDE() Then

            Environment.SetEnvironmentVariable("CDBSERVER", "sqlserver.example")
            Environment.SetEnvironmentVariable("COMMONDB", "GlobalCommon")

        End If

        Dim sLaunchFile As String = GetLaunchFilePath()

        'Setup logging
        SetupLogging(GetLaunchfileString)

        'Reboot if needed
        If Not InIDE() Then
            ' Runs before any form is created. Unless the command line already carries an LMODE:n
            ' token, this copies the program to the debug folder, starts that copy and ends this
            ' process, so nothing below it runs in the first process.
            MoveToTempAndRestart()
        End If

        'Create the default app look and feel 
        DefaultLookAndFeel = New DevExpress.LookAndFeel.DefaultLookAndFeel()

        'Check the launch file path, if it's still null/empty, warn the user and exit
        If gssComponents.Utils.gssTools.IsNullOrNothing(sLaunchFile) AndAlso Not InIDE() Then
            ' Outside the IDE there is nothing to run without a launch file, so the process ends
            ' here.
            MsgBox("Please launch by opening from the Global Shop Menu.", MsgBoxStyle.OkOnly, "BOM Compare - Error")
            End
        End If

        'Set the menu theme, will likely be overridden later by LoadAppData
        uApp.MenuTheme = New gsMenuTheme()

        'Allow color themes
        Application.EnableVisualStyles()
        Application.DoEvents()

        'Load app data
        LoadAppData()

        'Set debug level
        If uApp.Debug Then
            ' LoadAppData must run first because it sets uApp.Debug from the launch file's DEBUG
            ' value. This overrides the level chosen in SetupLogging.
            objLog.DebugLevel = DebugLevelType.InfoImportant
        Else
            objLog.DebugLevel = DebugLevelType.InfoNotImportant
        End If

        'Setup all required database connections
        SetupDatabaseConnections()

        'Set menu handle
        FIPMH = New F_IPM
        ' Does nothing unless the menu handle is known. AttachToGSSMenu also replaces uApp.PID
        ' with this process's id.
        AttachToGSSMenu(FIPMH)

        'Create the main form
        mainForm = New F_Main()

        'Run application
        Application.Run(mainForm)

    End Sub

    ''' <summary>
    ''' Tracks the launch file path. Can be set via command line or SetLaunchFilePath
    ''' </summary>
    ''' <param name="newPath">If not Nothing or Empty in the path to validate and set as new launchfile path</param>
    ''' <returns>Launchfile path</returns>
    ''' <remarks></remarks>
    Private Function GetLaunchFilePath() As String
        Return GetOrSetLaunchFilePath()
    End Function
    Private Function GetOrSetLaunchFilePath(Optional ByVal newPath As String = "") As String
        ' Static, so the resolved path lasts for the process lifetime. While it stays blank, every
        ' call tries to resolve it again.
        Static sLaunchFileName As String = ""

        'Some validation first...we'll only set a new path if the file exists. Even though we'll double check to be sure
        If Not newPath.Trim = ""
            ' The comparison ignores case and surrounding spaces, so the same file is not
            ' reloaded.
            If Not newPath.ToLower.Trim = sLaunchFileName.ToLower.Trim
                ' A new path is accepted only if the file exists. Otherwise the current path is
                ' kept.
                If FileExists(newPath) Then
                    'It checks out, set it and re-load
                    sLaunchFileName = newPath
                    'Load the file right away
                    GetLaunchfileString(True)
                End If
            End If
        End If

        'First check if launch file is set by us?
        If sLaunchFileName = "" Then

            'Get path from command line
            sLaunchFileName = Regex.Replace(Command(), "LMODE\:\d+", "").Trim()

            'Are we looking in the IDE?
            If InIDE() Then
                If String.IsNullOrWhiteSpace(sLaunchFileName) Then
                    'Step up directories until we find the GSSData directory
                    Dim sTmp As String = Assembly.GetEntryAssembly.Location
                    ' Climbs one directory per pass from the executable's location. It stops at
                    ' the first ancestor that holds GSSData, even when the sample launch file is
                    ' not there, or when the path becomes blank.
                    Do Until String.IsNullOrWhiteSpace(sTmp)
                        sTmp = GetFilePathDirUp(sTmp)
                        If DirExists(sTmp & "GSSData") Then
                            'It exists, is our launchfile there too?
                            If FileExists(sTmp & "GSSData\SampleLaunchFile.launch") Then
                                sLaunchFileName = sTmp & "GSSData\SampleLaunchFile.launch"
                            End If
                            Exit Do
                        End If
                    Loop
                End If
            Else
                If sLaunchFileName = "" OrElse Not FileExists(sLaunchFileName) Then
                    sLaunchFileName = Environment.GetEnvironmentVariable("LAUNCHFILE") 'if there isn't a command line arg, try environment variable
                    If sLaunchFileName = "" OrElse Not FileExists(sLaunchFileName) Then
                        'Last-ditch...
                        'manually search command line args for a .txt
                        For Each arg In Environment.GetCommandLineArgs
                            ' The loop does not exit on a match, so the last argument ending in
                            ' ".txt" wins. Unlike the earlier sources, it is not checked for
                            ' existence.
                            If arg.EndsWith(".txt")
                                sLaunchFileName = arg
                            End If
                        Next
                    End If
                End If
            End If

        End If

        'Return value
        Return sLaunchFileName

    End Function

    ''' <summary>
    ''' (Re) Set the launch file path
    ''' </summary>
    ''' <param name="newPath"></param>
    ''' <remarks></remarks>
    Friend Sub SetLaunchFilePath(ByVal newPath As String)
        GetOrSetLaunchFilePath(newPath)
    End Sub

#Region "Set up application"


    '9/2/16 PORTING (Can probably use this code directly in future projects)
    ''' <summary>
    ''' Determine debug location and level, setup logging
    ''' </summary>
    ''' <param name="launchFileString">String contents of launch file</param>
    ''' <remarks>
    ''' Debug levels are determined in the following order:
    ''' DEBUGLEVEL PE in the launchfile
    ''' File with assy version number in GSSData
    ''' "GlobalDebugLevel.txt" file in GSSData
    ''' </remarks>
    Public Sub SetupLogging(ByVal launchFileString As String)

        'Set debug file
        Dim sDebugFile As String = $"{Reflection.Assembly.GetEntryAssembly.GetName.Name}{Now.ToString("yyyyMMddHHmmssfff")}"

        'Get debug level from launch file
        Dim DebugLevelFromLF, DebugLevel As Integer
        DebugLevelFromLF = GetDebugLevelFromLaunchFile(GetLaunchFilePath)
        Dim DebugLevelFilePath As String = GetDebugLevelFilepath("")
        DebugLevel = GetDebugLevel(DebugLevelFromLF, DebugLevelFilePath)

        'Set up logging
        SetupLog(objLog, sDebugFile, True, DebugLevel, LogID.VbNet, -1, Nothing, GetLaunchFilePath, False, Nothing)

    End Sub

    ''' <summary>
    ''' Create DA connections
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetupDatabaseConnections()

        ' Needs uApp.DefaultCoCode, which LoadAppData sets. Failures are only logged, so daConC
        ' and daCon can stay unset after this.
        Try

            daConC = gsDataAccess.GetGlobalCommonAccess(120, 120)
            daCon = gsDataAccess.GetGlobalCCCAccess(uApp.DefaultCoCode, , 120, 120)

        Catch ex As Exception
            DLException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the application data
    ''' </summary>
    ''' <remarks></remarks>
    Public Function LoadAppData() As String

        Dim sFilePath As String

        'Get launchfile
        Dim sLaunchFile As String = GetLaunchfileString()

        'Load initial launch file values into uApp object
        uApp.DefaultCoCode = GetPE(sLaunchFile, "COMPANYCODE")
        uApp.Terminal = GetPE(sLaunchFile, "TERMINAL")
        uApp.PgrmDir = GetPE(sLaunchFile, "PROGRAMSDIR")
        uApp.FileDir = GetPE(sLaunchFile, "FILESDIR")
        uApp.MenuIPM = GetPE(sLaunchFile, "MENUIPM")
        uApp.ETCDir = GetPE(sLaunchFile, "ETCDIR")
        uApp.User = GetPE(sLaunchFile, "USER")
        uApp.UserID = GetPE(sLaunchFile, "USERID")
        uApp.LC1 = GetPE(sLaunchFile, "LC1")
        uApp.LC2 = GetPE(sLaunchFile, "LC2")
        uApp.GSSVersion = GetPE(sLaunchFile, "GSSVER")
        uApp.PID = GetPENumeric(sLaunchFile, "PID")

        'Get global directory if possible, if not, we'll go one folder up from Files directory
        uApp.GlobalDir = Environment.GetEnvironmentVariable("GLOBALPATH")
        If uApp.GlobalDir = "" Then

            'Setup for local testing
            Dim sFilesDirParent As String = ""
            ' Derives the global folder as the parent of FILESDIR. For example, "C:\GS\FILES"
            ' splits into "C:", "GS" and "FILES", and removing "\FILES" gives "C:\GS".
            Dim slFileDirFolder() As String = Split(uApp.FileDir, "\")
            If Not slFileDirFolder.Last.Trim = "" Then
                'There is no final \
                sFilesDirParent = slFileDirFolder.Last
            ElseIf slFileDirFolder.Count > 1 Then
                'There is a final \
                sFilesDirParent = slFileDirFolder(slFileDirFolder.Count - 2)
            End If
            If Not sFilesDirParent = "" Then
                'There is a parent directory
                uApp.GlobalDir = uApp.FileDir.Replace("\" & sFilesDirParent, "")
            End If

        End If

        'Set temp dir
        uApp.TempDir = $"{uApp.GlobalDir}\TEMP"

        'SelectionID exists?
        Dim slSelectionID() As String = Split(GetPE(sLaunchFile, "SELECTIONID"), ":")
        uApp.SelectionID = -1
        uApp.SelectionSeq = -1
        If slSelectionID.Count >= 2 Then
            If Not Integer.TryParse(slSelectionID(0), uApp.SelectionID) Then uApp.SelectionID = -1
            If Not Integer.TryParse(slSelectionID(1), uApp.SelectionSeq) Then uApp.SelectionSeq = -1
        End If

        If InIDE() Then
            'Testing only, normally set by the menu
            uApp.MenuIPM = F_IPM.GetMenuIPMhWnd
        End If

        'Update PID in GS
        'Get file path
        sFilePath = GetProgramInfo.Location
        'Build file name without extension
        Dim sFileName As String = GetProgramInfo.Name
        Dim sProgramName As String = "" 'program name is only set to a value when the program is run from the menu
        ' The program name is sent only when both selection values are negative, meaning no
        ' selection came in the launch file.
        If uApp.SelectionID < 0 And uApp.SelectionSeq < 0 Then sProgramName = sFileName

        F_IPM.SendIPMText(20300, sFileName, {Process.GetCurrentProcess.Id.ToString, sFilePath, sProgramName, "", uApp.SelectionID.ToString, uApp.SelectionSeq.ToString})

        'Get debug from launch file
        If GetPE(sLaunchFile, "DEBUG") = "1" Then
            uApp.Debug = True
        End If

        'Get common db info
        uApp.CommonDB = Environment.GetEnvironmentVariable("COMMONDB")
        uApp.Server = Environment.GetEnvironmentVariable("CDBSERVER")
        uApp.PluginsDir = Environment.GetEnvironmentVariable("GLOBALPATH") & "\PLUGINS"

        'Get theme info
        If Not Environment.GetEnvironmentVariable("GSTHEMECOLORS") = "" Then
            uApp.MenuThemeColorString = Environment.GetEnvironmentVariable("GSTHEMECOLORS")
        Else
            uApp.MenuThemeColorString = GetPE(sLaunchFile, "THEMECOLORS")
        End If
        uApp.ThemeName = GetPE(sLaunchFile, "SKINNAME")
        uApp.MenuTheme = New gsMenuTheme(uApp.MenuThemeColorString)

        'Get file for processing
        sFilePath = GetPE(sLaunchFile, "FILE")

        'Return value
        Return sFilePath

    End Function

    ''' <summary>
    ''' Set/change theme based on current Environment Variables (GSTHEMECOLORS), populate gsDefs.uApp.MenuTheme object
    ''' </summary>
    ''' <param name="sThemeString">Optional newly selected theme information for setting new theme</param>
    ''' <remarks></remarks>
    Friend Sub Set_Theme(Optional ByVal sThemeString As String = "")

        DL("Setting Theme", DebugLevelType.InfoImportant)

        uApp.MenuThemeColorString = MenuTheme.GetThemeColorString()

        'changing theme
        Select Case LCase(Split(uApp.MenuThemeColorString, "|")(0))
            Case "office2013"
                uApp.ThemeName = "Office 2013"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2013
                uApp.ThemeIsDark = False
            Case "metropolisdark"
                uApp.ThemeName = "Metropolis Dark"
                gssPictureButton.Theme = gssPictureButton.Themes.MetropolisDark
                uApp.ThemeIsDark = True
            Case "metropolislight"
                uApp.ThemeName = "Metropolis"
                gssPictureButton.Theme = gssPictureButton.Themes.MetropolisLight
                uApp.ThemeIsDark = False
            Case "dxstyle"
                uApp.ThemeName = "DevExpress Style"
                gssPictureButton.Theme = gssPictureButton.Themes.DevExpress
                uApp.ThemeIsDark = False
            Case "office2010black"
                uApp.ThemeName = "Office 2010 Black"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2010Black
                uApp.ThemeIsDark = True
            Case "office2010blue"
                uApp.ThemeName = "Office 2010 Blue"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2010Blue
                uApp.ThemeIsDark = False
            Case "seven"
                uApp.ThemeName = "Seven Classic"
                gssPictureButton.Theme = gssPictureButton.Themes.SevenClassic
                uApp.ThemeIsDark = False
            Case "vs2010"
                uApp.ThemeName = "Visual Studio 2013 Blue"
                gssPictureButton.Theme = gssPictureButton.Themes.VisualStudio2013Blue
                uApp.ThemeIsDark = False
            Case "office2007blue"
                uApp.ThemeName = "Office 2007 Blue"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2007Blue
                uApp.ThemeIsDark = False
            Case "office2007silver"
                uApp.ThemeName = "Office 2007 Silver"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2007Silver
                uApp.ThemeIsDark = False
            Case "office2007black"
                uApp.ThemeName = "Office 2007 Black"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2007Black
                uApp.ThemeIsDark = False
            Case Else 'Default is "Office 2013"
                uApp.ThemeName = "Office 2013"
                gssPictureButton.Theme = gssPictureButton.Themes.Office2013
                uApp.ThemeIsDark = False
        End Select
        'set the menu theme
        uApp.MenuTheme = New gsMenuTheme(uApp.MenuThemeColorString)
        gssTheme.SetTheme(uApp.MenuThemeColorString)
        DefaultLookAndFeel.EnableBonusSkins = True
        DefaultLookAndFeel.LookAndFeel.SkinName = "Office 2013"
        UserLookAndFeel.Default.SkinName = "Office 2013"
        DefaultLookAndFeel.LookAndFeel.SetSkinStyle("Office 2013")
        DefaultLookAndFeel.LookAndFeel.UseDefaultLookAndFeel = True

        ' Errors from form theming are discarded. This also covers calls made before mainForm
        ' exists.
        Try
            mainForm.Set_Theme()
            mainForm.TreeFormatter.FormatGrid() 'has to be in a try until we are done changing to dx controls
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handler for Unhandled Exceptions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub UnhandledExceptionEventRaised(sender As Object, e As UnhandledExceptionEventArgs)
        ' Non-terminating notifications are ignored. The message is shown only when the process is
        ' about to end.
        If e.IsTerminating Then
            MsgBox("Error: " & e.ExceptionObject.ToString)
        End If
    End Sub

#End Region

#Region "Global functions"

    '9/13/16 PORTED [gss_common - gssStringAndPath]
    ''' <summary>
    ''' Removes all characters except letters, digits, underscores and periods
    ''' </summary>
    ''' <param name="strIn">Original string</param>
    ''' <returns>A reformatted string.</returns>
    Public Function MakeAlphaNumeric(ByVal strIn As String) As String

        ' Keeps letters, digits, "_" and ".". For example, "A-1 b.c" becomes "A1b.c".
        ' Regex.Replace throws on a Nothing input.
        Return System.Text.RegularExpressions.Regex.Replace(strIn, "[^a-zA-Z0-9_.]+", "", Text.RegularExpressions.RegexOptions.Compiled)

    End Function

    Public Function IsEqual(ByVal obj1 As Object, ByVal obj2 As Object, Optional ByVal bTrim As Boolean = False) As Boolean

        'Trim strings as appropriate
        If Not obj1 Is Nothing Then If obj1.GetType Is GetType(String) Then If bTrim = True Then obj1 = obj1.trim
        If Not obj2 Is Nothing Then If obj2.GetType Is GetType(String) Then If bTrim = True Then obj2 = obj2.trim

        'If both are nothing/null/dbnull then true
        'If one is nothing but other is not then return false
        If gssTools.IsNullOrNothing(obj1) <> gssTools.IsNullOrNothing(obj2) Then Return False
        ' Reaching here with a Nothing means both sides were null-like.
        If obj1 Is Nothing OrElse obj2 Is Nothing Then Return True

        'If both this types then look at the numbers
        If IsNumeric(obj1) AndAlso IsNumeric(obj2) Then
            'if comparing doubles, round them off to avoid possible inequalities
            ' Each Double is rounded to at most four decimals. For example, 1.23456 becomes
            ' 1.2346. The "=" on Object then compares numerically, so numeric strings also
            ' match, for example "5" and 5.0 are equal.
            If obj1.GetType Is GetType(Double) Then
                obj1 = Double.Parse(DirectCast(obj1, Double).ToString("###########0.0###"))
            End If
            If obj2.GetType Is GetType(Double) Then
                obj2 = Double.Parse(DirectCast(obj2, Double).ToString("###########0.0###"))
            End If
            Return (obj1 = obj2)
        End If

        'If types are different then false
        If obj1.GetType IsNot obj2.GetType Then Return False

        ' if all else fails, assume the default
        Return obj1.Equals(obj2)
    End Function

    Public Function PadZerosL(ByVal sTmp As String, ByVal lNbr As Int32) As String
        Dim retStr As String = sTmp

        ' Pads on the left only. Longer input is returned unchanged, not truncated. For example,
        ' ("42", 5) gives "00042".
        Do While Microsoft.VisualBasic.Len(retStr) < lNbr
            retStr = "0" & retStr
        Loop

        PadZerosL = retStr
    End Function

    Public Function PadRight(ByVal sTmp As String, ByVal lNbr As Int32, ByVal cPad As Char) As String
        Dim retStr As String = sTmp

        ' Pads on the right only. Longer input is returned unchanged, not truncated.
        Do While Microsoft.VisualBasic.Len(retStr) < lNbr
            retStr &= cPad.ToString
        Loop

        PadRight = retStr
    End Function

    Public Function GetPathComponent(ByVal PathAndFile As String) As String

        Const DIRSEP = "\"

        Dim Tmp() As String
        Dim I, J As Integer

        Tmp = Split(PathAndFile, DIRSEP)

        J = Tmp.Length

        GetPathComponent = ""
        ' Returns everything up to and including the last "\". For example, "C:\a\b.txt" gives
        ' "C:\a\". Input with no "\" gives "".
        For I = 0 To J - 2
            GetPathComponent = GetPathComponent & Tmp(I) & DIRSEP
        Next

    End Function

    Public Function GetFileComponent(ByVal PathAndFile As String) As String

        Const DIRSEP = "\"

        Dim Tmp() As String
        Dim I, J As Integer

        Tmp = Split(PathAndFile, DIRSEP)

        J = Tmp.Length

        ' Returns the text after the last "\". Input with no "\" is returned whole.
        GetFileComponent = Tmp(J - 1)

    End Function

#End Region

#Region "GSS Specific"


    ''' <summary>
    ''' Creates list of email addresses
    ''' </summary>
    ''' <returns>List containing EmailAddressObject's</returns>
    ''' <remarks></remarks>
    Friend Function GetCurrentRecipients() As List(Of gssComponents.CourierEmail.EmailAddressObject)
        ' Entries are separated by "^&^" and their two fields by "*!*". Entries with fewer than
        ' two fields are skipped, and extra fields are ignored.
        Dim sRecipients() As String = Split(My.Settings.EmailTo, "^&^")
        Dim sCurrentRecipient() As String
        Dim retList As New List(Of EmailAddressObject)
        For Each addr In sRecipients
            sCurrentRecipient = Split(addr, "*!*")
            If sCurrentRecipient.Count >= 2 Then
                retList.Add(New EmailAddressObject(sCurrentRecipient(0), sCurrentRecipient(1)))
            End If
        Next

        Return retList
    End Function

    ''' <summary>
    ''' Gets or reloads launch file as required.
    ''' </summary>
    ''' <param name="ForceReload">If True then it will force a reload from disk. Otherwise it will return local variable</param>
    ''' <returns>String of the lancunfile contents</returns>
    ''' <remarks></remarks>
    Friend Function GetLaunchfileString(Optional ForceReload As Boolean = False) As String
        ' Nothing means "not loaded", so a missing file is checked again on every call.
        ' ForceReload always rereads from disk.
        Static sLaunchFileString As String = Nothing
        If sLaunchFileString Is Nothing OrElse ForceReload Then
            If FileExists(GetLaunchFilePath()) Then
                sLaunchFileString = File2String(GetLaunchFilePath)
            Else
                sLaunchFileString = Nothing
            End If
        End If
        Return sLaunchFileString
    End Function

    ''' <summary>
    ''' Move to temp drive and relaunch
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub MoveToTempAndRestart(Optional ByVal RequiredFiles As List(Of String) = Nothing)

        'Move to temp and retstart
        'Why? Because devs could be constantly rebuilding when debugging, and the file may be locked

        Try

            Dim sCommand As String = Command()

            Dim regexCommandLineFilterLMODE As New Regex("\bLMODE\:\d+\b")

            If regexCommandLineFilterLMODE.IsMatch(sCommand) Then

                DL("Application running from temp.", DebugLevelType.InfoImportant)

            Else

                DL("Restarting from temp.", DebugLevelType.InfoImportant)

                Dim tryNo As Integer
                ' Waits at most 10 × 100 ms, about one second, for other processes with this name
                ' to go away, then carries on regardless.
                For tryNo = 0 To 9
                    If AppPrevInstance() = True Then
                        Threading.Thread.Sleep(100)
                    Else
                        Exit For
                    End If
                Next

                Dim sAppFQN As String = GetAppFQN(True)
                Dim sAppPath As String = GetAppPath(True)
                Dim sAppName As String = GetAppName(True)

                Dim sDebugDir As String = GetDebugDir()

                Dim sNewPath As String = IO.Path.Combine(sDebugDir, sAppName)

                DL("Copying files ...", DebugLevelType.InfoImportant)
                'Files to copy
                Dim copyFileList As New List(Of String)
                copyFileList.Add(sAppFQN)
                copyFileList.Add($"{sAppFQN}.manifest")
                copyFileList.Add($"{sAppFQN}.config")
                If Not RequiredFiles Is Nothing Then
                    For Each f In RequiredFiles
                        If FileExists(f) Then
                            copyFileList.Add(f)
                        Else
                            ' Required files not found as given are looked up again relative to
                            ' the program's own folder.
                            If FileExists(sAppPath & f) Then
                                copyFileList.Add(sAppPath & f)
                            End If
                        End If
                    Next
                End If
                For Each f In copyFileList
                    Dim fNew As String = IO.Path.Combine(sDebugDir, GetFileName(f))
                    If FileExists(f) Then
                        ' A failed copy throws, and the Catch below reports it. The current
                        ' process then keeps running from its original location without
                        ' restarting. Source files that do not exist, such as a missing manifest
                        ' or config, are skipped without error.
                        If Not CopyFileIfNewer(f, fNew) Then Throw New IO.FileNotFoundException("Unable to restart application locally.", fNew)
                    End If
                Next

                'pass the "LMODE:1" flag to let the app know it's been booted from temp, and directly use cmd line from above.
                sCommand = "LMODE:1 " & sCommand
                DL($"Restarting from Temp: {sNewPath} {sCommand}", DebugLevelType.InfoImportant)
                ' Set before Process.Start so the started copy inherits it. That copy falls back
                ' to this variable when its command line does not name an existing file.
                Environment.SetEnvironmentVariable("LAUNCHFILE", GetLaunchFilePath)
                Environment.SetEnvironmentVariable("GSSTEMP", GetDebugDir())
                Process.Start(New ProcessStartInfo(sNewPath, sCommand))
                End

            End If

        Catch ex As Exception

            ' Errors are reported and not rethrown, so startup continues in this process.
            RaiseException(ex, "Error during menu restart")
            If InIDE() Then
                Stop
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Registers the program with the menu
    ''' </summary>
    ''' <param name="fIPM">Form that receives the menu messages</param>
    ''' <param name="AssemblyName">Assembly name, defaults to the program file name</param>
    ''' <param name="ProgramTitle">Program title, defaults to the assembly name</param>
    ''' <param name="GetThemeChangeIPMs">If True then also ask for theme change messages</param>
    ''' <remarks></remarks>
    Private Sub AttachToGSSMenu(ByVal fIPM As F_IPM, Optional ByVal AssemblyName As String = "", Optional ByVal ProgramTitle As String = "", Optional ByVal GetThemeChangeIPMs As Boolean = False)

        ' Registration happens only when the menu handle is available. Otherwise the program runs
        ' unregistered.
        If Not F_IPM.GetMenuIPMhWnd() = "" Then

            If AssemblyName = "" Then
                AssemblyName = GetFileName(GetProgramInfo.Location)
            End If
            If ProgramTitle = "" Then
                ProgramTitle = AssemblyName
            End If

            uApp.PID = Process.GetCurrentProcess.Id

            fIPM.SendIPMText(-1, CStr(-1), 20300, AssemblyName, {CStr(uApp.PID), AssemblyName, ProgramTitle}, 5000)

            If GetThemeChangeIPMs Then
                ' Passes the handle of txtIPM so theme change messages reach that control.
                fIPM.SendIPMText(-1, CStr(-1), 20340, AssemblyName, {CStr(uApp.PID), CStr(CInt(fIPM.txtIPM.Handle))}, 5000)
            End If

        End If

    End Sub


    Friend Enum Border
        Top
        Left
        Right
        Bottom
    End Enum

    Public Structure dtColumns
        Public Const ID As String = "ID"
        Public Const NodeID As String = "NodeID"
        Public Const PartNo As String = "PartNum"
        Public Const ParentID As String = "PARENTID"
        Public Const Blank As String = "colBlank"
    End Structure

    ''' <summary>
    ''' Checks whether another instance of the app is running
    ''' </summary>
    ''' <returns>True if another instance is running</returns>
    ''' <remarks></remarks>
    Private Function AppPrevInstance() As Boolean

        Try
            ' GetProcessesByName includes this process. UBound > 0 means at least two entries, for
            ' example UBound = 1 for two processes.
            If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
                AppPrevInstance = True
            Else
                AppPrevInstance = False
            End If
        Catch ex As Exception
            AppPrevInstance = False
        End Try

    End Function

#End Region

End Module
