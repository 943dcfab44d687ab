' Stand-in for the Pervasive ADO.NET provider: the command builder, over Npgsql.
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' Builds INSERT/UPDATE/DELETE for a PsqlDataAdapter from the schema of its (rewritten) select command:
''' identifiers quoted with ", parameters named @column (or @p1, @p2, …), typed from the column's
''' PostgreSQL type.
''' </summary>
Public Class PsqlCommandBuilder
    Inherits DbCommandBuilder

    Public Sub New()
        MyBase.QuotePrefix = """"
        MyBase.QuoteSuffix = """"
    End Sub

    Public Sub New(adapter As PsqlDataAdapter)
        Me.New()
        MyBase.DataAdapter = adapter
    End Sub

    ''' <summary>
    ''' The schema of the select, with server and catalog dropped so the statements name the table as
    ''' "schema"."table" (PostgreSQL takes no server part, and the catalog's spelling must not matter).
    ''' </summary>
    Protected Overrides Function GetSchemaTable(sourceCommand As DbCommand) As DataTable
        Dim table As DataTable = MyBase.GetSchemaTable(sourceCommand)
        If table IsNot Nothing Then
            For Each name As String In {SchemaTableOptionalColumn.BaseServerName, SchemaTableOptionalColumn.BaseCatalogName}
                If table.Columns.Contains(name) Then
                    table.Columns(name).ReadOnly = False
                    For Each row As DataRow In table.Rows
                        row(name) = DBNull.Value
                    Next
                End If
            Next
        End If
        Return table
    End Function

    Protected Overrides Sub ApplyParameterInfo(parameter As DbParameter, row As DataRow, kind As Global.System.Data.StatementType, whereClause As Boolean)
        Dim p = TryCast(parameter, NpgsqlParameter)
        If p Is Nothing OrElse Not row.Table.Columns.Contains(SchemaTableColumn.ProviderType) Then Return
        Dim providerType As Object = row(SchemaTableColumn.ProviderType)
        If TypeOf providerType Is Integer AndAlso [Enum].IsDefined(GetType(NpgsqlDbType), providerType) Then
            p.NpgsqlDbType = CType(providerType, NpgsqlDbType)
        End If
    End Sub

    Protected Overrides Function GetParameterName(parameterOrdinal As Integer) As String
        Return "@p" & parameterOrdinal.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Protected Overrides Function GetParameterName(parameterName As String) As String
        Return "@" & parameterName
    End Function

    Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
        Return GetParameterName(parameterOrdinal)
    End Function

    Public Overrides Function QuoteIdentifier(unquotedIdentifier As String) As String
        If unquotedIdentifier Is Nothing Then Throw New ArgumentNullException(NameOf(unquotedIdentifier))
        Return """" & unquotedIdentifier.Replace("""", """""") & """"
    End Function

    Public Overrides Function UnquoteIdentifier(quotedIdentifier As String) As String
        If quotedIdentifier Is Nothing Then Throw New ArgumentNullException(NameOf(quotedIdentifier))
        Dim s As String = quotedIdentifier
        If s.Length >= 2 AndAlso s.StartsWith("""") AndAlso s.EndsWith("""") Then
            s = s.Substring(1, s.Length - 2).Replace("""""", """")
        End If
        Return s
    End Function

    Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
        Dim a = TryCast(adapter, PsqlDataAdapter)
        If a Is Nothing Then Throw New InvalidOperationException("PsqlCommandBuilder works with a PsqlDataAdapter only.")
        If adapter Is MyBase.DataAdapter Then
            AddHandler a.RowUpdating, AddressOf OnRowUpdating
        Else
            RemoveHandler a.RowUpdating, AddressOf OnRowUpdating
        End If
    End Sub

    Private Sub OnRowUpdating(sender As Object, e As RowUpdatingEventArgs)
        MyBase.RowUpdatingHandler(e)
    End Sub

End Class
