' Launches external programs through a SYS100 jobstream file. Each public entry point builds a
' block of "KEY::value" lines for one named program, sets GSSPARMFILE for the process and passes
' the text to RunCOBOLProgramSYS100. That method puts a fixed header of session values from uApp
' in front, writes everything to a timestamped file in the debug directory, and starts WRUNCBL.exe
' or GSSTASK.exe on it. A synchronous run blocks until the child exits and returns the jobstream
' path, which the caller reads back as its result. An asynchronous run goes through the one
' module-level BackgroundWorker and returns an empty path.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Module Sys100
    Private Const INFINITE As Long = &HFFFFFFFFFFFFFFFF
    Private Const SYNCHRONIZE As Integer = &H100000
    ''' <summary>
    ''' Bit masks for the dwDesiredAccess argument of OpenProcess; members can be combined with Or.
    ''' </summary>
    Public Enum ProcessAccessFlags As UInteger
        All = &H1F0FFF
        Terminate = &H1
        CreateThread = &H2
        VMOperation = &H8
        VMRead = &H10
        VMWrite = &H20
        DupHandle = &H40
        SetInformation = &H200
        QueryInformation = &H400
        Synchronize = &H100000
    End Enum

    ''' <summary>
    ''' Win32 OpenProcess returns a process handle, or a zero handle when it fails.
    ''' </summary>
    <DllImport("kernel32.dll")>
    Private Function OpenProcess(dwDesiredAccess As ProcessAccessFlags, <MarshalAs(UnmanagedType.Bool)> bInheritHandle As Boolean,
dwProcessId As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' One worker serves every asynchronous launch in the module; bIsBWSetUp keeps its event
    ''' handlers from being attached more than once.
    ''' </summary>
    Private bw As New BackgroundWorker
    Private bIsBWSetUp = False

    ''' <summary>
    ''' Runs BMJ501 synchronously. It returns the text of the file whose path the run returns, or ""
    ''' when that file is absent. For example, Quantity 12.5 is sent as "00000012.500000" and
    ''' DateDue as six digits (month, day, two-digit year).
    ''' </summary>
    Public Function CallUploader(ByVal sCoCode As String, ByVal Job As String, ByVal Quantity As Double, ByVal DateDue As Date, ByVal PartRev As String) As String
        M_LoggingHelper.DL("Calling Uploader", M_LoggingHelper.DebugLevelType.InfoImportant)
        Dim COBOLProgram As String = Nothing
        Dim pInputString As String = ""
        Dim bProceed As Boolean = True

        ' The name is a timestamp plus a random number of up to six digits. Only the path is used:
        ' it goes into GSSPARMFILE, and the run below replaces ReturnFile.
        Dim InputFile As String = IO.Path.Combine(M_FILEIO.GetDebugDir, Format(Now, "yyyymmddhmmnss") & CLng(Rnd() * 999999) & ".in")
        Dim ReturnFile As String = InputFile & ".ret"

        pInputString = ""
        bProceed = True
        COBOLProgram = "BMJ501"
        ' PadRight(20) after Truncate gives a 20-character part field, so "AB-1" is sent followed
        ' by 16 spaces.
        pInputString = "PASS-WORKORDER::" & Job & Environment.NewLine &
            "PASS-QUANTITY::" & Quantity.ToString("00000000.000000") & Environment.NewLine &
            "PASS2-DUE-DATE::" & DateDue.ToString("MMddyy") & Environment.NewLine &
            "PASS2-PARTNO::" & Truncate(PartRev, 20).PadRight(20) & Environment.NewLine &
            "PASS-RESCHEDULE::Y" & Environment.NewLine &
            "PASS2-BOM::T" 'This way we can specify and import a BOM

        If bProceed Then
            ' Set at process scope so the child process started below inherits it in its
            ' environment.
            System.Environment.SetEnvironmentVariable("GSSPARMFILE", InputFile, EnvironmentVariableTarget.Process)

            ' Before 2016 the config file is rewritten, the job runs through WRUNCBL, and the
            ' original text is written back. The restore sits outside the Try, so it runs even
            ' when the run throws; the failure then reaches the caller.
            If uApp.GSSVersion < 2016 Then
                ' The original configuration text, kept so it can be written back once the run
                ' ends.
                Dim CBLFile = File2String(uApp.ETCDir & "\CBLCONFI." & uApp.Terminal)
                Dim runError As Exception = Nothing
                Try
                    Dim fileAsLines = Split(CBLFile, Environment.NewLine)
                    Dim newFile As String = ""
                    For Each line In fileAsLines
                        ' Rewrites each CODE_PREFIX line. "CODE_PREFIX P:\prgms" becomes
                        ' "CODE_PREFIX P:\prgms\BOMWO P:\prgms": the chosen piece with \BOMWO is
                        ' placed right after the keyword, and the other pieces follow unchanged.
                        If line.ToUpper.StartsWith("CODE_PREFIX") Then
                            Dim lineParts = Split(line, " ")
                            Dim bestPiece As String = ""
                            For Each piece In lineParts
                                ' A piece matches if it ends in "prgms" (any case) and has no "#".
                                ' Each match overwrites bestPiece, so the last match on the line
                                ' wins; with no match, bestPiece stays "" and the line gets a
                                ' doubled space.
                                If piece.ToLower.EndsWith("prgms") AndAlso piece.Contains("#") = False Then
                                    bestPiece = piece & "\BOMWO"
                                End If
                            Next
                            Dim newLine As String
                            newLine = lineParts(0) & " " & bestPiece
                            For Each piece In lineParts
                                ' The comparison ignores case, so the keyword already written from
                                ' lineParts(0) is not written twice. Empty pieces from runs of
                                ' spaces are kept as extra spaces.
                                If piece.ToUpper <> "CODE_PREFIX" Then
                                    newLine &= " " & piece
                                End If
                            Next
                            ' Every line gets a newline appended, including the empty last element
                            ' Split yields when the file ends in a newline, so the rewritten file
                            ' gains one trailing newline.
                            newFile &= newLine & Environment.NewLine
                        Else
                            newFile &= line & Environment.NewLine
                        End If
                    Next
                    String2File(uApp.ETCDir & "\CBLCONFI." & uApp.Terminal, newFile)
                    ' The run is synchronous, so the rewritten configuration stays in place for
                    ' the whole WRUNCBL run and is restored only after the process exits.
                    ReturnFile = RunCOBOLProgramSYS100(COBOLProgram, True, -1, pInputString, sCoCode, UseWRUNInsteadOfGSSTask:=True)
                Catch ex As Exception
                    runError = ex
                End Try

                'Restore CBLCONFI
                String2File(uApp.ETCDir & "\CBLCONFI." & uApp.Terminal, CBLFile)
                If runError IsNot Nothing Then Throw runError
            Else
                ' From 2016 on, GSSTASK is used and the configuration file is never touched.
                ReturnFile = RunCOBOLProgramSYS100(COBOLProgram, True, -1, pInputString, sCoCode, UseWRUNInsteadOfGSSTask:=False)
            End If

        End If

        'Retrieve return string - idea is that this program returns a simple text message
        '  1st line of text is contents of PARMS-RET
        Dim FileReturn As String = ""
        ' Dir returns "" for a missing file, so a run that wrote nothing yields "".
        If ReturnFile <> "" AndAlso Dir(ReturnFile) <> "" Then
            FileReturn = File2String(ReturnFile)
        End If

        Return FileReturn
    End Function

    'This one launches without an input file - just parameter
    Public Function LaunchPurchasing(ByVal sCoCode As String, ByVal PO As String, AccessLevel As F_Main.AccessLevel) As String
        ' Opens PUR064GH for one purchase order in edit ("O") or view ("V") mode. The launch is
        ' asynchronous.
        M_LoggingHelper.DL("Calling Uploader", M_LoggingHelper.DebugLevelType.InfoImportant)
        Dim COBOLProgram As String = Nothing
        Dim pInputString As String = ""
        Dim bProceed As Boolean = True

        Dim sPOMode = "V" ' default to view mode
        ' None and NotSet return the NO_ACCESS marker before any file or process is made. Edit
        ' maps to "O". Every other level stays at "V".
        If AccessLevel = F_Main.AccessLevel.None OrElse AccessLevel = F_Main.AccessLevel.NotSet Then
            Return "NO_ACCESS"
        Else
            If AccessLevel = F_Main.AccessLevel.Edit Then
                sPOMode = "O"
            ElseIf AccessLevel = F_Main.AccessLevel.View Then
                sPOMode = "V"
            End If

            ' Timestamp plus a random number of up to six digits; the path only feeds GSSPARMFILE.
            Dim InputFile As String = IO.Path.Combine(M_FILEIO.GetDebugDir, Format(Now, "yyyymmddhhmmss") & CLng(Rnd() * 999999) & ".in")
            Dim ReturnFile As String = InputFile & ".ret"

            pInputString = ""
            bProceed = True
            COBOLProgram = "PUR064GH"
            ' CMPNY and the COMPANYCODE header line both name the requested company.
            pInputString = "CMPNY::" & sCoCode & Environment.NewLine &
            "CALLING-PGM::BOMWOCompare.exe" & Environment.NewLine &
            "PO::" & PO & Environment.NewLine &
            "MODE::" & sPOMode

            If bProceed Then
                System.Environment.SetEnvironmentVariable("GSSPARMFILE", InputFile, EnvironmentVariableTarget.Process)
                ' With bSync False the call returns "", so ReturnFile becomes "" and the read
                ' below is skipped.
                ReturnFile = RunCOBOLProgramSYS100(COBOLProgram, False, -1, pInputString, sCoCode)
            End If

            'Retrieve return string - idea is that this program returns a simple text message
            '  1st line of text is contents of PARMS-RET
            Dim FileReturn As String = ""
            If ReturnFile <> "" AndAlso Dir(ReturnFile) <> "" Then
                FileReturn = File2String(ReturnFile)
            End If
            ' After a launch that did not throw, this is "", because asynchronous runs return no
            ' path.
            Return FileReturn
        End If
    End Function

    'This one launches without an input file - just parameter-- also, only launches asynchronously
    Public Function LaunchJob(ByVal sCoCode As String, ByVal Job As String, ByVal Line As Integer, ByVal Sfx As Integer, accessLevel As F_Main.AccessLevel) As String
        ' Opens JB0010GI for one order line and work order, using the same access mapping as
        ' LaunchPurchasing. The result is "" after a launch that did not throw.
        M_LoggingHelper.DL("Calling Uploader", M_LoggingHelper.DebugLevelType.InfoImportant)
        Dim COBOLProgram As String = Nothing
        Dim pInputString As String = ""
        Dim bProceed As Boolean = True

        Dim sSwitchMode = "V" 'we don't let WRUNUserAccess go below View
        If accessLevel = F_Main.AccessLevel.None OrElse accessLevel = F_Main.AccessLevel.NotSet Then
            Return "NO_ACCESS"
        Else
            If accessLevel = F_Main.AccessLevel.Edit Then
                sSwitchMode = "O"
            ElseIf accessLevel = F_Main.AccessLevel.View Then
                sSwitchMode = "V"
            End If

            ' Only the path is used: it is set as GSSPARMFILE below.
            Dim InputFile As String = IO.Path.Combine(M_FILEIO.GetDebugDir, Format(Now, "yyyymmddhhmmss") & CLng(Rnd() * 999999) & ".in")
            Dim ReturnFile As String = InputFile & ".ret"

            pInputString = ""
            bProceed = True
            COBOLProgram = "JB0010GI"
            ' Integer.Parse throws on a non-numeric Job before anything is launched. Job "123"
            ' with Sfx 4 ends the text with the lines "WORK-ORDER::000123" and "WO-SUFFIX::004".
            pInputString = "CMPNY::" & sCoCode & Environment.NewLine &
            "CALLING-PGM::BOMWOCompare.exe" & Environment.NewLine &
            "ORDER-NO::" & Job & Environment.NewLine &
            "ORDER-LINE::" & Line.ToString & Environment.NewLine &
            "SWITCH::" & sSwitchMode & Environment.NewLine &
            "WORK-ORDER::" & Integer.Parse(Job).ToString("000000") & Environment.NewLine &
            "WO-SUFFIX::" & Sfx.ToString("000")

            If bProceed Then
                System.Environment.SetEnvironmentVariable("GSSPARMFILE", InputFile, EnvironmentVariableTarget.Process)
                ' Asynchronous: the returned "" leaves nothing to read back.
                ReturnFile = RunCOBOLProgramSYS100(COBOLProgram, False, -1, pInputString, sCoCode)
            End If

            'Retrieve return string - idea is that this program returns a simple text message
            '  1st line of text is contents of PARMS-RET
            Dim FileReturn As String = ""
            If ReturnFile <> "" AndAlso Dir(ReturnFile) <> "" Then
                FileReturn = File2String(ReturnFile)
            End If
            Return FileReturn
        End If
    End Function

    ''' <summary>
    ''' Builds and writes the jobstream file, then starts the runner on it. In synchronous mode it
    ''' returns the jobstream path; in asynchronous mode it returns "".
    ''' </summary>
    Function RunCOBOLProgramSYS100(ByVal sProg As String, ByVal bSync As Boolean, ByVal iJobstreamID As Integer, ByVal sJobStreamProgParams As String, ByVal sCoCode As String, Optional ByVal iMenuType As Integer = 0, Optional ByVal UseWRUNInsteadOfGSSTask As Boolean = False) As String
        Dim COBOL_PARMS As String = Nothing
        Dim JSFileName As String
        Dim sModPath As String
        Dim sDebuggingString As String = Nothing
        Dim sWRUNCommand As String
        Dim sRet As String = Nothing
        Try
            ' COBOL_PARMS starts as Nothing, which VB concatenation treats as an empty string, so
            ' the file begins with "LFVER::1".
            COBOL_PARMS = COBOL_PARMS & "LFVER::1" & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "TERMINAL::" & uApp.Terminal & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "USER::" & uApp.User & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "COMPANYCODE::" & sCoCode & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "FILESDIR::" & uApp.FileDir & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "PROGRAMSDIR::" & uApp.PgrmDir & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "ETCDIR::" & uApp.ETCDir & vbNewLine
            ' Val then "000" formatting: LC1 "7" is sent as "007", and a non-numeric value becomes
            ' "000".
            COBOL_PARMS = COBOL_PARMS & "LC1::" & Format(Val(uApp.LC1), "000") & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "LC2::" & Format(Val(uApp.LC2), "000") & vbNewLine

            ' Only the running executable's file name, taken as the text after its last backslash.
            COBOL_PARMS = COBOL_PARMS & "CALLER::" & Split(Application.ExecutablePath, "\").Last & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "SWITCHES::" & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "HWND::" & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "PID::" & uApp.PID.ToString & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "MENUTYPE::" & iMenuType.ToString & vbNewLine
            If uApp.Debug Then
                COBOL_PARMS = COBOL_PARMS & "DEBUG::1" & vbNewLine
            Else
                COBOL_PARMS = COBOL_PARMS & "DEBUG::0" & vbNewLine
            End If

            COBOL_PARMS = COBOL_PARMS & "DB::P" & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "GSSVER::" & uApp.GSSVersion.ToString & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "USERID::" & uApp.UserID.ToString & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "MENUIPM::" & uApp.MenuIPM.ToString & vbNewLine

            'The inputs need to be formatted as this for now:
            'ELEMENTLIST
            'PROGRAM001::PPS935
            'SCREEN001::P:/GSSCO/PPS935/ScreenLibrary/ACCEPTING-PO.png
            'SCREEN002::P: /GSSCO/PPS935/ScreenLibrary/ACCEPTING-LINE.png
            'SCREEN003::P: /GSSCO/PPS935/ScreenLibrary/ACCEPTING-PART.png
            'SCREEN004::P: /GSSCO/PPS935/ScreenLibrary/ACCEPTING-VENDOR.png

            COBOL_PARMS = COBOL_PARMS & "ELEMENTLIST" & vbNewLine
            COBOL_PARMS = COBOL_PARMS & "PROGRAM001::" & sProg & vbNewLine
            ' The caller's lines are appended directly after PROGRAM001. Since the callers' text
            ' has no trailing newline, the file ends without one.
            COBOL_PARMS = COBOL_PARMS & sJobStreamProgParams

            ' The name is built from terminal, user, date and time to the second. Two runs in the
            ' same second for the same terminal and user write to the same file.
            JSFileName = IO.Path.Combine(GetDebugDir, "Jobstream_" & uApp.Terminal & Trim(uApp.User) & "_" & Format(Now, "yyyymmdd") & "_" & Format(Now, "HHmmss"))
            M_FILEIO.String2File(JSFileName, COBOL_PARMS)
            If UseWRUNInsteadOfGSSTask Then
                ' Slashes are replaced so the program name can sit inside the trace file name.
                Dim sProgClean As String = Replace(sProg, "/", "-")
                ' The WRUN folder sits beside Files: "P:\GSS\Files" gives "P:\GSS\WRUN". Replace
                ' is case-sensitive and removes every "\Files".
                sModPath = uApp.FileDir.Replace("\Files", "") & "\WRUN"
                If uApp.Debug Then
                    M_FILEIO.CreateDir(uApp.GlobalDir & "\" & uApp.User.Trim())
                    ' With iJobstreamID -1, as all callers here pass, BMJ501 traces to
                    ' callwrapper-BMJ501-JSID--1.trc. Without Debug the string stays Nothing,
                    ' which concatenates as empty.
                    sDebuggingString = "-DLEX " & uApp.GlobalDir & "\" & uApp.User.Trim & "\callwrapper-" & sProgClean & "-JSID-" & iJobstreamID & ".trc"
                End If

                ' Command shape: WRUNCBL.exe [-DLEX trace] -C <CBLCONFI file> SYS100
                ' "<jobstream>". Only the jobstream path is quoted.
                sWRUNCommand = sModPath & "\WRUNCBL.exe " & sDebuggingString & " -C " & uApp.ETCDir & "\CBLCONFI." & uApp.Terminal & " SYS100 " & ChrW(34) & JSFileName & ChrW(34)
            Else
                sModPath = uApp.FileDir.Replace("\Files", "") & "\Bin"

                sWRUNCommand = sModPath & "\GSSTASK.exe  " & ChrW(34) & JSFileName & ChrW(34)
            End If

            M_LoggingHelper.DL("Running COBOL SYS100 with command: " & sWRUNCommand, M_LoggingHelper.DebugLevelType.InfoImportant)
            ' In synchronous mode the caller reads this same jobstream path back after the child
            ' exits, so any result must be written into that file.
            If bSync Then
                LaunchAppSynchronous(sWRUNCommand)
                sRet = JSFileName 'Launched COBOL synchronously and returning the file path of the results of that COBOL
            Else
                LaunchAppAsynchronous(sWRUNCommand)
                sRet = ""
            End If
        Catch ex As Exception
            ' Any failure here reaches the caller as error 60000, with the original message.
            Err.Raise(60000, , "(" & Err.Number & ") " & Err.Description)
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' If the shared worker is still busy, the new command is not started, and the caller still
    ''' gets "".
    ''' </summary>
    Private Sub LaunchAppAsynchronous(sCL As String)
        If Not bIsBWSetUp Then
            AddHandler bw.DoWork, AddressOf bw_DoWork
            AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
            bIsBWSetUp = True
        End If
        If Not bw.IsBusy Then
            bw.RunWorkerAsync(sCL)
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread and blocks it until the child exits; the command line is passed on
    ''' as the result for logging.
    ''' </summary>
    Private Sub bw_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim sCL = CStr(e.Argument)
        LaunchAppSynchronous(sCL)
        e.Result = sCL
    End Sub

    ''' <summary>
    ''' e.Result is the command line set in bw_DoWork.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        DL("Asynchronous EXE call completed: " + e.Result)
        bw.Dispose()
    End Sub

    ''' <summary>
    ''' Everything before the first space is the executable, so its path must not contain a space.
    ''' The rest is rejoined with single spaces. For example, `GSSTASK.exe  "p"` gives Arguments `
    ''' "p" `, because the empty token from the double space rejoins as a space.
    ''' </summary>
    Private Sub LaunchAppSynchronous(sCL As String) 'This is not ideal but will work for splitting off NEED
        Dim args() As String = Split(sCL, " ")
        Dim sArgs As String = ""
        For i = 1 To args.Length - 1
            sArgs += args(i) + " "
        Next
        Try

            Dim myProcess As New System.Diagnostics.Process()
            myProcess.StartInfo.FileName = args(0)
            myProcess.StartInfo.Arguments = sArgs
            myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            myProcess.Start()
            ' Waits with no timeout for the child to exit.
            myProcess.WaitForExit()
            myProcess.Close()
        Catch ex As Exception
            ' A start failure is shown to the user and not rethrown, so a synchronous caller still
            ' receives the jobstream path.
            System.Windows.Forms.MessageBox.Show("Could not start process " & sCL, "Error")
        End Try
    End Sub
End Module
