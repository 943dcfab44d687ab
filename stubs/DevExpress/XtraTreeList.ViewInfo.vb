' Stand-in for the DevExpress WinForms controls: the TreeList's view info (rows, cells, indents).
Imports System.Collections.ObjectModel
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList.ViewInfo

    ''' <summary>Geometry of the shown rows; the tree recomputes it when nodes, columns or options change.</summary>
    Public Class TreeListViewInfo
        Private ReadOnly _tree As TreeList
        Friend ReadOnly _rows As New RowsInfo()
        Friend ReadOnly _rects As ViewRects

        Friend Sub New(tree As TreeList)
            _tree = tree
            _rects = New ViewRects(tree)
        End Sub

        Public ReadOnly Property GInfo As New GraphicsInfo()

        Public ReadOnly Property RowsInfo As RowsInfo
            Get
                _tree.EnsureLayout()
                Return _rows
            End Get
        End Property

        Public ReadOnly Property ViewRects As ViewRects
            Get
                Return _rects
            End Get
        End Property
    End Class

    Public Class ViewRects
        Private ReadOnly _tree As TreeList
        Friend _rows, _emptyRows As Rectangle

        Friend Sub New(tree As TreeList)
            _tree = tree
        End Sub

        ' Always empty: no column header panel is drawn.
        Public ReadOnly Property ColumnPanel As Rectangle = Rectangle.Empty

        Public ReadOnly Property Rows As Rectangle
            Get
                _tree.EnsureLayout()
                Return _rows
            End Get
        End Property

        Public ReadOnly Property EmptyRows As Rectangle
            Get
                _tree.EnsureLayout()
                Return _emptyRows
            End Get
        End Property
    End Class

    ' The shown rows, top to bottom; indexed by position or by node (Nothing when not shown).
    Public Class RowsInfo
        Inherits ReadOnlyCollection(Of RowInfo)
        Private ReadOnly _byNode As New Dictionary(Of TreeListNode, RowInfo)

        Friend Sub New()
            MyBase.New(New List(Of RowInfo))
        End Sub

        Default Public Overloads ReadOnly Property Item(node As TreeListNode) As RowInfo
            Get
                Dim ri As RowInfo = Nothing
                If node IsNot Nothing Then _byNode.TryGetValue(node, ri)
                Return ri
            End Get
        End Property

        Friend Sub Add(ri As RowInfo)
            Items.Add(ri)
            _byNode(ri.Node) = ri
        End Sub

        Friend Sub Clear()
            Items.Clear()
            _byNode.Clear()
        End Sub

        ''' <summary>The row whose vertical span holds y, or Nothing.</summary>
        Friend Function RowAt(y As Integer) As RowInfo
            Dim lo As Integer = 0, hi As Integer = Count - 1
            While lo <= hi
                Dim m As Integer = (lo + hi) \ 2
                If y < Items(m).Bounds.Top Then
                    hi = m - 1
                ElseIf y >= Items(m).Bounds.Bottom Then
                    lo = m + 1
                Else
                    Return Items(m)
                End If
            End While
            Return Nothing
        End Function
    End Class

    Public Class RowInfo
        Public Sub New(node As TreeListNode, bounds As Rectangle, visibleIndex As Integer)
            Me.Node = node
            Me.Bounds = bounds
            Me.VisibleIndex = visibleIndex
        End Sub

        Public ReadOnly Property Node As TreeListNode
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property VisibleIndex As Integer
        Public ReadOnly Property IndentInfo As New IndentInfo()
        Friend _tree As TreeList
        Friend _bandHeight As Integer
        Private _cells As List(Of CellInfo)

        ''' <summary>Cells of the shown columns, band row by band row, left to right.</summary>
        Public ReadOnly Property Cells As List(Of CellInfo)
            Get
                If _cells Is Nothing Then _cells = If(_tree Is Nothing, New List(Of CellInfo), _tree.BuildCells(Me, _bandHeight))
                Return _cells
            End Get
        End Property
        Public Property ButtonBounds As Rectangle
        Public Property SelectImageBounds As Rectangle
        Public Property IndicatorBounds As Rectangle
    End Class

    Public Class IndentInfo
        Public Property Bounds As Rectangle
        ''' <summary>Stored only: the default drawing draws no tree lines.</summary>
        Public Property TreeLineBrush As Brush
    End Class

    Public Class CellInfo
        Public Sub New(column As TreeListColumn, bounds As Rectangle)
            Me.Column = column
            Me.Bounds = bounds
        End Sub

        Public ReadOnly Property Column As TreeListColumn
        Public ReadOnly Property Bounds As Rectangle
    End Class

End Namespace
