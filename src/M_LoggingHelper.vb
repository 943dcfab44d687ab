Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting.Messaging
Imports System.Text.RegularExpressions

Public Module M_LoggingHelper


#Region "Logging"

#Region "Setup Methods"

    Private Const LogNotInitializedMessage As String = "Log object is not initialized.  Please see M_LoggingHelper.vb:SetupLog."
    Private Const LogNotStartedMessage As String = "Log object has not been started.  Please see M_LoggingHelper.vb:SetupLog."


    ''' <summary>
    ''' This is the log used by every overload that takes no Log argument. Pass it to SetupLog
    ''' before the first call to DL, DLException or RaiseException.
    ''' </summary>
    Public objLog As Log = Nothing

    Private lockWriteLine As New Object()




    Public Sub SetupUserLogHeaders(ByRef objLog As Log, Optional ByVal userHeaderValues() As String = Nothing)

        '-- User Application Log Parameters --

        '-- Add specific parameters --

        If FileExists(objLog.LogAssembly.Location, Nothing) Then
            ' File times are recorded only when the assembly file exists on disk.
            Dim asmFileInfo As New System.IO.FileInfo(objLog.LogAssembly.Location)

            objLog.Headers.Add("Application Last Access Time", asmFileInfo.LastAccessTime)
            objLog.Headers.Add("Application Last Write Time", asmFileInfo.LastWriteTime)
            objLog.Headers.Add("Application Creation Time", asmFileInfo.CreationTime)
        End If

        ' -- computer name --
        objLog.Headers.Add("Computer Name", Environment.GetEnvironmentVariable("COMPUTERNAME"))

        ' -- computer windows user --
        objLog.Headers.Add("Windows User", Environment.GetEnvironmentVariable("USERNAME"))

        ' -- get delete command line info --
        objLog.Headers.Add("Command Line", Microsoft.VisualBasic.Command.ToString())

        ' -- Log the Starting date and time --
        objLog.Headers.Add("Start CCC", objLog.CompanyCode)
        ' GSUser and GSTerminal are read when the headers are built. Call UpdateLogGSSProperties
        ' before SetupLog for its values to appear here.
        objLog.Headers.Add("Start GS User", objLog.GSUser)
        objLog.Headers.Add("Start Terminal #", objLog.GSTerminal)

    End Sub

    ''' <summary>
    ''' These names are the column keys that DL assigns. Renaming one here requires the same change
    ''' in DL. LineNo is numeric because it receives the caller's Integer line number, or -1 when
    ''' none was supplied.
    ''' </summary>
    Public Sub SetupUserLogParameters(ByRef objLog As Log)
        '-- User Application Log Parameters --

        '-- Add Program specific parameters --
        objLog.Parameters.Add("Description", LogDataType.StringValue, False, Nothing)
        objLog.Parameters.Add("Sub", LogDataType.StringValue, False, Nothing)
        objLog.Parameters.Add("Last Action", LogDataType.StringValue, False, Nothing)
        objLog.Parameters.Add("Module", LogDataType.StringValue, False, Nothing)
        objLog.Parameters.Add("LineNo", LogDataType.IntegerValue, False, Nothing)
        objLog.Parameters.Add("Exception", LogDataType.StringValue, False, Nothing)

    End Sub

    ''' <summary>
    ''' Set up the log object and starts logging.
    ''' </summary>
    ''' <param name="objLog"></param>
    ''' <param name="logName">Log name</param>
    ''' <param name="localLogging"></param>
    ''' <param name="debugLevel"></param>
    ''' <param name="programType"></param>
    ''' <param name="maxFileSize"></param>
    ''' <param name="launchFilePath"></param>
    ''' <param name="userHeaderValues"></param>
    ''' <remarks></remarks>
    Public Sub SetupLog(ByRef objLog As Log, _
                        ByVal logName As String, ByVal localLogging As Boolean, _
                        ByVal debugLevel As Integer, _
                        Optional ByVal programType As Integer = LogID.VbNet, _
                         Optional ByVal maxFileSize As Integer = -1, _
                         Optional ByVal primaryAssembly As System.Reflection.Assembly = Nothing, _
                         Optional ByVal launchFilePath As String = "", _
                         Optional ByVal dailyLogFile As Boolean = False, _
                         Optional ByVal userHeaderValues() As String = Nothing)


        '----- Initialize a new log -----
        InitLog(objLog, logName, localLogging, debugLevel, programType, maxFileSize, primaryAssembly, launchFilePath, dailyLogFile)


        '----- Setup the Log Headers using any user defined values -----
        SetupLogHeaders(objLog, userHeaderValues)


        '----- Setup Log Parameters -----
        SetupLogParameters(objLog)


        '----- Start a new log using the settings specified above -----
        objLog.StartLogging()

    End Sub

    ''' <summary>
    '''     Initialize a new log object
    ''' </summary>
    ''' <param name="objLog"></param>
    ''' <param name="logName">Log name</param>
    ''' <param name="localLogging"></param>
    ''' <param name="debugLevel"></param>
    ''' <param name="programType"></param>
    ''' <param name="maxFileSize"></param>
    ''' <param name="launchFilePath"></param>
    ''' <remarks></remarks>
    Public Sub InitLog(ByRef objLog As Log, _
                       ByVal logName As String, ByVal localLogging As Boolean, _
                       ByVal debugLevel As Integer, _
                       ByVal programType As Integer, _
                       Optional ByVal maxFileSize As Integer = -1, _
                       Optional ByVal primaryAssembly As System.Reflection.Assembly = Nothing, _
                       Optional ByVal launchFilePath As String = "", _
                       Optional ByVal dailyLogFile As Boolean = False)

        ' The caller's variable is replaced with the new Log through ByRef, so any earlier Log it
        ' held is no longer referenced from it.
        objLog = New Log(logName, localLogging, debugLevel, programType, maxFileSize, primaryAssembly, launchFilePath, dailyLogFile)

        ' Set the var for the log time stamp if not set
        If (String.IsNullOrEmpty(Environment.GetEnvironmentVariable(logName.ToUpper() & "TIMESTAMP"))) Then
            Environment.SetEnvironmentVariable(logName.ToUpper() & "TIMESTAMP", objLog.TimeStamp)
        Else
            ' Get the log time stamp from the var (maintains time stamp when re-launching application)
            objLog.TimeStamp = Environment.GetEnvironmentVariable(logName.ToUpper() & "TIMESTAMP")
        End If

    End Sub

    ''' <summary>
    '''     Setup the Log Headers (default).  Every application that uses this module
    '''     will use this Header setup.  Any user values specified in the subroutine will
    '''     be setup.
    ''' </summary>
    ''' <param name="objLog">Current Log Class</param>
    ''' <remarks>Any App that includes this Module will default to this header setup</remarks>
    Public Sub SetupLogHeaders(ByRef objLog As Log, Optional ByVal userHeaderValues() As String = Nothing)

        ' With throwErrors True, a Nothing log raises ArgumentNullException inside the check
        ' instead of returning True.
        If (CheckIsLogNothing(objLog, True)) Then
            Exit Sub
        End If

        ' -- add parameters and headers before setting logging status to 'started' --
        ' -- check to make sure the assembly was assigned --
        If objLog.LogAssembly Is Nothing Then
            ' The headers below read the file times of this assembly, so it must be set before
            ' headers are built.
            Throw New ArgumentNullException("objLog.LogAssembly", "No log assembly has been set.")
        Else


            '-- Add user headers --
            SetupUserLogHeaders(objLog, userHeaderValues)

            '----- Finally commit the header: -----
            objLog.Headers.Commit()
        End If
    End Sub


    ''' <summary>
    '''     Setup the Log Parameters (default).  Every application that uses this module
    '''     will use this Parameter setup.
    ''' </summary>
    ''' <param name="objLog">Current Log Class</param>
    ''' <remarks>Any App that includes this Module will default to this parameter setup</remarks>
    Public Sub SetupLogParameters(ByRef objLog As Log)

        If (CheckIsLogNothing(objLog, True)) Then
            Exit Sub
        End If

        ' Parameters can be committed only once per Log. A second call on the same object throws
        ' here rather than adding the columns twice.
        If (objLog.Parameters.IsCommitted()) Then
            Throw New InvalidOperationException("Log parameters have already been committed for this log object.")
        End If

        '-- Add user parameters --
        SetupUserLogParameters(objLog)

        '----- Commit the parameters setup above -----
        objLog.Parameters.Commit()

    End Sub

    ''' <summary>
    ''' A Nothing argument leaves that property unchanged. Values that are given are trimmed before
    ''' they are stored.
    ''' </summary>
    Public Sub UpdateLogGSSProperties(ByRef objLog As Log, _
                                      Optional ByVal companyCode As String = Nothing, _
                                      Optional ByVal filesDir As String = Nothing, _
                                      Optional ByVal gsUser As String = Nothing, _
                                      Optional ByVal terminalNumber As String = Nothing)

        If (CheckIsLogNothing(objLog, True)) Then
            Exit Sub
        End If

        If (companyCode IsNot Nothing) Then
            objLog.CompanyCode = companyCode.Trim()
        End If
        If (filesDir IsNot Nothing) Then
            objLog.NetworkDirectory = filesDir.Trim()
        End If
        If (gsUser IsNot Nothing) Then
            objLog.GSUser = gsUser.Trim()
        End If
        If (terminalNumber IsNot Nothing) Then
            objLog.GSTerminal = terminalNumber.Trim()
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when throwErrors is False and the log is Nothing. With throwErrors True, a
    ''' Nothing log throws instead.
    ''' </summary>
    Private Function CheckIsLogNothing(ByRef objLog As Log, Optional ByVal throwErrors As Boolean = True) As Boolean

        Dim logIsNothing As Boolean

        If (objLog Is Nothing) Then
            If (throwErrors) Then
                Throw New ArgumentNullException("objLog", LogNotInitializedMessage)
            End If
            logIsNothing = True
        Else
            logIsNothing = False
        End If

        Return logIsNothing
    End Function

    ''' <summary>
    ''' Returns True only when the log exists, has started, is not suspended, and the line's level
    ''' is at or below the log's DebugLevel. For example, DebugLevel 200 accepts InfoImportant
    ''' (200), ErrorWarning (100), ErrorNotCritical (0) and ErrorCritical (-100), but rejects
    ''' InfoNotImportant (300) and InfoXtra (400). With throwErrors False, every failure comes back
    ''' as False.
    ''' </summary>
    Private Function CanLogLines(ByRef objLog As Log, ByVal debugLevel As Integer, Optional ByVal throwErrors As Boolean = True) As Boolean

        Dim canLog As Boolean = False

        Try
            If (CheckIsLogNothing(objLog, False)) Then
                If (throwErrors) Then
                    Throw New InvalidOperationException(LogNotInitializedMessage)
                End If
            ElseIf (Not objLog.IsLoggingStarted(False)) Then
                If (throwErrors) Then
                    Throw New InvalidOperationException(LogNotStartedMessage)
                End If
            ElseIf (Not objLog.StatusContains(LoggingStatus.Suspended) AndAlso debugLevel <= objLog.DebugLevel) Then
                canLog = True
            End If
        Catch ex As Exception
            If (throwErrors) Then
                Throw
            End If
        End Try

        Return canLog
    End Function

#End Region


#Region "DEBUG Level Methods"

    ''' <summary>
    ''' Updates the log verbosity level.  Use this to set the debug level 
    ''' based on values from a debug file or the launch file.
    ''' </summary>
    ''' <param name="objLog">Log Object</param>
    ''' <param name="debugLevel">Parsed debug level from debug file or launch file.</param>
    ''' <remarks></remarks>
    Public Sub ChangeDebugLevel(ByRef objLog As Log, ByVal debugLevel As DebugLevelType, Optional ByVal filePath As String = "")
        If (CheckIsLogNothing(objLog, True)) Then
            Exit Sub
        End If

        objLog.DebugLevel = debugLevel

        ' The in-memory level is set first. If writing the file throws, the log keeps the new
        ' level while the file still holds the old one.
        CreateDebugLevelFile(debugLevel, filePath)
        

    End Sub


    ''' <summary>
    ''' Writes the debug level to the debug level file, replacing any existing file.
    ''' </summary>
    ''' <param name="debugLevel"></param>
    ''' <param name="filePath"></param>
    ''' <remarks></remarks>
    Public Sub CreateDebugLevelFile(ByVal debugLevel As DebugLevelType, Optional ByVal filePath As String = "")

        If (String.IsNullOrWhiteSpace(filePath)) Then
            filePath = GetDebugLevelFilepath("")
        End If
        ' The enum is stored as its integer, for example "200" for InfoImportant, which is the
        ' form GetDebugLevelFromDebugFile reads back.
        Dim intDebugLevel As Integer = debugLevel
        ' If DeleteFile reports False, an InvalidOperationException is thrown before anything new
        ' is written.
        If (Not DeleteFile(filePath)) Then
            Throw New InvalidOperationException("Unable to overwite debug level file: " & filePath)
        End If

        '-- Create the *.do file with the chosen setting to allow setting debugging on the fly --
        String2File(filePath, intDebugLevel.ToString(), Nothing)

    End Sub


    ''' <summary>
    ''' Returns the Filepath of the Debug file for a program (its primary assembly name).
    ''' As an option you can specify the directory for the file (must exist).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDebugLevelFilepath(Optional ByVal directory As String = "") As String
        ' Uses the entry assembly's name as the program name. If there is no managed entry
        ' assembly, the next overload throws ArgumentNullException.
        Return GetDebugLevelFilepath(System.Reflection.Assembly.GetEntryAssembly(), directory)
    End Function


    ''' <summary>
    ''' Returns the Filepath of the Debug file for a program (its primary assembly name).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDebugLevelFilepath(ByVal primaryAssembly As Reflection.Assembly, Optional ByVal directory As String = "") As String
        If (primaryAssembly Is Nothing) Then
            Throw New ArgumentNullException("primaryAssembly")
        End If
        Dim asmName As System.Reflection.AssemblyName = primaryAssembly.GetName()
        Return GetDebugLevelFilepath(asmName.Name, directory)
    End Function

    Public Function GetDebugLevelFilepath(ByVal programName As String, ByVal directory As String) As String
        If (String.IsNullOrWhiteSpace(directory)) Then
            directory = GetDebugDir()
        End If
        If (Not DirExists(directory, True)) Then
            Throw New IO.DirectoryNotFoundException("Debug level directory does not exist.")
        End If
        Return String.Format("{0}\{1}.do", FDir(directory), programName)
    End Function

    ''' <summary>
    ''' A lower value marks a more severe line. A line is written when its value is less than or
    ''' equal to the log's DebugLevel, so raising the level adds the less important lines on top of
    ''' the severe ones.
    ''' </summary>
    Public Enum DebugLevelType As Integer
        InfoXtra = 400
        InfoNotImportant = 300
        InfoImportant = 200
        ErrorWarning = 100
        ErrorNotCritical = 0
        ErrorCritical = -100
    End Enum

#End Region


#Region "DL() Overloads"

    ''' <summary>
    ''' Logs an informational line to the app log
    ''' </summary>
    ''' Auto-log debug lines while developing and debugging.
    ''' Use to keep track of what the app is doing.
    Public Sub DL(ByRef objLog As Log, _
        Optional ByVal description As String = Nothing, _
        Optional ByVal debugLevel As DebugLevelType = DebugLevelType.InfoImportant, _
        Optional ByVal exceptionString As String = Nothing, _
        <CallerMemberName> Optional ByVal memberName As String = "", _
        <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
        <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1)

        Try
            ' Check log can accept lines
            If Not CanLogLines(objLog, debugLevel, True) Then
                Exit Sub
            End If

            ' -- Get the module name of the caller --
            Dim callerModule As String = If(sourcefilePath Is Nothing, "", GetFileWithoutExt(sourcefilePath))

            ' -- Lock any other running code from entering that wants to write a line of code --
            SyncLock lockWriteLine

                ' -- Log the description of the code that just executed --
                objLog("Description") = description

                ' Catch exception
                objLog("Exception") = exceptionString

                ' -- Log the name of the caller subroutine or function --
                objLog("Sub") = memberName

                ' -- Log the Module Name and Line No of the call --
                objLog("Module") = callerModule
                objLog("LineNo") = sourceLineNumber

                ' Commit these lines now
                objLog.CommitLine(debugLevel)

            End SyncLock

            ' Lines are echoed to the console only when running inside the IDE, under the same
            ' level rule as the log file.
            If (InIDE() AndAlso objLog.DebugLevel >= debugLevel) Then
                Console.WriteLine(String.Format("(Caller) {0}:{1}:{2} (Debug) {3} (Description) {4} (Exception) {5}", _
                                                callerModule, If(memberName Is Nothing, "", memberName), sourceLineNumber, _
                                                CInt(debugLevel), If(description Is Nothing, "", description), If(exceptionString Is Nothing, "", exceptionString)))
            End If
        Catch ex As Exception
            ' A failure while writing a line is reported as ErrorNotCritical (0), so it is
            ' recorded only when the log's DebugLevel is 0 or higher. That report comes back here
            ' with this method's name as the caller, and a second failure is not reported again.
            If memberName <> System.Reflection.MethodBase.GetCurrentMethod().Name Then
                DLException(objLog, ex, description, debugLevel:=DebugLevelType.ErrorNotCritical)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the module-level objLog. The log must already be set up and started, or
    ''' CanLogLines throws and the failure goes to DLException.
    ''' </summary>
    Public Sub DL(Optional ByVal description As String = Nothing, _
        Optional ByVal debugLevel As DebugLevelType = DebugLevelType.InfoImportant, _
        Optional ByVal exceptionString As String = Nothing, _
        <CallerMemberName> Optional ByVal memberName As String = "", _
        <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
        <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1)

        DL(objLog, description, debugLevel, exceptionString, memberName, sourcefilePath, sourceLineNumber)

    End Sub


    ''' <summary>
    ''' Logs an Error line to the app log
    ''' </summary>
    ''' Auto-log debug lines while developing and debugging.
    ''' Use to keep track of what the app is doing.
    Public Function DLException(ByRef objlog As Log, _
        Optional ByVal exception As Exception = Nothing, _
        Optional ByVal description As String = Nothing, _
        Optional ByVal debugLevel As DebugLevelType = DebugLevelType.ErrorCritical, _
        <CallerMemberName> Optional ByVal memberName As String = "", _
        <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
        <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1) As Boolean

        ' The return value tells the caller whether the log accepted lines at this level.
        ' RaiseException uses it to decide whether its own failure may be logged.
        Dim canWriteException As Boolean = False

        Try
            ' Check if we can write exceptions
            canWriteException = CanLogLines(objlog, debugLevel, True)

            ' Convert exception to string
            Dim exceptionAsString As String = If(exception Is Nothing, "", exception.ToString)

            ' -- Log the exception --
            DL(objlog, description, debugLevel, exceptionAsString, memberName, sourcefilePath, sourceLineNumber)
            If (exception IsNot Nothing AndAlso exception.InnerException IsNot Nothing) Then
                DLException(objlog, exception.InnerException, debugLevel:=DebugLevelType.ErrorCritical)
            End If
        Catch ex As Exception
            ' The name check stops recursion. The call below passes this method's own name as
            ' memberName, so if logging the failure fails again, that nested call skips this
            ' branch instead of calling itself without end. The module name stands in for the
            ' source path.
            If (canWriteException AndAlso Not (System.Reflection.MethodBase.GetCurrentMethod().Name = memberName)) Then
                DLException(objlog, ex, "Unable to complete log error.", , System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            End If

        End Try

        Return canWriteException
    End Function

    Public Sub DLException(Optional ByVal exception As Exception = Nothing, _
        Optional ByVal description As String = Nothing, _
        Optional ByVal debugLevel As DebugLevelType = DebugLevelType.ErrorCritical, _
        <CallerMemberName> Optional ByVal memberName As String = "", _
        <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
        <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1)

        DLException(objLog, exception, description, debugLevel, memberName, sourcefilePath, sourceLineNumber)

    End Sub


    ''' <summary>
    ''' Uses the current Log and shows a UI message. 
    ''' Logs an error exception if it cannot show the message.
    ''' </summary>
    ''' <param name="objlog"></param>
    ''' <param name="exception"></param>
    ''' <param name="description"></param>
    ''' <param name="debugLevel"></param>
    ''' <param name="isSync">If not specified, it will resort to the default value as specified in <see cref="isRaiseExceptionSync"/>.</param>
    ''' <param name="memberName"></param>
    ''' <param name="sourcefilePath"></param>
    ''' <param name="sourceLineNumber"></param>
    ''' <remarks></remarks>
    Public Sub RaiseException(ByRef objlog As Log, _
                            Optional ByVal exception As Exception = Nothing, _
                            Optional ByVal description As String = Nothing, _
                            Optional ByVal debugLevel As DebugLevelType = DebugLevelType.ErrorCritical, _
                            Optional ByVal isSync As Boolean? = Nothing, _
                            <CallerMemberName> Optional ByVal memberName As String = "", _
                            <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
                            <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1)

        ' The error is logged before any box appears, so it is recorded even if the box cannot be
        ' shown or stays open.
        Dim written As Boolean = DLException(objlog, exception, description, debugLevel, memberName, sourcefilePath, sourceLineNumber)

        Try
            Dim userMessage As String = FormatExceptionUserMessage(exception, description, memberName, sourcefilePath, sourceLineNumber)

            ' When isSync is Nothing, the module-wide isRaiseExceptionSync decides. The async path
            ' shares _asyncRaiseException, so a second error raised while an earlier async error
            ' box is still open is logged but not shown.
            If (If(isSync, isRaiseExceptionSync)) Then
                ' Show a sync message
                ShowSyncMessageBox(userMessage, , MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                ' Show an async message
                ShowAsyncMessageBox(userMessage, , MessageBoxButtons.OK, MessageBoxIcon.Error, _asyncRaiseException)
            End If
        Catch ex As Exception
            ' -- Log Error message set up by the user
            If (written AndAlso Not (System.Reflection.MethodBase.GetCurrentMethod().Name = memberName)) Then
                DLException(objlog, ex, "Unable to complete log error.", , System.Reflection.MethodBase.GetCurrentMethod().Name, System.Reflection.MethodBase.GetCurrentMethod().Module.Name)
            End If
        End Try

    End Sub

    Public Sub RaiseException(Optional ByVal exception As Exception = Nothing, _
                        Optional ByVal description As String = Nothing, _
                        Optional ByVal debugLevel As DebugLevelType = DebugLevelType.ErrorCritical, _
                        Optional ByVal isSync As Boolean? = Nothing, _
                        <CallerMemberName> Optional ByVal memberName As String = "", _
                        <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
                        <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1)

        RaiseException(objLog, exception, description, debugLevel, isSync, memberName, sourcefilePath, sourceLineNumber)

    End Sub

    ''' <summary>
    ''' Holds the handle of the last async error box opened by RaiseException, used for its
    ''' duplicate check.
    ''' </summary>
    Private _asyncRaiseException As IAsyncResult

    ''' <summary>
    ''' True (default). <see cref="RaiseException"/> will pop up a synchronous Messagebox.
    ''' </summary>
    ''' <remarks></remarks>
    Public isRaiseExceptionSync As Boolean = True


#End Region

    ''' <summary>
    ''' Return a string that properly formats an Exception that can be used on a MessageBox.  
    ''' Will NOT write to a log.
    ''' </summary>
    ''' <param name="exception"></param>
    ''' <param name="description"></param>
    ''' <param name="memberName"></param>
    ''' <param name="sourcefilePath"></param>
    ''' <param name="sourceLineNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FormatExceptionUserMessage(ByVal exception As Exception, _
                            Optional ByVal description As String = Nothing, _
                            <CallerMemberName> Optional ByVal memberName As String = "", _
                            <CallerFilePath> Optional ByVal sourcefilePath As String = "", _
                            <CallerLineNumber> Optional ByVal sourceLineNumber As Integer = -1) As String

        Dim userMessage As String = ""

        If (Not exception Is Nothing) Then
            Dim sourceFile As String

            ' The extension is stripped only when the path contains a dot. Otherwise the path is
            ' used as given.
            sourceFile = If(sourcefilePath.Contains("."), GetFileWithoutExt(sourcefilePath), sourcefilePath)

            userMessage = sourceFile & String.Format(":{0}:{1}", memberName, sourceLineNumber)

            userMessage &= vbNewLine & FormatExceptionMessage(exception, True)
        End If


        ' The description comes first, followed by a blank line and then the location and
        ' exception. With only a description, the message is just that text. With neither, the
        ' result is an empty string.
        If (Not description Is Nothing AndAlso Not String.IsNullOrWhiteSpace(description)) Then
            userMessage = description & If(String.IsNullOrWhiteSpace(userMessage), "", vbNewLine & vbNewLine & userMessage)
        End If

        Return userMessage
    End Function

    ''' <summary>
    ''' Return a string that properly formats an Exception that can be used on a MessageBox.  
    ''' Will NOT write to a log.
    ''' </summary>
    ''' <param name="exception"></param>
    ''' <param name="forUserMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FormatExceptionMessage(ByVal exception As Exception, ByVal forUserMessage As Boolean) As String

        Dim exceptionMessage As String = ""

        If (exception Is Nothing) Then
            exceptionMessage = "(Exception is NULL)"
        Else
            If (forUserMessage) Then
                ' Only a leading "System." is removed, ignoring case. For example,
                ' "System.IO.IOException" shows as "IO.IOException", while types outside the
                ' System namespace keep their full name.
                Dim exceptionType As String = Regex.Replace(exception.GetType.FullName, "^System\.", "", RegexOptions.IgnoreCase)

                exceptionMessage = String.Format("({0}): {1}", exceptionType, exception.Message)

            Else
                exceptionMessage = exception.ToString
            End If
            If (exception.InnerException IsNot Nothing) Then
                ' Each inner exception is added after a blank line with an "[INNER]" prefix,
                ' recursively, so the whole chain appears in order from outermost to innermost.
                exceptionMessage &= String.Format("{0}{0}[INNER] {1}", vbNewLine, FormatExceptionMessage(exception.InnerException, forUserMessage))
            End If
        End If

        Return exceptionMessage
    End Function

    ''' <summary>
    ''' Returns an integer value for debugging levels. Queries the debug setting
    ''' </summary>
    ''' <param name="launchFileDebugLevel"></param>
    ''' <param name="debugLevelFilePath"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Values should reside between -100 and 300 range, however setting is free-form (not sure how it is being used...)
    ''' </remarks>
    Public Function GetDebugLevel(ByVal launchFileDebugLevel As Integer, ByVal debugLevelFilePath As String) As Integer

        ' The launch-file level is the fallback. A numeric debug file overrides it, so the level
        ' can be changed while the program runs without touching the launch file.
        Dim debugInt As Integer = launchFileDebugLevel
        GetDebugLevelFromDebugFile(debugInt, debugLevelFilePath, launchFileDebugLevel)


        Return debugInt
    End Function

    ''' <summary>
    ''' Parses the debug setting from the launch file
    ''' </summary>
    ''' <param name="launchFilePath"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetDebugLevelFromLaunchFile(ByVal launchFilePath As String) As Integer

        Dim debugVal As Integer = 0

        Dim intRelaunchVal As Integer = 0

        Dim fileContents As String = File2String(launchFilePath) 'read in the launchfile

        If (Not String.IsNullOrWhiteSpace(fileContents)) Then
            ' Takes the digits that follow "DEBUG::" at the start of any line, ignoring case, and
            ' uses the first match only. For example, "debug::1" gives 1, which maps to 999. A
            ' minus sign is not matched, so negative values are never read from the launch file.
            Dim debugMatch As Match = Regex.Match(fileContents, "(?<=^DEBUG::)\d+", RegexOptions.IgnoreCase Or RegexOptions.Multiline)


            If (debugMatch.Success) Then
                If (Integer.TryParse(debugMatch.Value, intRelaunchVal)) Then
                    debugVal = GetDebugLevelFromLaunchFile(intRelaunchVal)
                End If
            End If
        End If

        Return debugVal

    End Function
    Public Function GetDebugLevelFromLaunchFile(ByVal appDebug As Integer) As Integer

        Dim debugVal As Integer = 0

        ' Only a launch-file value of exactly 1 turns on full logging. 999 is above every
        ' DebugLevelType, so all lines pass. Any other value, including 2, gives 0, which lets
        ' through only ErrorNotCritical and ErrorCritical.
        If (appDebug = 1) Then debugVal = 999

        Return debugVal

    End Function

    ''' <summary>
    ''' Parses the debug setting from the debug file
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetDebugLevelFromDebugFile(ByRef debugLevel As Integer, Optional filePath As String = "", Optional defaultLevel As Integer? = Nothing) As Boolean

        Dim hasFile As Boolean = False

        If String.IsNullOrWhiteSpace(filePath) Then
            filePath = GetDebugLevelFilepath("")
        End If
        If (FileExists(filePath, Nothing)) Then
            Dim fileContents As String = File2String(filePath) 'read in the debug file

            If (Not String.IsNullOrWhiteSpace(fileContents)) Then

                ' Blank or non-numeric content leaves hasFile False. A numeric value outside the
                ' Integer range makes CInt throw an OverflowException.
                If (IsNumeric(fileContents.Trim())) Then
                    debugLevel = CInt(fileContents.Trim())
                    hasFile = True
                End If
            End If

        End If

        ' The default is applied only when the file is missing or holds no usable number. A value
        ' read from the file always wins.
        If (defaultLevel IsNot Nothing AndAlso Not hasFile) Then
            debugLevel = defaultLevel
        End If

        Return hasFile

    End Function

#Region "DLM Overload"

    ''' <summary>
    ''' Logs a line at the current method level
    ''' </summary>
    ''' Use to log information that is useful to the end-user. Wording should be verbose and use 
    ''' simple language to explain what the app is doing.
    Public Sub DLM(ByVal description As String, _
            Optional ByVal debugLevel As DebugLevelType = DebugLevelType.InfoImportant, _
            Optional ByVal exceptionString As String = Nothing, _
            Optional ByVal caller As System.Reflection.MethodInfo = Nothing)

        Dim callingMethod As System.Reflection.MethodBase

        ' Module.Name is passed where a source file path is expected, so the Module column shows
        ' the module's file name. Without a caller, the method one frame up is the one logged.
        callingMethod = If(caller Is Nothing, New StackFrame(1).GetMethod(), caller)

        DL(description, debugLevel, exceptionString, callingMethod.Name, callingMethod.Module.Name)

    End Sub

#End Region

#End Region

End Module

Public Module M_MessageBoxHelper

    '=============== MessageBox Helper Methods
#Region "MessageBox Methods"

    ''' <summary>
    ''' These delegates exist so that BeginInvoke can show a box or input box on a thread-pool
    ''' thread, with no owner window.
    ''' </summary>
    Private Delegate Function ShowMessageBoxDelegate(ByVal message As String, _
                                                ByVal caption As String, _
                                                ByVal buttons As MessageBoxButtons, _
                                                ByVal images As MessageBoxIcon) As DialogResult

    Private Delegate Function ShowInputBoxDelegate(ByVal prompt As String, _
                                                ByVal title As String, _
                                                ByVal defaultResponse As String, _
                                                ByVal xPos As Integer, _
                                                ByVal yPos As Integer) As String

    ' Define the callback procedure's delegate (return value is a DialogResult)
    Public Delegate Sub ProcessAsyncMessageBoxDelegate(ByVal result As DialogResult)

    ' Define the callback procedure's delegate (return value is a String)
    Public Delegate Sub ProcessAsyncInputBoxDelegate(ByVal result As String)


    ''' <summary>
    ''' Each counter goes up on the calling thread when a box is started. It goes down on the pool
    ''' thread only after the box has closed and its callback has returned.
    ''' </summary>
    Private AsyncMessageBoxCount As Integer = 0
    Private AsyncInputBoxCount As Integer = 0

    ' -- Synchronous MessageBox --
    Public DefaultMessageBoxCaption As String = Nothing


    ''' <summary>
    ''' Set a default caption across the board.  If no Title is explicitly
    ''' set for the message boxes, the default is used.  The intended usage 
    ''' is for this application to set and forget.  There are no restrictions, 
    ''' though.
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="caption"></param>
    ''' <param name="buttons"></param>
    ''' <param name="images"></param>
    ''' <returns></returns>
    ''' <remarks>Group message boxes that are designed specifically for the application under
    ''' on single caption title if no caption is explicitly set.  Otherwise provide default 
    ''' caption (title) information that will guide the programmer on what caption the 
    ''' application will display.  Help prevent mid-level caption naming of application 
    ''' information.</remarks>
    Public Function ShowSyncMessageBox(Optional ByVal message As String = "", _
                                   Optional ByVal caption As String = Nothing, _
                                   Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                                   Optional ByVal images As MessageBoxIcon = MessageBoxIcon.Question) As DialogResult

        Dim safeMessage As String = If(message Is Nothing, "", message)
        Dim safeCaption As String = GetDefaultMessageBoxCaption(caption)

        Return MessageBox.Show(safeMessage, safeCaption, buttons, images)

    End Function


    ''' <summary>
    ''' Asynchronously displays a message.  Use with caution - infinite number
    ''' of message popups can display at once and the flow of the application may
    ''' cause duplicate messages to appear!  A new message is only shown if
    ''' asyncResult is Nothing or its previous message has completed.
    ''' </summary>
    ''' <param name="message"></param>
    ''' <param name="caption"></param>
    ''' <param name="buttons"></param>
    ''' <param name="images"></param>
    ''' <remarks></remarks>
    Public Sub ShowAsyncMessageBox(Optional ByVal message As String = "", _
                         Optional ByVal caption As String = Nothing, _
                         Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, _
                         Optional ByVal images As MessageBoxIcon = MessageBoxIcon.Question, _
                         Optional ByRef asyncResult As IAsyncResult = Nothing, _
                         Optional ByVal callback As ProcessAsyncMessageBoxDelegate = Nothing)

        ' -- Execute Display Message as an Asynchronous Action --
        ' -- Create delegate for the dsiplay message action
        Dim displayMessageDelegate As New ShowMessageBoxDelegate(AddressOf ShowSyncMessageBox)

        ' Only one box is shown per handle. Passing the same variable ByRef on every call
        ' suppresses a new box until the previous one has closed. Leaving asyncResult at its
        ' default of Nothing shows a box on every call.
        If (asyncResult Is Nothing OrElse asyncResult.IsCompleted) Then
            ' -- Execute displayMessage asynchronously --
            Dim completedCallback As AsyncCallback = Sub(result As IAsyncResult) ProcessMessageBoxAsync(result, callback)
            ' BeginInvoke runs ShowSyncMessageBox on a thread-pool thread, so the caller does not
            ' wait. The handle is written back through the ByRef argument for the next duplicate
            ' check.
            Threading.Interlocked.Increment(AsyncMessageBoxCount)
            asyncResult = displayMessageDelegate.BeginInvoke(message, caption, buttons, images, completedCallback, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Get the result of the message as DialogResult
    ''' </summary>
    ''' <param name="iasyncResult"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAsyncMessageBoxResult(ByVal iasyncResult As IAsyncResult) As DialogResult

        'Obtain the delegate from the AsyncResult.AsyncDelegate property
        Dim ar As AsyncResult = CType(iasyncResult, AsyncResult)
        ' EndInvoke pairs with the BeginInvoke in ShowAsyncMessageBox. It returns the
        ' DialogResult, and it rethrows here any exception raised while the box was shown.
        Dim displayMessageDelegate As ShowMessageBoxDelegate = DirectCast(ar.AsyncDelegate, ShowMessageBoxDelegate)
        Return (displayMessageDelegate.EndInvoke(ar))

    End Function

    ''' <summary>
    ''' Completes an asynchronous message box and passes its result to the callback. 
    ''' </summary>
    ''' <param name="iasyncResult"></param>
    ''' <remarks></remarks>
    Private Sub ProcessMessageBoxAsync(ByVal iasyncResult As IAsyncResult, ByVal callback As ProcessAsyncMessageBoxDelegate)

        Try
            Dim ret As DialogResult = GetAsyncMessageBoxResult(iasyncResult)
            If (callback IsNot Nothing) Then
                ' The callback runs on the thread-pool thread, not the UI thread, so any form or
                ' control it touches must be reached through Invoke.
                callback.Invoke(ret)
            End If
        Finally
            Threading.Interlocked.Decrement(AsyncMessageBoxCount)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the number of asynchronous message boxes that are still open.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAsyncMessageBoxCount() As Integer
        Return AsyncMessageBoxCount
    End Function


    ''' <summary>
    ''' Displays an input box in a synchronous, blocking manner.
    ''' </summary>
    ''' <param name="prompt">Prompt user for input</param>
    ''' <param name="title">Can utilize system-wide title or introduce new caption for inputs</param>
    ''' <returns>The text written by the user.  Otherwise empty.  Do not allow Nothing value</returns>
    ''' <remarks></remarks>
    Public Function ShowSyncInputBox(ByVal prompt As String, _
                                     Optional ByVal title As String = Nothing, _
                                     Optional ByVal defaultResponse As String = "", _
                                     Optional ByVal xPos As Integer = -1, _
                                     Optional ByVal yPos As Integer = -1) As String
        Dim safePrompt As String = If(prompt Is Nothing, "", prompt)
        Dim safeTitle As String = GetDefaultMessageBoxCaption(title)
        Dim safeDefault As String = If(defaultResponse Is Nothing, "", defaultResponse)
        ' InputBox returns an empty string when the user cancels. An xPos or yPos of -1 centres
        ' the box on that axis.
        Return InputBox(safePrompt, safeTitle, safeDefault, xPos, yPos)
    End Function

    ''' <summary>
    ''' Asynchronously shows an input box (written data from user).  Use with caution - 
    ''' infinite number of message popups can display at once and the flow of the application may
    ''' cause duplicate messages to appear!  A new input box is only shown if
    ''' asyncResult is Nothing or its previous input box has completed.
    ''' </summary>
    ''' <param name="prompt">Prompt user for input</param>
    ''' <param name="title">Can utilize system-wide title or introduce new caption for inputs</param>
    ''' <param name="callback">Function or Lambda function that contains User-Defined 
    ''' functionality.  When the user closes the input box, the callback receives the
    ''' text entered.</param>
    ''' <remarks></remarks>
    Public Sub ShowAsyncInputBox(ByVal prompt As String, _
                         Optional ByVal title As String = Nothing, _
                         Optional ByVal defaultResponse As String = "", _
                         Optional ByVal xPos As Integer = -1, _
                         Optional ByVal yPos As Integer = -1, _
                         Optional ByRef asyncResult As IAsyncResult = Nothing, _
                         Optional ByVal callback As ProcessAsyncInputBoxDelegate = Nothing)

        ' -- Execute Display Message as an Asynchronous Action --
        ' -- Create delegate for the dsiplay message action
        Dim inputBoxDelegate As New ShowInputBoxDelegate(AddressOf ShowSyncInputBox)

        If (asyncResult Is Nothing OrElse asyncResult.IsCompleted) Then
            ' -- Execute displayMessage asynchronously --
            Dim completedCallback As AsyncCallback = Sub(result As IAsyncResult) ProcessInputBoxAsync(result, callback)
            Threading.Interlocked.Increment(AsyncInputBoxCount)
            asyncResult = inputBoxDelegate.BeginInvoke(prompt, title, defaultResponse, xPos, yPos, completedCallback, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Get the result of the input box as String
    ''' </summary>
    ''' <param name="iasyncResult"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAsyncInputBoxResult(ByVal iasyncResult As IAsyncResult) As String

        'Obtain the delegate from the AsyncResult.AsyncDelegate property
        Dim ar As AsyncResult = CType(iasyncResult, AsyncResult)
        Dim inputBoxDelegate As ShowInputBoxDelegate = DirectCast(ar.AsyncDelegate, ShowInputBoxDelegate)
        Return (inputBoxDelegate.EndInvoke(ar))

    End Function

    ''' <summary>
    ''' Completes an asynchronous input box and passes its result to the callback. 
    ''' </summary>
    ''' <param name="iasyncResult"></param>
    ''' <remarks></remarks>
    Private Sub ProcessInputBoxAsync(ByVal iasyncResult As IAsyncResult, ByVal callback As ProcessAsyncInputBoxDelegate)

        Try
            Dim ret As String = GetAsyncInputBoxResult(iasyncResult)
            If (callback IsNot Nothing) Then
                callback.Invoke(ret)
            End If
        Finally
            Threading.Interlocked.Decrement(AsyncInputBoxCount)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the number of asynchronous input boxes that are still open.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAsyncInputBoxCount() As Integer

        Return AsyncInputBoxCount

    End Function

    Private Function GetDefaultMessageBoxCaption(Optional caption As String = Nothing) As String
        If (DefaultMessageBoxCaption Is Nothing OrElse String.IsNullOrWhiteSpace(DefaultMessageBoxCaption)) Then
            Dim asmName As Reflection.AssemblyName = System.Reflection.Assembly.GetEntryAssembly.GetName()
            DefaultMessageBoxCaption = String.Format("{0} ({1})", asmName.Name, asmName.Version.ToString())
        End If
        Dim safeCaption As String = caption
        If (caption Is Nothing OrElse String.IsNullOrWhiteSpace(caption)) Then
            safeCaption = DefaultMessageBoxCaption
        End If
        Return safeCaption
    End Function


    ''' <summary>
    ''' Returns the number of asynchronous message boxes and input boxes that are still open.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAsyncDialogsCount() As Integer

        ' Counts dialogs whose box, or whose callback, has not yet finished.
        Return GetAsyncInputBoxCount() + GetAsyncMessageBoxCount()

    End Function

#End Region

End Module
