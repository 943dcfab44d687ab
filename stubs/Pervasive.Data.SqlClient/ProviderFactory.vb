' Stand-in for the Pervasive ADO.NET provider (invariant "Pervasive.Data.SqlClient"): every call is handed on
' to Npgsql against PostgreSQL. Registered in the program's App.config under system.data/DbProviderFactories as
'   <add name="Pervasive stand-in" invariant="Pervasive.Data.SqlClient" description="PostgreSQL via Npgsql"
'        type="Pervasive.Data.SqlClient.ProviderFactory, Pervasive.Data.SqlClient" />
' What it changes on the way (see README.md):
'   * the connection string SERVERNAME=…;SERVERDSN=…;UID=…;PWD=…; becomes Host/Database/Username/Password;
'   * a statement that begins with SELECT TOP n / SELECT TOP(n) runs as SELECT … LIMIT n (trailing ";" dropped);
'   * the command builder quotes identifiers with " and names parameters @column, over the wrapped commands.


Public NotInheritable Class ProviderFactory
    Inherits DbProviderFactory

    ''' <summary>The instance DbProviderFactories looks for.</summary>
    Public Shared ReadOnly Instance As New ProviderFactory

    Private Sub New()
    End Sub

    Public Overrides ReadOnly Property CanCreateDataSourceEnumerator As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function CreateConnection() As DbConnection
        Return New PsqlConnection
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New PsqlCommand
    End Function

    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New PsqlDataAdapter
    End Function

    Public Overrides Function CreateCommandBuilder() As DbCommandBuilder
        Return New PsqlCommandBuilder
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        Return New Npgsql.NpgsqlParameter
    End Function

    Public Overrides Function CreateConnectionStringBuilder() As DbConnectionStringBuilder
        Return New DbConnectionStringBuilder
    End Function

End Class
