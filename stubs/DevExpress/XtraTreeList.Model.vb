' Stand-in for the DevExpress WinForms controls: the TreeList's enums, options, hit info and event arguments.
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList

    ''' <summary>
    ''' CalcHitInfo in this stub returns only None, Empty, Row, RowIndicator, Button, SelectImage,
    ''' RowIndent or Cell. It draws no state images or column headers, so it never returns
    ''' StateImage, Column or ColumnPanel, which DevExpress reports.
    ''' </summary>
    Public Enum HitInfoType
        None
        Empty
        Cell
        Button
        RowIndent
        SelectImage
        StateImage
        Row
        RowIndicator
        Column
        ColumnPanel
    End Enum

    Public Enum DrawFocusRectStyle
        [Default]
        None
        CellFocus
        RowFocus
        RowFullFocus
    End Enum

    Public Enum ScrollVisibility
        Never
        Always
        Auto
    End Enum

    ''' <summary>What lies under a point of the tree (TreeList.CalcHitInfo).</summary>
    Public Class TreeListHitInfo
        Public Property HitInfoType As HitInfoType = HitInfoType.None
        Public Property Node As TreeListNode
        Public Property Column As TreeListColumn
        Public Property MousePoint As Point
        Public Property Bounds As Rectangle
    End Class

    Public Class TreeListOptionsBehavior
        Public Property AutoNodeHeight As Boolean = True
        Public Property PopulateServiceColumns As Boolean
        Public Property ShowToolTips As Boolean = True
        Public Property Editable As Boolean = True
        Public Property AllowExpandOnDblClick As Boolean = True
    End Class

    Public Class TreeListOptionsSelection
        ''' <summary>
        ''' Not read by this stub, which paints the focused cell like the rest of its row;
        ''' DevExpress paints the focused cell with Appearance.FocusedCell when this is set.
        ''' </summary>
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property EnableAppearanceFocusedRow As Boolean = True
        ''' <summary>
        ''' Ignored here: selection is the focused node alone, so at most one node is ever selected,
        ''' whereas DevExpress lets several nodes be selected when this is True.
        ''' </summary>
        Public Property MultiSelect As Boolean
    End Class

    Public Class TreeListOptionsView
        Public Property AllowBandColumnsMultiRow As Boolean
        Public Property AutoWidth As Boolean = True
        Public Property ExpandButtonCentered As Boolean = True
        ''' <summary>
        ''' Stored only: this stub draws no focus rectangle for any style, unlike DevExpress.
        ''' </summary>
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.Default
        Public Property ShowBandsMode As DefaultBoolean = DefaultBoolean.Default
        ''' <summary>Stored only: this tree draws no column header panel.</summary>
        Public Property ShowColumns As Boolean = True
        Public Property ShowHorzLines As Boolean = True
        Public Property ShowIndicator As Boolean = True
        Public Property ShowVertLines As Boolean = True
        Public Property ShowButtons As Boolean = True
        Public Property ShowRoot As Boolean = True
    End Class

    ''' <summary>
    ''' Cells here are painted only with Row and FocusedRow, and HeaderPanel, TreeLine and Empty
    ''' only reach custom-draw handlers; the others never change the drawing, as they do in
    ''' DevExpress.
    ''' </summary>
    Public Class TreeListAppearanceCollection
        Public ReadOnly Property Row As New AppearanceObject()
        Public ReadOnly Property OddRow As New AppearanceObject()
        Public ReadOnly Property EvenRow As New AppearanceObject()
        Public ReadOnly Property SelectedRow As New AppearanceObject()
        Public ReadOnly Property FocusedRow As New AppearanceObject()
        Public ReadOnly Property FocusedCell As New AppearanceObject()
        Public ReadOnly Property HeaderPanel As New AppearanceObject()
        Public ReadOnly Property FixedLine As New AppearanceObject()
        Public ReadOnly Property Empty As New AppearanceObject()
        Public ReadOnly Property TreeLine As New AppearanceObject()
    End Class

    Public Class NodeEventArgs
        Inherits EventArgs
        Public Sub New(node As TreeListNode)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As TreeListNode
    End Class

    Public Class BeforeExpandEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As TreeListNode)
            MyBase.New(node)
        End Sub
        Public Property CanExpand As Boolean = True
    End Class

    Public Class BeforeCollapseEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As TreeListNode)
            MyBase.New(node)
        End Sub
        Public Property CanCollapse As Boolean = True
    End Class

    Public Class FocusedNodeChangedEventArgs
        Inherits NodeEventArgs
        Public Sub New(oldNode As TreeListNode, node As TreeListNode)
            MyBase.New(node)
            Me.OldNode = oldNode
        End Sub
        Public ReadOnly Property OldNode As TreeListNode
    End Class

    Public Class CalcNodeHeightEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As TreeListNode, nodeHeight As Integer)
            MyBase.New(node)
            Me.NodeHeight = nodeHeight
        End Sub
        ''' <summary>Height of one band row of the node; the node takes this once per band row.</summary>
        Public Property NodeHeight As Integer
    End Class

    Public Class GetCustomNodeCellEditEventArgs
        Inherits NodeEventArgs
        Public Sub New(node As TreeListNode, column As TreeListColumn, item As RepositoryItem)
            MyBase.New(node)
            Me.Column = column
            Me.RepositoryItem = item
        End Sub
        Public ReadOnly Property Column As TreeListColumn
        Public Property RepositoryItem As RepositoryItem
    End Class

    ''' <summary>Base of the custom-draw arguments: paint on Graphics inside Bounds, then set Handled.</summary>
    Public Class CustomDrawEventArgs
        Inherits EventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As AppearanceObject, node As TreeListNode)
            Me.Graphics = graphics
            Me.Bounds = bounds
            Me.Appearance = appearance
            Me.Node = node
        End Sub
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property Appearance As AppearanceObject
        Public ReadOnly Property Node As TreeListNode
        Public Property Handled As Boolean
    End Class

    Public Class CustomDrawNodeCellEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As AppearanceObject, node As TreeListNode,
                       column As TreeListColumn, cellValue As Object, cellText As String)
            MyBase.New(graphics, bounds, appearance, node)
            Me.Column = column
            Me.CellValue = cellValue
            Me.CellText = cellText
        End Sub
        Public ReadOnly Property Column As TreeListColumn
        Public ReadOnly Property CellValue As Object
        Public Property CellText As String
    End Class

    Public Class CustomDrawNodeButtonEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, appearance As AppearanceObject, node As TreeListNode, args As ObjectInfoArgs, painter As ObjectPainter)
            MyBase.New(graphics, args.Bounds, appearance, node)
            ObjectArgs = args
            Me.Painter = painter
        End Sub
        Public ReadOnly Property ObjectArgs As ObjectInfoArgs
        Public ReadOnly Property Painter As ObjectPainter
    End Class

    Public Class CustomDrawNodeIndentEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As AppearanceObject, node As TreeListNode)
            MyBase.New(graphics, bounds, appearance, node)
        End Sub
    End Class

    Public Class CustomDrawNodeIndicatorEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As AppearanceObject, node As TreeListNode)
            MyBase.New(graphics, bounds, appearance, node)
        End Sub
    End Class

    Public Class CustomDrawEmptyAreaEventArgs
        Inherits CustomDrawEventArgs
        Public Sub New(graphics As Graphics, bounds As Rectangle, appearance As AppearanceObject)
            MyBase.New(graphics, bounds, appearance, Nothing)
        End Sub
    End Class

    Public Delegate Sub NodeEventHandler(sender As Object, e As NodeEventArgs)
    Public Delegate Sub BeforeExpandEventHandler(sender As Object, e As BeforeExpandEventArgs)
    Public Delegate Sub BeforeCollapseEventHandler(sender As Object, e As BeforeCollapseEventArgs)
    Public Delegate Sub FocusedNodeChangedEventHandler(sender As Object, e As FocusedNodeChangedEventArgs)
    Public Delegate Sub CalcNodeHeightEventHandler(sender As Object, e As CalcNodeHeightEventArgs)
    Public Delegate Sub GetCustomNodeCellEditEventHandler(sender As Object, e As GetCustomNodeCellEditEventArgs)
    Public Delegate Sub CustomDrawNodeCellEventHandler(sender As Object, e As CustomDrawNodeCellEventArgs)
    Public Delegate Sub CustomDrawNodeButtonEventHandler(sender As Object, e As CustomDrawNodeButtonEventArgs)
    Public Delegate Sub CustomDrawNodeIndentEventHandler(sender As Object, e As CustomDrawNodeIndentEventArgs)
    Public Delegate Sub CustomDrawNodeIndicatorEventHandler(sender As Object, e As CustomDrawNodeIndicatorEventArgs)
    Public Delegate Sub CustomDrawEmptyAreaEventHandler(sender As Object, e As CustomDrawEmptyAreaEventArgs)

End Namespace
