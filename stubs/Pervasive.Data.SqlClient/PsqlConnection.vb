' Stand-in for the Pervasive ADO.NET provider: the connection, which takes the Pervasive connection string into Npgsql's.
Imports Npgsql

''' <summary>
''' A connection that takes the Pervasive connection string and opens an NpgsqlConnection with it.
''' </summary>
Public Class PsqlConnection
    Inherits DbConnection

    Private ReadOnly _inner As New NpgsqlConnection
    Private _connectionString As String = ""

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    ''' <summary>The Npgsql connection doing the work.</summary>
    Public ReadOnly Property Inner As NpgsqlConnection
        Get
            Return _inner
        End Get
    End Property

    ''' <summary>
    ''' Turns SERVERNAME=…;SERVERDSN=…;UID=…;PWD=…; into Npgsql's Host=…;Database=…;Username=…;Password=….
    ''' Keys Npgsql knows itself (Host, Port, Database, …) pass through; other Pervasive keys are dropped.
    ''' Values are kept as given: PostgreSQL compares database and role names case-sensitively.
    ''' </summary>
    Public Shared Function ToNpgsqlConnectionString(pervasive As String) As String
        Dim source As New DbConnectionStringBuilder With {.ConnectionString = If(pervasive, "")}
        Dim target As New NpgsqlConnectionStringBuilder
        For Each key As String In source.Keys
            Dim value As String = Convert.ToString(source(key))
            Select Case key.ToUpperInvariant()
                Case "SERVERNAME", "SERVER", "SERVER NAME", "HOST"
                    target.Host = value
                Case "SERVERDSN", "DBQ", "DATABASE", "DATABASE NAME", "INITIAL CATALOG"
                    target.Database = value
                Case "UID", "USER ID", "USERID", "USER", "USERNAME"
                    target.Username = value
                Case "PWD", "PASSWORD"
                    target.Password = value
                Case Else
                    Try
                        target(key) = value
                    Catch ex As ArgumentException
                        ' A Pervasive-only keyword (e.g. Pooling options with other names): not for Npgsql.
                    End Try
            End Select
        Next
        Return target.ConnectionString
    End Function

    Public Overrides Property ConnectionString As String
        Get
            Return _connectionString
        End Get
        Set(value As String)
            _connectionString = If(value, "")
            _inner.ConnectionString = ToNpgsqlConnectionString(_connectionString)
        End Set
    End Property

    Public Overrides ReadOnly Property ConnectionTimeout As Integer
        Get
            Return _inner.ConnectionTimeout
        End Get
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return _inner.Database
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return _inner.DataSource
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return _inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return _inner.State
        End Get
    End Property

    Public Overrides Sub Open()
        _inner.Open()
    End Sub

    Public Overrides Sub Close()
        _inner.Close()
    End Sub

    Public Overrides Sub ChangeDatabase(databaseName As String)
        _inner.ChangeDatabase(databaseName)
    End Sub

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        ' Begun on the Npgsql connection, so the transaction's Connection is Inner, not this
        ' PsqlConnection, unlike the provider's own BeginTransaction, whose transaction names the
        ' connection that began it.
        Return _inner.BeginTransaction(isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New PsqlCommand With {.Connection = Me}
    End Function

    Public Overrides Function GetSchema() As DataTable
        ' These schema collections come from Npgsql, with PostgreSQL's collection names and
        ' columns, not the ones the Pervasive provider reports.
        Return _inner.GetSchema()
    End Function

    Public Overrides Function GetSchema(collectionName As String) As DataTable
        Return _inner.GetSchema(collectionName)
    End Function

    Public Overrides Function GetSchema(collectionName As String, restrictionValues() As String) As DataTable
        Return _inner.GetSchema(collectionName, restrictionValues)
    End Function

    Protected Overrides ReadOnly Property DbProviderFactory As DbProviderFactory
        Get
            Return ProviderFactory.Instance
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
