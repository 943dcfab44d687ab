' Stand-in for the DevExpress WinForms controls: the TreeList's columns (DevExpress.XtraTreeList.Columns).
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports DevExpress.Utils

Namespace DevExpress.XtraTreeList.Columns

    ''' <summary>
    ''' Columns hold the field name, caption, format and sizing of what they show, and the setters
    ''' for Width, MinWidth, RowIndex and VisibleIndex clamp their values before calling the owning
    ''' tree's OnColumnChanged. Width never drops below MinWidth, and MinWidth reapplies Width
    ''' whenever it changes. The collection sets a column's owner on insert, after first taking the
    ''' column out of any other tree's collection, and clears the owner on remove or clear. Each of
    ''' these changes notifies the tree. ColumnIndex calls EnsureColumnLayout on the tree before
    ''' reading _columnIndex, which the tree's layout sets.
    ''' </summary>
    Public Class TreeListOptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property AllowFocus As Boolean = True
        Public Property AllowSize As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    ''' <summary>
    ''' One column: the field it shows, how (Format), where (band row RowIndex, VisibleIndex) and how
    ''' wide. It is shown when VisibleIndex >= 0, which is what Visible tells.
    ''' </summary>
    Public Class TreeListColumn
        Friend _tree As TreeList
        Private _width As Integer = 75
        Private _minWidth As Integer = 20
        Private _visibleIndex As Integer = -1
        Private _rowIndex As Integer
        ' Set by the tree's column layout: position within the band row, and left edge.
        Friend _columnIndex As Integer = -1
        Friend _left As Integer

        Public Property Name As String = ""
        Public Property FieldName As String = ""
        Public Property Caption As String = ""
        Public Property Tag As Object
        Public ReadOnly Property Format As New FormatInfo()
        Public ReadOnly Property OptionsColumn As New TreeListOptionsColumn()

        Public ReadOnly Property TreeList As TreeList
            Get
                Return _tree
            End Get
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = Math.Max(value, _minWidth)
                Changed()
            End Set
        End Property

        Public Property MinWidth As Integer
            Get
                Return _minWidth
            End Get
            Set(value As Integer)
                _minWidth = Math.Max(0, value)
                Width = _width
            End Set
        End Property

        Public Property RowIndex As Integer
            Get
                Return _rowIndex
            End Get
            Set(value As Integer)
                _rowIndex = Math.Max(0, value)
                Changed()
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = Math.Max(-1, value)
                Changed()
            End Set
        End Property

        ''' <summary>Showing puts the column after the last shown one; hiding sets VisibleIndex -1.</summary>
        Public Property Visible As Boolean
            Get
                Return _visibleIndex >= 0
            End Get
            Set(value As Boolean)
                If value = Visible Then Return
                Dim last As Integer = -1
                If value AndAlso _tree IsNot Nothing Then last = _tree.Columns.Max(Function(c) c.VisibleIndex)
                VisibleIndex = If(value, last + 1, -1)
            End Set
        End Property

        Public ReadOnly Property VisibleWidth As Integer
            Get
                Return If(Visible, _width, 0)
            End Get
        End Property

        ''' <summary>Position among the shown columns of the same band row, ordered by VisibleIndex; -1 if hidden.</summary>
        Public ReadOnly Property ColumnIndex As Integer
            Get
                If _tree Is Nothing OrElse Not Visible Then Return -1
                _tree.EnsureColumnLayout()
                Return _columnIndex
            End Get
        End Property

        Public ReadOnly Property AbsoluteIndex As Integer
            Get
                Return If(_tree Is Nothing, -1, _tree.Columns.IndexOf(Me))
            End Get
        End Property

        ''' <summary>The cell text of a value: "" for null, else formatted as Format says.</summary>
        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            Dim fs As String = Format.FormatString
            Try
                If Format.FormatType = FormatType.None OrElse String.IsNullOrEmpty(fs) Then Return Convert.ToString(value, CultureInfo.CurrentCulture)
                Return String.Format(If(Format.Format, CultureInfo.CurrentCulture), If(fs.Contains("{"), fs, "{0:" & fs & "}"), value)
            Catch ex As Exception
                Return Convert.ToString(value, CultureInfo.CurrentCulture)
            End Try
        End Function

        Private Sub Changed()
            If _tree IsNot Nothing Then _tree.OnColumnChanged()
        End Sub

        Public Overrides Function ToString() As String
            Return If(String.IsNullOrEmpty(Caption), FieldName, Caption)
        End Function
    End Class

    ''' <summary>The columns; adding one makes it this tree's, and every change re-lays the tree out.</summary>
    Public Class TreeListColumnCollection
        Inherits Collection(Of TreeListColumn)
        Private ReadOnly _tree As TreeList

        Friend Sub New(tree As TreeList)
            _tree = tree
        End Sub

        ''' <summary>The column with this field name, else with this Name; Nothing when there is none.</summary>
        Default Public Overloads ReadOnly Property Item(fieldName As String) As TreeListColumn
            Get
                Return If(ColumnByFieldName(fieldName), ColumnByName(fieldName))
            End Get
        End Property

        Public Function ColumnByFieldName(fieldName As String) As TreeListColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function ColumnByName(name As String) As TreeListColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function AddField(fieldName As String) As TreeListColumn
            Dim c As New TreeListColumn() With {.FieldName = fieldName, .Name = "col" & fieldName}
            Add(c)
            Return c
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As TreeListColumn)
            If Contains(item) Then Return
            If item._tree IsNot Nothing Then item._tree.Columns.Remove(item)
            item._tree = _tree
            MyBase.InsertItem(Math.Min(index, Count), item)
            _tree.OnColumnChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index)._tree = Nothing
            MyBase.RemoveItem(index)
            _tree.OnColumnChanged()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As TreeListColumn)
            RemoveItem(index)
            InsertItem(index, item)
        End Sub

        Protected Overrides Sub ClearItems()
            For Each c As TreeListColumn In Me
                c._tree = Nothing
            Next
            MyBase.ClearItems()
            _tree.OnColumnChanged()
        End Sub
    End Class

End Namespace
