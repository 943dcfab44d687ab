' Stand-in for the DevExpress WinForms controls: the TreeList's nodes and node operations.
Imports System.Collections.ObjectModel
Imports DevExpress.XtraTreeList.Columns

Namespace DevExpress.XtraTreeList.Nodes

    ''' <summary>
    ''' The node of one row of the bound view; values are read from that row by field name. A node
    ''' replaced by a rebuild keeps its values and TreeList, but changing its state does nothing.
    ''' </summary>
    Public Class TreeListNode
        Friend _parent As TreeListNode
        Friend _row As DataRow
        Friend _expanded As Boolean
        Friend _visible As Boolean = True
        Friend _attached As Boolean = True
        Friend KeyText As String
        Friend ParentText As String

        Friend Sub New(tree As TreeList, id As Integer, row As DataRow)
            TreeList = tree
            Me.Id = id
            _row = row
            Nodes = New TreeListNodes(Me)
        End Sub

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property TreeList As TreeList
        Public ReadOnly Property Nodes As TreeListNodes
        Public Property Tag As Object

        Public ReadOnly Property ParentNode As TreeListNode
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return If(_parent Is Nothing, 0, _parent.Level + 1)
            End Get
        End Property

        Public ReadOnly Property HasChildren As Boolean
            Get
                Return Nodes.Count > 0
            End Get
        End Property

        ''' <summary>Raises Before/AfterExpand or Before/AfterCollapse when the state really changes.</summary>
        Public Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(value As Boolean)
                If value = _expanded Then Return
                If _attached Then TreeList.ChangeExpanded(Me, value) Else _expanded = value
            End Set
        End Property

        ''' <summary>A hidden node hides its whole subtree.</summary>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If value = _visible Then Return
                _visible = value
                If _attached Then TreeList.OnNodesLayoutChanged()
            End Set
        End Property

        ''' <summary>Single selection: the focused node is the selected one.</summary>
        Public Property Selected As Boolean
            Get
                Return TreeList.FocusedNode Is Me
            End Get
            Set(value As Boolean)
                If value Then
                    TreeList.FocusedNode = Me
                ElseIf Selected Then
                    TreeList.FocusedNode = Nothing
                End If
            End Set
        End Property

        Public ReadOnly Property Focused As Boolean
            Get
                Return Selected
            End Get
        End Property

        ''' <summary>A row value. columnID: a field or column name, a column index, or a TreeListColumn.</summary>
        Default Public ReadOnly Property Item(columnID As Object) As Object
            Get
                Return GetValue(columnID)
            End Get
        End Property

        Public Function GetValue(columnID As Object) As Object
            Dim field As String = TryCast(columnID, String)
            If Not HasField(field) Then
                ' A column, its index, or a name that is no field of the table but names a column.
                Dim col As TreeListColumn = ResolveColumn(columnID)
                field = If(col Is Nothing, Nothing, col.FieldName)
                If Not HasField(field) Then Return Nothing
            End If
            Try
                If _row.RowState = DataRowState.Deleted Then Return _row(field, DataRowVersion.Original)
                Return _row(field)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Function GetDisplayText(columnID As Object) As String
            Dim col As TreeListColumn = ResolveColumn(columnID)
            Dim v As Object = GetValue(columnID)
            If col IsNot Nothing Then Return col.GetDisplayText(v)
            Return If(v Is Nothing OrElse TypeOf v Is DBNull, "", v.ToString())
        End Function

        Public Function HasAsParent(node As TreeListNode) As Boolean
            Dim p As TreeListNode = _parent
            While p IsNot Nothing
                If p Is node Then Return True
                p = p._parent
            End While
            Return False
        End Function

        Private Function HasField(field As String) As Boolean
            Return _row IsNot Nothing AndAlso Not String.IsNullOrEmpty(field) AndAlso _row.Table IsNot Nothing AndAlso _row.Table.Columns.Contains(field)
        End Function

        Private Function ResolveColumn(columnID As Object) As TreeListColumn
            If TypeOf columnID Is TreeListColumn Then Return DirectCast(columnID, TreeListColumn)
            If TypeOf columnID Is String Then Return TreeList.Columns(DirectCast(columnID, String))
            If TypeOf columnID Is Integer AndAlso CInt(columnID) >= 0 AndAlso CInt(columnID) < TreeList.Columns.Count Then Return TreeList.Columns(CInt(columnID))
            Return Nothing
        End Function
    End Class

    ' The children of a node, or the roots of a tree, in view order.
    Public Class TreeListNodes
        Inherits ReadOnlyCollection(Of TreeListNode)

        Friend Sub New(parentNode As TreeListNode)
            MyBase.New(New List(Of TreeListNode))
            Me.ParentNode = parentNode
        End Sub

        Public ReadOnly Property ParentNode As TreeListNode

        Friend Sub AddInternal(node As TreeListNode)
            Items.Add(node)
        End Sub

        Friend Sub ClearInternal()
            Items.Clear()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes.Operations

    ''' <summary>Work done on each node that TreeListNodesIterator visits.</summary>
    Public MustInherit Class TreeListOperation
        Public MustOverride Sub Execute(node As TreeListNode)

        Public Overridable Function NeedsVisitChildren(node As TreeListNode) As Boolean
            Return True
        End Function

        Public Overridable Sub FinalizeOperation()
        End Sub
    End Class

    ''' <summary>Visits nodes depth-first, each parent before its children, in view order.</summary>
    Public Class TreeListNodesIterator
        Private ReadOnly _tree As TreeList

        Public Sub New(tree As TreeList)
            _tree = tree
        End Sub

        Public Sub DoOperation(operation As TreeListOperation)
            DoLocalOperation(operation, _tree.Nodes)
        End Sub

        Public Sub DoLocalOperation(operation As TreeListOperation, nodes As TreeListNodes)
            Try
                Visit(operation, nodes)
            Finally
                operation.FinalizeOperation()
            End Try
        End Sub

        Private Sub Visit(operation As TreeListOperation, nodes As TreeListNodes)
            For Each node As TreeListNode In nodes.ToArray()
                operation.Execute(node)
                If node.HasChildren AndAlso operation.NeedsVisitChildren(node) Then Visit(operation, node.Nodes)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The width a column needs for every node's cell text (only the shown nodes when
    ''' TreeList.BestFitVisibleOnly), measured with the row font. The first column of a band row
    ''' also counts the node's indent and, in band row 0, the image area.
    ''' </summary>
    Public Class TreeListOperationColumnBestWidth
        Inherits TreeListOperation
        Private Const TextPadding As Integer = 12
        Private ReadOnly _tree As TreeList

        Public Sub New(tree As TreeList, column As TreeListColumn)
            _tree = tree
            Me.Column = column
            BestWidth = column.MinWidth
        End Sub

        Public ReadOnly Property Column As TreeListColumn
        Public Property BestWidth As Integer

        Public Overrides Sub Execute(node As TreeListNode)
            If _tree.BestFitVisibleOnly AndAlso Not _tree.IsNodeShown(node) Then Return
            Dim text As String = node.GetDisplayText(Column)
            Dim w As Integer = TextPadding
            If text <> "" Then w += CInt(Math.Ceiling(_tree.ViewInfo.GInfo.Graphics.MeasureString(text, _tree.RowFont).Width))
            If Column.ColumnIndex = 0 Then w += _tree.FirstCellOffset(node, _tree.BandRowOf(Column))
            BestWidth = Math.Max(BestWidth, w)
        End Sub
    End Class

End Namespace
