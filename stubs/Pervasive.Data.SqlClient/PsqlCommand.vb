' Stand-in for the Pervasive ADO.NET provider: the command, which runs a leading TOP n as LIMIT n through Npgsql.
Imports System.Text.RegularExpressions
Imports Npgsql

''' <summary>
''' A command that keeps the program's SQL text and runs it through an NpgsqlCommand, after turning a leading
''' SELECT TOP n / SELECT TOP(n) into a trailing LIMIT n. Parameters are Npgsql's own.
''' </summary>
Public Class PsqlCommand
    Inherits DbCommand

    Private ReadOnly _inner As New NpgsqlCommand
    Private _connection As DbConnection
    Private _commandText As String = ""

    ' "select top 1 …", "SELECT TOP(1) …", "Select top 0 * …" at the very start of the statement.
    Private Shared ReadOnly TopPattern As New Regex("^\s*select\s+top\s*(?:\(\s*(?<n>\d+)\s*\)|(?<n>\d+)\b)\s*",
                                                    RegexOptions.IgnoreCase Or RegexOptions.CultureInvariant)

    Public Sub New()
    End Sub

    Public Sub New(commandText As String, Optional connection As DbConnection = Nothing)
        Me.CommandText = commandText
        If connection IsNot Nothing Then Me.Connection = connection
    End Sub

    ''' <summary>The Npgsql command doing the work.</summary>
    Public ReadOnly Property Inner As NpgsqlCommand
        Get
            Return _inner
        End Get
    End Property

    ''' <summary>
    ''' "SELECT TOP n rest[;]" → "SELECT rest LIMIT n"; any other text is returned unchanged.
    ''' </summary>
    Public Shared Function RewriteSql(sql As String) As String
        If sql Is Nothing Then Return Nothing
        Dim m As Match = TopPattern.Match(sql)
        If Not m.Success Then Return sql
        Dim rest As String = sql.Substring(m.Length).TrimEnd()
        Do While rest.EndsWith(";")
            rest = rest.Substring(0, rest.Length - 1).TrimEnd()
        Loop
        Return "SELECT " & rest & " LIMIT " & m.Groups("n").Value
    End Function

    Private Sub Prepare4Run()
        _inner.CommandText = RewriteSql(_commandText)
    End Sub

    Public Overrides Property CommandText As String
        Get
            Return _commandText
        End Get
        Set(value As String)
            _commandText = If(value, "")
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer
        Get
            Return _inner.CommandTimeout
        End Get
        Set(value As Integer)
            _inner.CommandTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType As CommandType
        Get
            Return _inner.CommandType
        End Get
        Set(value As CommandType)
            _inner.CommandType = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean
        Get
            Return _inner.DesignTimeVisible
        End Get
        Set(value As Boolean)
            _inner.DesignTimeVisible = value
        End Set
    End Property

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return _inner.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            _inner.UpdatedRowSource = value
        End Set
    End Property

    ''' <summary>Takes a PsqlConnection, or the NpgsqlConnection behind one (a transaction's Connection).</summary>
    Protected Overrides Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
        Set(value As DbConnection)
            _connection = value
            If value Is Nothing Then
                _inner.Connection = Nothing
            ElseIf TypeOf value Is PsqlConnection Then
                _inner.Connection = DirectCast(value, PsqlConnection).Inner
            Else
                _inner.Connection = DirectCast(value, NpgsqlConnection)
            End If
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return _inner.Transaction
        End Get
        Set(value As DbTransaction)
            _inner.Transaction = DirectCast(value, NpgsqlTransaction)
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return _inner.Parameters
        End Get
    End Property

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return _inner.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Prepare4Run()
        Return _inner.ExecuteReader(behavior)
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        Prepare4Run()
        Return _inner.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Prepare4Run()
        Return _inner.ExecuteScalar()
    End Function

    Public Overrides Sub Prepare()
        Prepare4Run()
        _inner.Prepare()
    End Sub

    Public Overrides Sub Cancel()
        _inner.Cancel()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
