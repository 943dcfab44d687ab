Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Threading

Public Class F_IPM
    'Description: Parent form for communicating to Global Shop 2006. Child forms of this
    '             project should inherit from this form so that they can communicate to 
    '             the launching menu. Storing it here allows us to not have to add the code
    '             to every form.
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As Integer, _
                                   ByVal Msg As Integer, _
                                   ByVal ByValwParam As Integer, _
                                   ByVal lParam As String) As Integer

    Friend bIPMRet As Boolean

    'IPM Received Form Elements
    Friend Shared sMenuIPMhWnd As String
    'allow waiting up to 30 seconds for the IPM response (in ms)
    Private waitTimeMS As Integer = 30000
    Private Sub txtIPM_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIPM.TextChanged
        ' Empty text means the box was just cleared, not that a reply arrived, so nothing is
        ' parsed.
        If Me.txtIPM.Text = "" Then
            bIPMRet = False
            Exit Sub 'Continue Watching
        End If

        bIPMRet = True

        'NOTE: This assumes that the respective child inherits from this form
        parseIPM(txtIPM.Text)
    End Sub

    Public Sub ClearIPMText()
        'Clear IPM Text Box for Next Run
        txtIPM.Text = ""
    End Sub

    'NOTE: This should be overridden by the respective child
    Public Overridable Sub parseIPM(ByVal sText As String)
        Dim sHeaderVar() As String = New String(-1) {}
        Dim sHeader() As String = New String(-1) {}
        Dim sError() As String = New String(-1) {}
        Dim sArgs() As String = New String(-1) {}

        Try
            ' Replies starting with "THEME::" are ignored. Only code 1000 is split further, into
            ' its ChrW(4)x2-separated arguments.
            If Not Trim(sText) = "" Then
                'Get SerNum Here
                If M_VBHelper.Split(sText, "::")(0).Trim = "THEME" Then
                    'skip
                Else
                    SplitToArray(sText, ChrW(1) & ChrW(1), sHeaderVar)

                    If UBound(sHeaderVar) >= 1 Then
                        SplitToArray(sHeaderVar(1), ChrW(2) & ChrW(2), sHeader)
                        If IsNumeric(sHeader(0)) Then
                            SplitToArray(sHeaderVar(1), ChrW(2) & ChrW(2), sHeader)

                            If IsNumeric(sHeader(0)) Then
                                Select Case CInt(sHeader(0))
                                    Case 1000
                                        SplitToArray(sHeader(1), ChrW(3) & ChrW(3), sArgs)

                                        If UBound(sArgs) >= 1 Then
                                            M_VBHelper.Split(sArgs(1), ChrW(4) & ChrW(4))
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            MsgBox($"ParseIPM: {ex.Message}{vbCrLf}message passed: {sText}")
        End Try
    End Sub

    Private Sub F_IPM_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


    End Sub

    Public Shared Function GetMenuIPMhWnd() As String


        Dim tIPM() As String
        Dim MenuHWnd As String

        Try
            ' "%NF%" and empty both count as not found. A cached value "|"-split has its first
            ' field with the leading character dropped, so "X1234|..." gives "1234".
            If (Not sMenuIPMhWnd = "%NF%" And Not sMenuIPMhWnd = "") Then
                tIPM = M_VBHelper.Split(sMenuIPMhWnd, "|")
                MenuHWnd = Mid(tIPM(0), 2, Len(tIPM(0)))
            Else
                'Get IPM Env Var From Launching Menu
                'note that using this prevents us from being able to use another instance
                'of MENU2000
                If Environ("GSSMC") = "" Then
                    'code added to look up latest in use IPM file
                    MenuHWnd = GetHwndFromMIPMFile()

                Else
                    MenuHWnd = Environ("GSSMC")

                    tIPM = M_VBHelper.Split(MenuHWnd, "|")
                    MenuHWnd = Mid(tIPM(0), 2, Len(tIPM(0)))
                End If
            End If
        Catch ex As Exception
            MsgBox("Error in GetHandle" & ex.Message)
            ' Any failure yields 0. The caller treats that as a handle that is not valid.
            Return 0
        End Try

        Return MenuHWnd
    End Function

    Private Shared sEnteredMenuHWnd As String

    Private Shared Function GetHwndFromMIPMFile() As String
        Dim mipmFile As String
        Dim instanceInUse As String
        Dim mipmSplit() As String

        'code added to look up latest in use IPM file
        Dim terminalNumber As Integer = -1
        mipmFile = GetLatestMIPMFile(terminalNumber)
        If Not mipmFile = "" Then
            'if this member of the mipm file is numeric then this is a valid instance number
            'found, if not, then assume that the first access is emulating log in and track it back to the mipm file.
            mipmFile = Replace(UCase(mipmFile), "MIPM", "")
            mipmSplit = M_VBHelper.Split(mipmFile, "!")
            If IsNumeric(mipmSplit(1)) Then
                instanceInUse = mipmSplit(1)
            Else
                MsgBox("An active instance of the Global Shop menu was not found.  You will need to log into Global Shop to perform this action.")
                End
            End If
        Else
            If M_FILEIO.InIDE Then
                ' Asks once per process while running in the IDE. The typed value is cached in sEnteredMenuHWnd
                ' and parsed the same way as GSSMC.
                If sEnteredMenuHWnd = "" Then
                    'added the following code to get ipm info by running outside the environment
                    'this is important for testing.
                    sEnteredMenuHWnd = InputBox("Enter Menu HWnd: ")
                End If

                mipmSplit = M_VBHelper.Split(sEnteredMenuHWnd, "|")
                instanceInUse = Mid(mipmSplit(0), 2, Len(mipmSplit(0)))
            Else
                MsgBox("An active instance of the Global Shop menu was not found.  You will need to log into Global Shop to perform this action.")
                End
            End If
        End If
        Return instanceInUse
    End Function

    Private Shared Function GetLatestMIPMFile( _
                       Optional ByRef terminalNumber As Integer = -1 _
                   ) As String
        DLIPM("Looking up latest in use MIPM File", DebugLevelType.InfoImportant)

        Dim mipmFiles As List(Of String)
        Dim latestCreateDate As DateTime = DateTime.MinValue
        Dim mipmFileInUse As String = String.Empty

        mipmFiles = Directory.GetFiles(M_FILEIO.GetDebugDir() & "\", "MIPM*.*").ToList()

        ' Keeps the newest creation time among locked files. Returns an empty string when none is
        ' locked. Unlocked files are deleted along the way.
        For Each file As String In mipmFiles
            Dim createDate As DateTime = FileIO.FileSystem.GetFileInfo(file).CreationTime

            If IsThisFileInUse(file) AndAlso createDate > latestCreateDate Then
                latestCreateDate = createDate
                mipmFileInUse = file
            End If
        Next

        terminalNumber = GetTerminalFromMIPM(mipmFileInUse)
        DLIPM($"Latest in use MIPM File found: {mipmFileInUse}", DebugLevelType.InfoImportant)
        Return mipmFileInUse
    End Function

    Private Shared Function GetTerminalFromMIPM(ByVal filePath As String) As Integer
        Const invalidTerminalNumber As Integer = -1
        Dim terminalNumber As Integer = invalidTerminalNumber
        If String.IsNullOrWhiteSpace(filePath) Then
            Return terminalNumber
        End If
        Dim fileName As String = System.IO.Path.GetFileName(filePath)
        If String.IsNullOrWhiteSpace(fileName) Then
            Return terminalNumber
        End If
        ' Matches digits directly after a leading "MIPM", ignoring case. "mipm12..." gives 12. Any
        ' other name gives -1.
        Dim re As New Regex("(?<=^MIPM)\d+", RegexOptions.IgnoreCase)

        If re.IsMatch(fileName) Then
            If Not Int32.TryParse(re.Match(fileName).Value, terminalNumber) Then
                terminalNumber = invalidTerminalNumber
            End If
        End If

        Return terminalNumber
    End Function

    ''' <summary>
    ''' Probes for a lock by trying to delete the file. An IOException means a running menu still
    ''' holds it, so it counts as in use. A successful delete removes a stale marker as a side
    ''' effect. Any other exception is logged and the file counts as not in use.
    ''' </summary>
    Private Shared Function IsThisFileInUse(ByVal filePath As String) As Boolean
        Try
            File.Delete(filePath)
        Catch exIo As IO.IOException
            ' file in use
            Return True
        Catch ex As Exception
            DLExceptionIPM(ex)
            Return False
        End Try
        DLIPM($"Deleted {filePath} as it is no longer in use.")
        Return False
    End Function

    Public Function SendIPMTextCaller(ByVal CallerIPM As String, ByVal sRetHandle As String, ByVal iIPM As Long, ByVal sProg As String, ByVal sArgs() As String) As String
        SendIPMTextCaller = ""
        If sRetHandle = "-1" Then
            sRetHandle = CStr(CInt(txtIPM.Handle))
        End If

        Dim sPackage As String = sRetHandle & ChrW(1) & ChrW(1) & iIPM & ChrW(2) & ChrW(2) & sProg & ChrW(3) & ChrW(3)

        Dim lCount As Long

        'Because of the GOtoDos Patch, we just need to tack
        'these on how ever we want to do this
        For lCount = 0 To UBound(sArgs)
            If lCount = 0 Then
                sPackage = sPackage & sArgs(lCount)
            Else
                sPackage = sPackage & ChrW(4) & ChrW(4) & sArgs(lCount)
            End If
        Next

        'We may want to do a check to make sure that there is a Proper
        'MenuHWnd present.  Someone may have forgotten there application
        'So we will just error out.

        SendMessage(CLng(CallerIPM), 12, 0, sPackage)

        Dim tIPMRet As String
        tIPMRet = GetIPMText() 'Retrieves Latest IPM Response

        If tIPMRet <> "TIMEOUT" Then
            SendIPMTextCaller = tIPMRet
        End If

        ClearIPMText()

    End Function

    Public Shared Function SendIPMText(ByVal iIPM As Long, ByVal sProg As String, ByVal sArgs() As String, _
                                       Optional ByRef menuHandle As Long = -1L, Optional ByVal waitTimeMS As Integer = -1) As String

        ' Each shared call builds its own hidden form, released once the reply is in. Reading
        ' txtIPM.Handle creates the window that receives the reply.
        Using frm As New BOM_WO_Compare.F_IPM
            Return frm.SendIPMText(menuHandle, -1, iIPM, sProg, sArgs, waitTimeMS)
        End Using
    End Function

    Public Function SendIPMText(ByRef sMenuHWnd As Long, ByVal sRetHandle As String, ByVal iIPM As Long, ByVal sProg As String, ByVal sArgs() As String, Optional ByVal waitTimeMS As Integer = -1) As String
        Try
            ' Only a positive value overrides the per-form wait. -1 keeps the default.
            If waitTimeMS > 0 Then
                Me.waitTimeMS = waitTimeMS
            End If

            ' A non-positive handle is looked up, and it is written back through ByRef so callers
            ' can reuse it.
            If sMenuHWnd <= 0 Then
                sMenuHWnd = GetMenuIPMhWnd()
            End If

            SendIPMText = ""
            If sRetHandle = "-1" Then
                sRetHandle = CStr(CInt(txtIPM.Handle))
            End If

            ' Package layout is handle, ChrW(1)x2, IPM number, ChrW(2)x2, program, ChrW(3)x2, then
            ' arguments joined by ChrW(4)x2. For example, handle 500, IPM 1000, program "P" and
            ' args {"a","b"} give 500 \1\1 1000 \2\2 P \3\3 a \4\4 b.
            Dim sPackage As String = sRetHandle & ChrW(1) & ChrW(1) & iIPM & ChrW(2) & ChrW(2) & sProg & ChrW(3) & ChrW(3)

            Dim lCount As Long

            'Because of the GOtoDos Patch, we just need to tack
            'these on how ever we want to do this
            For lCount = 0 To UBound(sArgs)
                If lCount = 0 Then
                    sPackage = sPackage & sArgs(lCount)
                Else
                    sPackage = sPackage & ChrW(4) & ChrW(4) & sArgs(lCount)
                End If
            Next

            'We may want to do a check to make sure that there is a Proper
            'MenuHWnd present.  Someone may have forgotten there application
            'So we will just error out.

            SendMessage(sMenuHWnd, 12, 0, sPackage)

            Dim tIPMRet As String
            tIPMRet = GetIPMText() 'Retrieves Latest IPM Response

            If tIPMRet <> "TIMEOUT" Then
                SendIPMText = tIPMRet
            End If

            ' Clearing after the read resets bIPMRet through TextChanged, so the next request
            ' waits for a fresh reply instead of reusing this one.
            ClearIPMText()
        Catch ex As Exception
            MsgBox("IPM Error" & ex.Message.ToString)
            SendIPMText = ""
        End Try

    End Function

    Public Function GetIPMText() As String
        Dim oTimeOut As New Stopwatch
        oTimeOut.Start()
        GetIPMText = "TIMEOUT"

        ' Pumps messages with DoEvents so the menu's reply can land in txtIPM on this thread.
        ' Checks every 10 ms and returns the "TIMEOUT" marker once waitTimeMS passes (30000 by
        ' default).
        Do While bIPMRet = False
            System.Windows.Forms.Application.DoEvents()
            If Len(txtIPM.Text) Then Exit Do
            If oTimeOut.Elapsed.TotalMilliseconds > waitTimeMS Then Exit Function
            Thread.Sleep(10)
        Loop

        GetIPMText = txtIPM.Text

    End Function

    Private Sub SplitToArray(ByVal sParam As String, ByVal sDelim As String, ByRef sParams() As String)
        'Actual Call
        If InStr(sParam, sDelim) <> 0 Then
            sParams = M_VBHelper.Split(sParam, sDelim)
        Else
            ReDim sParams(0)
            sParams(0) = sParam
        End If
    End Sub

    Public Shared Function WaitForMenuLaunch(ByVal progName As String, Optional ByVal waitTimeMS As Integer = 180000, Optional ByRef terminalNumber As Integer = -1) As Long
        Dim elapsedMS As Integer = 0
        ' Counts actual elapsed time per pass, because one pass can block for a full reply wait.
        ' Returns the handle from the first non-empty reply to IPM 11500, or -1 once time runs
        ' out.
        While elapsedMS < waitTimeMS
            Dim dStart As Date = Now
            If Not String.IsNullOrWhiteSpace(GetLatestMIPMFile(terminalNumber)) Then
                Dim tempHandle As Long = -1L
                If Not String.IsNullOrWhiteSpace(SendIPMText(11500L, progName, New String() {}, tempHandle, -1)) Then
                    Return tempHandle
                End If
            Else
                Thread.Sleep(100)
            End If
            elapsedMS += (Now - dStart).TotalMilliseconds
        End While
        Return -1L
    End Function

    Public Shared Sub CloseAllMenuInstances(ByVal progName As String)
        ' Runs at most 1801 passes. It stops once no locked marker file remains. A file that still
        ' cannot be deleted gets close request 10050, with its handle looked up and a 10-second
        ' reply wait.
        For i As Integer = 0 To 1800
            'Try to close all instances of global shop
            Dim terminalNumber As Integer = -1
            Dim mipmFile As String = GetLatestMIPMFile(terminalNumber)
            If String.IsNullOrWhiteSpace(mipmFile) Then
                Exit For
            Else
                If Not M_FILEIO.DeleteFile(mipmFile) Then
                    CloseMenuInstance(progName, -1)
                End If
            End If
        Next
    End Sub

    Public Shared Sub CloseMenuInstance(ByVal progName As String, ByVal menuHandle As Long)
        SendIPMText(10050L, progName, New String() {}, menuHandle, 10000)
    End Sub

    Private Shared Sub DLIPM(ByVal description As String,
                             Optional ByVal debugLevel As Integer = DebugLevelType.InfoImportant,
                             <System.Runtime.CompilerServices.CallerMemberName()>
                             Optional ByVal memberName As String = "")
        M_LoggingHelper.DL(description, debugLevel, "", memberName, NameOf(F_IPM), 849)
    End Sub
    Private Shared Sub DLExceptionIPM(ByVal ex As Exception,
                                      Optional ByVal description As String = "",
                                      <System.Runtime.CompilerServices.CallerMemberName()>
                                      Optional ByVal memberName As String = "")
        M_LoggingHelper.DLException(ex, description, M_LoggingHelper.DebugLevelType.ErrorCritical, memberName, NameOf(F_IPM), 855)
    End Sub

End Class
