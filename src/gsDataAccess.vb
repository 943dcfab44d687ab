Public Class gsDataAccess
    Implements IDisposable

    ''' <summary>
    ''' Its characters are paired by position with the pieces DecryptString decodes: piece i uses
    ''' character i, so this string's length bounds how many pieces can be decoded.
    ''' </summary>
    Protected Const sKey As String = "YOUR_DECRYPTION_KEY"

    ''' <summary>
    ''' Instance-level lock taken around command creation, fills, executes, BeginTransaction and
    ''' Commit; being Friend, other code in the assembly can take it too, but it does not coordinate
    ''' separate instances such as those made by Copy.
    ''' </summary>
    Friend executeLock As Object = New Object

    ''' <summary>
    ''' Selects both the connection-string template in UpdateConnectionString and the factory name
    ''' in UpdateDBProvider; UpdateDBProvider treats any value other than SqlServer as Pervasive.
    ''' </summary>
    Public Enum ProviderType
        Pervasive = 0
        SqlServer = 1
    End Enum

    ''' <summary>
    ''' Input to GetDBType(PervasiveDataType); members take implicit values from 0 upward in
    ''' declared order, each member has a case there, and only an integer cast from outside that
    ''' range falls to the DbType.String default.
    ''' </summary>
    Public Enum PervasiveDataType
        [BFloat4]
        [BFloat8]
        [BigInt]
        [Binary]
        [Bit]
        [CharType]       '.Char
        [Currency]
        [DateType]       '.Date
        [DateTime]
        [DecimalType]    '.Decimal
        [DoubleType]     '.Double
        [Float]
        [Identity]
        [IntegerType]    '.Integer
        [LongVarBinary]
        [LongVarChar]
        [Money]
        [Numeric]
        [NumericSA]            'Numeric SDK_APPEND_TRAILING_BLANK
        [NumericSLB]           'Numeric SDK_INCLUDE_LEADING_BLANK
        [NumericSLS]           'Numeric SDK_INCLUDE_LEADING_SIGN
        [NumericSTB]           'Numeric SDK_INCLUDE_TRAILING_BLANK
        [NumericSTS]           'Numeric SDK_INCLUDE_TRAILING_SIGN
        [Real]
        [SmallIdentity]
        [SmallInt]
        [Time]
        [Timestamp]
        [TinyInt]
        [UBigInt]
        [UIntegerType]   '.Unsigned Integer
        [UniqueIdentifier]
        [USmallInt]
        [UTinyInt]
        [VarChar]        '.Varying Character
    End Enum

    ''' <summary>
    ''' A single choice of which DbCommandBuilder Get...Command method GetCommandBuilderCommand
    ''' calls, unlike the combinable CommandType below.
    ''' </summary>
    Public Enum CommandBuilderType
        [Insert]
        [Update]
        [Delete]
    End Enum

    ''' <summary>
    ''' Bit flags tested one by one in AutoPopulateAdapterCommands with And; All (7) is Insert Or
    ''' Update Or Delete, and for example Insert Or Delete (5) builds only those two commands,
    ''' leaving UpdateCommand as it is.
    ''' </summary>
    <Flags()>
    Public Enum CommandType
        [None] = 0
        [Insert] = 1
        [Update] = 2
        [Delete] = 4
        [All] = 7
    End Enum

#Region "Properties"

    ''' <summary>
    ''' ServerName, DatabaseName, User, Password and AppendConnectionString all feed the connection
    ''' string: their setters go through PropertyChanged to UpdateConnectionString, so
    ''' ConnectionString changes as soon as any of them is assigned.
    ''' </summary>
    Public Property ServerName As String
        Get
            Return _ServerName
        End Get
        Set(value As String)
            _ServerName = value
            PropertyChanged("ServerName")
        End Set
    End Property
    ''' <summary>
    ''' Backing fields are Protected, so a subclass writing them directly skips PropertyChanged and
    ''' leaves ConnectionString and DbProviderFactory as they were.
    ''' </summary>
    Protected _ServerName As String

    Public Property DatabaseName As String
        Get
            Return _DatabaseName
        End Get
        Set(value As String)
            _DatabaseName = value
            PropertyChanged("DatabaseName")
        End Set
    End Property
    Protected _DatabaseName As String

    Public Property User As String
        Get
            Return _User
        End Get
        Set(value As String)
            _User = value
            PropertyChanged("User")
        End Set
    End Property
    Protected _User As String

    Public Property Password As String
        Get
            Return _Password
        End Get
        Set(value As String)
            _Password = value
            PropertyChanged("Password")
        End Set
    End Property
    Protected _Password As String

    ''' <summary>
    ''' Assigning Provider rebuilds the connection string with the new template and resolves the
    ''' matching factory, so this is the setter that makes a freshly flushed object able to open.
    ''' </summary>
    Public Property Provider As ProviderType
        Get
            Return _ProviderType
        End Get
        Set(value As ProviderType)
            _ProviderType = value
            PropertyChanged("Provider")
        End Set
    End Property
    Protected _ProviderType As ProviderType

    ''' <summary>
    ''' Appended verbatim to the template; the Pervasive template ends in a semicolon but the
    ''' SqlServer one does not, so with SqlServer the appended text needs its own leading semicolon.
    ''' The setter is Friend, so only code in this assembly assigns it.
    ''' </summary>
    Public Property AppendConnectionString As String
        Get
            Return _AppendConnectionString
        End Get
        Friend Set(value As String)
            _AppendConnectionString = value
            PropertyChanged("AppendConnectionString")
        End Set
    End Property
    Protected _AppendConnectionString As String

    ''' <summary>
    ''' Its own change triggers nothing; a value assigned here directly lasts only until server,
    ''' database, user, password, append text or provider is next set, since each of those rebuilds
    ''' it from the parts.
    ''' </summary>
    Public Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set(value As String)
            _ConnectionString = value
            PropertyChanged("ConnectionString")
        End Set
    End Property
    Protected _ConnectionString As String

    Public Property ConnectionTimeout As Integer
        Get
            Return _ConnectionTimeout
        End Get
        Set(value As Integer)
            _ConnectionTimeout = value
            PropertyChanged("ConnectionTimeout")
        End Set
    End Property
    Protected _ConnectionTimeout As Integer

    ''' <summary>
    ''' Applied to commands made by GetCommand(query, connection) and to new commands created by
    ''' EnsureCommandConnectionOpen; the public GetCommand(query) does not set it.
    ''' </summary>
    Public Property CommandTimeout As Integer
        Get
            Return _CommandTimeout
        End Get
        Set(value As Integer)
            _CommandTimeout = value
            PropertyChanged("CommandTimeout")
        End Set
    End Property
    Protected _CommandTimeout As Integer

    ''' <summary>
    ''' True means the single Connection field is reused and stays open between calls;
    ''' OpenConnection() turns it on, CloseConnection and Flush turn it off, and
    ''' EnsureConnectionClosed reads it to decide whether to dispose.
    ''' </summary>
    Public Property MaintainConnectionState As Boolean
        Get
            Return _MaintainConnectionState
        End Get
        Set(value As Boolean)
            _MaintainConnectionState = value
            PropertyChanged("MaintainConnectionState")
        End Set
    End Property
    Protected _MaintainConnectionState As Boolean

    ''' <summary>
    ''' Resolved by UpdateDBProvider whenever Provider is assigned; Flush leaves it Nothing. Only
    ''' GetConnection resolves it lazily, so GetCommand, GetDataAdapter, GetCommandBuilder and
    ''' EnsureCommandConnectionOpen (for a new command) need Provider set, or a connection opened,
    ''' beforehand.
    ''' </summary>
    Protected Property DbProviderFactory As Data.Common.DbProviderFactory
        Get
            Return _DbProviderFactory
        End Get
        Set(value As Data.Common.DbProviderFactory)
            _DbProviderFactory = value
            PropertyChanged("DbProviderFactory")
        End Set
    End Property
    Protected _DbProviderFactory As Data.Common.DbProviderFactory

    ''' <summary>
    ''' The persistent connection, created by OpenConnection only while MaintainConnectionState is
    ''' True; FlushConnection() closes, disposes and clears it.
    ''' </summary>
    Protected Property Connection As Data.Common.DbConnection
        Get
            Return _Connection
        End Get
        Set(value As Data.Common.DbConnection)
            _Connection = value
            PropertyChanged("Connection")
        End Set
    End Property
    Protected _Connection As Data.Common.DbConnection

#End Region

#Region "Initialization / Destruction"

    'Constructors
    Sub New()
        ' Flush sets the defaults (120-second timeouts, Pervasive provider) but ends with
        ' DbProviderFactory Nothing, so an object made this way gets its factory only when
        ' Provider is set or a connection is first requested.
        Flush()
    End Sub

    ''' <summary>
    ''' Each assignment below rebuilds the connection string and the Provider assignment also
    ''' resolves the factory, so the object comes out ready to open; the timeouts are stored last
    ''' and do not touch the string.
    ''' </summary>
    Sub New(ByVal serverName As String, ByVal databaseName As String, ByVal user As String, ByVal password As String, ByVal provider As ProviderType, Optional ByVal connectionTimeout As Integer = 120, Optional ByVal commandTimeout As Integer = 120, Optional ByVal appendProperties As String = "")
        Try
            'Avoid exception as we are explicitly setting all these below.
            Call Flush() 'Initialize

            Me.ServerName = serverName
            Me.DatabaseName = databaseName
            Me.User = user
            Me.Password = password
            Me.Provider = provider
            Me.AppendConnectionString = appendProperties
            Me.ConnectionTimeout = connectionTimeout
            Me.CommandTimeout = commandTimeout

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Releases only the connection; the settings and MaintainConnectionState stay, so a disposed
    ''' object can still open a new connection on its next call.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Call FlushConnection()
    End Sub

#End Region

#Region "Initialization from settings"

    ''' <summary>
    ''' Receives each property setter's name; trimming and upper-casing make the match
    ''' case-insensitive, e.g. "Provider" and " provider " both reach the Provider case. Timeouts,
    ''' ConnectionString, MaintainConnectionState, DbProviderFactory and Connection fall to Case
    ''' Else and change nothing else.
    ''' </summary>
    Protected Sub PropertyChanged(ByVal propertyName As String)

        Dim sName = propertyName.ToUpper.Trim
        Select Case sName
            Case "SERVERNAME", "DATABASENAME", "USER", "PASSWORD", "APPENDCONNECTIONSTRING"
                UpdateConnectionString()

            Case "PROVIDER"
                RefreshConnectionProvider()

            Case Else

                'Do nothing (Note that these values are reliant on the connection string, and if this changes these values will need to be updated.

        End Select

    End Sub

    ''' <summary>
    ''' Provider drives both the connection-string template and the factory name, so a provider
    ''' change redoes both; GetConnection also calls this to resolve a missing factory.
    ''' </summary>
    Private Sub RefreshConnectionProvider()

        Call UpdateConnectionString()
        Call UpdateDBProvider()

    End Sub

    ''' <summary>
    ''' Builds ConnectionString from the parts for the current Provider, or sets it empty when
    ''' server or database is blank. Example: server srv, database db, user u, password p with
    ''' SqlServer and append text ";Pooling=false" gives "Server=srv;Initial Catalog=db;User
    ''' ID=u;Password=p;Pooling=false"; with Pervasive it gives
    ''' "SERVERNAME=srv;SERVERDSN=db;UID=u;PWD=p;" followed by the append text.
    ''' </summary>
    Protected Sub UpdateConnectionString()

        Dim sConnection As String = ""

        ' In VB a Nothing string compares equal to "", so a Nothing server or database is treated
        ' as blank here.
        If Me.ServerName <> "" AndAlso Me.DatabaseName <> "" Then

            Select Case Provider
                Case ProviderType.Pervasive
                    sConnection = String.Format("SERVERNAME={0};SERVERDSN={1};UID={2};PWD={3};", Me.ServerName, Me.DatabaseName, Me.User, Me.Password)

                Case ProviderType.SqlServer
                    sConnection = String.Format("Server={0};Initial Catalog={1};User ID={2};Password={3}", Me.ServerName, Me.DatabaseName, Me.User, Me.Password)

            End Select

            ' Only an out-of-range Provider leaves the string empty at this point, and then the
            ' append text is not added either.
            If sConnection <> "" Then
                sConnection = sConnection & AppendConnectionString
            End If

        End If

        ' Goes through the setter, whose PropertyChanged case does nothing, so this does not
        ' recurse.
        Me.ConnectionString = sConnection

    End Sub

    ''' <summary>
    ''' Resolves the factory by invariant name from the registered providers; an unregistered name
    ''' makes GetFactory throw ArgumentException, which propagates to whoever assigned Provider.
    ''' </summary>
    Protected Sub UpdateDBProvider()

        Select Case Provider
            Case ProviderType.SqlServer
                DbProviderFactory = Data.Common.DbProviderFactories.GetFactory("System.Data.SqlClient")

            Case Else 'Default provider Pervasive
                DbProviderFactory = Data.Common.DbProviderFactories.GetFactory("Pervasive.Data.SqlClient")

        End Select

    End Sub

#Region "Global Common Access"

    ''' <summary>
    ''' Resets the object, then fills it for the Global Common database: server and database from
    ''' prompts or environment, credentials from encoded environment variables or a fallback pair,
    ''' and finally Provider, whose assignment rebuilds the connection string and resolves the
    ''' factory. No connection is opened.
    ''' </summary>
    Public Sub CreateGlobalCommonAccess(Optional ByVal connectionTimeout As Integer = 120, Optional ByVal commandTimeout As Integer = 120, Optional ByVal appendProperties As String = "")
        Try
            'Avoid exception as we are explicitly setting all these below.
            Call Flush() 'Initialize

            'Set connection variables
            Me.AppendConnectionString = appendProperties
            Me.ConnectionTimeout = connectionTimeout
            Me.CommandTimeout = commandTimeout

            ' Prompts only with a debugger attached and only when CDBSERVER or COMMONDB is blank;
            ' the prompts then ask for both even if one was set. Without a debugger the
            ' environment values are taken as they are, even when empty.
            If InIDE() AndAlso (String.IsNullOrWhiteSpace(GetEnvironmentVariable("CDBSERVER")) OrElse
                                String.IsNullOrWhiteSpace(GetEnvironmentVariable("COMMONDB"))) Then

                'Prompt user for required variables
                Me.ServerName = InputBox("Enter server name", "Server name", "dbserver.example")
                Me.DatabaseName = InputBox("Enter Global Common", "Common DB", "GLOBALCOMMON")

            Else
                'Use environment variables
                If Environment.GetEnvironmentVariable("CDBSERVERIP") <> "" Then
                    Me.ServerName = Environment.GetEnvironmentVariable("CDBSERVERIP")
                Else
                    Me.ServerName = Environment.GetEnvironmentVariable("CDBSERVER")
                End If

                Me.DatabaseName = Environment.GetEnvironmentVariable("COMMONDB")
            End If

            ' A blank database (unset COMMONDB, or an InputBox left empty or cancelled, which
            ' returns an empty string) falls back to GlobalCommon; a blank server has no fallback
            ' and leaves ConnectionString empty.
            If Me.DatabaseName = "" Then
                Me.DatabaseName = "GlobalCommon"
            End If

            ' A set COMMONEPPUSER means both it and COMMONEPPPASS are decoded with DecryptString;
            ' otherwise the fixed Master user and its paired password are used.
            If Environment.GetEnvironmentVariable("COMMONEPPUSER") <> "" Then
                Me.User = DecryptString(Environment.GetEnvironmentVariable("COMMONEPPUSER"))
                Me.Password = DecryptString(Environment.GetEnvironmentVariable("COMMONEPPPASS"))
            Else
                Me.User = "Master"
                Me.Password = "YOUR_PASSWORD"
            End If

            'Set assuming Pervasive
            Me.Provider = ProviderType.Pervasive

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shared shortcut: builds an empty instance and fills it with CreateGlobalCommonAccess; the
    ''' returned object has no open connection.
    ''' </summary>
    Public Shared Function GetGlobalCommonAccess(Optional ByVal connectionTimeout As Integer = 120, Optional ByVal commandTimeout As Integer = 120, Optional ByVal appendProperties As String = "") As gsDataAccess

        Dim daCon As New gsDataAccess
        daCon.CreateGlobalCommonAccess(connectionTimeout, commandTimeout, appendProperties)
        Return daCon

    End Function

#End Region

#Region "Global CCC Access"

    ''' <summary>
    ''' Creates a Global CCC value for the given coCode or launchFilePath given. If neither of these arre given the default Launchfile is presumed.
    ''' If the coCode is provided, it will be used extensively against the provided launchfile thereafter.
    ''' </summary>
    ''' <param name="coCode">An empty value will expect the co code to exist in the launchfule and be returned for the function. If a coCode is given, it will be used. EVERYWHERE, even if a different coCode exists in the provided launch file. If $securityfile:: is set in the launchfile, the coCode for the name will be used instead of the provided one if it exits in the securityfile. These rules are imperative for the functionality to remain unchanged.</param>
    ''' <param name="launchFilePath"></param>
    ''' <param name="connectionTimeout"></param>
    ''' <param name="commandTimeout"></param>
    ''' <param name="appendProperties"></param>
    Public Sub CreateGlobalCCCAccess(ByRef coCode As String, Optional ByVal launchFilePath As String = Nothing, Optional ByVal connectionTimeout As Integer = 120, Optional ByVal commandTimeout As Integer = 120, Optional ByVal appendProperties As String = "", Optional ByVal useGivenCoCode As Boolean = False)
        ' Fills the object for a company database in this order: launch text, company code,
        ' server, credentials, database name, provider, then a probe open that can switch to an
        ' alternate database name. coCode is ByRef, so the caller's variable ends up holding the
        ' company code actually used.
        Try

            Call Flush() 'Initialize

            'Set connection variables that do not require engineering
            Me.AppendConnectionString = appendProperties
            Me.ConnectionTimeout = connectionTimeout
            Me.CommandTimeout = commandTimeout

            Dim sText As String = Nothing
            ' Comparing with Nothing is also True for an empty string, so both Nothing and "" use
            ' M_Main.GetLaunchfileString; a path that FileExists rejects leaves sText Nothing.
            If launchFilePath = Nothing Then
                sText = M_Main.GetLaunchfileString(False)
            ElseIf FileExists(launchFilePath, Nothing) Then
                sText = File2String(launchFilePath)
            End If

            ' An empty text, including the empty string File2String returns after a read error,
            ' counts as missing: outside the debugger that raises ArgumentException, under it the
            ' code is prompted for unless useGivenCoCode is set with a non-empty coCode.
            If sText = Nothing Then
                If Not InIDE() Then
                    Throw New ArgumentException("Launch file path is empty or missing.")
                Else
                    If Not useGivenCoCode OrElse coCode = "" Then
                        coCode = InputBox("Enter Company Code", "Company Code", "ABC")
                    End If
                End If
            Else

                ' Unless a non-empty coCode is to be kept, the value after COMPANYCODE:: in the
                ' launch text replaces it; GetPE's %NF% result means the entry is absent. Example:
                ' a line COMPANYCODE::XY sets coCode to XY.
                If Not useGivenCoCode OrElse coCode = "" Then
                    coCode = GetPE(sText, "COMPANYCODE")
                    If coCode = "%NF%" Then Throw New ArgumentException("Launch file has no company code.")
                End If

            End If

            ' Outside the debugger CDBSERVER is used even if empty; under it the prompt appears
            ' only when CDBSERVER is blank. CDBSERVERIP is not consulted here, unlike in
            ' CreateGlobalCommonAccess.
            If Not InIDE() OrElse Not String.IsNullOrWhiteSpace(GetEnvironmentVariable("CDBSERVER")) Then
                Me.ServerName = Environment.GetEnvironmentVariable("CDBSERVER")
            Else
                Me.ServerName = InputBox("Enter server name", "Server name", "dbserver.example")
            End If

            ' Per-company credentials are looked up through daConC only when all three hold: the
            ' code differs from uApp.DefaultCoCode, daConC is not Nothing and useGivenCoCode is
            ' True. Single quotes in the code are doubled, so O'X is sent as 'O''X'.
            If uApp.DefaultCoCode <> coCode AndAlso daConC IsNot Nothing AndAlso useGivenCoCode Then
                Dim dt As DataTable = daConC.GetData("Select PUSER, PPASS from COMPANIES where CoCode='" & Replace(coCode, "'", "''") & "' and PUSER is not null and PPASS is not null and PUSER <> '' and PPASS <> ''")
                ' The first row with both columns filled wins and both values are decoded; with no
                ' such row the EPPUSER/EPPPASS environment pair, then the fixed Master pair, are
                ' used, the same order as the branch below.
                If dt.Rows.Count > 0 Then
                    Me.User = DecryptString(dt.Rows(0)("PUSER"))  'Getting PPASS from GLOBALCOMMON.COMPANIES base on CoCode.
                    Me.Password = DecryptString(dt.Rows(0)("PPASS"))
                ElseIf Environment.GetEnvironmentVariable("EPPUSER") <> "" Then
                    Me.User = DecryptString(Environment.GetEnvironmentVariable("EPPUSER"))
                    Me.Password = DecryptString(Environment.GetEnvironmentVariable("EPPPASS"))
                Else
                    Me.User = "Master"
                    Me.Password = "YOUR_PASSWORD"
                End If
            ElseIf Environment.GetEnvironmentVariable("EPPUSER") <> "" Then
                Me.User = DecryptString(Environment.GetEnvironmentVariable("EPPUSER"))
                Me.Password = DecryptString(Environment.GetEnvironmentVariable("EPPPASS"))
            Else
                Me.User = "Master"
                Me.Password = "YOUR_PASSWORD"
            End If

            ' Database name precedence: GSCMPNYDB, then a per-company variable GSSDBNAME plus the
            ' code, then GLOBAL plus the code. Example: coCode XY with neither variable set checks
            ' GSSDBNAMEXY and ends with GLOBALXY.
            If Environment.GetEnvironmentVariable("GSCMPNYDB") <> "" Then
                Me.DatabaseName = Environment.GetEnvironmentVariable("GSCMPNYDB")
            ElseIf Environment.GetEnvironmentVariable("GSSDBNAME" & coCode) <> "" Then
                Me.DatabaseName = Environment.GetEnvironmentVariable("GSSDBNAME" & coCode)
            Else
                Me.DatabaseName = "GLOBAL" & coCode
            End If

            'Set assuming Pervasive
            Me.Provider = ProviderType.Pervasive

            ' TryOpenConnection goes through OpenConnection(), which turns MaintainConnectionState
            ' on before opening, so on success the object is returned holding an open persistent
            ' connection, and on failure it stays in persistent mode while DatabaseName becomes
            ' GLOBAL_ plus the code, e.g. GLOBAL_XY. That second name is not tried here, so a
            ' problem with it surfaces on first use.
            If Not TryOpenConnection() Then
                ' The failed connection goes, so the next open is made for the new name.
                Call FlushConnection()
                Me.DatabaseName = "GLOBAL_" & coCode
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shared shortcut around CreateGlobalCCCAccess; coCode passes through ByRef, so the caller's
    ''' variable receives the resolved company code, and the returned object may already hold an
    ''' open connection from the probe.
    ''' </summary>
    Public Shared Function GetGlobalCCCAccess(ByRef coCode As String, Optional ByVal launchFilePath As String = Nothing, Optional ByVal connectionTimeout As Integer = 120, Optional ByVal commandTimeout As Integer = 120, Optional ByVal appendProperties As String = "", Optional ByVal useProvidedCoCode As Boolean = False) As gsDataAccess

        Dim daCon As New gsDataAccess
        daCon.CreateGlobalCCCAccess(coCode, launchFilePath, connectionTimeout, commandTimeout, appendProperties, useProvidedCoCode)
        Return daCon

    End Function

#End Region

    ''' <summary>
    ''' Builds a new object from the separate parts through the full constructor, so the copy's
    ''' ConnectionString is rebuilt rather than copied (a string assigned directly to the source is
    ''' not carried over); MaintainConnectionState, the open connection and executeLock are not
    ''' shared.
    ''' </summary>
    Public Function Copy() As gsDataAccess
        Dim daCon As gsDataAccess = Nothing
        Try
            daCon = New gsDataAccess(Me.ServerName, Me.DatabaseName, Me.User, Me.Password, Me.Provider, Me.ConnectionTimeout, Me.CommandTimeout, Me.AppendConnectionString)
        Catch ex As Exception
            If daCon IsNot Nothing Then
                Call daCon.Flush()
                daCon = Nothing
            End If
            Throw
        End Try
        Return daCon
    End Function

    ''' <summary>
    ''' Returns a copy of the current gsDataAccess object with the connection open.
    ''' </summary>
    ''' <returns >gsDataAccess</returns>
    ''' <remarks></remarks>
    Public Function CopyAndOpen() As gsDataAccess
        Dim daCon As gsDataAccess = Nothing
        Try
            daCon = New gsDataAccess(Me.ServerName, Me.DatabaseName, Me.User, Me.Password, Me.Provider, Me.ConnectionTimeout, Me.CommandTimeout, Me.AppendConnectionString)
            ' OpenConnection() puts the copy in persistent mode, so it keeps an open connection
            ' until CloseConnection, Flush or Dispose is called on it.
            daCon.OpenConnection()
        Catch ex As Exception
            ' When the open fails after construction, Flush resets the copy and disposes whatever
            ' connection it created before the exception is rethrown.
            If daCon IsNot Nothing Then
                Call daCon.Flush()
                daCon = Nothing
            End If
            Throw
        End Try
        Return daCon
    End Function

#End Region

#Region "Destruction"

    ''' <summary>
    ''' Resets every setting to its default and disposes the persistent connection; the Create...
    ''' methods and both constructors start with it so earlier state cannot leak into the new
    ''' configuration.
    ''' </summary>
    Public Sub Flush()
        Me.ServerName = ""
        Me.DatabaseName = ""
        Me.User = ""
        Me.Password = ""
        ' This assignment resolves the Pervasive factory through PropertyChanged even though
        ' DbProviderFactory is cleared below, so that provider must be registered for Flush, and
        ' therefore both constructors, to succeed.
        Me.Provider = ProviderType.Pervasive
        Me.AppendConnectionString = ""
        ' Cleared explicitly after the parts, which already yield an empty string because the
        ' server is blank by now.
        Me.ConnectionString = ""
        Me.DbProviderFactory = Nothing

        Me.CommandTimeout = 120
        Me.ConnectionTimeout = 120
        ' Turned off before the connection is flushed, so the next request starts in per-call
        ' mode.
        Me.MaintainConnectionState = False

        Call FlushConnection()
    End Sub

    ''' <summary>
    ''' Accepts Nothing; despite ByRef it leaves the caller's variable pointing at the reset object.
    ''' </summary>
    Public Shared Sub Flush(ByRef daCon As gsDataAccess)
        If daCon IsNot Nothing Then Call daCon.Flush()
    End Sub

    Protected Sub FlushConnection()
        ' Passing the Connection property ByRef makes VB copy the Nothing set by the shared
        ' overload back through the setter, so the field is cleared as well as disposed.
        Call FlushConnection(Me.Connection)
    End Sub

    ''' <summary>
    ''' Closes only when the Open flag is set, then disposes, and sets the caller's variable to
    ''' Nothing through ByRef. A connection whose state cannot be read is treated as closed by
    ''' IsConOpen and is only disposed.
    ''' </summary>
    Public Shared Sub FlushConnection(ByRef connection As Data.Common.DbConnection)
        If connection Is Nothing Then Exit Sub

        If gsDataAccess.IsConOpen(connection) Then
            Call connection.Close()
        End If

        Call connection.Dispose()
        connection = Nothing

    End Sub

    ''' <summary>
    ''' Disposes but, unlike FlushConnection, does not clear the caller's variable.
    ''' </summary>
    Public Shared Sub FlushAdapter(ByRef dataAdapter As System.Data.Common.DbDataAdapter)
        If dataAdapter IsNot Nothing Then
            dataAdapter.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Accepts a Nothing or empty array and Nothing entries; the loop variable is a copy, so the
    ''' array entries still reference the disposed adapters.
    ''' </summary>
    Public Shared Sub FlushDataAdapters(ByRef dataAdapters() As System.Data.Common.DbDataAdapter)
        If dataAdapters IsNot Nothing AndAlso dataAdapters.Count > 0 Then
            For Each dataAdapter In dataAdapters
                Call gsDataAccess.FlushAdapter(dataAdapter)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Wraps the single adapter and optional builder into one-element arrays for the array
    ''' overload; a Nothing builder becomes a Nothing array, so no builder disposal is attempted.
    ''' </summary>
    Public Shared Sub FlushDataSetObjects(ByRef dataSet As DataSet, ByRef dataAdapter As System.Data.Common.DbDataAdapter, Optional ByRef commandBuilder As System.Data.Common.DbCommandBuilder = Nothing)
        If commandBuilder IsNot Nothing Then
            FlushDataSetObjects(dataSet, New System.Data.Common.DbDataAdapter() {dataAdapter}, New System.Data.Common.DbCommandBuilder() {commandBuilder})
        Else
            FlushDataSetObjects(dataSet, New System.Data.Common.DbDataAdapter() {dataAdapter}, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Disposes the DataSet, then the adapters, then the builders when given.
    ''' </summary>
    Public Shared Sub FlushDataSetObjects(ByRef dataSet As DataSet, ByRef dataAdapters() As System.Data.Common.DbDataAdapter, Optional ByVal commandBuilders() As System.Data.Common.DbCommandBuilder = Nothing)
        Call gsDataAccess.FlushDataSet(dataSet)
        Call gsDataAccess.FlushDataAdapters(dataAdapters)

        ' FlushCommandBuilders loops without a Nothing check, so this guard is what lets callers
        ' omit builders.
        If commandBuilders IsNot Nothing Then
            Call gsDataAccess.FlushCommandBuilders(commandBuilders)
        End If
    End Sub

    ''' <summary>
    ''' While the transaction is still live its connection is closed and disposed first, which
    ''' includes the persistent Connection if the transaction runs on it; for a finished transaction
    ''' Connection yields Nothing (see DeployTransaction), so only the transaction itself is
    ''' disposed here.
    ''' </summary>
    Public Shared Sub FlushTransaction(ByRef transaction As System.Data.Common.DbTransaction)

        'Flush these and then the transaction itself
        If transaction IsNot Nothing Then
            Call gsDataAccess.FlushConnection(transaction.Connection)
            Call transaction.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' ByVal, so the caller's variable is untouched; Nothing is ignored.
    ''' </summary>
    Public Shared Sub FlushCommand(ByVal command As System.Data.Common.DbCommand)
        If command IsNot Nothing Then
            Call command.Dispose()
        End If
    End Sub

    Public Shared Sub FlushDataTable(ByRef dataTable As DataTable)
        If dataTable IsNot Nothing Then
            Call dataTable.Dispose()
        End If
    End Sub

    Public Shared Sub FlushDataSet(ByRef dataSet As DataSet)
        If dataSet IsNot Nothing Then
            Call dataSet.Dispose()
        End If
    End Sub

    Public Shared Sub FlushCommandBuilder(ByRef commandBuilder As System.Data.Common.DbCommandBuilder)
        If commandBuilder IsNot Nothing Then
            Call commandBuilder.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Requires a non-Nothing array; Nothing entries are ignored by FlushCommandBuilder.
    ''' </summary>
    Public Shared Sub FlushCommandBuilders(ByRef commandBuilders() As System.Data.Common.DbCommandBuilder)
        For Each commandBuilder In commandBuilders
            Call gsDataAccess.FlushCommandBuilder(commandBuilder)
        Next
    End Sub

#End Region

#Region "Connection and Commands"

    ''' <summary>
    ''' Returns a new DbConnection (does not create it, but simply initializes it)
    ''' </summary>
    ''' <returns >System.Data.SqlClient.SqlConnection</returns>
    ''' <remarks></remarks>
    Protected Function GetConnection() As Data.Common.DbConnection

        'If DbProviderFactory hasn't been created, then try to initialize
        If DbProviderFactory Is Nothing Then
            ' The factory is resolved lazily only when missing; the ConnectionString check runs
            ' only inside this branch, so with a factory already present an empty string reaches
            ' the connection unchecked.
            Call RefreshConnectionProvider()
            If DbProviderFactory Is Nothing Then Throw New ArgumentNullException("DbProviderFactory")
            If ConnectionString Is Nothing OrElse String.IsNullOrWhiteSpace(ConnectionString) Then Throw New ArgumentNullException("ConnectionString")
        End If 'If daCon.DbProviderFactory Is Nothing Then
        ' CreateConnection may return Nothing for a factory that does not support it, hence the
        ' check; the connection is returned closed and opening it is left to OpenConnection.
        Dim connection As Data.Common.DbConnection = DbProviderFactory.CreateConnection
        If connection Is Nothing Then Throw New ArgumentNullException("DbProviderFactory.CreateConnection")
        connection.ConnectionString = Me.ConnectionString

        Return connection

    End Function

    ''' <summary>
    ''' Public entry that requests a kept-open connection, so calling it also switches the object
    ''' into persistent mode until CloseConnection or Flush.
    ''' </summary>
    Public Sub OpenConnection()
        OpenConnection(True)
    End Sub

    ''' <summary>
    ''' Swallows any exception and reports only success, but OpenConnection's side effects remain:
    ''' MaintainConnectionState is True either way and, after a failed open, Connection holds an
    ''' unopened connection until flushed.
    ''' </summary>
    Public Function TryOpenConnection() As Boolean
        Dim bSuccess As Boolean = False
        Try
            Call OpenConnection()
            bSuccess = True
        Catch ex As Exception
            bSuccess = False
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Returns the proper dbconnection - either the internal persistent connection or a new one depending on the setting of MaintainConnectionState - OPENS draw
    ''' </summary>
    ''' <param name="bKeepConnectionOpen">Decides whether the connection needs to stay open or will close, returns an open connection in all circumstances.</param>
    ''' <returns >System.Data.SqlClient.SqlConnection</returns>
    ''' <remarks></remarks>
    Protected Function OpenConnection(ByVal bKeepConnectionOpen As Boolean) As Data.Common.DbConnection

        ' Returns an open connection in both modes: the persistent Connection (created and opened
        ' on demand) when MaintainConnectionState is True, otherwise a new one that the caller
        ' must hand to EnsureConnectionClosed. Passing False never turns persistence off; it only
        ' avoids turning it on.
        Dim openedConnection As Data.Common.DbConnection = Nothing

        ' A one-way switch: once True, later EnsureConnectionOpen and GetCommand calls reuse the
        ' same connection.
        If bKeepConnectionOpen AndAlso Not MaintainConnectionState Then MaintainConnectionState = True
        'If requesting to keep the connection alive then set the maintain connection state as true (this stays true until either this maintain connection is set to false or the daCon object is disposed).
        If MaintainConnectionState Then
            'Create it if it doesn't exist
            If Connection Is Nothing Then Connection = GetConnection()
            'Check to see if it's open, if not open it
            If Not IsConOpen() Then Connection.Open()
            ' Callers get the shared object; EnsureConnectionClosed leaves it alone while
            ' MaintainConnectionState is True.
            openedConnection = Me.Connection
        Else 'If it isn't set up to maintain the connection state then the daCon object should be initialized for every request made against it.
            ' Per-call mode: a fresh connection for each request, opened here and owned by the
            ' caller.
            openedConnection = GetConnection()
            openedConnection.Open()
        End If
        Return openedConnection 'Shouldn't have to return this, but this is in case the open code moves to a separate subreturn, in which case the new connection is returned.
    End Function

    ''' <summary>
    ''' Disposes the persistent connection and leaves persistent mode, so later calls open and
    ''' dispose their own connections.
    ''' </summary>
    Public Sub CloseConnection()
        Call FlushConnection()
        MaintainConnectionState = False
    End Sub

    ''' <summary>
    ''' Reports only on the persistent Connection; per-call connections are not tracked by the
    ''' object.
    ''' </summary>
    Public Function IsConOpen() As Boolean
        Return IsConOpen(Connection)
    End Function

    ''' <summary>
    ''' Tests the Open bit of State with And, e.g. Open (1) combined with Executing (4) is 5, and 5
    ''' And 1 = 1, so True; Closed (0) and Broken (16) give False. Nothing, or an exception reading
    ''' State, gives False.
    ''' </summary>
    Protected Shared Function IsConOpen(ByVal connection As Data.Common.DbConnection) As Boolean
        IsConOpen = False

        Try
            If connection IsNot Nothing Then
                IsConOpen = ((connection.State And ConnectionState.Open) = ConnectionState.Open)
            End If
        Catch ex As Exception
            IsConOpen = False
        End Try


    End Function

    ''' <summary>
    ''' Answers by opening a connection rather than inspecting one: True when OpenConnection(False)
    ''' succeeds and reports Open. A missing factory or empty ConnectionString gives False without
    ''' trying, any exception gives False, and Finally disposes a per-call connection while leaving
    ''' a persistent one open.
    ''' </summary>
    Public Function IsConOpenAndWorking() As Boolean

        Dim connection As Data.Common.DbConnection = Nothing

        IsConOpenAndWorking = False

        Try
            'Only test if database is set
            If Me.DbProviderFactory IsNot Nothing AndAlso Me.ConnectionString <> "" Then
                connection = EnsureConnectionOpen()
                IsConOpenAndWorking = IsConOpen(connection)
            End If
        Catch ex As Exception
            IsConOpenAndWorking = False
        Finally
            EnsureConnectionClosed(connection)
        End Try

    End Function

    ''' <summary>
    ''' Opens through OpenConnection(False), so it never switches persistence on; each call is meant
    ''' to be paired with EnsureConnectionClosed on the returned connection.
    ''' </summary>
    Protected Function EnsureConnectionOpen() As Data.Common.DbConnection
        Return OpenConnection(False)
    End Function

    ''' <summary>
    ''' Disposes only in per-call mode and, through ByRef, sets the caller's variable to Nothing;
    ''' Nothing is accepted, so Finally blocks can call it even when the open failed.
    ''' </summary>
    Protected Sub EnsureConnectionClosed(ByRef connection As Data.Common.DbConnection)
        'Flush the connection if it's not supposed to be maintained - Only allow the gsDataAccess class to manipulate the persistent connection - ALL other functions must manipulate their own objects
        If Not MaintainConnectionState Then
            Call FlushConnection(connection)
        End If
    End Sub

    ''' <summary>
    ''' Rebinds an existing command to a freshly opened connection, keeping its text, parameters and
    ''' timeout; only when command is Nothing does it create a blank one from the factory with
    ''' CommandTimeout. The connection comes back through ByRef for the caller to close.
    ''' </summary>
    Protected Function EnsureCommandConnectionOpen(ByRef command As Data.Common.DbCommand, ByRef connection As Data.Common.DbConnection) As Data.Common.DbCommand
        connection = EnsureConnectionOpen()
        If command Is Nothing Then
            command = Me.DbProviderFactory.CreateCommand
            command.CommandTimeout = Me.CommandTimeout
        End If
        command.Connection = connection
        Return command
    End Function

    '''<summary>Returns command with variables set</summary>
    Protected Function GetCommand(ByVal query As String, ByRef connection As Data.Common.DbConnection) As Data.Common.DbCommand
        ' Opens before building, so the returned command is ready to execute; the caller receives
        ' the connection through ByRef and must pass it to EnsureConnectionClosed.
        connection = EnsureConnectionOpen() 'doing this so that if you call getdataadapter and then update it will have a connection.
        Dim command As Data.Common.DbCommand = Me.DbProviderFactory.CreateCommand
        command.Connection = connection
        command.CommandText = query
        command.CommandTimeout = Me.CommandTimeout
        Return command
    End Function

    ''' <summary>
    ''' Builds a command with text only: no connection and no CommandTimeout, so it cannot run until
    ''' a connection is bound, as AddTableToDataSet does through EnsureCommandConnectionOpen.
    ''' </summary>
    Public Function GetCommand(ByVal query As String) As Data.Common.DbCommand
        Dim command As Data.Common.DbCommand = Me.DbProviderFactory.CreateCommand
        command.CommandText = query
        Return command
    End Function

    Public Shared Function AddParameterToCommand(ByRef command As Data.Common.DbCommand, ByVal parameterName As String, ByVal dbType As System.Data.DbType, Optional ByVal size As Integer? = Nothing, Optional ByVal sourceColumn As String = Nothing, Optional ByVal value As Object = Nothing, Optional ByVal sourceVersion As DataRowVersion = DataRowVersion.Default) As Data.Common.DbParameter
        Dim param As Data.Common.DbParameter = command.CreateParameter
        With param
            .ParameterName = parameterName
            .DbType = dbType
            If size IsNot Nothing Then
                .Size = size
            End If
            If sourceColumn IsNot Nothing Then
                .SourceColumn = sourceColumn
            ElseIf Left(parameterName.Trim, 1) = "@" Then 'Encapsulates the @ standard goes to none
                .SourceColumn = parameterName.Substring(1)
            End If
            If value IsNot Nothing Then
                .Value = value
            End If
            .SourceVersion = sourceVersion
        End With
        command.Parameters.Add(param)
        Return param

    End Function

    ''' <summary>
    ''' Maps each Pervasive type to the nearest DbType; for example Money, Currency and each Numeric
    ''' variant become Decimal, Time and Timestamp become DateTime, and Binary and LongVarBinary
    ''' become Object.
    ''' </summary>
    Public Shared Function GetDBType(ByVal type As PervasiveDataType) As DbType
        GetDBType = DbType.String
        Select Case type
            Case PervasiveDataType.Bit
                GetDBType = DbType.Boolean
                '8-bit unsigned integer (byte)
            Case PervasiveDataType.UTinyInt
                GetDBType = DbType.Byte
                'Date and time (DateTime)
            Case PervasiveDataType.DateTime, PervasiveDataType.Time, PervasiveDataType.DateType, PervasiveDataType.Timestamp
                GetDBType = DbType.DateTime
                '128-bit floating point number (decimal)
            Case PervasiveDataType.NumericSLB, PervasiveDataType.NumericSA, PervasiveDataType.NumericSTS, PervasiveDataType.NumericSTB, PervasiveDataType.NumericSLS, PervasiveDataType.Numeric, PervasiveDataType.Money, PervasiveDataType.DecimalType, PervasiveDataType.Currency
                GetDBType = DbType.Decimal
                '64-bit floating point number (double)
            Case PervasiveDataType.DoubleType, PervasiveDataType.BFloat8, PervasiveDataType.Float
                GetDBType = DbType.Double
                'Globally unique identifier (Guid)
            Case PervasiveDataType.UniqueIdentifier
                GetDBType = DbType.Guid
                '16-bit signed integer (short)
            Case PervasiveDataType.SmallIdentity, PervasiveDataType.SmallInt
                GetDBType = DbType.Int16
                '32-bit signed integer (integer)
            Case PervasiveDataType.IntegerType, PervasiveDataType.Identity
                GetDBType = DbType.Int32
                '64-bit signed integer (long)
            Case PervasiveDataType.BigInt
                GetDBType = DbType.Int64
                'Dynamic or non-specific type (object)
            Case PervasiveDataType.Binary, PervasiveDataType.LongVarBinary
                GetDBType = DbType.Object
                '8-bit signed integer (sbyte)
            Case PervasiveDataType.TinyInt
                GetDBType = DbType.SByte
                '32-bit floating point number (single)
            Case PervasiveDataType.Real, PervasiveDataType.BFloat4
                GetDBType = DbType.Single
                'Text (string)
            Case PervasiveDataType.LongVarChar, PervasiveDataType.CharType, PervasiveDataType.VarChar
                GetDBType = DbType.String
                '16-bit unsigned integer (ushort)
            Case PervasiveDataType.USmallInt
                GetDBType = DbType.UInt16
                '32-bit unsigned integer (uint)
            Case PervasiveDataType.UIntegerType
                GetDBType = DbType.UInt32
                '64-bit unsigned integer (ulong)
            Case PervasiveDataType.UBigInt
                GetDBType = DbType.UInt64
        End Select
    End Function

    ''' <summary>
    ''' Works because each listed CLR type's Name equals a DbType member name, so Enum.Parse finds
    ''' it: Int32 gives DbType.Int32, and Date, whose Name is DateTime, gives DbType.DateTime.
    ''' Byte() and any unlisted type, e.g. Nullable(Of Integer) named Nullable`1, stay at Object.
    ''' </summary>
    Public Shared Function GetDBType(ByVal type As Type) As DbType
        GetDBType = DbType.Object
        Select Case type
            Case GetType(Boolean), GetType(Byte), GetType(SByte),
                 GetType(Int16), GetType(UInt16),
                 GetType(Int32), GetType(UInt32),
                 GetType(Int64), GetType(UInt64), 'Major types (64 bit int is largest (int64))
                 GetType(Double), GetType(Single),
                 GetType(Decimal),
                 GetType(Date),
                 GetType(String)
                GetDBType = [Enum].Parse(GetType(DbType), type.Name)
            Case GetType(Byte())
                GetDBType = DbType.Object
        End Select
    End Function

    ''' <summary>
    ''' Produces a multi-line dump of the command for diagnostics; each parameter's dump is indented
    ''' two tabs by replacing its line breaks with a line break plus two tabs.
    ''' </summary>
    Public Shared Function GetCommandAsString(ByVal command As Data.Common.DbCommand) As String
        Dim sbCmd As New Text.StringBuilder
        sbCmd.AppendLine(String.Format("CommandText: {0}", command.CommandText))
        sbCmd.AppendLine(String.Format("CommandTimeout: {0}", command.CommandTimeout))
        sbCmd.AppendLine(String.Format("CommandType: {0}", command.CommandType))
        sbCmd.AppendLine(String.Format("UpdatedRowSource: {0}", command.UpdatedRowSource))
        'Parameters
        sbCmd.AppendLine("Parameters:")
        For i As Integer = 0 To command.Parameters.Count - 1
            sbCmd.AppendLine(String.Format("{0}Parameter[{1}]", vbTab, i))
            sbCmd.AppendLine(vbTab & vbTab & Replace(gsDataAccess.GetParameterAsString(command.Parameters(i)), vbNewLine, vbNewLine & vbTab & vbTab))
        Next i
        Return sbCmd.ToString
    End Function

    ''' <summary>
    ''' Writes [Nothing] for an unset value and [DBNull] for a database null so the two can be told
    ''' apart in the dump.
    ''' </summary>
    Public Shared Function GetParameterAsString(ByVal parameter As Data.Common.DbParameter) As String
        Dim sbParam As New Text.StringBuilder
        sbParam.AppendLine(String.Format("DbType: {0}", parameter.DbType))
        sbParam.AppendLine(String.Format("Direction: {0}", parameter.Direction))
        sbParam.AppendLine(String.Format("ParameterName: {0}", parameter.ParameterName))
        sbParam.AppendLine(String.Format("Size: {0}", parameter.Size))
        sbParam.AppendLine(String.Format("SourceColumn: {0}", parameter.SourceColumn))
        sbParam.AppendLine(String.Format("SourceColumnNullMapping: {0}", parameter.SourceColumnNullMapping))
        sbParam.AppendLine(String.Format("SourceVersion: {0}", parameter.SourceVersion))
        sbParam.AppendLine(String.Format("Value: {0}", If(parameter.Value Is Nothing, "[Nothing]", If(parameter.Value Is DBNull.Value, "[DBNull]", parameter.Value.ToString))))
        Return sbParam.ToString
    End Function

    ''' <summary>
    ''' Dumps the adapter settings, then each of its four commands through GetCommandAsString,
    ''' indented one tab.
    ''' </summary>
    Public Shared Function GetDataAdapterAsString(ByVal dataAdapter As Data.Common.DbDataAdapter) As String
        Dim sbAdapter As New Text.StringBuilder
        sbAdapter.AppendLine(String.Format("AcceptChangesDuringFill: {0}", dataAdapter.AcceptChangesDuringFill))
        sbAdapter.AppendLine(String.Format("AcceptChangesDuringUpdate: {0}", dataAdapter.AcceptChangesDuringUpdate))
        sbAdapter.AppendLine(String.Format("ContinueUpdateOnError: {0}", dataAdapter.ContinueUpdateOnError))
        sbAdapter.AppendLine(String.Format("FillLoadOption: {0}", dataAdapter.FillLoadOption))
        sbAdapter.AppendLine(String.Format("MissingMappingAction: {0}", dataAdapter.MissingMappingAction))
        sbAdapter.AppendLine(String.Format("MissingSchemaAction: {0}", dataAdapter.MissingSchemaAction))
        sbAdapter.AppendLine(String.Format("ReturnProviderSpecificTypes: {0}", dataAdapter.ReturnProviderSpecificTypes))
        'Commands
        sbAdapter.AppendLine("SelectCommand:")
        sbAdapter.AppendLine(vbTab & Replace(gsDataAccess.GetCommandAsString(dataAdapter.SelectCommand), vbNewLine, vbNewLine & vbTab))
        sbAdapter.AppendLine("InsertCommand:")
        sbAdapter.AppendLine(vbTab & Replace(gsDataAccess.GetCommandAsString(dataAdapter.InsertCommand), vbNewLine, vbNewLine & vbTab))
        sbAdapter.AppendLine("UpdateCommand:")
        sbAdapter.AppendLine(vbTab & Replace(gsDataAccess.GetCommandAsString(dataAdapter.UpdateCommand), vbNewLine, vbNewLine & vbTab))
        sbAdapter.AppendLine("DeleteCommand:")
        sbAdapter.AppendLine(vbTab & Replace(gsDataAccess.GetCommandAsString(dataAdapter.DeleteCommand), vbNewLine, vbNewLine & vbTab))
        Return sbAdapter.ToString
    End Function

#End Region

#Region "DataAdapters and Builders"

    ''' <summary>
    ''' Blank adapter from the factory with no commands; requires DbProviderFactory to be resolved.
    ''' </summary>
    Public Function GetDataAdapter() As Data.Common.DbDataAdapter
        Return Me.DbProviderFactory.CreateDataAdapter
    End Function

    ''' <summary>
    ''' The select command comes from GetCommand(query), so it has no connection yet;
    ''' AddTableToDataSet with an empty query binds one before filling.
    ''' </summary>
    Public Function GetDataAdapter(ByVal selectQuery As String) As Data.Common.DbDataAdapter
        Dim da As Data.Common.DbDataAdapter = Me.DbProviderFactory.CreateDataAdapter
        da.SelectCommand = GetCommand(selectQuery)
        Return da
    End Function

    ''' <summary>
    ''' Uses the given command as is, including whatever connection it already carries.
    ''' </summary>
    Public Function GetDataAdapter(ByVal command As Data.Common.DbCommand) As Data.Common.DbDataAdapter
        Dim da As Data.Common.DbDataAdapter = Me.DbProviderFactory.CreateDataAdapter
        da.SelectCommand = command
        Return da
    End Function

    ''' <summary>
    ''' Use this sub in case you are unsure about which command type to make available to the DataAdapter for use with .Update()
    ''' </summary>
    ''' <param name="dataAdapter"></param>
    ''' <param name="dataSet"></param>
    ''' <param name="dataSet"></param>
    ''' <remarks></remarks>
    Public Sub UpdateAdapter(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataSet As DataSet, Optional ByVal tableName As String = Nothing)

        ' Binds the adapter's insert, update and delete commands to one open connection with no
        ' transaction (clearing any set earlier), pushes the DataSet changes, then closes a
        ' per-call connection even if the update throws.
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            connection = EnsureConnectionOpen()
            SetDataAdapterCommandConnections(dataAdapter, connection)
            CommitUpdateAdapter(dataAdapter, dataSet, tableName)
        Finally
            EnsureConnectionClosed(connection)
        End Try

    End Sub

    Public Sub UpdateAdapter(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataTable As System.Data.DataTable)

        ' Same flow as the DataSet overload, for a single table.
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            connection = EnsureConnectionOpen()
            SetDataAdapterCommandConnections(dataAdapter, connection)
            CommitUpdateAdapter(dataAdapter, dataTable)
        Finally
            EnsureConnectionClosed(connection)
        End Try

    End Sub

    ''' <summary>
    ''' With no tableName every table is pushed through the same adapter, so its commands must fit
    ''' each table. A name is matched ignoring case and surrounding spaces; a name that matches
    ''' nothing passes Nothing on, which fails at the table's Select call.
    ''' </summary>
    Private Sub CommitUpdateAdapter(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataSet As DataSet, Optional ByVal tableName As String = Nothing)
        'dataTable
        If tableName Is Nothing Then
            For Each dataTable As DataTable In dataSet.Tables
                CommitUpdateAdapter(dataAdapter, dataTable)
            Next
        Else
            Dim dataTable As DataTable = dataSet.Tables.Cast(Of DataTable).ToList.FirstOrDefault(Function(dt As DataTable) dt.TableName.Trim.ToUpper = tableName.Trim.ToUpper)
            CommitUpdateAdapter(dataAdapter, dataTable)
        End If
    End Sub

    ''' <summary>
    ''' Runs three passes in a fixed order, deleted rows, then modified, then added, so a key freed
    ''' by a deleted row is gone from the database before an added row reuses it.
    ''' </summary>
    Private Sub CommitUpdateAdapter(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataTable As DataTable)
        CommitUpdateAdapter(dataAdapter, dataTable, DataViewRowState.Deleted)
        CommitUpdateAdapter(dataAdapter, dataTable, DataViewRowState.ModifiedCurrent)
        CommitUpdateAdapter(dataAdapter, dataTable, DataViewRowState.Added)
    End Sub

    Private Sub CommitUpdateAdapter(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataTable As DataTable, type As DataViewRowState)
        ' Select with a row-state filter returns only rows in that state and Update sends just
        ' those; with the adapter's default AcceptChangesDuringUpdate, rows sent successfully
        ' become Unchanged and do not show up in a later pass.
        Dim rowsForUpdate() As DataRow = dataTable.Select(Nothing, Nothing, type)
        Try
            dataAdapter.Update(rowsForUpdate)
        Catch ex As FormatException
            Dim sQuery As String = AttemptToRetreiveProblemQuery(dataAdapter, type)
            Throw New FormatException("Unable to update DataAdapter due to an invalid SQL statement.  See DataTable.GetErrors() to get problem rows and then DataRow.RowError for more details." & _
                                                "Note that the following query is NOT the exact problem SQL statement (e.g., it does not include ' where appropriate or format data types as appropriate for the current DataBase provider). It should only be used to attempt to visualize the current problem row values in the context of the SQL statement being used.  The problem is likely in the relevant DBCommand on the DataAdapter." & _
                                                vbNewLine & vbNewLine & sQuery, ex)
        End Try
    End Sub

    Private Function AttemptToRetreiveProblemQuery(ByRef dataAdapter As Data.Common.DbDataAdapter, type As System.Data.DataViewRowState) As String
        Dim sQuery As String
        Dim command As System.Data.Common.DbCommand = Nothing
        Select Case type
            Case DataViewRowState.Deleted
                command = dataAdapter.DeleteCommand
            Case DataViewRowState.ModifiedCurrent
                command = dataAdapter.UpdateCommand
            Case DataViewRowState.Added
                command = dataAdapter.InsertCommand
            Case Else
                Return "[Unable to retrieve problem query]"
        End Select
        sQuery = command.CommandText
        For Each param As Data.Common.DbParameter In command.Parameters
            ' Replace with start 1 and count 1 changes only the first remaining ?, and a Nothing
            ' value becomes an empty string.
            sQuery = Replace(sQuery, "?", If(param.Value Is Nothing, "", param.Value).ToString, 1, 1)
        Next
        Return sQuery
    End Function

    ''' <summary>
    ''' Leaves SelectCommand alone and sets the connection and transaction on each non-Nothing
    ''' change command; the default Nothing clears a transaction set by an earlier call.
    ''' </summary>
    Protected Sub SetDataAdapterCommandConnections(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef connection As Data.Common.DbConnection, Optional ByRef transaction As Data.Common.DbTransaction = Nothing)
        If dataAdapter.DeleteCommand IsNot Nothing Then
            dataAdapter.DeleteCommand.Connection = connection
            dataAdapter.DeleteCommand.Transaction = transaction
        End If
        If dataAdapter.InsertCommand IsNot Nothing Then
            dataAdapter.InsertCommand.Connection = connection
            dataAdapter.InsertCommand.Transaction = transaction
        End If
        If dataAdapter.UpdateCommand IsNot Nothing Then
            dataAdapter.UpdateCommand.Connection = connection
            dataAdapter.UpdateCommand.Transaction = transaction
        End If
    End Sub

    ''' <summary>
    ''' Fills only the change commands that commandType requests and that are still Nothing, leaving
    ''' ones the caller set. Without a DataSet it fetches the adapter's data through GetDataSet to
    ''' learn the columns, and Finally disposes the DataSet in either case, including one the caller
    ''' passed.
    ''' </summary>
    Public Sub AutoPopulateAdapterCommands(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef commandBuilder As Data.Common.DbCommandBuilder, Optional ByVal commandType As CommandType = CommandType.All, Optional ByVal dataSet As DataSet = Nothing)
        Try
            If dataSet Is Nothing Then dataSet = GetDataSet(dataAdapter)
            If commandBuilder Is Nothing Then commandBuilder = GetCommandBuilder(dataAdapter)

            If (commandType And CommandType.Insert) = CommandType.Insert AndAlso dataAdapter.InsertCommand Is Nothing Then
                ' Resolves to the private overload that takes the DataSet, which generates from
                ' the builder and retypes the Byte() columns.
                dataAdapter.InsertCommand = GetCommandBuilderCommand(commandBuilder, dataSet, CommandBuilderType.Insert)
            End If
            If (commandType And CommandType.Update) = CommandType.Update AndAlso dataAdapter.UpdateCommand Is Nothing Then
                dataAdapter.UpdateCommand = GetCommandBuilderCommand(commandBuilder, dataSet, CommandBuilderType.Update)
            End If
            If (commandType And CommandType.Delete) = CommandType.Delete AndAlso dataAdapter.DeleteCommand Is Nothing Then
                dataAdapter.DeleteCommand = GetCommandBuilderCommand(commandBuilder, dataSet, CommandBuilderType.Delete)
            End If
        Finally
            Call FlushDataSet(dataSet)
        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload that always creates a new builder and returns it so the caller can
    ''' dispose it.
    ''' </summary>
    Public Function AutoPopulateAdapterCommands(ByRef dataAdapter As Data.Common.DbDataAdapter, Optional ByVal commandType As CommandType = CommandType.All, Optional ByVal dataSet As DataSet = Nothing) As Data.Common.DbCommandBuilder
        Dim commandBuilder As Data.Common.DbCommandBuilder = Nothing
        Call AutoPopulateAdapterCommands(dataAdapter, commandBuilder, commandType, dataSet)
        Return commandBuilder
    End Function

    ''' <summary>
    ''' SetAllValues makes generated UPDATE statements set every column rather than only changed
    ''' ones; attaching the adapter lets the builder read its SelectCommand.
    ''' </summary>
    Public Function GetCommandBuilder(ByRef dataAdapter As Data.Common.DbDataAdapter) As Data.Common.DbCommandBuilder
        Dim commandBuilder As Data.Common.DbCommandBuilder = Me.DbProviderFactory.CreateCommandBuilder()
        commandBuilder.SetAllValues = True
        commandBuilder.DataAdapter = dataAdapter
        Return commandBuilder
    End Function

    ''' <summary>
    ''' Replaces the caller's builder variable with a new one for the given adapter through ByRef,
    ''' then generates from it.
    ''' </summary>
    Public Function GetCommandBuilderCommand(ByRef commandBuilder As Data.Common.DbCommandBuilder, ByRef dataAdapter As Data.Common.DbDataAdapter, ByVal type As CommandBuilderType) As Data.Common.DbCommand
        commandBuilder = GetCommandBuilder(dataAdapter)
        Return GetCommandBuilderCommand(commandBuilder, type)
    End Function

    ''' <summary>
    ''' Fills a throwaway DataSet with the adapter's SelectCommand to get the column types, so that
    ''' SelectCommand must already carry a connection; the DataSet is disposed before returning.
    ''' </summary>
    Public Function GetCommandBuilderCommand(ByRef commandBuilder As Data.Common.DbCommandBuilder, ByVal type As CommandBuilderType) As Data.Common.DbCommand
        GetCommandBuilderCommand = Nothing
        Dim dataSet As DataSet = New DataSet
        Try
            commandBuilder.DataAdapter.Fill(dataSet)
            GetCommandBuilderCommand = GetCommandBuilderCommand(commandBuilder, dataSet, type)
        Finally
            Call FlushDataSet(dataSet)
        End Try
    End Function

    ''' <summary>
    ''' Generates the requested command from the builder with column names as parameter names, after
    ''' binding SelectCommand to an open connection for the builder's schema read. Afterwards
    ''' SelectCommand still points at that connection, which Finally disposes in per-call mode.
    ''' </summary>
    Private Function GetCommandBuilderCommand(ByRef commandBuilder As Data.Common.DbCommandBuilder, ByRef dataSet As DataSet, ByVal type As CommandBuilderType) As Data.Common.DbCommand
        Dim command As Data.Common.DbCommand = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            connection = EnsureConnectionOpen()
            commandBuilder.DataAdapter.SelectCommand.Connection = connection

            Select Case type
                Case CommandBuilderType.Insert
                    command = commandBuilder.GetInsertCommand(True)
                Case CommandBuilderType.Update
                    command = commandBuilder.GetUpdateCommand(True)
                Case CommandBuilderType.Delete
                    command = commandBuilder.GetDeleteCommand(True)
            End Select

            'Fix typecast issue with Byte() types
            For Each dataColumn As DataColumn In dataSet.Tables(0).Columns
                ' For each Byte() column of the first table, matching parameters are set to
                ' DbType.Object; the comparison ignores case and spaces, so column "Photo "
                ' matches SourceColumn photo. Parameters with SourceColumnNullMapping, the
                ' builder's null-test ones, keep their type.
                Dim fixGuess As Boolean = False
                Dim dbType As DbType = DbType.Object
                If dataColumn.DataType Is GetType(Byte()) Then
                    fixGuess = True
                    dbType = DbType.Object
                End If
                If fixGuess Then
                    Dim sColCompare As String = dataColumn.ColumnName.Trim.ToUpper
                    Dim dbParameters() As Data.Common.DbParameter = (From param As Data.Common.DbParameter In command.Parameters.Cast(Of Data.Common.DbParameter).ToArray Where param.SourceColumn.Trim.ToUpper = sColCompare And Not param.SourceColumnNullMapping).ToArray
                    For Each dbParameter In dbParameters
                        dbParameter.DbType = dbType
                    Next
                End If
            Next

        Finally
            EnsureConnectionClosed(connection)
        End Try
        Return command
    End Function


#End Region

#Region "Functional"

    ''' <summary>
    ''' Any exception, including a failed connection, gives False, so False does not prove the table
    ''' is absent; TOP 1 keeps the probe to at most one row.
    ''' </summary>
    Public Function TableExists(ByVal tableName As String) As Boolean
        TableExists = False
        Try
            Dim query As String = String.Format("SELECT TOP 1 * FROM {0}", tableName)
            Call ExecuteScalar(query)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same probe as TableExists but selecting only fieldName, so it reports False when either the
    ''' table or the column cannot be read.
    ''' </summary>
    Public Function FieldExists(ByVal tableName As String, ByVal fieldName As String) As Boolean
        FieldExists = False
        Try
            Dim query As String = String.Format("SELECT TOP 1 {0} FROM {1}", fieldName, tableName)
            Call ExecuteScalar(query)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection just to read ServerVersion, trimmed; returns an empty string on any
    ''' failure, and Finally disposes a per-call connection.
    ''' </summary>
    Public Function GetServerVersion() As String
        GetServerVersion = ""
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            connection = EnsureConnectionOpen()
            'Known strings (Pervasive 8 and Pervasive 8.6 confirmed 1 June 2011
            'Pervasive SQL Engine MKDE element version R9.40.001  - Returns a 13 character string 15 total characters (this is the one for Pervasive 9.4 SP1,2 and 3)
            'PervasiveSQL v8.60.002 MKDE - Returns a 18 character string and 22 total characters (this will be for 8.6 SP2)
            Return connection.ServerVersion.Trim
        Catch ex As Exception
            Return ""
        Finally
            EnsureConnectionClosed(connection)
        End Try
    End Function

    'Checks for the existence of a column in a datatable
    Public Shared Function ColumnExists(ByVal dataTable As DataTable, ByVal columnName As String) As Boolean
        ' Case- and space-insensitive, e.g. " name" matches a column NAME.
        Return ((From col As DataColumn In dataTable.Columns.Cast(Of DataColumn) Select (col.ColumnName.ToUpper.Trim)).ToArray.Contains(columnName.ToUpper.Trim))
    End Function

#End Region

#Region "Data Management"

    ''' <summary>
    ''' Passed an empty or null query will simply refill/retreive the data set (or create it if it doesn't exist). Will throw error if both query and adapter are empty/null
    ''' </summary>
    ''' <param name="dataAdapter">REQUIRED if query is not provided.</param>
    ''' <param name="query">REQUIRED if dataAdapter is not provided or does not have a selectcommand assigned to it</param>
    ''' <returns >System.Data.DataSet</returns>
    ''' <remarks></remarks>
    Public Function GetDataSet(ByRef dataAdapter As Data.Common.DbDataAdapter, Optional ByVal query As String = Nothing, Optional ByVal tableName As String = Nothing) As DataSet
        ' Always starts from a new DataSet; dataAdapter is ByRef because AddTableToDataSet
        ' replaces it with a new adapter when a query is given.
        Dim dataSet As DataSet = New DataSet
        AddTableToDataSet(dataSet, dataAdapter, query, tableName)
        Return dataSet
    End Function

    ''' <summary>
    ''' Returns a dataset from a given dataAdapter with updated commands returned in the builder
    ''' </summary>
    ''' <param name="dataAdapter"></param>
    ''' <param name="builder"></param>
    ''' <param name="query"></param>
    ''' <param name="tableName"></param>
    ''' <returns >System.Data.DataSet</returns>
    ''' <remarks></remarks>
    Public Function GetDataSetAndBuilder(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef builder As Data.Common.DbCommandBuilder, Optional ByVal query As String = Nothing, Optional ByVal tableName As String = Nothing) As DataSet
        ' AutoPopulateAdapterCommands is called without a DataSet, so the adapter's query runs a
        ' second time into a throwaway set; the returned DataSet is not touched by it.
        Dim dataSet As DataSet = Me.GetDataSet(dataAdapter, query, tableName)
        builder = AutoPopulateAdapterCommands(dataAdapter)
        Return dataSet
    End Function

    ''' <summary>
    ''' Passed an empty or null query will simply refill/retreive the data set (or create it if it doesn't exist). Will throw error if both query and adapter are empty/null
    ''' </summary>
    ''' <param name="dataSet">Will flush the given Dataset (if not nothing) and recreate if a command is given.</param>
    ''' <param name="dataAdapter">REQUIRED if command is NOT provided or does not have a populated selectcommand.</param>
    ''' <param name="query">REQUIRED if dataAdapter is not provided or does not have a selectcommand assigned to it</param>
    ''' <remarks></remarks>
    Public Sub AddTableToDataSet(ByRef dataSet As DataSet, ByRef dataAdapter As Data.Common.DbDataAdapter, Optional ByVal query As String = Nothing, Optional ByVal tableName As String = Nothing)
        ' Two paths: with a query, a new command and adapter are built and the caller's
        ' dataAdapter variable is replaced; without one, the adapter's existing SelectCommand is
        ' rebound to an opened connection. Fill without tableName uses the default table name, so
        ' repeat calls on the same DataSet add rows to that table.
        Dim command As Data.Common.DbCommand = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            ' Because dataSet is ByRef, a Nothing argument is replaced with a new DataSet the
            ' caller receives.
            If dataSet Is Nothing Then dataSet = New DataSet

            SyncLock executeLock
                '    REF  http://msdn.microsoft.com/en-us/library/86hw4wde.aspx
                If query Is Nothing OrElse String.IsNullOrWhiteSpace(query) Then
                    If dataAdapter Is Nothing OrElse dataAdapter.SelectCommand Is Nothing Then
                        Throw New ArgumentNullException("query", "Query or populated data adapter is required.")
                    Else 'Assume the command is sufficiently set with parameters etc. as it would be populated by a data adapter or whatever.
                        ' Keeps the adapter's command text, parameters and timeout; only the
                        ' connection changes, and it is handed back so Finally can close it.
                        dataAdapter.SelectCommand = EnsureCommandConnectionOpen(dataAdapter.SelectCommand, connection) 'to update the deta.update calls
                    End If
                Else
                    command = GetCommand(query, connection)
                    dataAdapter = GetDataAdapter(command)
                End If

                If tableName Is Nothing Then
                    dataAdapter.Fill(dataSet)
                Else
                    dataAdapter.Fill(dataSet, tableName)
                End If
            End SyncLock

        Catch ex As Exception
            Throw
        Finally
            '  REF  http://msdn.microsoft.com/en-us/library/86hw4wde.aspx
            Call EnsureConnectionClosed(connection) 'Okay to close here as there is no guarantee the Command built here will be used elsewhere.
            Call FlushCommand(command)
        End Try
    End Sub

    ''' <summary>
    ''' Runs an adapter update inside one transaction: begin on an opened connection, send the
    ''' changes (rolled back inside UpdateTransaction on error), commit (rolled back inside
    ''' CommitTransaction on error). Finally disposes the transaction, closes a per-call connection
    ''' and by default disposes the DataSet and adapter, so callers must not reuse them unless
    ''' disposeAllObjects is False.
    ''' </summary>
    Public Sub DeployTransaction(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataSet As DataSet, Optional ByVal tableName As String = Nothing, Optional ByVal disposeAllObjects As Boolean = True)
        Dim transaction As Data.Common.DbTransaction = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            transaction = InitTransaction()
            ' Kept here, because a committed transaction no longer names its connection.
            connection = transaction.Connection
            UpdateTransaction(transaction, dataAdapter, dataSet, tableName)
            CommitTransaction(transaction)
        Finally

            Call FlushTransaction(transaction)
            Call EnsureConnectionClosed(connection)

            If disposeAllObjects Then
                Call gsDataAccess.FlushDataSetObjects(dataSet, dataAdapter)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Single-table form; with disposeAllObjects it disposes the adapter and the table, not any
    ''' DataSet the table belongs to.
    ''' </summary>
    Public Sub DeployTransaction(ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataTable As DataTable, Optional ByVal disposeAllObjects As Boolean = True)
        Dim transaction As Data.Common.DbTransaction = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            transaction = InitTransaction()
            ' Kept here, because a committed transaction no longer names its connection.
            connection = transaction.Connection
            UpdateTransaction(transaction, dataAdapter, dataTable)
            CommitTransaction(transaction)
        Finally

            Call FlushTransaction(transaction)
            Call EnsureConnectionClosed(connection)

            If disposeAllObjects Then
                Call gsDataAccess.FlushDataAdapters(New Data.Common.DbDataAdapter() {dataAdapter})
                Call gsDataAccess.FlushDataTable(dataTable)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Opens through EnsureConnectionOpen outside the lock and begins the transaction inside it.
    ''' The caller owns the connection: in per-call mode the only handle to it is
    ''' transaction.Connection, which has to be captured before Commit so it can be closed.
    ''' </summary>
    Public Function InitTransaction() As Data.Common.DbTransaction
        Dim connection As Data.Common.DbConnection = Nothing
        Dim transaction As Data.Common.DbTransaction = Nothing
        'Ensure connection is open
        connection = EnsureConnectionOpen()

        SyncLock executeLock
            'Start Transaction
            transaction = connection.BeginTransaction
        End SyncLock

        Return transaction
    End Function

    ''' <summary>
    ''' Binds the change commands to the transaction and its connection before the update, since the
    ''' commands must run under the connection's pending transaction. On any failure the transaction
    ''' is rolled back and the exception rethrown, so the caller must not commit it afterwards.
    ''' </summary>
    Public Sub UpdateTransaction(ByRef transaction As Data.Common.DbTransaction, ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataSet As DataSet, Optional ByVal tableName As String = Nothing)
        Try
            'Update DataAdapter commands to support a type of Transaction method
            SetDataAdapterCommandConnections(dataAdapter, transaction.Connection, transaction)
            CommitUpdateAdapter(dataAdapter, dataSet, tableName)
        Catch ex As Exception
            Call RollbackTransaction(transaction)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' DataTable counterpart of the overload above, with the same rollback on failure.
    ''' </summary>
    Public Sub UpdateTransaction(ByRef transaction As Data.Common.DbTransaction, ByRef dataAdapter As Data.Common.DbDataAdapter, ByRef dataTable As DataTable)
        Try
            'Update DataAdapter commands to support a type of Transaction method
            SetDataAdapterCommandConnections(dataAdapter, transaction.Connection, transaction)
            CommitUpdateAdapter(dataAdapter, dataTable)
        Catch ex As Exception
            Call RollbackTransaction(transaction)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Commits under executeLock; on failure it attempts a rollback and rethrows.
    ''' </summary>
    Public Sub CommitTransaction(ByRef transaction As Data.Common.DbTransaction)
        Try
            SyncLock executeLock
                transaction.Commit()
            End SyncLock
        Catch ex As Exception
            Call RollbackTransaction(transaction)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is ignored, so callers can roll back a transaction that was never begun.
    ''' </summary>
    Public Sub RollbackTransaction(ByRef transaction As Data.Common.DbTransaction)
        If transaction IsNot Nothing Then
            transaction.Rollback()
        End If
    End Sub


#End Region

#Region "Data Retrieval"

    Public Function GetDataReader(ByVal query As String) As Data.Common.DbDataReader

        'Function to get the DataReader (intended for read only access)
        Dim command As Data.Common.DbCommand = Nothing
        ' The caller owns the returned reader and must close it; executeLock covers only building
        ' and executing the command, not reading.
        Dim dataReader As Data.Common.DbDataReader = Nothing
        Dim connection As Data.Common.DbConnection = Nothing

        'Decided on going with the full try catch because this doesn't create objects that must be disposed or flushed, thus there is no way to hang the object
        Try
            SyncLock executeLock
                command = GetCommand(query, connection)
                ' A connection opened for this call stays open for the reader and closes with it.
                dataReader = command.ExecuteReader(If(MaintainConnectionState, CommandBehavior.Default, CommandBehavior.CloseConnection))
            End SyncLock
        Catch ex As Exception
            ' On failure no reader exists to close the connection, so a per-call one is closed
            ' here before rethrowing.
            EnsureConnectionClosed(connection)
            Throw
        Finally
            FlushCommand(command)
            'Return dataReader in last Line
        End Try

        Return dataReader

    End Function

    Public Function GetData(ByVal query As String) As DataTable
        ' Fills a new table under executeLock, then closes a per-call connection and disposes the
        ' command and adapter; the returned table does not depend on them.
        Dim command As Data.Common.DbCommand = Nothing
        Dim dataAdapter As Data.Common.DbDataAdapter = Nothing
        Dim dataTable As New DataTable
        Dim connection As Data.Common.DbConnection = Nothing

        Try

            SyncLock executeLock
                command = GetCommand(query, connection)
                dataAdapter = GetDataAdapter(command)
                dataAdapter.Fill(dataTable)
            End SyncLock
        Catch ex As Exception
            Throw
        Finally
            '    REF   http://msdn.microsoft.com/en-us/library/86hw4wde.aspx
            EnsureConnectionClosed(connection)
            FlushCommand(command)
            FlushAdapter(dataAdapter)
        End Try
        Return dataTable
    End Function

    ''' <summary>
    ''' Fills a new DataSet through GetDataSet, hands it and the possibly replaced adapter back
    ''' through ByRef, and returns its first table; the caller owns all three.
    ''' </summary>
    Public Function GetData(ByRef outDataAdapter As Data.Common.DbDataAdapter, ByRef outDataSet As DataSet, Optional ByVal query As String = Nothing, Optional ByVal tableName As String = Nothing) As DataTable
        outDataSet = GetDataSet(outDataAdapter, query, tableName)
        Return outDataSet.Tables(0)
    End Function

    ''' <summary>
    ''' Same as the GetData overload above, plus a builder whose commands have been generated onto
    ''' the adapter.
    ''' </summary>
    Public Function GetDataAndBuilder(ByRef outDataAdapter As Data.Common.DbDataAdapter, ByRef outDataSet As DataSet, ByRef outBuilder As Data.Common.DbCommandBuilder, Optional ByVal query As String = Nothing, Optional ByVal tableName As String = Nothing) As DataTable
        outDataSet = GetDataSetAndBuilder(outDataAdapter, outBuilder, query, tableName)
        Return outDataSet.Tables(0)
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, Nothing when there are no rows and DBNull.Value
    ''' for a database null; the per-call connection is closed even when execution throws.
    ''' </summary>
    Public Function ExecuteScalar(ByVal query As String) As Object
        Dim result As Object = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            SyncLock executeLock
                result = GetCommand(query, connection).ExecuteScalar
            End SyncLock
        Finally
            Call EnsureConnectionClosed(connection)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Maps both empty results to defaultValue, e.g. SELECT MAX(x) over an empty table gives
    ''' DBNull, so a defaultValue of 0 is returned.
    ''' </summary>
    Public Function ExecuteScalar(ByVal query As String, ByVal defaultValue As Object) As Object
        Dim result As Object = ExecuteScalar(query)
        If result Is Nothing OrElse result Is DBNull.Value Then
            result = defaultValue
        End If
        Return result
    End Function

    ''' <summary>
    ''' Creates the command under executeLock, runs it through the command overload, which takes the
    ''' lock again, then closes a per-call connection and disposes the command even on failure.
    ''' </summary>
    Public Sub ExecuteNonQuery(ByVal query As String)
        Dim command As Data.Common.DbCommand = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            SyncLock executeLock
                command = GetCommand(query, connection) 'This should set the command for execution within the scope of the object as the component method of retreiving the command is surrounded by the lock statement.
            End SyncLock

            ExecuteNonQuery(command) 'There is a lock statement defined at the point of execution - not needed now (due to above) but used if someone calls  Say for instance if you want to stop two different threads calling the 'GetCommand method to lock the command creation and bundle together the 'execute


        Finally
            Call EnsureConnectionClosed(connection)
            Call FlushCommand(command)
        End Try

    End Sub

    ''' <summary>
    ''' Runs a command that already has an open connection, such as one from GetCommand(query,
    ''' connection); the affected-row count is discarded.
    ''' </summary>
    Public Sub ExecuteNonQuery(ByVal command As Data.Common.DbCommand)
        SyncLock executeLock
            command.ExecuteNonQuery()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns column 0 of each row in order; with excludeDBNullValues, database nulls are dropped,
    ''' e.g. 3, null, 5 gives {3, 5}.
    ''' </summary>
    Public Function GetDataList(ByVal query As String, Optional ByVal excludeDBNullValues As Boolean = False) As Object()
        Dim dataTable As New DataTable

        GetDataList = Nothing

        Try
            dataTable = GetData(query)
            GetDataList = (From row As DataRow In dataTable.Rows.Cast(Of DataRow)() Select row.Item(0)).ToArray()

            If excludeDBNullValues Then
                GetDataList = (From value In GetDataList Where (value IsNot DBNull.Value)).ToArray()
            End If
        Finally
            Call FlushDataTable(dataTable)
        End Try

    End Function

    ''' <summary>
    ''' Nulls are excluded first, so each remaining value can be turned into text, e.g. 3 becomes
    ''' "3".
    ''' </summary>
    Public Function GetDataStringList(ByVal query As String) As String()
        Dim values() As Object = GetDataList(query, True)
        Return (From val In values Select str = val.ToString).ToArray()
    End Function

    ''' <summary>
    ''' Keeps only values whose text parses as an Integer and drops the rest silently, e.g. "12",
    ''' "x" and "3.5" give {12}.
    ''' </summary>
    Public Function GetDataIntegerList(ByVal query As String) As Integer()
        Dim values() As Object = GetDataList(query, True)
        Dim intList() As Object = (From value In values Where (Integer.TryParse(value.ToString, -1))).ToArray
        Return (From value In intList Select (Integer.Parse(value))).ToArray()
    End Function

    ''' <summary>
    ''' Returns dictionary of generic types based on the query recordset. (Where the query returns two columns of data)
    ''' </summary>
    ''' <typeparam name="t1">source column data (should be unique to the dictionary)</typeparam>
    ''' <typeparam name="t2">returning data matched rowwise to the t1 value meaning "Value" t2 for each "index" t1.</typeparam>
    ''' <param name="query"></param>
    ''' <param name="oDefaultValue"></param>
    ''' <returns ></returns>
    ''' <remarks></remarks>
    Public Function GetDBDictionary(Of t1, t2)(ByVal query As String, Optional ByVal oDefaultValue As t2 = Nothing) As Dictionary(Of t1, t2)
        ' Column 0 becomes the key and column 1 the value; a repeated key makes Dictionary.Add
        ' throw. A null in column 1 is replaced by oDefaultValue only when it is not Nothing; for
        ' a value-type t2 that test is always True, so a null becomes oDefaultValue, the type's
        ' default when not passed.
        Dim dbDict As New Dictionary(Of t1, t2)
        Dim dt As New DataTable
        Try
            dt = GetData(query)
            For Each row As DataRow In dt.Rows
                If oDefaultValue IsNot Nothing AndAlso row.Item(1) Is DBNull.Value Then
                    dbDict.Add(row.Item(0), oDefaultValue)
                Else
                    dbDict.Add(row.Item(0), row.Item(1))
                End If
            Next
        Finally
            Call gsDataAccess.FlushDataTable(dt)
        End Try
        Return dbDict
    End Function

    ''' <summary>
    ''' Returns the datarows retrieved from the query.
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns >DataRow()</returns>
    ''' <remarks></remarks>
    Public Function GetDataRows(ByVal query As String) As DataRow()
        ' Fills a table through GetData and returns its rows as an array; Finally disposes the
        ' table the rows belong to.
        Dim dataRows() As DataRow
        Dim dataTable As New DataTable
        Try
            dataTable = GetData(query)
            dataRows = GetDataRows(dataTable)
        Finally
            Call gsDataAccess.FlushDataTable(dataTable)
        End Try

        Return dataRows

    End Function

    ''' <summary>
    ''' Returns datarows associated with a given table
    ''' </summary>
    ''' <param name="dataTable"></param>
    ''' <returns >DataRow()</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataRows(ByVal dataTable As System.Data.DataTable) As DataRow()
        ' Copies the table's rows into an array in table order; the rows are the table's own
        ' objects, not copies.
        Return (From row As DataRow In dataTable.Rows.Cast(Of DataRow)() Select row).ToArray()
    End Function

    ''' <summary>
    ''' Each value is written as a quoted string with single quotes doubled and Nothing as an empty
    ''' string; keys and values come from the same enumeration, so they line up. Example: A=1, B=O'X
    ''' into T gives INSERT INTO T (A,B) VALUES ('1','O''X').
    ''' </summary>
    Public Shared Function GetInsertStatement(ByVal tableName As String, ByVal fields As Dictionary(Of String, Object)) As String
        'Creates and returns a string to insert given fields in a table
        Dim strFields As String = Join((From field In fields Select field.Key).ToArray, ",")
        Dim strValues As String = Join((From field In fields Select If(field.Value Is Nothing, "", field.Value.ToString.Replace("'", "''"))).ToArray, "','")
        Return String.Format("INSERT INTO {0} ({1}) VALUES ('{2}')", tableName, strFields, strValues)
    End Function

    ''' <summary>
    ''' whereClause is appended after one space as given, so it must include the WHERE keyword.
    ''' Example: A=1 with "WHERE K = 2" gives UPDATE T SET A = '1' WHERE K = 2.
    ''' </summary>
    Public Shared Function GetUpdateStatement(ByVal tableName As String, ByVal fields As Dictionary(Of String, Object), ByVal whereClause As String) As String
        'Creates and returns a string to update a given set of fields
        Dim strFields As String = Join((From field In fields Select String.Format("{0} = '{1}'", field.Key, If(field.Value Is Nothing, "", field.Value.ToString.Replace("'", "''")))).ToArray, ", ")
        Return String.Format("UPDATE {0} SET {1} {2}", tableName, strFields, whereClause)
    End Function

    ''' <summary>
    ''' Runs a one-row lookup with the same whereClause and returns an INSERT when nothing matches,
    ''' otherwise an UPDATE; it only returns the text and does not execute it.
    ''' </summary>
    Public Function GetInsertUpdateQuery(ByVal tableName As String, ByVal fields As Dictionary(Of String, Object), ByVal whereClause As String) As String
        'Creates and returns a string to (depending on whether there are rows in the table) Update or insert the table.
        GetInsertUpdateQuery = ""

        Dim existsQuery As String = String.Format("SELECT TOP 1 * FROM {0} {1}", tableName, whereClause.Trim)
        Using dt As DataTable = Me.GetData(existsQuery)
            If dt.Rows.Count = 0 Then
                GetInsertUpdateQuery = GetInsertStatement(tableName, fields)
            Else
                GetInsertUpdateQuery = GetUpdateStatement(tableName, fields, whereClause)
            End If
        End Using

    End Function

    ''' <summary>
    ''' The new row is added to the table at once, so it is in the Added state with column defaults
    ''' applied before the caller fills it.
    ''' </summary>
    Public Shared Function GetNewRow(ByRef dataTable As DataTable) As DataRow
        GetNewRow = dataTable.NewRow
        dataTable.Rows.Add(GetNewRow)
    End Function

    ''' <summary>
    ''' Returns the first match (in sortOrder when given); with no match it appends and returns a
    ''' new blank row when addRow is True, otherwise Nothing. Example: a filter ID = 5 with no match
    ''' adds an empty row whose ID the caller must set.
    ''' </summary>
    Public Shared Function GetRow(ByRef dataTable As DataTable, ByVal selectStatement As String, Optional ByVal addRow As Boolean = True, Optional ByVal sortOrder As String = "") As DataRow
        GetRow = Nothing
        Dim dataRows() As DataRow = Nothing
        If sortOrder IsNot Nothing AndAlso Not String.IsNullOrEmpty(sortOrder) Then
            dataRows = dataTable.Select(selectStatement, sortOrder)
        Else
            dataRows = dataTable.Select(selectStatement)
        End If
        If dataRows Is Nothing OrElse dataRows.Count = 0 Then
            If addRow Then GetRow = GetNewRow(dataTable)
        Else
            GetRow = dataRows(0)
        End If
    End Function

    ''' <summary>
    ''' With an assembly, filePath is treated as a manifest resource name; otherwise it is a file
    ''' path. The inner overload disposes the stream, and the StreamReader is disposed here
    ''' afterwards.
    ''' </summary>
    Public Shared Function GetXMLData(ByVal filePath As String, Optional ByVal assembly As Reflection.Assembly = Nothing) As DataTable
        Dim dataTable As DataTable = New DataTable
        Dim stream As System.IO.Stream = Nothing
        Dim sr As System.IO.StreamReader = Nothing

        Try
            'Open a StreamReader to a path on the file system.

            If assembly IsNot Nothing Then
                stream = assembly.GetManifestResourceStream(filePath)
            Else
                sr = New System.IO.StreamReader(filePath)
                stream = sr.BaseStream
            End If

            dataTable = GetXMLData(stream)

        Finally
            If sr IsNot Nothing Then sr.Dispose()
        End Try
        Return dataTable

    End Function

    ''' <summary>
    ''' Reads the XML into a DataSet and returns its first table, so the XML must yield at least one
    ''' table; the passed stream is disposed here, so callers must not reuse it.
    ''' </summary>
    Public Shared Function GetXMLData(ByVal stream As System.IO.Stream) As DataTable
        Dim dataSet As DataSet = New DataSet
        Dim dataTable As DataTable = New DataTable
        Try

            dataSet.ReadXml(stream)
            dataTable = dataSet.Tables(0)

        Finally
            If stream IsNot Nothing Then stream.Dispose()
            Call FlushDataSet(dataSet)
        End Try
        Return dataTable

    End Function

    ''' <summary>
    ''' Picks the OLE DB connection string by extension: .xlsx uses the ACE 12.0 Excel driver, .csv
    ''' uses the Jet text driver pointed at the file's folder (sheetName is then the file name),
    ''' anything else the Jet Excel 8.0 driver. The path needs a dot, since Substring of the last
    ''' dot's index fails when it is -1.
    ''' </summary>
    Public Shared Function GetExcelData(ByVal filePath As String, ByVal sheetName As String, Optional ByVal hasHeaders As Boolean = True) As DataTable
        Dim conn As System.Data.OleDb.OleDbConnection = Nothing
        Dim schemaTable As DataTable = New DataTable
        Dim returnTable As DataTable = New DataTable

        Try
            Dim hdr As String = If(hasHeaders, "Yes", "No")
            Dim strConn As String = ""

            If filePath.Substring(filePath.LastIndexOf("."c)).ToLower = ".xlsx" Then
                strConn = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties=""Excel 12.0;HDR={1};IMEX=0""", filePath, hdr)
            ElseIf filePath.Substring(filePath.LastIndexOf("."c)).ToLower = ".csv" Then
                strConn = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source='{0}';Extended Properties='text;FMT=Delimited(,);HDR={1}'", System.IO.Path.GetDirectoryName(filePath), hdr)
            Else
                strConn = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties=""Excel 8.0;HDR={1};IMEX=0""", filePath, hdr)
            End If

            conn = New System.Data.OleDb.OleDbConnection(strConn)
            conn.Open()

            ' Lists the workbook's tables; only the first listed name is checked, and when it ends
            ' with an underscore nothing is read and an empty table is returned.
            schemaTable = conn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            If Not schemaTable.Rows(0)("TABLE_NAME").ToString.EndsWith("_") Then

                ' sheetName is bracketed as given; Excel worksheets are addressed with a trailing
                ' $, e.g. Sheet1$.
                Dim strQuery As String = String.Format("SELECT * FROM [{0}]", sheetName)
                Dim oleDBAdapter As System.Data.OleDb.OleDbDataAdapter = New System.Data.OleDb.OleDbDataAdapter(strQuery, conn)
                oleDBAdapter.Fill(returnTable)

            End If

        Finally
            If conn IsNot Nothing Then
                If conn.State = ConnectionState.Open Then conn.Close()
                conn.Dispose()
            End If
            Call FlushDataTable(schemaTable)
        End Try
        Return returnTable
    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Turns an unset variable into an empty string so callers can apply IsNullOrWhiteSpace or
    ''' comparisons without a Nothing check.
    ''' </summary>
    Protected Shared Function GetEnvironmentVariable(ByVal variable As String) As String
        Dim value = Environment.GetEnvironmentVariable(variable)
        If value Is Nothing Then
            value = ""
        End If
        Return value
    End Function

    ''' <summary>
    ''' True whenever any debugger is attached; this alone gates the InputBox prompts in the
    ''' Create... methods.
    ''' </summary>
    Protected Shared Function InIDE() As Boolean
        Return System.Diagnostics.Debugger.IsAttached
    End Function

    ''' <summary>
    ''' Decipher's a password to be used for system access.
    ''' </summary>
    ''' <param name="sText"></param>
    ''' <returns ></returns>
    ''' <remarks></remarks>
    Protected Shared Function DecryptString(ByVal sText As String) As String
        ' Splits the text on | and decodes only the pieces between the first and the last, which
        ' are skipped. Piece i is decoded with key character i through UnRotateVal; even i adds
        ' the key character's code, odd i subtracts it. Text with fewer than three pieces decodes
        ' to an empty string.
        Dim iCounter As Integer 'Counter
        Dim bDirection As Boolean 'Keeps track of which way to rotate
        Dim sTemp As String 'Temp string
        'Split sText
        Dim arrText() As String = M_VBHelper.Split(sText, New String() {"|"})

        'Initialize variables
        sTemp = ""

        ' Example: a|200|b has pieces 0 to 2, so only piece 1 is decoded; 1 is odd, so the result
        ' is 72 (200 less 128) minus the code of the key's first character.
        For iCounter = LBound(arrText) + 1 To UBound(arrText) - 1
            If iCounter Mod 2 = 0 Then
                bDirection = False
            Else
                bDirection = True
            End If
            'Do rotation
            sTemp = sTemp & UnRotateVal(arrText(iCounter), Mid(sKey, iCounter, 1), bDirection)
        Next

        'Return temp data
        Return sTemp

    End Function

    ''' <summary>
    ''' Reads sText as a whole number, takes 128 off it, and adds or subtracts the key character's
    ''' code before turning the result into a character. Example: "200" with bUp False and a key
    ''' character of code 10 gives Chr(82), R.
    ''' </summary>
    Protected Shared Function UnRotateVal(ByVal sText As String, ByVal sKeyChar As String, ByVal bUp As Boolean) As String
        Dim iTemp As String 'Temp holder
        Dim iDir As Integer 'Direction to rotate

        'Get char value
        iTemp = Int(sText) - 128

        'Change direction
        iDir = 1

        ' bUp True means subtraction; DecryptString passes True for odd piece positions.
        If bUp Then iDir = -1

        'Find direction and rotate
        Return Chr(Int(iTemp) + iDir * Asc(sKeyChar))

    End Function

    'get file to a string
    Protected Shared Function File2String(ByVal sPath As String) As String

        'Initialize variables
        File2String = ""

        'Declare objects
        Dim oEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

        ' Reads the whole file as code page 1252 text; on any error it shows a message box and
        ' returns an empty string, which CreateGlobalCCCAccess treats like a missing launch file.
        Try 'Win1252 used for excel Files Is Used for Excel File (or Min )

            'Read the whole file
            File2String = System.IO.File.ReadAllText(sPath, oEncoding)

        Catch ex As Exception
            MsgBox("Error in FiletoString: " & ex.Message)
        End Try

    End Function

    Protected Shared Function GetPE(ByVal sText As String, ByVal sPE As String) As String

        ' Finds the first "NAME::" tag, ignoring case, and returns what follows it up to the next
        ' CrLf or the end of the text; %NF% means the tag was absent or the lookup failed. A tag
        ' at the end of a longer word also matches.
        Dim varTemp(1) As Object 'Varibles To Save Values

        Try
            varTemp(0) = InStr(1, UCase(sText), UCase(sPE) & "::")
            If varTemp(0) > 0 Then
                varTemp(1) = InStr(CInt(varTemp(0)), sText, vbCrLf)
                If varTemp(1) > 0 Then
                    ' Example: in "A::1" & CrLf & "COMPANYCODE::XY" & CrLf the tag starts at 7,
                    ' the value at 7 + 11 + 2 = 20 and the CrLf at 22, so 22 - 20 = 2 characters
                    ' give XY.
                    GetPE = Mid(sText, CInt(varTemp(0) + Len(sPE) + 2), CInt(varTemp(1) - (varTemp(0) + Len(sPE) + 2)))
                Else
                    ' With no CrLf after the tag the rest of the text is returned, so a file using
                    ' bare line feeds yields everything up to the end.
                    GetPE = Mid(sText, CInt(varTemp(0) + Len(sPE) + 2))
                End If
            Else
                GetPE = "%NF%"
            End If
        Catch ex As Exception
            GetPE = "%NF%"
        End Try

    End Function

    ''' <summary>
    ''' Builds the command under executeLock, but VB does not allow Await inside SyncLock, so the
    ''' execution itself runs outside the lock, unlike the synchronous ExecuteNonQuery.
    ''' </summary>
    Public Async Function ExecuteNonQueryAsync(ByVal query As String) As Task
        Dim command As Data.Common.DbCommand = Nothing
        Dim connection As Data.Common.DbConnection = Nothing
        Try
            SyncLock executeLock
                command = GetCommand(query, connection) 'This should set the command for execution within the scope of the object as the component method of retreiving the command is surrounded by the lock statement.
            End SyncLock
            ' Awaited before the connection and command are released below.
            Await command.ExecuteNonQueryAsync()
        Finally
            Call EnsureConnectionClosed(connection)
            Call FlushCommand(command)
        End Try

    End Function
#End Region

End Class
