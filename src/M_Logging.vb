' Writes structured log files with the extension .glog. A Log object gathers header name/value
' pairs and a typed list of line parameters. The first file it creates begins with an application
' line, then the committed headers and parameters, then numbered lines as each one is printed. The
' usual order is: configure the Log, fill and commit Parameters (Headers optionally), call
' StartLogging, then fill CurrentLine through the indexer and call CommitLine for each line. The
' base file name is rebuilt from the program type, log version and expanded log name whenever one
' of its inputs changes, and files already written are renamed to match. Once the first file
' exists the Committed status bit locks the name, program type, network flag and assembly, and
' every error goes through RaiseLoggingError, which drops it unless InternalUse is true.
Option Strict Off
Option Explicit On
Imports System.Text.RegularExpressions

Public Module M_Logging
 
    Public Class Log

#Region "Properties/fields"

#Region "Public properties"

        ''' <summary>
        ''' Written as the second "--" field of every base file name and as the Log Version entry on
        ''' the first line of each file, so changing it changes every file name produced.
        ''' </summary>
        Public Const LogVersion As Integer = 4

        ''' <summary>
        ''' Serializes PrintLine's open-append-close cycle so lines written by several threads on
        ''' one instance do not interleave; the lock belongs to the instance, so two Log objects
        ''' that compute the same path are not coordinated with each other.
        ''' </summary>
        Protected printLock As New Object
        Protected _programType As Integer
        ''' <summary>
        ''' Setting goes through SetProgramType, which refuses changes once a file exists and
        ''' otherwise rebuilds the base file name; StartLogging requires a value above zero, and
        ''' Clear leaves -1.
        ''' </summary>
        Public Property ProgramType As Integer
            Get
                Return _programType
            End Get
            Set(value As Integer)
                SetProgramType(value)
            End Set
        End Property
        Protected _LogName As String
        ''' <summary>
        ''' May hold the tokens [NOW], [CCC], [USERNAME] and [TERMINAL#], which
        ''' GetConvertedFilePattern expands; while it is empty UpdateBaseFileName does nothing and
        ''' BaseFileName keeps its previous value.
        ''' </summary>
        Public Property LogName As String
            Get
                Return _LogName
            End Get
            Set(value As String)
                SetLogName(value)
            End Set
        End Property
        Protected _BaseFileName As String
        ''' <summary>
        ''' Built only by UpdateBaseFileName as "ProgramType--LogVersion--ConvertedLogName"; each
        ''' file path is this name plus "--N.glog" inside FileDirectory.
        ''' </summary>
        Public Property BaseFileName As String
            Get
                Return _BaseFileName
            End Get
            Protected Set(value As String)
                _BaseFileName = value
            End Set
        End Property
        Protected _LogToNetwork As Boolean
        ''' <summary>
        ''' Has effect only when NetworkDirectory is non-empty and exists at the moment either one
        ''' is set; otherwise UpdateFileDirectory falls back to the local debug directory.
        ''' </summary>
        Public Property LogToNetwork As Boolean
            Get
                Return _LogToNetwork
            End Get
            Set(value As Boolean)
                SetLogToNetwork(value)
            End Set
        End Property
        Protected _FileDirectory As String
        ''' <summary>
        ''' Recomputed only when LogToNetwork or NetworkDirectory is set; CurrentFilePath keeps its
        ''' old directory until OpenLogFile decides a new file is needed.
        ''' </summary>
        Public Property FileDirectory As String
            Get
                Return _FileDirectory
            End Get
            Protected Set(value As String)
                _FileDirectory = value
            End Set
        End Property
        Protected _Assembly As Reflection.Assembly
        ''' <summary>
        ''' Its name, version and directory go into the first line of each new file; setting Nothing
        ''' falls back to the entry assembly.
        ''' </summary>
        Public Property LogAssembly As Reflection.Assembly
            Get
                Return _Assembly
            End Get
            Set(value As Reflection.Assembly)
                SetLogAssembly(value)
            End Set
        End Property
        Protected _DebugLevel As Integer
        Public Property DebugLevel As Integer
            Get
                Return _DebugLevel
            End Get
            Set(value As Integer)
                _DebugLevel = value
            End Set
        End Property
        Protected _ErrorLinesPresent As Boolean
        ''' <summary>
        ''' Set by PrintCurrentLine once any printed line has a debug level below ErrorWarning, and
        ''' reset only by Clear.
        ''' </summary>
        Public Property ErrorLinesPresent As Boolean
            Get
                Return _ErrorLinesPresent
            End Get
            Protected Set(value As Boolean)
                _ErrorLinesPresent = value
            End Set
        End Property
        Protected _CurrentFilePath As String
        ''' <summary>
        ''' Empty until CreateLogFile runs; OpenLogFile treats an empty path or a missing file as a
        ''' reason to create one, and RenameLogFiles keeps it pointing at the renamed file.
        ''' </summary>
        Public Property CurrentFilePath As String
            Get
                Return _CurrentFilePath
            End Get
            Protected Set(value As String)
                _CurrentFilePath = value
            End Set
        End Property
        Protected _MaxFileSizeKB As Integer
        ''' <summary>
        ''' -1 turns off size rollover; otherwise the size is compared in units of 1000 bytes, so
        ''' 500 starts a new file once the current one reaches 500,000 bytes.
        ''' </summary>
        Public Property MaxFileSizeKB As Integer
            Get
                Return _MaxFileSizeKB
            End Get
            Set(value As Integer)
                _MaxFileSizeKB = value
            End Set
        End Property
        Protected _DailyLogFile As Boolean
        ''' <summary>
        ''' When true, a current file whose creation date is not today makes OpenLogFile start the
        ''' next numbered file.
        ''' </summary>
        Public Property DailyLogFile As Boolean
            Get
                Return _DailyLogFile
            End Get
            Set(value As Boolean)
                _DailyLogFile = value
            End Set
        End Property
        Protected _NetworkDirectory As String
        ''' <summary>
        ''' The setter re-evaluates FileDirectory at once, which may create the local debug
        ''' directory if the network one is unusable.
        ''' </summary>
        Public Property NetworkDirectory As String
            Get
                Return _NetworkDirectory
            End Get
            Set(value As String)
                _NetworkDirectory = value
                UpdateFileDirectory()
            End Set
        End Property
        Protected _CompanyCode As String
        ''' <summary>
        ''' Like GSUser, GSTerminal and TimeStamp below, setting this rebuilds the base file name,
        ''' which can rename files already written; none of these four setters is locked by the
        ''' Committed status.
        ''' </summary>
        Public Property CompanyCode As String
            Get
                Return _CompanyCode
            End Get
            Set(value As String)
                _CompanyCode = value
                CompanyCodeChanged()
            End Set
        End Property
        Protected _GSUser As String
        Public Property GSUser As String
            Get
                Return _GSUser
            End Get
            Set(value As String)
                _GSUser = value
                GSUserChanged()
            End Set
        End Property
        Protected _GSTerminal As String
        Public Property GSTerminal As String
            Get
                Return _GSTerminal
            End Get
            Set(value As String)
                _GSTerminal = value
                GSTerminalChanged()
            End Set
        End Property
        Protected _TimeStamp As String
        ''' <summary>
        ''' Clear sets this as yyMMddHHmmss and it replaces [NOW] in the log name, so the token
        ''' fixes the moment of Clear, not the time of each line.
        ''' </summary>
        Public Property TimeStamp As String
            Get
                Return _TimeStamp
            End Get
            Set(value As String)
                _TimeStamp = value
                TimeStampChanged()
            End Set
        End Property
        Protected _LaunchFilePath As String
        ''' <summary>
        ''' Setting a path to an existing, non-empty file overwrites NetworkDirectory, CompanyCode,
        ''' GSUser and GSTerminal from its FIELD::value lines; a field missing from the file sets
        ''' its property to an empty string.
        ''' </summary>
        Public Property LaunchFilePath As String
            Get
                Return _LaunchFilePath
            End Get
            Set(value As String)
                _LaunchFilePath = value
                LaunchFilePathChanged()
            End Set
        End Property
        Protected _Status As LoggingStatus
        ''' <summary>
        ''' A LoggingStatus flag set: CreateLogFile adds Committed, StartLogging sets Started and
        ''' StopLogging adds Suspended or resets to None.
        ''' </summary>
        Public Property Status As LoggingStatus
            Get
                Return _Status
            End Get
            Protected Set(value As LoggingStatus)
                _Status = value
            End Set
        End Property
        Protected _Headers As LogHeaderCollection
        Public Property Headers As LogHeaderCollection
            Get
                Return _Headers
            End Get
            Set(value As LogHeaderCollection)
                _Headers = value
            End Set
        End Property
        Protected _Parameters As LogLineParameterCollection
        ''' <summary>
        ''' Must be committed, at least to Print status, before StartLogging accepts the log.
        ''' </summary>
        Public Property Parameters As LogLineParameterCollection
            Get
                Return _Parameters
            End Get
            Set(value As LogLineParameterCollection)
                _Parameters = value
            End Set
        End Property
        Protected _LineNumber As Integer
        ''' <summary>
        ''' Incremented by SetNewCurrentLine before each new LogLine is created, so the first line
        ''' after Clear gets 1.
        ''' </summary>
        Public Property LineNumber As Integer
            Get
                Return _LineNumber
            End Get
            Protected Set(value As Integer)
                _LineNumber = value
            End Set
        End Property
        Protected _ConvertedLogName As String
        ''' <summary>
        ''' LogName with its tokens expanded; it is the third field of BaseFileName.
        ''' </summary>
        Public Property ConvertedLogName As String
            Get
                Return _ConvertedLogName
            End Get
            Protected Set(value As String)
                _ConvertedLogName = value
            End Set
        End Property
        ''' <summary>
        ''' Stays Nothing until StartLogging creates the first line, and after each printed line it
        ''' is replaced by a new one, so the indexer below needs StartLogging to have run.
        ''' </summary>
        Public Property CurrentLine As LogLine
        ''' <summary>
        ''' Forwards to the current line's indexer, so log("Field") = value fills the line being
        ''' built.
        ''' </summary>
        Default Public Property Item(ByVal parameter As Object) As Object
            Get
                Return CurrentLine(parameter)
            End Get
            Set(value As Object)
                CurrentLine(parameter) = value
            End Set
        End Property
        Protected _MinimumDebugLevel As Integer?
        ''' <summary>
        ''' Lowest debug level among lines printed since the last file deletion or Clear, or Nothing
        ''' when none has been printed; StopLogging(Integer) compares against it.
        ''' </summary>
        Public Property MinimumDebugLevel As Integer?
            Get
                Return _MinimumDebugLevel
            End Get
            Set(value As Integer?)
                _MinimumDebugLevel = value
            End Set
        End Property
        Protected _AllLogFiles As List(Of String)
        ''' <summary>
        ''' Every file path created since the last Clear, in creation order, so RenameLogFiles can
        ''' move all of them when the base name changes.
        ''' </summary>
        Public Property AllLogFiles As List(Of String)
            Get
                Return _AllLogFiles
            End Get
            Protected Set(value As List(Of String))
                _AllLogFiles = value
            End Set
        End Property

#End Region

#End Region

#Region "Methods"

        ''' <summary>
        ''' Leaves ProgramType at -1 and LogName empty, so StartLogging refuses until both are set.
        ''' </summary>
        Public Sub New()
            Me.Clear()
        End Sub
        Public Sub New(ByVal logName As String, ByVal localLogging As Boolean, ByVal debugLevel As Integer, ByVal programType As Integer, Optional ByVal maxFileSize As Integer = -1, Optional ByVal primaryAssembly As System.Reflection.Assembly = Nothing, Optional ByVal launchFilePath As String = "", Optional ByVal dailyLogFile As Boolean = False)
            InitializeLog(logName, localLogging, debugLevel, programType, maxFileSize, primaryAssembly, launchFilePath, dailyLogFile)
        End Sub

        ''' <summary>
        ''' LaunchFilePath is applied first so its directory, company, user and terminal values are
        ''' in place before LogName builds the first base name, and LogToNetwork comes after so it
        ''' sees the launch file's NetworkDirectory. A primaryAssembly of Nothing keeps the entry
        ''' assembly chosen by Clear, and a maxFileSize of -1 turns off size rollover.
        ''' </summary>
        Protected Sub InitializeLog(ByVal logName As String, ByVal localLogging As Boolean, ByVal debugLevel As Integer, ByVal programType As Integer, Optional ByVal maxFileSize As Integer = -1, Optional ByVal primaryAssembly As System.Reflection.Assembly = Nothing, Optional ByVal launchFilePath As String = "", Optional ByVal dailyLogFile As Boolean = False)
            Me.Clear()
            Me.LaunchFilePath = launchFilePath
            Me.LogName = logName
            Me.LogToNetwork = Not localLogging
            Me.DebugLevel = debugLevel
            Me.ProgramType = programType
            Me.MaxFileSizeKB = maxFileSize
            If primaryAssembly IsNot Nothing Then
                Me.LogAssembly = primaryAssembly
            End If
            Me.DailyLogFile = dailyLogFile
        End Sub

        ''' <summary>
        ''' Resets configuration and counters on a log that has not created a file yet; BaseFileName
        ''' is left as it was, but with AllLogFiles emptied the next rename finds no files to move.
        ''' </summary>
        Public Overridable Sub Clear()
            ' Files created before Clear are no longer tracked or renamed, and the next line
            ' starts a new file. Forgetting them first keeps the setters below from renaming them.
            Me.AllLogFiles = New List(Of String)
            Me.CurrentFilePath = ""
            ' Set before LogName is emptied, so the base name rebuilt here still uses the old name
            ' but no longer renames anything.
            Me.ProgramType = -1
            Me.LogAssembly = System.Reflection.Assembly.GetEntryAssembly()
            ' On a committed log this setter and the other locked ones refuse the reset, because
            ' Status is cleared only further down.
            Me.LogName = ""
            Me.DebugLevel = 0
            Me.ErrorLinesPresent = False
            Me.MaxFileSizeKB = -1
            ' When GLOBALPATH is defined, its trailing spaces and backslashes are removed by FDir
            ' and "\Files" is appended to form the network directory.
            If System.Environment.GetEnvironmentVariable("GLOBALPATH") IsNot Nothing OrElse If(System.Environment.GetEnvironmentVariable("GLOBALPATH"), "") <> "" Then
                Me.NetworkDirectory = String.Format("{0}\Files", M_Logging.FDir(System.Environment.GetEnvironmentVariable("GLOBALPATH")))
            Else
                Me.NetworkDirectory = ""
            End If
            ' Captured once per Clear, so every base name built until the next Clear uses the same
            ' [NOW] value.
            Me.TimeStamp = Format(Now, "yyMMddHHmmss")
            ' These environment values may be Nothing; GetConvertedFilePattern then writes an
            ' empty value inside the token, such as "[!C]".
            Me.CompanyCode = System.Environment.GetEnvironmentVariable("GS_CMPNY")
            Me.GSUser = System.Environment.GetEnvironmentVariable("GSSUSER")
            Me.GSTerminal = System.Environment.GetEnvironmentVariable("GSTERMINAL")
            ' Set after NetworkDirectory, whose setter ran UpdateFileDirectory with the previous
            ' flag, so this call settles FileDirectory on the local debug directory.
            Me.LogToNetwork = False
            Me.LaunchFilePath = ""
            ' From here on the locked setters accept changes again.
            Me.Status = LoggingStatus.None
            Me.LineNumber = 0
            Me.MinimumDebugLevel = Nothing
            ' Existing collections are cleared rather than replaced; a Parameters collection that
            ' was already committed refuses Clear and reports an error, so its items and status
            ' remain.
            If Me.Headers Is Nothing Then
                Me.Headers = New LogHeaderCollection(Me)
            Else
                Me.Headers.Clear()
            End If
            If Me.Parameters Is Nothing Then
                Me.Parameters = New LogLineParameterCollection(Me)
            Else
                Me.Parameters.Clear()
            End If
        End Sub

#Region "Log setup methods"

        ''' <summary>
        ''' Any change after the first file is created is reported and ignored, because the program
        ''' type is part of file names already written.
        ''' </summary>
        Protected Sub SetProgramType(ByVal value As Integer)
            If Me.StatusContains(LoggingStatus.Committed) Then
                M_Logging.RaiseLoggingError(errorMessage:="Since a log line has already been committed, Program Type may no longer be changed.")
            Else
                Me._programType = value
                Me.UpdateBaseFileName()
            End If
        End Sub
        Protected Sub SetLogName(ByVal value As String)
            If Me.StatusContains(LoggingStatus.Committed) Then
                M_Logging.RaiseLoggingError(errorMessage:="Since a log line has already been committed, Log Name may no longer be changed.")
            Else
                Me._LogName = value
                Me.UpdateBaseFileName()
            End If
        End Sub
        Protected Sub CompanyCodeChanged()
            Me.UpdateBaseFileName()
        End Sub
        Protected Sub GSUserChanged()
            Me.UpdateBaseFileName()
        End Sub
        Protected Sub GSTerminalChanged()
            Me.UpdateBaseFileName()
        End Sub
        Protected Sub TimeStampChanged()
            Me.UpdateBaseFileName()
        End Sub
        ''' <summary>
        ''' After the first file exists the flag is locked, so the directory of an active log cannot
        ''' move.
        ''' </summary>
        Protected Sub SetLogToNetwork(ByVal value As Boolean)
            If Me.StatusContains(LoggingStatus.Committed) Then
                M_Logging.RaiseLoggingError(errorMessage:="Since a log line has already been committed, Log to Network may no longer be changed.")
            Else
                Me._LogToNetwork = value
                Me.UpdateFileDirectory()
            End If
        End Sub
        ''' <summary>
        ''' The network directory is used only when the flag is set, the path is non-empty and the
        ''' directory exists at this moment; otherwise M_FILEIO.GetDebugDir is used and created if
        ''' missing.
        ''' </summary>
        Protected Sub UpdateFileDirectory()
            If Me.LogToNetwork AndAlso Me.NetworkDirectory <> "" AndAlso IO.Directory.Exists(Me.NetworkDirectory) Then
                Me.FileDirectory = M_Logging.FDir(Me.NetworkDirectory)
            Else
                Me.FileDirectory = M_FILEIO.GetDebugDir
                If Not IO.Directory.Exists(Me.FileDirectory) Then
                    MkDir(Me.FileDirectory)
                End If
            End If
        End Sub
        Protected Sub SetLogAssembly(ByVal value As System.Reflection.Assembly)
            If Me.StatusContains(LoggingStatus.Committed) Then
                M_Logging.RaiseLoggingError(errorMessage:="Since a log line has already been committed, Log Assembly may no longer be changed.")
            Else
                Me._Assembly = If(value Is Nothing, System.Reflection.Assembly.GetEntryAssembly(), value)
            End If
        End Sub
        ''' <summary>
        ''' Each field is read from a line of the form NAME::value, and the match ignores case.
        ''' NetworkDirectory is assigned first so the directory is settled before the three name
        ''' tokens rebuild the base file name.
        ''' </summary>
        Protected Sub LaunchFilePathChanged()
            If Me.LaunchFilePath <> "" AndAlso IO.File.Exists(Me.LaunchFilePath) Then
                Dim launchFileText As String = M_Logging.FileToString(Me.LaunchFilePath)
                If launchFileText <> "" Then
                    Me.NetworkDirectory = M_Logging.GetLaunchFileVal(launchFileText, "FILESDIR")
                    Me.CompanyCode = M_Logging.GetLaunchFileVal(launchFileText, "COMPANYCODE")
                    Me.GSUser = M_Logging.GetLaunchFileVal(launchFileText, "USER")
                    Me.GSTerminal = M_Logging.GetLaunchFileVal(launchFileText, "TERMINAL")
                End If
            End If
        End Sub
        ''' <summary>
        ''' Example: ProgramType 12, LogName "Run[CCC]" and CompanyCode "01" give ConvertedLogName
        ''' "Run[!C01]" and BaseFileName "12--4--Run[!C01]". When a different, non-empty base name
        ''' was already in place, the files listed in AllLogFiles are renamed before the new name is
        ''' stored.
        ''' </summary>
        Protected Sub UpdateBaseFileName()
            If Me.LogName <> "" Then
                Me.ConvertedLogName = Me.GetConvertedFilePattern()
                Dim baseFileName As String = String.Format("{0}--{1}--{2}", Me.ProgramType, Log.LogVersion, ConvertedLogName, New System.Random(Now.Millisecond).Next)
                If Me.BaseFileName <> "" AndAlso Me.BaseFileName <> baseFileName Then
                    Me.RenameLogFiles(baseFileName)
                End If
                Me.BaseFileName = baseFileName
            End If
        End Sub
        ''' <summary>
        ''' VB Replace compares binary text by default, so the tokens must match case exactly;
        ''' "[now]" is left as it is. Each value is wrapped in a marked token, so "[USERNAME]" with
        ''' GSUser "abc" becomes "[!Uabc]".
        ''' </summary>
        Protected Function GetConvertedFilePattern() As String
            Dim convertedName As String = If(LogName Is Nothing, "", LogName)
            If LogName <> "" Then
                convertedName = Replace(convertedName, "[NOW]", String.Format("[!N{0}]", TimeStamp))
                convertedName = Replace(convertedName, "[CCC]", String.Format("[!C{0}]", CompanyCode))
                convertedName = Replace(convertedName, "[USERNAME]", String.Format("[!U{0}]", GSUser))
                convertedName = Replace(convertedName, "[TERMINAL#]", String.Format("[!T{0}]", GSTerminal))
            End If
            Return convertedName
        End Function

#End Region

#Region "Log start/stop methods"

        ''' <summary>
        ''' The test requires every bit of flag to be set, so StartedCommitted (3) needs both
        ''' Started and Committed, and passing None always returns True. Example: Status 5 (Started
        ''' Or Suspended) tested for Committed gives 5 And 2 = 0, so False.
        ''' </summary>
        Protected Friend Function StatusContains(ByVal flag As LoggingStatus) As Boolean
            Return (Me.Status And flag) = flag
        End Function

        ''' <summary>
        ''' Errors are reported through RaiseLoggingError instead of being thrown, so a refused
        ''' start leaves Status unchanged and says nothing unless InternalUse is true. The Committed
        ''' bit is kept but Suspended is dropped, and each successful call starts a fresh
        ''' CurrentLine, which abandons any line not yet committed and advances LineNumber.
        ''' </summary>
        Public Sub StartLogging()
            Try
                If Me.ProgramType <= 0 Then
                    Throw New ArgumentException("Log object requires a Program Type ID.  Unable to start logging.")
                ElseIf Me.LogName = "" Then
                    Throw New ArgumentException("Log object requires a Log Name.  Unable to start logging.")
                ElseIf Me.Parameters.Status = LoggingElementStatus.None Then
                    Throw New InvalidOperationException("In order to start logging for log process, you must first commit Log Line parameters.")
                End If
                If Me.StatusContains(LoggingStatus.Committed) Then
                    Me.Status = LoggingStatus.StartedCommitted
                Else
                    Me.Status = LoggingStatus.Started
                End If
                Me.SetNewCurrentLine()
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' Deletion needs the Committed bit so that files exist. The pattern BaseFileName*.glog in
        ''' the current FileDirectory also matches longer base names that begin with the same text,
        ''' such as "12--4--RunX" for base "12--4--Run". Status goes from Started to 5 (Started Or
        ''' Suspended) or from StartedCommitted to 7. Any other value, including 5 and 7 themselves,
        ''' becomes None, so a second StopLogging clears the state and unlocks the setters.
        ''' </summary>
        Public Sub StopLogging(Optional ByVal deleteLogFiles As Boolean = False)
            Try
                If deleteLogFiles AndAlso Me.StatusContains(LoggingStatus.Committed) AndAlso Me.BaseFileName <> "" Then
                    M_Logging.DeleteFiles(Me.FileDirectory, String.Format("{0}*.glog", Me.BaseFileName))
                    Me.MinimumDebugLevel = Nothing
                End If
                Select Case Me.Status
                    ' The Started bit is kept, so IsLoggingStarted still returns True and
                    ' CommitLine still works while suspended.
                    Case LoggingStatus.Started : Me.Status = LoggingStatus.Started Or LoggingStatus.Suspended
                    Case LoggingStatus.StartedCommitted : Me.Status = LoggingStatus.Started Or LoggingStatus.Committed Or LoggingStatus.Suspended
                    Case Else : Me.Status = LoggingStatus.None
                End Select
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

        ''' <summary>
        ''' Deletes the files only when every printed line had a level above minDebugLevel. With
        ''' MinimumDebugLevel 5 and minDebugLevel 3 the files go, but one line printed at level 2
        ''' keeps them, and a log that printed nothing is left as it is.
        ''' </summary>
        Public Sub StopLogging(ByVal minDebugLevel As Integer)
            Dim deleteFiles As Boolean = Me.MinimumDebugLevel.HasValue AndAlso Me.MinimumDebugLevel.Value > minDebugLevel
            Me.StopLogging(deleteFiles)
        End Sub

        ''' <summary>
        ''' IsLoggingStarted(True) throws when the Started bit is missing; that exception and any
        ''' from the line's Commit are reported here rather than passed to the caller.
        ''' </summary>
        Public Sub CommitLine(ByVal debugLevel As Integer)
            Try
                If Me.IsLoggingStarted(True) Then
                    Me.CurrentLine.Commit(debugLevel)
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

        ''' <summary>
        ''' Each tracked path is replaced by the result of RenameLogFile, which is the old path when
        ''' the move fails. CurrentFilePath is matched by exact string before the rename so it
        ''' follows its file.
        ''' </summary>
        Protected Sub RenameLogFiles(ByVal newBaseFile As String)
            If Me.AllLogFiles IsNot Nothing And Me.AllLogFiles.Count > 0 Then
                For i As Integer = 0 To (Me.AllLogFiles.Count - 1)
                    Dim isCurrent As Boolean = (Me.AllLogFiles(i) = Me.CurrentFilePath)
                    Me.AllLogFiles(i) = Me.RenameLogFile(Me.AllLogFiles(i), newBaseFile)
                    If isCurrent Then
                        Me.CurrentFilePath = Me.AllLogFiles(i)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' The greedy pattern replaces everything before the last "--digits.glog" in the file name,
        ''' so "12--4--Old--3.glog" with base "12--4--New" becomes "12--4--New--3.glog" in the same
        ''' directory. A name without that suffix is left unchanged, and MoveFile then fails because
        ''' the target exists, so the old path comes back.
        ''' </summary>
        Protected Function RenameLogFile(ByVal file As String, ByVal newBaseFile As String) As String
            Dim newFile As String = file
            Dim newFileName As String = Regex.Replace(IO.Path.GetFileName(file), "^.*(?=--\d+\.glog)", newBaseFile, RegexOptions.IgnoreCase)
            Dim newFilePath As String = String.Format("{0}\{1}", IO.Path.GetDirectoryName(file), newFileName)
            If M_Logging.MoveFile(file, newFilePath) Then
                newFile = newFilePath
            End If
            Return newFile
        End Function

        ''' <summary>
        ''' A missing or deleted file starts again at "--1", while a size or date rollover takes the
        ''' next unused number. The size check comes first, so a file that is too large rolls over
        ''' even when DailyLogFile is off.
        ''' </summary>
        Protected Friend Sub OpenLogFile()
            Dim bCreate As Boolean = False
            Dim bIncrement As Boolean = False
            If Me.CurrentFilePath = "" Then
                bCreate = True
            ElseIf Not IO.File.Exists(Me.CurrentFilePath) Then
                bCreate = True
            Else
                Dim logFileInfo As New IO.FileInfo(Me.CurrentFilePath)
                If Me.MaxFileSizeKB <> -1 AndAlso logFileInfo.Length >= (Me.MaxFileSizeKB * 1000) Then
                    bCreate = True
                    bIncrement = True
                ElseIf Me.DailyLogFile Then
                    If logFileInfo.CreationTime.Date <> Now.Date Then
                        bCreate = True
                        bIncrement = True
                    End If
                End If
            End If
            If bCreate Then
                Me.CreateLogFile(bIncrement)
            End If
        End Sub
        ''' <summary>
        ''' With bIncrement the next free "--N" is chosen, starting at 1: if B--1.glog and B--2.glog
        ''' exist the new file is B--3.glog. Without it the path is always "--1", and an existing
        ''' file of that name is appended to because PrintLine opens in append mode.
        ''' </summary>
        Protected Sub CreateLogFile(ByVal bIncrement As Boolean)
            If bIncrement Then
                Me.CurrentFilePath = M_Logging.GetIncrementedFilePath(M_Logging.FDir(Me.FileDirectory), Me.BaseFileName, "glog", "--", True)
            Else
                Me.CurrentFilePath = String.Format("{0}\{1}--1.glog", M_Logging.FDir(Me.FileDirectory), Me.BaseFileName)
            End If
            Me.AllLogFiles.Add(Me.CurrentFilePath)
            Dim logAssemblyName As System.Reflection.AssemblyName = Me.LogAssembly.GetName
            Dim name As String = ""
            Dim version As String = ""
            If logAssemblyName IsNot Nothing Then
                name = logAssemblyName.Name
                version = logAssemblyName.Version.ToString
            End If
            ' The first line of every file uses the same layout as header and parameter lines: a
            ' two-digit record kind (00 here, 10 for parameters, 20 for headers), then "\\\"
            ' between entries and ":::" between name and value.
            Dim appDataLine As String = String.Format("00\\\App Name:::{0}\\\App Version:::{1}\\\App Path:::{2}\\\Program ID:::{3}\\\Run Date:::{4}\\\Log Version:::{5}", _
                                                      name, version, IO.Path.GetDirectoryName(Me.LogAssembly.Location), Me.ProgramType, Format(Now, "General Date"), Log.LogVersion)
            Me.PrintLine(appDataLine)
            ' Only headers not yet marked Printed are written, so a file started by rollover gets
            ' only headers added since the previous file, while every committed parameter is
            ' written again into each new file.
            If Me.Headers.Status = LoggingElementStatus.Committed Then
                Me.PrintHeaders(True)
            End If
            If Me.Parameters.Status = LoggingElementStatus.Committed Then
                Me.PrintParameters(True)
            End If
            ' Setting Committed here locks the program type, log name, network flag and assembly,
            ' since these determine names of files that now exist.
            If Not Me.StatusContains(LoggingStatus.Committed) Then
                If Me.Status = LoggingStatus.None Then
                    Me.Status = LoggingStatus.Committed
                Else
                    Me.Status = Me.Status Or LoggingStatus.Committed
                End If
            End If
        End Sub

        ''' <summary>
        ''' With no file yet nothing is printed, and headers, parameters and the line keep their
        ''' Print status until a later call finds a file. Headers come first, then parameters, then
        ''' the line, matching the order in which the file is read.
        ''' </summary>
        Protected Friend Sub PrintLines()
            If Me.CurrentFilePath <> "" Then
                Me.PrintHeaders()
                Me.PrintParameters()
                Me.PrintCurrentLine()
            End If
        End Sub

#Region "Print log elements"

        ''' <summary>
        ''' Runs when the headers were just committed (Print) or when a new file forces it; the
        ''' Committed assignment is accepted from Print and ignored when the status is already
        ''' Committed.
        ''' </summary>
        Protected Sub PrintHeaders(Optional ByVal override As Boolean = False)
            If Me.Headers.Status = LoggingElementStatus.Print Or override Then
                For Each lh As LogHeader In Me.Headers
                    If Not lh.Printed Then
                        lh.Printed = True
                        Me.PrintLine(lh.ToString())
                    End If
                Next
                Me.Headers.Status = LoggingElementStatus.Committed
            End If
        End Sub
        ''' <summary>
        ''' Unlike headers, parameters carry no Printed mark, so each call that passes the check
        ''' writes the full list.
        ''' </summary>
        Protected Sub PrintParameters(Optional ByVal override As Boolean = False)
            If Me.Parameters.Status = LoggingElementStatus.Print Or override Then
                For Each llp As LogLineParameter In Me.Parameters
                    Me.PrintLine(llp.ToString())
                Next
                Me.Parameters.Status = LoggingElementStatus.Committed
            End If
        End Sub
        ''' <summary>
        ''' Acts only on a line whose status is Print. The line's level may lower MinimumDebugLevel,
        ''' for example from 4 to 2, and a level below ErrorWarning sets ErrorLinesPresent. After
        ''' writing, the line is marked Committed and a new CurrentLine is created, so the next
        ''' values go into a fresh line.
        ''' </summary>
        Protected Sub PrintCurrentLine()
            If Me.CurrentLine.Status = LoggingElementStatus.Print Then
                If Me.CurrentLine.DebugLevel < M_LoggingHelper.DebugLevelType.ErrorWarning Then
                    Me.ErrorLinesPresent = True
                End If
                If Not Me.MinimumDebugLevel.HasValue OrElse Me.CurrentLine.DebugLevel < Me.MinimumDebugLevel.Value Then
                    Me.MinimumDebugLevel = Me.CurrentLine.DebugLevel
                End If
                Me.PrintLine(Me.CurrentLine.ToString())
                Me.CurrentLine.Status = LoggingElementStatus.Committed
                Me.SetNewCurrentLine()
            End If
        End Sub

#End Region

#End Region

#Region "Current Line"

        ''' <summary>
        ''' Overridable so a derived log can build its own line type; the number is taken before the
        ''' line exists, so abandoned lines still use up numbers.
        ''' </summary>
        Protected Overridable Sub SetNewCurrentLine()
            Me.LineNumber += 1
            Me.CurrentLine = New LogLine(Me) With {.LineNumber = Me.LineNumber}
        End Sub
        ''' <summary>
        ''' The file is opened, appended to and closed for every line, so no handle is held between
        ''' writes and RenameLogFile can move files between lines. An empty CurrentFilePath makes
        ''' the StreamWriter throw, and the error is reported.
        ''' </summary>
        Protected Sub PrintLine(ByVal line As String)
            Try
                SyncLock Me.printLock
                    Using sw As New System.IO.StreamWriter(Me.CurrentFilePath, True)
                        sw.WriteLine(line)
                    End Using
                End SyncLock
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Only the Started bit is tested, so the suspended states 5 and 7 still count as started.
        ''' </summary>
        Public Function IsLoggingStarted(Optional ByVal throwException As Boolean = True) As Boolean
            If Not Me.StatusContains(LoggingStatus.Started) Then
                If throwException Then
                    Throw New InvalidOperationException("Log object has not been started.  Please add required fields and call StartLogging.")
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function

#End Region
    End Class
    ''' <summary>
    ''' StartedCommitted is Started Or Committed, and Suspended is combined with either;
    ''' StatusContains tests the individual bits.
    ''' </summary>
    <Flags>
    Public Enum LoggingStatus
        None = 0
        Started = 1
        Committed = 2
        StartedCommitted = 3
        Suspended = 4
    End Enum
    ''' <summary>
    ''' Elements move one way: Commit sets Print directly, and the Status setters accept only Print
    ''' to Committed.
    ''' </summary>
    Public Enum LoggingElementStatus
        None = 0
        Print = 1
        Committed = 2
    End Enum
    ''' <summary>
    ''' The numeric value is what LogLineParameter.ToString writes, and FromString accepts either
    ''' the number or the name.
    ''' </summary>
    Public Enum LogDataType
        StringValue = 0
        IntegerValue = 1
        BooleanValue = 2
        DateTimeValue = 3
        DoubleValue = 4
    End Enum

#Region "Log line parameter classes"

    ''' <summary>
    ''' One name/value pair written into the file as a "20" record; Printed records whether it was
    ''' written so later files skip it.
    ''' </summary>
    Public Class LogHeader
        Protected _Name As String
        Public ReadOnly Property Name As String
            Get
                Return Me._Name
            End Get
        End Property
        Protected _Value As Object
        Public ReadOnly Property Value As Object
            Get
                Return Me._Value
            End Get
        End Property
        Protected _Printed As Boolean
        Public Property Printed As Boolean
            Get
                Return Me._Printed
            End Get
            Set(value As Boolean)
                Me._Printed = value
            End Set
        End Property

        ''' <summary>
        ''' A blank or numeric name is reported and the fields stay Nothing, which the AddRange
        ''' loops use to drop the header. Numeric names are refused because TryGetIndexOfField reads
        ''' numeric text as a position, so such a name could never be looked up. A Nothing name
        ''' fails inside Trim and is reported the same way.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal value As Object)
            Try
                If name.Trim = "" Then
                    Throw New ArgumentNullException("Log Header names may not be blank.")
                ElseIf IsNumeric(name) Then
                    Throw New ArgumentException("Log Header names may not be numeric.")
                Else
                    Me._Name = name
                    Me._Value = value
                    Me._Printed = False
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

        Public Overrides Function ToString() As String
            ' Example: a header ("Site", 7) becomes "20\\\Site:::7", and a Nothing value becomes
            ' empty text after the colons.
            Return String.Format("20\\\{0}:::{1}", Me.Name, If(If(Me.Value Is Nothing, "", Me.Value).ToString(), ""))
        End Function
        ''' <summary>
        ''' The first piece from M_VBHelper.Split is the name and the second the value, kept as
        ''' text. With one piece the value is empty, and with more than two the rest are dropped.
        ''' The header is still created in both cases, but True is returned only for exactly two
        ''' pieces.
        ''' </summary>
        Friend Shared Function FromString(ByVal text As String, ByRef logHeader As LogHeader) As Boolean
            Dim items As String() = M_VBHelper.Split(text, {":::"})
            Dim name As String = items(0)
            Dim value As String = If(items.Length >= 2, items(1), "")
            logHeader = New LogHeader(name, value)
            Return items.Length = 2
        End Function

    End Class
    ''' <summary>
    ''' A list of LogHeader kept by the Log. Its IsCommittedException always returns False, so
    ''' headers can still be added, removed or cleared after they have been committed.
    ''' </summary>
    Public Class LogHeaderCollection
        Implements IList(Of LogHeader)

        Protected log As Log
        Protected items As New List(Of LogHeader)
        Protected _Status As LoggingElementStatus
        ''' <summary>
        ''' Setting the current value does nothing, and only Print to Committed is accepted; any
        ''' other change is reported and ignored.
        ''' </summary>
        Public Property Status As LoggingElementStatus
            Get
                Return _Status
            End Get
            Set(value As LoggingElementStatus)
                Try
                    If value = Me._Status Then
                    ElseIf Me._Status <> LoggingElementStatus.Print Or value <> LoggingElementStatus.Committed Then
                        Throw New ArgumentException("You may only change the status of a logging element if it is from Print to Committed.")
                    Else
                        Me._Status = value
                    End If
                Catch ex As Exception
                    M_Logging.RaiseLoggingError(exception:=ex)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' A Nothing log is reported and leaves the collection without an owner, so a later Commit
        ''' cannot reach PrintLines.
        ''' </summary>
        Public Sub New(ByVal log As Log)
            Try
                If log Is Nothing Then
                    Throw New InvalidOperationException("Log object is required when initializing a LogHeaderCollection.")
                Else
                    Me.log = log
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

#Region "Add ranges of headers"

        ''' <summary>
        ''' Names and values are separated by "*!*" and must split into the same number of pieces;
        ''' every value stays a string.
        ''' </summary>
        Public Sub AddRange(ByVal names As String, ByVal values As String, Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Me.AddRange(M_VBHelper.Split(names, {"*!*"}), M_VBHelper.Split(values, {"*!*"}), clear, commit)
        End Sub
        ''' <summary>
        ''' Headers whose name was refused are dropped without a separate error, so fewer headers
        ''' than names may be added.
        ''' </summary>
        Public Sub AddRange(ByVal names() As String, ByVal values() As Object, Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try
                If Not Me.IsCommittedException() Then
                    If names.Length <> values.Length Then
                        Throw New ArgumentException("Unable to add LogHeader elements.  Array lengths must match.")
                    Else
                        Dim logArgs As New List(Of LogHeader)
                        For i As Integer = 0 To (names.Length - 1)
                            ' A refused (blank or numeric) name leaves the header nameless; it is left out.
                            Dim logHeader As New LogHeader(names(i), values(i))
                            If logHeader.Name IsNot Nothing Then logArgs.Add(logHeader)
                        Next
                        Me.AddRange(logArgs.ToArray(), clear, commit)
                    End If
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' Each row must hold a name and a value, so the array needs exactly two columns. An empty
        ''' array leaves arraySize at -2 and is refused too. Only ArgumentException is caught here,
        ''' so a Nothing name cell throws NullReferenceException to the caller.
        ''' </summary>
        Public Sub AddRange(ByVal logHeaders As Object(,), Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try
                Dim logHeadersList As New List(Of Object())
                Dim arraySize As Integer = -1
                If Not M_Logging.Convert2DArrayToList(logHeaders, logHeadersList, arraySize) OrElse arraySize <> 2 Then
                    Throw New ArgumentException("Unable to add LogHeaders.  Each value must be an array with three positions.", "logHeaders")
                End If
                Dim logHeadersRay() As LogHeader = (From lhl As Object() In logHeadersList Select New LogHeader(lhl(0).ToString(), lhl(1))).ToArray()
                Me.AddRange(logHeadersRay, clear, commit)
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' Items are appended directly, without the duplicate-name check that Add performs. Clear
        ''' runs first when asked, and Commit last.
        ''' </summary>
        Public Sub AddRange(ByVal logHeaders() As LogHeader, Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try
                If Not Me.IsCommittedException() Then
                    If clear Then
                        Me.Clear()
                    End If
                    Me.items.AddRange(logHeaders)
                    If commit Then
                        Me.Commit()
                    End If
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' Committing again after more headers are added sets Print once more, and PrintHeaders
        ''' then writes only the headers not yet Printed.
        ''' </summary>
        Public Sub Commit()
            If Not Me.IsCommittedException() Then
                Me._Status = LoggingElementStatus.Print
                Me.log.PrintLines()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' A LogHeader is found by list lookup, numeric text is taken as a position and any other
        ''' text is matched by name, trimmed and ignoring case. The position is not range-checked,
        ''' so "7" returns True even in a list of two.
        ''' </summary>
        Protected Function TryGetIndexOfField(ByVal field As Object, ByRef index As Integer) As Boolean
            index = -1
            If field Is Nothing Then
                Return False
            ElseIf TypeOf field Is LogHeader Then
                index = Me.items.IndexOf(field)
                Return (index <> -1)
            ElseIf IsNumeric(field) AndAlso M_Logging.TryParseInteger(field.ToString(), index) Then
                Return True
            Else
                index = Me.items.FindIndex(Function(i) i.Name.Trim.ToUpper = field.ToString.Trim.ToUpper)
                Return (index <> -1)
            End If
        End Function
        Protected Function IsCommittedException() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Both Print and Committed count as committed.
        ''' </summary>
        Public Function IsCommitted() As Boolean
            Return Me.Status <> LoggingElementStatus.None
        End Function

#Region "IList Implementation"

        ''' <summary>
        ''' errorMessage must come in empty, since the protected Add writes it only on a duplicate.
        ''' The header passed back is the parsed instance, while Add stores a separate new one, so
        ''' marking one Printed does not affect the other. True is returned only when no message was
        ''' produced.
        ''' </summary>
        Protected Friend Function AddFromString(ByVal line As String, ByRef errorMessage As String, Optional ByRef header As LogHeader = Nothing) As Boolean
            header = Nothing
            Dim parseSuccess As Boolean = LogHeader.FromString(line, header)
            Me.Add(header.Name, header.Value, errorMessage)
            If Not parseSuccess Then
                errorMessage = String.Format("Invalid header string positions: {0}{1}{2}", line, If(errorMessage = "", "", vbNewLine), errorMessage)
            End If
            Return errorMessage = ""
        End Function
        ''' <summary>
        ''' Duplicates are detected by trimmed name, ignoring case, so "Site" and " SITE" clash.
        ''' </summary>
        Public Sub Add(ByVal item As LogHeader) Implements ICollection(Of LogHeader).Add
            Try
                If Not Me.IsCommittedException Then
                    If Not Me.items.Exists(Function(i) i.Name.Trim.ToUpper = item.Name.Trim.ToUpper) Then
                        Me.items.Add(item)
                    Else
                        Throw New ArgumentException("Unable to add LogHeader.  A LogHeader with this name already exists: " & item.Name, "Name")
                    End If
                End If
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        Public Sub Add(ByVal name As String, ByVal value As Object)
            Try
                Dim errorMessage As String = ""
                Me.Add(name, value, errorMessage)
                If errorMessage <> "" Then
                    Throw New ArgumentException(errorMessage)
                End If
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' A numeric name counts as an existing position, so "5" produces the already-exists
        ''' message rather than the numeric-name error.
        ''' </summary>
        Protected Sub Add(ByVal name As String, ByVal value As Object, ByRef errorMessage As String)
            Dim index As Integer = -1
            If Not Me.TryGetIndexOfField(name, index) Then
                Me.Add(New LogHeader(name, value))
            Else
                errorMessage = "Unable to add LogHeader.  A LogHeader with this name already exists: " & name
            End If
        End Sub
        Public Sub Clear() Implements ICollection(Of LogHeader).Clear
            If Not Me.IsCommittedException() Then
                Me.items.Clear()
            End If
        End Sub
        Public Overloads Function Contains(ByVal item As LogHeader) As Boolean Implements ICollection(Of LogHeader).Contains
            Return Me.items.Contains(item)
        End Function
        ''' <summary>
        ''' Numeric text counts as a position, so it returns True without checking the count.
        ''' </summary>
        Public Overloads Function Contains(ByVal field As String) As Boolean
            Dim index As Integer = -1
            Return Me.TryGetIndexOfField(field, index)
        End Function
        Protected Sub CopyTo(ByVal array() As LogHeader, ByVal arrayIndex As Integer) Implements ICollection(Of LogHeader).CopyTo
            Throw New NotImplementedException
        End Sub
        Public ReadOnly Property Count As Integer Implements ICollection(Of LogHeader).Count
            Get
                Return Me.items.Count
            End Get
        End Property
        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of LogHeader).IsReadOnly
            Get
                Return False
            End Get
        End Property
        Public Overloads Function Remove(ByVal item As LogHeader) As Boolean Implements ICollection(Of LogHeader).Remove
            If Me.IsCommittedException() Then
                Return False
            Else
                Return Me.items.Remove(item)
            End If
        End Function
        Public Overloads Function Remove(ByVal field As String) As Boolean
            Dim index As Integer = -1
            If Me.TryGetIndexOfField(field, index) Then
                Return Me.Remove(items(index))
            Else
                Return False
            End If
        End Function
        Public Overloads Function IndexOf(ByVal item As LogHeader) As Integer Implements IList(Of LogHeader).IndexOf
            Return Me.items.IndexOf(item)
        End Function
        ''' <summary>
        ''' Returns -1 when no name matches; numeric text comes back as the parsed number.
        ''' </summary>
        Public Overloads Function IndexOf(ByVal field As String) As Integer
            Dim index As Integer = -1
            Me.TryGetIndexOfField(field, index)
            Return index
        End Function
        Public Sub Insert(ByVal index As Integer, ByVal item As LogHeader) Implements IList(Of LogHeader).Insert
            If Not Me.IsCommittedException() Then
                Me.items.Insert(index, item)
            End If
        End Sub
        ''' <summary>
        ''' An existing header with the same name is removed first, and the index then counts the
        ''' remaining items: with A, B, C, inserting "A" at 2 gives B, C, A.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal name As String, ByVal value As Object)
            If Not Me.IsCommittedException() Then
                Dim findex As Integer = -1
                If Me.TryGetIndexOfField(name, findex) Then
                    Me.RemoveAt(findex)
                End If
                Me.Insert(index, New LogHeader(name, value))
            End If
        End Sub
        Private Property ListItem(ByVal index As Integer) As LogHeader Implements IList(Of LogHeader).Item
            Get
                Return Me.items(index)
            End Get
            Set(value As LogHeader)
                If Not Me.IsCommittedException Then
                    Me.items(index) = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Returns the header's value, not the header, and Nothing when no header matches.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal field) As Object
            Get
                Dim index As Integer = -1
                If Me.TryGetIndexOfField(field, index) Then
                    Return Me.items(index).Value
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of LogHeader).RemoveAt
            If Not Me.IsCommittedException() Then
                Me.items.RemoveAt(index)
            End If
        End Sub
        ''' <summary>
        ''' Enumerates the underlying list directly, so the list must not change during a For Each
        ''' such as the one in PrintHeaders.
        ''' </summary>
        Protected Friend Function GetEnumerator() As IEnumerator(Of LogHeader) Implements IEnumerable(Of LogHeader).GetEnumerator
            Return DirectCast(Me.items.GetEnumerator(), IEnumerator(Of LogHeader))
        End Function

        Protected Friend Function GetNonGenericEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return DirectCast(Me.items.GetEnumerator(), System.Collections.IEnumerator)
        End Function

#End Region

    End Class
    Partial Public Class LogLine
        ''' <summary>
        ''' The owning Log, and one value per LogLineParameter for the line being built.
        ''' </summary>
        Public Property Log As Log
        Private items As Dictionary(Of LogLineParameter, Object)
    End Class

    ''' <summary>
    ''' Describes one column of a log line: its name, the LogDataType its values are converted to,
    ''' and a grouped flag written with it.
    ''' </summary>
    Public Class LogLineParameter
        Protected _Name As String
        Public ReadOnly Property Name As String
            Get
                Return Me._Name
            End Get
        End Property
        Protected _DataType As LogDataType
        Public ReadOnly Property DataType As LogDataType
            Get
                Return Me._DataType
            End Get
        End Property
        Protected _Grouped As Boolean
        Public ReadOnly Property Grouped As Boolean
            Get
                Return Me._Grouped
            End Get
        End Property

        ''' <summary>
        ''' As with LogHeader, a refused name leaves Name Nothing, and the AddRange loops drop the
        ''' parameter.
        ''' </summary>
        Public Sub New(ByVal name As String, Optional ByVal dataType As LogDataType = LogDataType.StringValue, Optional ByVal grouped As Boolean = False)
            Try
                If name.Trim = "" Then
                    Throw New ArgumentException("Unable to create Log Line Parameter.  Name may not be blank.")
                ElseIf IsNumeric(name) Then
                    Throw New ArgumentException("Unable to create Log Line Parameter.  Name may not be numeric.")
                Else
                    Me._Name = name
                    Me._DataType = dataType
                    Me._Grouped = grouped
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

        Public Overrides Function ToString() As String
            ' Example: an integer parameter "Qty" that is not grouped becomes
            ' "10\\\Qty:::1:::False".
            Return String.Format("10\\\{0}:::{1}:::{2}", Me.Name, CInt(Me.DataType), Me.Grouped)
        End Function
        ''' <summary>
        ''' Exactly three pieces are expected: the name, the data type as a number or a name, and
        ''' True or False. When a piece fails to parse, the parameter is still created with
        ''' StringValue or False and False is returned, as "Qty:::1:::True" gives an integer grouped
        ''' parameter but "Qty:::1" gives a string one. Enum.TryParse accepts any integer, so "9" is
        ''' taken as a type value.
        ''' </summary>
        Friend Shared Function FromString(ByVal text As String, ByRef logLineParameter As LogLineParameter) As Boolean
            Dim items As String() = M_VBHelper.Split(text, {":::"})
            Dim name As String = items(0)
            Dim dataType As LogDataType = LogDataType.StringValue
            Dim grouped As Boolean = False
            Dim success As Boolean = True
            If items.Length = 3 Then
                If Not [Enum].TryParse(items(1), True, dataType) Then
                    success = False
                End If
                If Not Boolean.TryParse(items(2), grouped) Then
                    success = False
                End If
            Else
                success = False
            End If
            logLineParameter = New LogLineParameter(name, dataType, grouped)
            Return success
        End Function
        ''' <summary>
        ''' Converts a raw value to the parameter's type, leaving valueOut Nothing and returning
        ''' False on failure. Strings always succeed, with Nothing becoming empty text. Booleans
        ''' accept True/False text or the integers 0 and 1, so "2" fails. Integers go through
        ''' TryParseInteger, whose CInt uses banker's rounding: "2.5" gives 2 and "3.5" gives 4.
        ''' Doubles and dates follow the current culture.
        ''' </summary>
        Protected Friend Function TrySetValue(ByVal valueIn As Object, ByRef valueOut As Object) As Boolean
            Dim success As Boolean = False
            Dim field As String = If(valueIn Is Nothing, "", valueIn.ToString)
            valueOut = Nothing
            Dim valueInt As Integer = 0
            Dim valueBoolean As Boolean = False
            Dim valueDouble As Double = 0
            Dim valueDateTime As DateTime = #1/1/1900#
            Select Case Me.DataType
                Case LogDataType.StringValue
                    success = True
                    valueOut = field
                Case LogDataType.BooleanValue
                    If Boolean.TryParse(field, valueBoolean) Then
                        success = True
                        valueOut = valueBoolean
                    ElseIf M_Logging.TryParseInteger(field, valueInt) Then
                        If valueInt = 0 Or valueInt = 1 Then
                            success = True
                            valueOut = (valueInt <> 0)
                        End If
                    End If
                Case LogDataType.IntegerValue
                    If M_Logging.TryParseInteger(field, valueInt) Then
                        success = True
                        valueOut = valueInt
                    End If
                Case LogDataType.DoubleValue
                    If Double.TryParse(field, valueDouble) Then
                        success = True
                        valueOut = valueDouble
                    End If
                Case LogDataType.DateTimeValue
                    If DateTime.TryParse(field, valueDateTime) Then
                        success = True
                        valueOut = valueDateTime
                    ElseIf field.Trim().Length = 8 AndAlso Regex.Match(field.Trim, "^\d{8}$").Value <> "" Then
                        success = True
                        valueOut = DateSerial(CInt(Left(field.Trim, 4)), CInt((field.Trim.Substring(4, 2))), CInt(Right(field.Trim, 2)))
                    ElseIf field.Trim().Length = 6 AndAlso Regex.Match(field.Trim, "^\d{6}$").Value <> "" Then
                        success = True
                        valueOut = TimeSerial(CInt(Left(field.Trim, 2)), CInt((field.Trim.Substring(2, 2))), CInt(Right(field.Trim, 2)))
                    End If
            End Select
            Return success
        End Function
    End Class
    ''' <summary>
    ''' A list of LogLineParameter kept by the Log. Unlike headers, it is locked once committed:
    ''' every change after Commit is reported and refused.
    ''' </summary>
    Public Class LogLineParameterCollection
        Implements IList(Of LogLineParameter)

        Protected log As Log
        Protected items As New List(Of LogLineParameter)
        Protected _Status As LoggingElementStatus = LoggingElementStatus.None
        Public Property Status As LoggingElementStatus
            Get
                Return _Status
            End Get
            Set(value As LoggingElementStatus)
                Try
                    If value = Me._Status Then
                    ElseIf Me._Status <> LoggingElementStatus.Print Or value <> LoggingElementStatus.Committed Then
                        Throw New ArgumentException("You may only change the status of a logging element if it is from Print to Committed.")
                    Else
                        Me._Status = value
                    End If
                Catch ex As Exception
                    M_Logging.RaiseLoggingError(exception:=ex)
                End Try
            End Set
        End Property

        Public Sub New(ByVal log As Log)
            Try
                If log Is Nothing Then
                    Throw New InvalidOperationException("Log object is required when initializing a LogLineParameterCollection.")
                Else
                    Me.log = log
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub

#Region "Add ranges of parameters"

        ''' <summary>
        ''' Each type name is trimmed, uppercased and stripped of "VALUE", which is then added back,
        ''' so "integer" and "IntegerValue" both become INTEGERVALUE while "int" becomes INTVALUE
        ''' and is refused. Numeric text is passed through unchanged. Grouped pieces must parse as
        ''' True or False, ignoring case.
        ''' </summary>
        Public Sub AddRange(ByVal names As String, ByVal types As String, ByVal grouped As String, Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try
                Dim dataTypeNames As String() = (From dtn In M_VBHelper.Split(types, {"*!*"}) Select If(IsNumeric(dtn), dtn, Replace(dtn.Trim.ToUpper, "VALUE", "") & "VALUE")).ToArray
                Dim grouping As String() = M_VBHelper.Split(grouped, {"*!*"})
                If (dataTypeNames.ToList).Exists(Function(i) Not M_Logging.TryParseEnum(i, True, LogDataType.StringValue)) Then
                    Throw New ArgumentException("Invalid data type values given.", "types")
                End If
                If (grouping.ToList).Exists(Function(i) Not Boolean.TryParse(i, False)) Then
                    Throw New ArgumentException("Invalid boolean grouped value given.", "grouped")
                End If
                Dim dataTypes As LogDataType() = (From dtn As String In dataTypeNames Select CType([Enum].Parse(GetType(LogDataType), dtn, True), LogDataType)).ToArray()
                Dim groupedArray As Boolean() = (From grp As String In grouping Select Boolean.Parse(grp)).ToArray()
                Me.AddRange(M_VBHelper.Split(names, {"*!*"}), dataTypes, groupedArray, clear, commit)
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' A missing grouped array is replaced by one of the same length holding all False; names,
        ''' types and flags must then have equal lengths.
        ''' </summary>
        Public Sub AddRange(ByVal names() As String, ByVal dataTypes() As LogDataType, Optional ByVal grouped() As Boolean = Nothing, Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try
                If Not Me.IsCommittedException() Then
                    If grouped Is Nothing Then
                        ReDim grouped(names.Length - 1)
                    End If
                    If names.Length <> dataTypes.Length OrElse names.Length <> grouped.Length Then
                        Throw New ArgumentException("Unable to add LogLineParameter elements.  Array lengths must match.")
                    Else
                        Dim logArgs As New List(Of LogLineParameter)
                        For i As Integer = 0 To (names.Length - 1)
                            ' A refused (blank or numeric) name leaves the parameter nameless; it is left out.
                            Dim logLineParameter As New LogLineParameter(names(i), dataTypes(i), grouped(i))
                            If logLineParameter.Name IsNot Nothing Then logArgs.Add(logLineParameter)
                        Next
                        Me.AddRange(logArgs.ToArray(), clear, commit)
                    End If
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' Each row is name, type, grouped, so exactly three columns are required, and the type
        ''' goes through the same normalization as the string overload. A Boolean cell passes the
        ''' grouped check because its ToString gives "True" or "False".
        ''' </summary>
        Public Sub AddRange(ByVal logLineParameters As Object(,), Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try
                Dim logLineParametersList As New List(Of Object())
                Dim arraySize As Integer = -1
                If Not M_Logging.Convert2DArrayToList(logLineParameters, logLineParametersList, arraySize) OrElse arraySize <> 3 Then
                    Throw New ArgumentException("Unable to add LogLineParameters.  Each value must be an array with three positions.", "logLineParameters")
                End If
                Dim dataTypeNames As String() = (From dtn As Object() In logLineParametersList Select If(IsNumeric(dtn(1)), dtn(1).ToString, Replace(dtn(1).ToString.Trim.ToUpper, "VALUE", "") & "VALUE")).ToArray
                Dim grouping As Object() = (From grp As Object() In logLineParametersList Select grp(2)).ToArray()
                If (dataTypeNames.ToList).Exists(Function(i) Not M_Logging.TryParseEnum(i.ToString, True, LogDataType.StringValue)) Then
                    Throw New ArgumentException("Invalid data type values given.", "types")
                End If
                If (grouping.ToList).Exists(Function(i) Not Boolean.TryParse(i.ToString, False)) Then
                    Throw New ArgumentException("Invalid boolean grouped value given.", "grouped")
                End If
                Dim logLineParametersRay() As LogLineParameter = (From llpl As Object() In logLineParametersList Select New LogLineParameter(llpl(0).ToString(), CType([Enum].Parse(GetType(LogDataType), If(IsNumeric(llpl(1)), llpl(1).ToString, Replace(llpl(1).ToString.Trim.ToUpper, "VALUE", "") & "VALUE"), True), LogDataType), Boolean.Parse(llpl(2).ToString))).ToArray
                Me.AddRange(logLineParametersRay, clear, commit)
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' As with headers, items are appended without the duplicate-name check, and commit prints
        ''' right away when the log already has a file.
        ''' </summary>
        Public Sub AddRange(ByVal LogLineParameters() As LogLineParameter, Optional ByVal clear As Boolean = False, Optional ByVal commit As Boolean = False)
            Try 
                If Not Me.IsCommittedException() Then
                    If clear Then
                        Me.Clear()
                    End If
                    Me.items.AddRange(LogLineParameters)
                    If commit Then
                        Me.Commit()
                    End If
                End If
            Catch ex As Exception
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' A second Commit is refused and reported, since the collection is locked from the first
        ''' one on.
        ''' </summary>
        Public Sub Commit()
            If Not Me.IsCommittedException() Then
                Me._Status = LoggingElementStatus.Print
                Me.log.PrintLines()
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Numeric text is taken as a position without a range check, and any other value is
        ''' matched by trimmed name, ignoring case.
        ''' </summary>
        Protected Friend Function TryGetIndexOfField(ByVal field As Object, ByRef index As Integer) As Boolean
            index = -1
            If field Is Nothing Then
                Return False
            ElseIf IsNumeric(field) AndAlso M_Logging.TryParseInteger(field.ToString(), index) Then
                Return True
            Else
                index = Me.items.FindIndex(Function(i) i.Name.Trim.ToUpper = field.ToString.Trim.ToUpper)
                Return (index <> -1)
            End If
        End Function
        ''' <summary>
        ''' Reports the refusal as well as returning True, so every changing member fails visibly
        ''' when InternalUse is true and silently otherwise.
        ''' </summary>
        Protected Function IsCommittedException() As Boolean
            If IsCommitted() Then
                M_Logging.RaiseLoggingError(Nothing, "Log parameters have already been committed for this log object.")
                Return True
            Else
                Return False
            End If
        End Function

        Public Function IsCommitted() As Boolean
            Return Me.Status <> LoggingElementStatus.None
        End Function

#Region "IList Implementation"

        ''' <summary>
        ''' The message from a duplicate name is kept, and a parse failure adds its own text in
        ''' front of it; True is returned only when no message remains.
        ''' </summary>
        Protected Friend Function AddFromString(ByVal line As String, ByRef errorMessage As String) As Boolean
            Dim item As LogLineParameter = Nothing
            Dim parseSuccess As Boolean = LogLineParameter.FromString(line, item)
            Me.Add(item.Name, item.DataType, item.Grouped, errorMessage)
            If Not parseSuccess Then
                errorMessage = String.Format("Unable to parse Log line parameter: {0}{1}{2}", line, If(errorMessage = "", "", vbNewLine), errorMessage)
            End If
            Return errorMessage = ""
        End Function
        Public Sub Add(ByVal item As LogLineParameter) Implements ICollection(Of LogLineParameter).Add
            Try
                If Not Me.IsCommittedException() Then
                    If Not Me.items.Exists(Function(i) i.Name.Trim.ToUpper = item.Name.Trim.ToUpper) Then
                        Me.items.Add(item)
                    Else
                        Throw New ArgumentException("Unable to add LogLineParamter.  A LogLineParameter with this name already exists: " & item.Name, "Name")
                    End If
                End If
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        ''' <summary>
        ''' A name already present, or numeric text that reads as a position, sets errorMessage and
        ''' raises an error, so the caller both gets the text and sees the error reported.
        ''' </summary>
        Public Sub Add(ByVal name As String, ByVal dataType As LogDataType, Optional ByVal grouped As Boolean = False, Optional ByRef errorMessage As String = Nothing)
            Dim index As Integer = -1
            Try
                If Not Me.TryGetIndexOfField(name, index) Then
                    errorMessage = ""
                    Me.Add(New LogLineParameter(name, dataType, grouped))
                    If errorMessage <> "" Then
                        Throw New ArgumentException(errorMessage)
                    End If
                Else
                    errorMessage = "Unable to add LogLineParamter.  A LogLineParameter with this name already exists: " & name
                    Throw New ArgumentException(errorMessage)
                End If
            Catch ex As ArgumentException
                M_Logging.RaiseLoggingError(exception:=ex)
            End Try
        End Sub
        Public Sub Clear() Implements ICollection(Of LogLineParameter).Clear
            If Not Me.IsCommittedException() Then
                Me.items.Clear()
            End If
        End Sub
        Public Overloads Function Contains(ByVal item As LogLineParameter) As Boolean Implements ICollection(Of LogLineParameter).Contains
            Return Me.items.Contains(item)
        End Function
        Public Overloads Function Contains(ByVal field As String) As Boolean
            Dim index As Integer = -1
            Return Me.TryGetIndexOfField(field, index)
        End Function
        Protected Sub CopyTo(ByVal array() As LogLineParameter, ByVal arrayIndex As Integer) Implements ICollection(Of LogLineParameter).CopyTo
            Throw New NotImplementedException
        End Sub
        Public ReadOnly Property Count As Integer Implements ICollection(Of LogLineParameter).Count
            Get
                Return Me.items.Count
            End Get
        End Property
        ''' <summary>
        ''' Reports read-only once committed, matching the refusals from IsCommittedException.
        ''' </summary>
        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of LogLineParameter).IsReadOnly
            Get
                Return Me.IsCommitted()
            End Get
        End Property
        Public Overloads Function Remove(ByVal item As LogLineParameter) As Boolean Implements ICollection(Of LogLineParameter).Remove
            If Me.IsCommittedException() Then
                Return False
            Else
                Return Me.items.Remove(item)
            End If
        End Function
        Public Overloads Function Remove(ByVal field As String) As Boolean
            Dim index As Integer = -1
            If Me.TryGetIndexOfField(field, index) Then
                Return Me.Remove(items(index))
            Else
                Return False
            End If
        End Function
        Public Overloads Function IndexOf(ByVal item As LogLineParameter) As Integer Implements IList(Of LogLineParameter).IndexOf
            Return Me.items.IndexOf(item)
        End Function
        Public Overloads Function IndexOf(ByVal field As String) As Integer
            Dim index As Integer = -1
            Me.TryGetIndexOfField(field, index)
            Return index
        End Function
        Public Sub Insert(ByVal index As Integer, ByVal item As LogLineParameter) Implements IList(Of LogLineParameter).Insert
            If Not Me.IsCommittedException() Then
                Me.items.Insert(index, item)
            End If
        End Sub
        ''' <summary>
        ''' Replaces any parameter with the same name, with the index counting the items left after
        ''' removal, as in the header overload.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal name As String, ByVal dataType As LogDataType, ByVal grouped As Boolean)
            If Not Me.IsCommittedException() Then
                Dim findex As Integer = -1
                If Me.TryGetIndexOfField(name, findex) Then
                    Me.RemoveAt(findex)
                End If
                Me.Insert(index, New LogLineParameter(name, dataType, grouped))
            End If
        End Sub
        Public Property Item(ByVal index As Integer) As LogLineParameter Implements IList(Of LogLineParameter).Item
            Get
                Return Me.items(index)
            End Get
            Set(value As LogLineParameter)
                If Not Me.IsCommittedException() Then
                    Me.items(index) = value
                End If
            End Set
        End Property
        Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of LogLineParameter).RemoveAt
            If Not Me.IsCommittedException() Then
                Me.items.RemoveAt(index)
            End If
        End Sub
        Protected Friend Function GetEnumerator() As IEnumerator(Of LogLineParameter) Implements IEnumerable(Of LogLineParameter).GetEnumerator
            Return DirectCast(Me.items.GetEnumerator(), IEnumerator(Of LogLineParameter))
        End Function

        Protected Friend Function GetNonGenericEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return DirectCast(Me.items.GetEnumerator(), System.Collections.IEnumerator)
        End Function

#End Region

    End Class

#End Region

#Region "Private methods"

    ''' <summary>
    ''' The enum type is taken from the boxed value already in result, so the caller must pass an
    ''' enum value, not Nothing. Any parse failure returns False, and on success result is
    ''' overwritten with the parsed value.
    ''' </summary>
    Private Function TryParseEnum(ByVal value As String, ByVal ignoreCase As Boolean, ByRef result As Object) As Boolean
        Try
            result = System.Enum.Parse(result.GetType(), value, ignoreCase)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Splits a two-dimensional array into one Object() per first-dimension row, with arraySize set
    ''' to the second-dimension length: a 3 by 2 array gives three rows of two. An empty first
    ''' dimension leaves arraySize at -2 and still returns True, which the callers' size checks then
    ''' refuse.
    ''' </summary>
    Private Function Convert2DArrayToList(ByVal array(,) As Object, ByRef results As List(Of Object()), ByRef arraySize As Integer) As Boolean
        arraySize = -2
        results = New List(Of Object())
        For y As Integer = 0 To (array.GetLength(0) - 1)
            If arraySize = -2 Then
                arraySize = array.GetLength(1)
            ElseIf arraySize <> array.GetLength(1) Then
                arraySize = -1
                Exit For
            End If
            Dim result As Object() = New Object((arraySize - 1)) {}
            For x As Integer = 0 To (arraySize - 1)
                result(x) = array(y, x)
            Next
            results.Add(result)
        Next
        If arraySize = -1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Errors are reported only when InternalUse is true, pausing first when a debugger is
    ''' attached; otherwise they are dropped and the calling code carries on.
    ''' </summary>
    Private Sub RaiseLoggingError(Optional ByVal exception As Exception = Nothing, Optional ByVal errorMessage As String = "")
        If InternalUse() Then
            If InIDE() Then
                Stop
            End If
            M_LoggingHelper.RaiseException(exception, errorMessage, M_LoggingHelper.DebugLevelType.ErrorCritical, Nothing, "RaiseLoggingError", "D:\Projects\BOM_Reschedule\Working Copy\BOM_WO_Compare\BOM_WO_Compare\PELDERIXData\M_Logging.vb", 3386)
        End If
    End Sub

    ''' <summary>
    ''' Uses Directory.GetFiles wildcards. The first failure stops the loop and is reported, and
    ''' files deleted before it stay deleted.
    ''' </summary>
    Private Sub DeleteFiles(sDirectory As String, sPattern As String)
        Try
            Dim file As String
            For Each file In IO.Directory.GetFiles(sDirectory, sPattern)
                IO.File.Delete(file)
            Next
        Catch ex As Exception
            RaiseLoggingError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Trims spaces and removes every trailing backslash, so "dir\\" becomes "dir" and Nothing
    ''' becomes empty text; callers then add a single backslash themselves.
    ''' </summary>
    Private Function FDir(ByVal fileDir As String) As String
        Return Regex.Replace(Trim(If(fileDir Is Nothing, "", fileDir)), "\\*$", "")
    End Function
    ''' <summary>
    ''' With Multiline the field must start a line, after optional spaces, and the value runs to the
    ''' end of that line without its trailing whitespace, so "USER::abc " gives "abc". A CR before
    ''' the line break counts as that whitespace. The first match wins, and fieldName is placed in
    ''' the pattern unescaped.
    ''' </summary>
    Private Function GetLaunchFileVal(ByVal text As String, ByVal fieldName As String) As String
        Dim pattern As String = String.Format("(?<=^\s*{0}::).*?(?=\s*$)", fieldName)
        Dim fieldMatch As Match = System.Text.RegularExpressions.Regex.Match(text, pattern, (System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase))
        If fieldMatch.Success Then
            Return fieldMatch.Value
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Unless alwaysIncludeIncrement is set, the name without a number is tried first; after that
    ''' the separator and 1, 2, 3 and so on are tried until a file does not exist. Example:
    ''' directory d, name B, extension glog and separator "--" with B--1.glog present gives
    ''' d\B--2.glog. Any exception returns empty text.
    ''' </summary>
    Private Function GetIncrementedFilePath(ByVal fileDir As String, ByVal fileName As String, ByVal fileExt As String, Optional ByVal incrementSeperator As String = "-", Optional ByVal alwaysIncludeIncrement As Boolean = False) As String
        Try
            Dim testFilePath As String = String.Format("{0}\{1}[[INC]]", FDir(fileDir), fileName)
            If fileExt.Trim() <> "" Then
                testFilePath &= "." & fileExt
            End If
            Dim testNextFile As String = If(alwaysIncludeIncrement, "", Replace(testFilePath, "[[INC]]", ""))
            Dim index As Integer = 0
            While (testNextFile = "" OrElse IO.File.Exists(testNextFile))
                index += 1
                testNextFile = Replace(testFilePath, "[[INC]]", (incrementSeperator & index.ToString()))
            End While
            Return testNextFile
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Decided once per process by the Static fields: true when USERDOMAIN equals either of two
    ''' fixed domain names, ignoring case, or when a debugger is attached at the first call;
    ''' attaching one later does not change the result.
    ''' </summary>
    Private Function InternalUse() As Boolean
        Static bInternal As Boolean

        Static bInternalChecked As Boolean = False

        If Not bInternalChecked Then
            bInternalChecked = True
            If UCase(Environment.GetEnvironmentVariable("USERDOMAIN") & "") = "PELNETEC" Then
                bInternal = True
            ElseIf UCase(Environment.GetEnvironmentVariable("USERDOMAIN") & "") = "PELDERIX" Then
                bInternal = True
            ElseIf InIDE() Then
                bInternal = True
            Else
                bInternal = False
            End If
        End If
        Return bInternal
    End Function
    Private Function InIDE() As Boolean
        Return System.Diagnostics.Debugger.IsAttached
    End Function

    ''' <summary>
    ''' Any read error, including a missing file, gives empty text, which LaunchFilePathChanged
    ''' treats as nothing to load.
    ''' </summary>
    Private Function FileToString(ByVal filePath As String) As String
        Dim fileData As String = ""
        Try
            Using sr As New System.IO.StreamReader(filePath)
                fileData = sr.ReadToEnd()
            End Using
        Catch ex As Exception
            fileData = ""
        End Try
        Return fileData
    End Function
    ''' <summary>
    ''' Returns False rather than throwing when either path is blank, the source is missing, the
    ''' target already exists or the move itself fails; an existing file is never overwritten.
    ''' </summary>
    Private Function MoveFile(ByVal sourceFile As String, ByVal targetFile As String) As Boolean
        Dim success As Boolean = True
        Try
            If sourceFile Is Nothing OrElse sourceFile.Trim = "" Then
                success = False
            ElseIf targetFile Is Nothing OrElse targetFile.Trim = "" Then
                success = False
            ElseIf Not IO.File.Exists(sourceFile.Trim()) Then
                success = False
            ElseIf IO.File.Exists(targetFile.Trim()) Then
                success = False
            Else
                IO.File.Move(sourceFile, targetFile)
            End If
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function
    ''' <summary>
    ''' IsNumeric screens the value first, and CInt then rounds to even and throws on overflow, so
    ''' "3000000000" returns False and result keeps its incoming value.
    ''' </summary>
    Private Function TryParseInteger(ByVal value As Object, ByRef result As Integer) As Boolean
        Dim success As Boolean = False
        If value IsNot Nothing AndAlso IsNumeric(value) Then
            Try
                result = CInt(value)
                success = True
            Catch ex As Exception
                success = False
            End Try
        End If
        Return success
    End Function

#End Region

End Module
