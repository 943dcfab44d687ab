' Starts a report run by finding an active report, reserving a run ID in BIR_RUN and a log row in
' BIR_PROC_LOG, then writing a key::value launch file and handing it to GSSRL.exe or to an IPM
' message. Both entry points resolve a RptObj, where a ReportID of -1 means no match, then call
' LaunchReport, which returns False at the first negative ID. Run and log IDs are taken as the
' highest stored value plus one, so each is claimed by inserting its row before use. The launch
' file name is regenerated until no file of that name exists.
Imports System.IO

Module M_BIR
    ''' <summary>
    ''' The -1 defaults mark "no report found": both lookups return a fresh instance when no row
    ''' matches, and callers test ReportID for -1.
    ''' </summary>
    Public Class RptObj
        Public Property ReportID As Long = -1
        Public Property ReportSeq As Long = -1
        Public Property ReportDescription As String = ""
    End Class
    ''' <summary>
    ''' A name/value pair that becomes one PARAM line in the launch file, with name and value joined
    ''' by "*!*".
    ''' </summary>
    Public Class BIParam
        Public Property ParamName As String = ""
        Public Property ParamValue As String = ""
        Public Sub New()

        End Sub
        Public Sub New(paramName As String, paramValue As String)
            Me.ParamName = paramName
            Me.ParamValue = paramValue
        End Sub
    End Class

    ''' <summary>
    ''' Returns False when no active report has this ID; otherwise returns the result of
    ''' LaunchReport.
    ''' </summary>
    Friend Function LaunchReportByID(ReportID As Integer, BIRunID As Long, params As IEnumerable(Of BIParam)) As Boolean
        Dim rpt As RptObj = GetReportByID(ReportID)
        If rpt.ReportID = -1 Then Return False
        Return LaunchReport(rpt, params)
    End Function
    ''' <summary>
    ''' With ParamArray, callers can list parameters inline or give none at all, in which case an
    ''' empty array is passed on.
    ''' </summary>
    Friend Function LaunchReportByFilename(ReportFileName As String, BIRunID As Long, ParamArray params As BIParam()) As Boolean
        Dim rpt As RptObj = GetReportByFilename(ReportFileName)
        If rpt.ReportID = -1 Then Return False
        Return LaunchReport(rpt, params)
    End Function
    ''' <summary>
    ''' Order matters: the run row comes first, then the log row that refers to it, then the launch
    ''' file. A failure at either ID step returns False before any file is written. The report ID
    ''' becomes the REPORTID text in the file.
    ''' </summary>
    Private Function LaunchReport(rpt As RptObj, params As IEnumerable(Of BIParam)) As Boolean
        Dim BIRunID As Long = GetBIRunID()
        If BIRunID < 0 Then Return False
        Dim logID As Integer = StartLoggingBI(BIRunID, rpt.ReportID, rpt.ReportSeq, rpt.ReportDescription)
        If logID < 0 Then Return False
        Return RunReportlauncherPreProc(BIRunID, logID, params, rpt.ReportID, 16, False, uApp.Debug, -1, "", -1, "", "", "", "")
    End Function
    Private Function GetReportByFilename(filename As String) As RptObj
        ' Quotes are doubled and both sides are upper-cased, so the file name matches
        ' case-insensitively. TOP(1) with an ascending sort picks the lowest REPORT_SEQUENCE: for
        ' sequences 3 and 1 it returns 1.
        Dim dt As DataTable = daConC.GetData(String.Format("select top(1) BIR_USER.DESCRIPTION, BIR_USER.REPORT_ID, BIR_USER_SEQ.REPORT_SEQUENCE from BIR_USER_SEQ join BIR_ACTIVE_SEQ on BIR_USER_SEQ.REPORT_ID=BIR_ACTIVE_SEQ.REPORT_ID join BIR_USER on BIR_USER_SEQ.REPORT_ID=BIR_USER.REPORT_ID where Upper(report_file)='{0}' and Active=1 order by BIR_USER_SEQ.REPORT_SEQUENCE asc;", filename.ToUpper.Replace("'", "''")))
        If dt.Rows.Count > 0 Then
            Return New RptObj With {.ReportDescription = dt.Rows(0)("DESCRIPTION").ToString, .ReportID = CLng(dt.Rows(0)("REPORT_ID")), .ReportSeq = CLng(dt.Rows(0)("REPORT_SEQUENCE"))}
        End If
        Return New RptObj()
    End Function

    Private Function GetReportByID(id As Integer) As RptObj
        ' This is the same query keyed on the numeric ID, which goes in unquoted.
        Dim dt As DataTable = daConC.GetData(String.Format("select top(1) BIR_USER.DESCRIPTION, BIR_USER.REPORT_ID, BIR_USER_SEQ.REPORT_SEQUENCE from BIR_USER_SEQ join BIR_ACTIVE_SEQ on BIR_USER_SEQ.REPORT_ID=BIR_ACTIVE_SEQ.REPORT_ID join BIR_USER on BIR_USER_SEQ.REPORT_ID=BIR_USER.REPORT_ID where BIR_USER_SEQ.REPORT_ID={0} and Active=1 order by BIR_USER_SEQ.REPORT_SEQUENCE asc;", id))
        If dt.Rows.Count > 0 Then
            Return New RptObj With {.ReportDescription = dt.Rows(0)("DESCRIPTION").ToString, .ReportID = CLng(dt.Rows(0)("REPORT_ID")), .ReportSeq = CLng(dt.Rows(0)("REPORT_SEQUENCE"))}
        End If
        Return New RptObj()
    End Function
    ''' <summary>
    ''' Fills the placeholder row that GetLoggingID inserted. Any exception, including one rethrown
    ''' from GetLoggingID, is swallowed and gives -1.
    ''' </summary>
    Private Function StartLoggingBI(BIRunID As Long, iReportID As Long, iReportSequence As Long, sReportName As String) As Long
        Try
            Dim logID As Integer = GetLoggingID()
            ' An unset variable gives "", which is not numeric, so the ID falls back to -1.
            Dim userid As Integer = If(IsNumeric(Environ("GSSUSERID")), Environ("GSSUSERID"), -1)
            Dim jobstid As Integer = If(IsNumeric(Environ("GSSJOBSTID")), Environ("GSSJOBSTID"), -1)
            ' PREPROCINVOKED holds the local time down to milliseconds, in the format yyyy-MM-dd
            ' HH:mm:ss.fff.
            Dim sSQL As String = String.Format("UPDATE BIR_PROC_LOG set BIRUNID={0}, REPORT_ID={1}, REPORT_SEQUENCE={2}, REPORTNAME='{3}', 
                COMPANY_CODE='{4}', USER_ID={5}, JOB_STREAM_ID={6}, SESSION_ID=-1, PROC_ID=-1, DCID=-1, 
                PREPROCINVOKED='{7}' where Log_ID={8}", BIRunID, iReportID, iReportSequence, If(sReportName, "").Replace("'", "''"), uApp.DefaultCoCode, userid, jobstid, Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), logID)
            daConC.ExecuteNonQuery(sSQL)
            Return logID
        Catch ex As Exception
        End Try
        Return -1
    End Function
    Private Function GetLoggingID() As Integer
        Dim logID As Integer
        ' The first candidate is one above the highest LOG_ID: if the highest is 41, the candidate
        ' is 42.
        logID = CInt(daConC.ExecuteScalar("SELECT TOP 1 LOG_ID FROM BIR_PROC_LOG ORDER BY Log_ID DESC", 0) + 1)
        Do While True
            Try
                ' Reserves the ID by inserting a placeholder row that StartLoggingBI later fills
                ' in. An ID taken meanwhile moves on past the highest one; any other failed insert
                ' ends the loop and reaches the caller.
                daConC.ExecuteNonQuery(String.Format("Insert Into BIR_PROC_LOG (Log_ID,BiRunID,report_ID,report_sequence,reportname,company_code,USER_ID,JOB_STREAM_ID,SESSION_ID,PROC_ID,DCID,PREPROCINVOKED) 
                    Values ({0},0,0,0,'','','',0,0,0,0,0)", logID))
                Return logID
            Catch ex As Exception
                Dim nextID As Integer = CInt(daConC.ExecuteScalar("SELECT TOP 1 LOG_ID FROM BIR_PROC_LOG ORDER BY Log_ID DESC", 0) + 1)
                ' If a fresh read finds nothing higher, the insert failed for some other reason
                ' than a taken ID, so the exception is rethrown.
                If nextID <= logID Then Throw
                logID = nextID
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Builds the launch text line by line in a fixed order. USERID is written twice, first through
    ''' LPadZeroes with width 12 and later raw.
    ''' </summary>
    Private Function RunReportlauncherPreProc(ByVal iBIRunID As Long, ByVal iLogID As Long, params As IEnumerable(Of BIParam), sReport As String, iMode As Long, bSync As Boolean, sDebug As String, iCopies As Long, sPrinter As String, iSaveType As Long, sSaveFile As String, sOverrideCompany As String, sRequiredParams As String, sRequiredParamReturnFile As String) As Boolean
        Dim sText As String = ""

        sText &= "LFVER::1" & Environment.NewLine

        sText &= "TERMINAL::" & uApp.Terminal & Environment.NewLine

        sText &= "USER::" & uApp.User & Environment.NewLine

        sText &= "USERID::" & LPadZeroes(GetEnvironmentVariable("GSSACTU"), 12) & Environment.NewLine

        sText &= "COMPANYCODE::" & uApp.DefaultCoCode & Environment.NewLine

        sText &= "FILESDIR::" & uApp.FileDir & Environment.NewLine

        sText &= "PROGRAMSDIR::" & uApp.PgrmDir & Environment.NewLine

        sText &= "ETCDIR::" & uApp.ETCDir & Environment.NewLine

        sText &= "LC1::" & uApp.LC1 & Environment.NewLine

        sText &= "LC2::" & uApp.LC2 & Environment.NewLine

        sText &= "CALLER::BOMWOCOMPARE" & Environment.NewLine

        sText &= "SWITCHES::" & Environment.NewLine

        sText &= "HWND::" & Environment.NewLine

        sText &= "PID::" & Process.GetCurrentProcess.Id.ToString & Environment.NewLine

        Dim bDebug As Boolean = False
        ' TryParse accepts only "True" or "False", in any case; any other text leaves bDebug
        ' False, which writes DEBUG::0.
        Boolean.TryParse(sDebug, bDebug)
        If bDebug Then
            sText &= "DEBUG::1" & Environment.NewLine
        Else
            sText &= "DEBUG::0" & Environment.NewLine
        End If

        sText &= "DB::P" & Environment.NewLine

        sText &= "GSSVER::" & uApp.GSSVersion & Environment.NewLine

        sText &= "USERID::" & GetEnvironmentVariable("GSSACTU") & Environment.NewLine

        ' When GSSMC is unset, Environ returns "", so MENUIPM::0 is written.
        If Environ("GSSMC") = "" Then
            sText &= "MENUIPM::0" & Environment.NewLine
        Else
            sText &= "MENUIPM::" & Environ("GSSMC") & Environment.NewLine
        End If

        sText &= "TASKSCHED::" & Environment.NewLine

        sText &= "ELEMENTLIST" & Environment.NewLine

        sText &= "REPORTID::" & sReport & Environment.NewLine

        ' A nonzero length counts as True, so an empty printer name leaves the PRINTER line out.
        If Len(sPrinter) Then
            sText &= "PRINTER::" & sPrinter & Environment.NewLine
        End If

        sText &= "ENABLEPRINTONLY::0" & Environment.NewLine

        sText &= "LABEL::0" & Environment.NewLine

        sText &= "PARAM::Terminal*!*" & uApp.Terminal & Environment.NewLine

        sText &= "PARAM::REPORTID*!*" & sReport & Environment.NewLine

        sText &= "PARAM::BIRUNID*!*" & iBIRunID & Environment.NewLine

        sText &= "LOGID::" & LPadZeroes(iLogID, 16) & Environment.NewLine

        sText &= "BIRUNID::" & LPadZeroes(iBIRunID, 16) & Environment.NewLine

        ' Caller parameters follow the three fixed PARAM lines and are written as given, with no
        ' escaping.
        For Each param As BIParam In params
            sText &= "PARAM::" & param.ParamName & "*!*" & param.ParamValue & Environment.NewLine
        Next

        If bSync Then
            sText &= "SYNC::1" & Environment.NewLine
        Else
            sText &= "SYNC::0" & Environment.NewLine
        End If
        Dim sEXE As String
        Dim sFILENAME As String
        ' Each pass builds a new random name, which avoids overwriting a file left by an earlier
        ' call in the same second.
        Do
            sFILENAME = GetLaunchFileName()
        Loop While FileExists(sFILENAME, Nothing)

        String2File(sFILENAME, sText, Nothing)
        ' A GSSRL.exe in the debug directory takes precedence over the one in the plugins
        ' directory.
        ' Both paths are quoted, so folders with spaces reach the launcher whole.
        If FileExists(IO.Path.Combine(GetDebugDir(), "GSSRL.exe"), Nothing) Then
            sEXE = ChrW(34) & IO.Path.Combine(GetDebugDir(), "GSSRL.exe") & ChrW(34) & " " & ChrW(34) & sFILENAME & ChrW(34)
        Else
            sEXE = ChrW(34) & IO.Path.Combine(uApp.PluginsDir, "GSSRL.exe") & ChrW(34) & " " & ChrW(34) & sFILENAME & ChrW(34)
        End If

        ' When GSSRLIPM is numeric, the file name is sent to that handle and no process is
        ' started. The message body is "5000" followed by two Chr(2) characters and the path.
        If IsNumeric(Environ("GSSRLIPM")) Then
            F_IPM.SendMessage(CLng(Environ("GSSRLIPM")), 12, 0, "5000" & Chr(2) & Chr(2) & sFILENAME)
        Else
            If bSync Then
                LaunchAppSynchronous(sEXE, 0)
            Else
                ' Shell returns as soon as the process starts, so True reports only that the
                ' launch was handed off.
                Shell(sEXE, AppWinStyle.MinimizedFocus)
            End If
        End If
        Return True

    End Function

    Friend Function GetBIRunID() As Long
        Try
            Dim BIRunID As Long
            ' This uses the same highest-plus-one rule as GetLoggingID but does not retry; any
            ' failure returns -1.
            BIRunID = CLng(daConC.ExecuteScalar("SELECT TOP 1 BIRunID FROM BIR_RUN ORDER BY BIRUNID DESC", 0) + 1)
            Dim sSQL As String = String.Format("Insert into BIR_RUN (BIRUNID, COMPANY, JOB_STREAM_ID, INVOKED, TERMINAL) values ({0},'{1}',0,'{2}','{3}')", BIRunID, uApp.DefaultCoCode, Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), uApp.Terminal)
            daConC.ExecuteNonQuery(sSQL)
            Return BIRunID
        Catch ex As Exception

        End Try
        Return -1
    End Function


#Region "File Functions"
    ''' <summary>
    ''' Turns an unset variable into "", so callers can concatenate or compare the result without a
    ''' null check.
    ''' </summary>
    Function GetEnvironmentVariable(variable As String) As String
        Dim value As String = System.Environment.GetEnvironmentVariable(variable)
        If value Is Nothing Then
            value = ""
        End If
        Return value
    End Function
    ''' <summary>
    ''' Shell returns the process ID, which is polled every 25 ms. DoEvents keeps this application's
    ''' UI pumping while it waits.
    ''' </summary>
    Public Sub LaunchAppSynchronous(ByVal sCL As String, ByVal iWait As Integer)
        Dim siPID As Integer

        siPID = Shell(sCL, AppWinStyle.NormalFocus)

        Do While IsPIDRunning(siPID)
            Threading.Thread.Sleep(25)
            Application.DoEvents()
        Loop

    End Sub
    ''' <summary>
    ''' Takes a snapshot of all processes and matches on ID, so a reused PID also counts as running.
    ''' </summary>
    Function IsPIDRunning(ByVal PID As Integer) As Boolean
        Dim ary() As Process
        Dim i As Integer, lid As Integer

        ary = Process.GetProcesses
        For i = 0 To ary.Length - 1
            lid = ary(i).Id
            If lid = PID Then
                Return True
            End If
        Next

        Return False

    End Function
    ''' <summary>
    ''' Upper comes first. For (3000, 10), Rnd in [0,1) times 2991 truncates to 0..2990, and adding
    ''' 10 gives 10..3000. Any runtime error returns 1.
    ''' </summary>
    Private Function RandomNumber(ByVal Upper As Integer, ByVal Lower As Integer) As Integer
        On Error GoTo errorheader
        Randomize()
        Return Int((Upper - Lower + 1) * Rnd()) + Lower
errorheader:
        Return 1
    End Function
    ''' <summary>
    ''' This gives a path with no extension, in the debug directory, of the form
    ''' GABBICALL_{terminal}{user}_yyyyMMdd_HHmmss_n, where n is between 10 and 3000.
    ''' </summary>
    Private Function GetLaunchFileName()
        Randomize()
        Return Path.Combine(GetDebugDir(), "GABBICALL_" & uApp.Terminal & uApp.User & "_" & Format(Now, "yyyyMMdd") & "_" & Format(Now, "HHmmss") & "_" & RandomNumber(3000, 10))
    End Function
#End Region

End Module
