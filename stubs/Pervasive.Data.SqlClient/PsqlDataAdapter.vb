' Stand-in for the Pervasive ADO.NET provider: the data adapter.
''' <summary>
''' A plain data adapter over PsqlCommand: Fill and Update are DbDataAdapter's own; RowUpdating is raised for
''' the command builder.
''' </summary>
Public Class PsqlDataAdapter
    Inherits DbDataAdapter

    Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)
    Public Event RowUpdated As EventHandler(Of RowUpdatedEventArgs)

    Public Sub New()
    End Sub

    Public Sub New(selectCommand As DbCommand)
        Me.SelectCommand = selectCommand
    End Sub

    Public Sub New(selectCommandText As String, connection As DbConnection)
        Me.SelectCommand = New PsqlCommand(selectCommandText, connection)
    End Sub

    Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
        RaiseEvent RowUpdating(Me, value)
    End Sub

    Protected Overrides Sub OnRowUpdated(value As RowUpdatedEventArgs)
        RaiseEvent RowUpdated(Me, value)
    End Sub

End Class
