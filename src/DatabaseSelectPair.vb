' Holds one entry of a DatabaseField's SelectUsingFields list. Each entry pairs a database field
' name with a FieldCols column and an optional format string that defaults to Nothing.
' DatabaseField searches its own field text for each entry's FieldName wrapped in triple braces.
Imports BOM_WO_Compare.BOMHelper

Public Class DatabaseSelectPair

    Private _FieldName As String
    Private _AssociatedColumn As FieldCols
    Private _StringFormat As String = Nothing

    Public Property FieldName As String
        Get
            Return Me._FieldName
        End Get
        Set(value As String)
            Me._FieldName = value
        End Set
    End Property

    Public Property AssociatedColumn As FieldCols
        Get
            Return Me._AssociatedColumn
        End Get
        Set(value As FieldCols)
            Me._AssociatedColumn = value
        End Set
    End Property

    Public Property StringFormat As String
        Get
            Return Me._StringFormat
        End Get
        Set(value As String)
            Me._StringFormat = value
        End Set
    End Property

    Public Sub New(dbFieldName As String, associatedColumn As FieldCols, Optional stringFormat As String = Nothing)
        Me.FieldName = dbFieldName
        Me.AssociatedColumn = associatedColumn
        Me.StringFormat = stringFormat
    End Sub
End Class
