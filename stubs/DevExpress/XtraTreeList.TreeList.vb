' Stand-in for the DevExpress WinForms controls: the TreeList control (binding, drawing, hit tests, expand and collapse).
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports DevExpress.XtraTreeList.ViewInfo

Namespace DevExpress.XtraTreeList

    ''' <summary>
    ''' A data-bound tree drawn by this control alone. It makes one node per row of the bound
    ''' DataView (hierarchy from KeyFieldName/ParentFieldName), lays the shown rows out top to bottom
    ''' and never scrolls itself: the enclosing scrollable panel does, mouse wheel included. Each
    ''' part of a row is offered to its custom-draw event before the default drawing. Geometry is
    ''' recomputed lazily, independent of SuspendLayout/ResumeLayout.
    ''' Row layout: [indicator][indent: one TreeLevelWidth slot per level, the last holding the
    ''' expand button][select image area, if ImageIndexFieldName is set][cells]. The first cell of
    ''' band row 0 starts after the image area, the first cells of the other band rows after the indent.
    ''' </summary>
    Partial Public Class TreeList
        Inherits Control
        Implements ISupportInitialize

        Private Const ButtonSize As Integer = 9
        Private Const ImageAreaWidth As Integer = 16
        Private Const WM_MOUSEWHEEL As Integer = &H20A
        Private Shared ReadOnly OnMouseWheelMethod As MethodInfo = GetType(Control).GetMethod("OnMouseWheel", BindingFlags.NonPublic Or BindingFlags.Instance)

        Private ReadOnly _allNodes As New List(Of TreeListNode)
        Private ReadOnly _rowNodes As New Dictionary(Of DataRow, TreeListNode)
        Private ReadOnly _buttonPainter As New OpenCloseButtonObjectPainter()
        Private _shownByRow As New List(Of List(Of TreeListColumn))
        Private _dataSource As Object
        Private _view As DataView
        Private _focused As TreeListNode
        Private _columnsDirty As Boolean = True
        Private _layoutDirty As Boolean = True
        Private _inLayout As Boolean
        Private _multiRow As Boolean
        Private _layoutStamp As String
        Private _columnsWidth As Integer
        Private _contentBottom As Integer
        Private _initCount As Integer
        Private _pendingBind As Boolean

        Public Sub New()
            Columns = New TreeListColumnCollection(Me)
            Nodes = New TreeListNodes(Nothing)
            ViewInfo = New TreeListViewInfo(Me)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = Color.White
        End Sub

        Public Event CustomDrawNodeCell As CustomDrawNodeCellEventHandler
        Public Event CustomDrawNodeButton As CustomDrawNodeButtonEventHandler
        Public Event CustomDrawNodeIndent As CustomDrawNodeIndentEventHandler
        Public Event CustomDrawNodeIndicator As CustomDrawNodeIndicatorEventHandler
        Public Event CustomDrawEmptyArea As CustomDrawEmptyAreaEventHandler
        Public Event CalcNodeHeight As CalcNodeHeightEventHandler
        Public Event BeforeExpand As BeforeExpandEventHandler
        Public Event AfterExpand As NodeEventHandler
        Public Event BeforeCollapse As BeforeCollapseEventHandler
        Public Event AfterCollapse As NodeEventHandler
        Public Event FocusedNodeChanged As FocusedNodeChangedEventHandler
        ' Never raised: cells are not edited in place here.
        Public Event ShownEditor As EventHandler
        ''' <summary>
        ''' Neither this event nor CustomNodeCellEditForEditing is raised in this stub, so cells are
        ''' always drawn as display text; DevExpress raises them to choose a cell's editor for
        ''' display and for editing.
        ''' </summary>
        Public Event CustomNodeCellEdit As GetCustomNodeCellEditEventHandler
        Public Event CustomNodeCellEditForEditing As GetCustomNodeCellEditEventHandler

        Public ReadOnly Property Columns As TreeListColumnCollection
        ''' <summary>The root nodes.</summary>
        Public ReadOnly Property Nodes As TreeListNodes
        Public ReadOnly Property ViewInfo As TreeListViewInfo
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior()
        Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection()
        Public ReadOnly Property OptionsView As New TreeListOptionsView()
        Public ReadOnly Property Appearance As New TreeListAppearanceCollection()
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection()
        ''' <summary>
        ''' Stored only: drawing here ignores the skin, while DevExpress paints the tree in the
        ''' style its LookAndFeel selects.
        ''' </summary>
        Public ReadOnly Property LookAndFeel As New UserLookAndFeel(Me)
        ''' <summary>
        ''' Stored only: no border is drawn for any style, unlike DevExpress, which draws the border
        ''' this selects.
        ''' </summary>
        Public Shadows Property BorderStyle As BorderStyles = BorderStyles.Default
        Public Property CustomizationFormBounds As Rectangle
        ''' <summary>
        ''' Both scroll visibility settings are stored only; this tree shows no scroll bars, whereas
        ''' DevExpress shows its own according to these settings.
        ''' </summary>
        Public Property VertScrollVisibility As ScrollVisibility = ScrollVisibility.Auto
        Public Property HorzScrollVisibility As ScrollVisibility = ScrollVisibility.Auto
        ' Key, parent and root settings are read when the nodes are built (DataSource, a change of
        ' the view, RefreshDataSource, EndInit).
        Public Property KeyFieldName As String = "ID"
        Public Property ParentFieldName As String = "ParentID"
        ''' <summary>Parent value of root rows; rows whose parent is null or matches no key are roots too.</summary>
        Public Property RootValue As Object = 0
        ''' <summary>When set (the layout sets it), each row has a select-image area before its cells.</summary>
        Public Property ImageIndexFieldName As String = ""
        ''' <summary>
        ''' Never read: no preview text is drawn under the rows, while DevExpress can show this
        ''' field's text as a preview section when preview is turned on.
        ''' </summary>
        Public Property PreviewFieldName As String = ""
        Public Property TreeLevelWidth As Integer = 18
        ''' <summary>Default height of one band row of a node; -1 derives it from the font.</summary>
        Public Property RowHeight As Integer = -1
        Public Property IndicatorWidth As Integer = -1
        Public Property BestFitVisibleOnly As Boolean
        Public Property FocusedColumn As TreeListColumn
        ' Stored for callers only: the tree itself never scrolls.
        Public Property TopVisibleNodeIndex As Integer
        Public Property TopVisibleNodePixel As Integer

        ''' <summary>Always Nothing: cells are not edited in place.</summary>
        Public ReadOnly Property ActiveEditor As BaseEdit
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property NodesIterator As TreeListNodesIterator
            Get
                Return New TreeListNodesIterator(Me)
            End Get
        End Property

        ''' <summary>A DataView (or DataTable/DataSet/IListSource giving one). Nothing clears the tree at once.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                If _view IsNot Nothing Then RemoveHandler _view.ListChanged, AddressOf View_ListChanged
                _dataSource = value
                ' Any other source, such as a list of objects, resolves to Nothing and leaves the
                ' tree empty, whereas DevExpress also binds to lists of business objects.
                _view = ResolveView(value)
                If _view IsNot Nothing Then AddHandler _view.ListChanged, AddressOf View_ListChanged
                If _initCount > 0 AndAlso _view IsNot Nothing Then _pendingBind = True Else RebuildNodes(False)
            End Set
        End Property

        Public Property FocusedNode As TreeListNode
            Get
                Return _focused
            End Get
            Set(value As TreeListNode)
                ' No BeforeFocusNode step exists here, so a handler cannot refuse the new focus as
                ' it can in DevExpress.
                If value Is _focused OrElse (value IsNot Nothing AndAlso (value.TreeList IsNot Me OrElse Not value._attached)) Then Return
                Dim old As TreeListNode = _focused
                _focused = value
                Invalidate()
                RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(old, value))
            End Set
        End Property

        ''' <summary>Rows actually shown: visible nodes whose ancestors are all visible and expanded.</summary>
        Public ReadOnly Property VisibleNodesCount As Integer
            Get
                If Not _layoutDirty Then Return ViewInfo._rows.Count
                Return CountShown(Nodes)
            End Get
        End Property

        Private Shared Function CountShown(nodes As TreeListNodes) As Integer
            Dim count As Integer = 0
            For Each n As TreeListNode In nodes
                If n._visible Then count += 1 + If(n._expanded, CountShown(n.Nodes), 0)
            Next
            Return count
        End Function

        Public ReadOnly Property AllNodesCount As Integer
            Get
                Return _allNodes.Count
            End Get
        End Property

        ' ---- Data binding ----

        Private Shared Function ResolveView(source As Object) As DataView
            If TypeOf source Is DataView Then Return DirectCast(source, DataView)
            If TypeOf source Is DataSet AndAlso DirectCast(source, DataSet).Tables.Count > 0 Then Return DirectCast(source, DataSet).Tables(0).DefaultView
            If TypeOf source Is IListSource Then Return TryCast(DirectCast(source, IListSource).GetList(), DataView)
            Return Nothing
        End Function

        Private Sub View_ListChanged(sender As Object, e As ListChangedEventArgs)
            If IsHandleCreated AndAlso InvokeRequired Then
                BeginInvoke(New Action(Sub() View_ListChanged(sender, e)))
                Return
            End If
            If sender IsNot _view Then Return
            If e.ListChangedType = ListChangedType.ItemChanged AndAlso e.NewIndex >= 0 AndAlso e.NewIndex < _view.Count Then
                ' A value change that keeps key and parent only needs a repaint.
                Dim row As DataRow = _view(e.NewIndex).Row
                Dim node As TreeListNode = Nothing
                If _rowNodes.TryGetValue(row, node) AndAlso node.KeyText = FieldText(row, KeyFieldName) AndAlso node.ParentText = FieldText(row, ParentFieldName) Then
                    Invalidate()
                    Return
                End If
            End If
            If _initCount > 0 Then _pendingBind = True Else RebuildNodes(True)
        End Sub

        ''' <summary>Builds the nodes from the view again, keeping expanded/visible state and focus by key.</summary>
        Public Sub RefreshDataSource()
            RebuildNodes(True)
        End Sub

        Private Shared Function KeyText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function FieldText(row As DataRow, field As String) As String
            If String.IsNullOrEmpty(field) OrElse Not row.Table.Columns.Contains(field) Then Return Nothing
            Return KeyText(row(field))
        End Function

        Private Sub RebuildNodes(keepState As Boolean)
            Dim oldFocus As TreeListNode = _focused
            Dim oldByKey As New Dictionary(Of String, TreeListNode)
            For Each n As TreeListNode In _allNodes
                n._attached = False
                If keepState AndAlso n.KeyText IsNot Nothing AndAlso Not oldByKey.ContainsKey(n.KeyText) Then oldByKey(n.KeyText) = n
            Next
            _allNodes.Clear()
            _rowNodes.Clear()
            Nodes.ClearInternal()
            _focused = Nothing
            _pendingBind = False

            Dim byKey As New Dictionary(Of String, TreeListNode)
            If _view IsNot Nothing AndAlso _view.Table IsNot Nothing Then
                For i As Integer = 0 To _view.Count - 1
                    Dim row As DataRow = _view(i).Row
                    Dim n As New TreeListNode(Me, _allNodes.Count, row)
                    n.KeyText = FieldText(row, KeyFieldName)
                    n.ParentText = FieldText(row, ParentFieldName)
                    Dim old As TreeListNode = Nothing
                    If n.KeyText IsNot Nothing AndAlso Not byKey.ContainsKey(n.KeyText) Then byKey(n.KeyText) = n
                    If n.KeyText IsNot Nothing AndAlso oldByKey.TryGetValue(n.KeyText, old) Then
                        n._expanded = old._expanded
                        n._visible = old._visible
                    End If
                    _allNodes.Add(n)
                    _rowNodes(row) = n
                Next
                ' Children keep view order. A parent that is null, equals RootValue or matches no key
                ' makes a root, and so does a link that would close a cycle.
                Dim rootText As String = KeyText(RootValue)
                For Each n As TreeListNode In _allNodes
                    Dim parent As TreeListNode = Nothing
                    If n.ParentText IsNot Nothing AndAlso n.ParentText <> rootText Then byKey.TryGetValue(n.ParentText, parent)
                    If parent IsNot Nothing AndAlso (parent Is n OrElse parent.HasAsParent(n)) Then parent = Nothing
                    n._parent = parent
                    If parent Is Nothing Then Nodes.AddInternal(n) Else parent.Nodes.AddInternal(n)
                Next
            End If
            OnNodesLayoutChanged()

            ' Focus stays on the same key; otherwise (as after a new binding) it goes to the first node.
            Dim newFocus As TreeListNode = Nothing
            If keepState AndAlso oldFocus IsNot Nothing AndAlso oldFocus.KeyText IsNot Nothing Then byKey.TryGetValue(oldFocus.KeyText, newFocus)
            _focused = If(newFocus, Nodes.FirstOrDefault())
            If oldFocus IsNot _focused Then RaiseEvent FocusedNodeChanged(Me, New FocusedNodeChangedEventArgs(oldFocus, _focused))
        End Sub

        Public Function FindNodeByKeyID(keyID As Object) As TreeListNode
            Dim k As String = KeyText(keyID)
            Return _allNodes.FirstOrDefault(Function(n) n.KeyText = k)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            If _initCount = 0 AndAlso _pendingBind Then RebuildNodes(True)
        End Sub

        ' ---- Expand, collapse, focus ----

        ''' <summary>Changes a node's state between Before* and After* events; a leaf just keeps the flag.</summary>
        Friend Sub ChangeExpanded(node As TreeListNode, value As Boolean)
            If Not node.HasChildren Then
                node._expanded = value
                Return
            End If
            If value Then
                Dim be As New BeforeExpandEventArgs(node)
                RaiseEvent BeforeExpand(Me, be)
                If Not be.CanExpand Then Return
            Else
                Dim bc As New BeforeCollapseEventArgs(node)
                RaiseEvent BeforeCollapse(Me, bc)
                If Not bc.CanCollapse Then Return
            End If
            If node._expanded = value Then Return
            node._expanded = value
            OnNodesLayoutChanged()
            If Not value AndAlso _focused IsNot Nothing AndAlso _focused.HasAsParent(node) Then FocusedNode = node
            If value Then RaiseEvent AfterExpand(Me, New NodeEventArgs(node)) Else RaiseEvent AfterCollapse(Me, New NodeEventArgs(node))
        End Sub

        ''' <summary>Expands each node that has children, parents first; every change raises its events.</summary>
        Public Sub ExpandAll()
            For Each n As TreeListNode In PreOrder()
                If n._attached AndAlso n.HasChildren Then n.Expanded = True
            Next
        End Sub

        Public Sub CollapseAll()
            For Each n As TreeListNode In PreOrder()
                If n._attached AndAlso n.HasChildren Then n.Expanded = False
            Next
        End Sub

        Private Function PreOrder(Optional list As TreeListNodes = Nothing, Optional result As List(Of TreeListNode) = Nothing) As List(Of TreeListNode)
            If result Is Nothing Then result = New List(Of TreeListNode)
            For Each n As TreeListNode In If(list, Nodes)
                result.Add(n)
                PreOrder(n.Nodes, result)
            Next
            Return result
        End Function

        Friend Function IsNodeShown(node As TreeListNode) As Boolean
            If Not node._attached OrElse Not node._visible Then Return False
            Dim p As TreeListNode = node.ParentNode
            While p IsNot Nothing
                If Not p._visible OrElse Not p._expanded Then Return False
                p = p.ParentNode
            End While
            Return True
        End Function

        Public Sub InvalidateNodes()
            Invalidate()
        End Sub

        ' ---- Geometry ----

        Friend Sub OnColumnChanged()
            _columnsDirty = True
            OnNodesLayoutChanged()
        End Sub

        Friend Sub OnNodesLayoutChanged()
            _layoutDirty = True
            Invalidate()
        End Sub

        Friend ReadOnly Property RowFont As Font
            Get
                Dim a As AppearanceObject = Appearance.Row
                Return If(a.Options.UseFont AndAlso a.Font IsNot Nothing, a.Font, Font)
            End Get
        End Property

        Private ReadOnly Property ImageWidth As Integer
            Get
                Return If(String.IsNullOrEmpty(ImageIndexFieldName), 0, ImageAreaWidth)
            End Get
        End Property

        Private ReadOnly Property IndicatorAreaWidth As Integer
            Get
                Return If(Not OptionsView.ShowIndicator, 0, If(IndicatorWidth > 0, IndicatorWidth, 12))
            End Get
        End Property

        Private Function IndentWidth(level As Integer) As Integer
            Return (level + If(OptionsView.ShowRoot, 1, 0)) * TreeLevelWidth
        End Function

        Friend Function BandRowOf(column As TreeListColumn) As Integer
            Return If(OptionsView.AllowBandColumnsMultiRow, column.RowIndex, 0)
        End Function

        ''' <summary>How far into its column the first cell of a band row starts: the indent, plus the image area in band row 0.</summary>
        Friend Function FirstCellOffset(node As TreeListNode, bandRow As Integer) As Integer
            Return IndentWidth(node.Level) + If(bandRow = 0, ImageWidth, 0)
        End Function

        ''' <summary>Gives the shown columns their band row, ColumnIndex (by VisibleIndex) and left edge.</summary>
        Friend Sub EnsureColumnLayout()
            If Not _columnsDirty AndAlso _multiRow = OptionsView.AllowBandColumnsMultiRow Then Return
            _columnsDirty = False
            _layoutDirty = True
            _multiRow = OptionsView.AllowBandColumnsMultiRow
            Dim byRow As New List(Of List(Of TreeListColumn)) From {New List(Of TreeListColumn)}
            For Each c As TreeListColumn In Columns
                c._columnIndex = -1
            Next
            For Each c As TreeListColumn In Columns.Where(Function(col) col.Visible).OrderBy(Function(col) col.VisibleIndex)
                While byRow.Count <= BandRowOf(c)
                    byRow.Add(New List(Of TreeListColumn))
                End While
                byRow(BandRowOf(c)).Add(c)
            Next
            _columnsWidth = 0
            For Each rowColumns As List(Of TreeListColumn) In byRow
                Dim x As Integer = 0
                For i As Integer = 0 To rowColumns.Count - 1
                    rowColumns(i)._columnIndex = i
                    rowColumns(i)._left = x
                    x += rowColumns(i).Width
                Next
                _columnsWidth = Math.Max(_columnsWidth, x)
            Next
            _shownByRow = byRow
        End Sub

        ''' <summary>Lays out the shown rows. A node is one CalcNodeHeight height tall per band row.</summary>
        Friend Sub EnsureLayout()
            EnsureColumnLayout()
            Dim stamp As String = String.Join(",", OptionsView.ShowIndicator, OptionsView.ShowRoot, OptionsView.ShowButtons,
                                              TreeLevelWidth, RowHeight, IndicatorWidth, ImageWidth, RowFont.Height)
            If _inLayout OrElse (Not _layoutDirty AndAlso stamp = _layoutStamp) Then Return
            _inLayout = True
            _layoutDirty = False
            _layoutStamp = stamp
            Try
                ViewInfo._rows.Clear()
                Dim y As Integer = 0
                AddRows(Nodes, y)
                _contentBottom = y
                ViewInfo._rects._rows = New Rectangle(0, 0, IndicatorAreaWidth + _columnsWidth, y)
                ViewInfo._rects._emptyRows = New Rectangle(0, y, ClientSize.Width, Math.Max(0, ClientSize.Height - y))
            Finally
                _inLayout = False
            End Try
        End Sub

        Private Sub AddRows(nodes As TreeListNodes, ByRef y As Integer)
            Dim indicatorW As Integer = IndicatorAreaWidth
            Dim imageW As Integer = ImageWidth
            Dim tlw As Integer = TreeLevelWidth
            For Each node As TreeListNode In nodes
                If Not node._visible Then Continue For
                Dim ch As New CalcNodeHeightEventArgs(node, If(RowHeight > 0, RowHeight, RowFont.Height + 4))
                RaiseEvent CalcNodeHeight(Me, ch)
                Dim h As Integer = Math.Max(1, ch.NodeHeight)
                Dim fullH As Integer = h * _shownByRow.Count
                Dim indent As Integer = IndentWidth(node.Level)
                Dim ri As New RowInfo(node, New Rectangle(0, y, indicatorW + Math.Max(_columnsWidth, indent + imageW), fullH), ViewInfo._rows.Count)
                If indicatorW > 0 Then ri.IndicatorBounds = New Rectangle(0, y, indicatorW, fullH)
                ri.IndentInfo.Bounds = New Rectangle(indicatorW, y, indent, fullH)
                If OptionsView.ShowButtons AndAlso indent >= tlw AndAlso tlw > 0 AndAlso node.Nodes.Any(Function(c) c._visible) Then
                    ri.ButtonBounds = New Rectangle(indicatorW + indent - tlw + (tlw - ButtonSize) \ 2, y + (fullH - ButtonSize) \ 2, ButtonSize, ButtonSize)
                End If
                If imageW > 0 Then ri.SelectImageBounds = New Rectangle(indicatorW + indent, y, imageW, fullH)
                ri._tree = Me
                ri._bandHeight = h
                ViewInfo._rows.Add(ri)
                y += fullH
                If node._expanded Then AddRows(node.Nodes, y)
            Next
        End Sub

        ''' <summary>The cells of a row, made when first asked for: band row by band row, left to right.</summary>
        Friend Function BuildCells(ri As RowInfo, h As Integer) As List(Of CellInfo)
            Dim cells As New List(Of CellInfo)
            Dim indicatorW As Integer = ri.IndentInfo.Bounds.X
            Dim indent As Integer = ri.IndentInfo.Bounds.Width
            For r As Integer = 0 To _shownByRow.Count - 1
                For Each c As TreeListColumn In _shownByRow(r)
                    Dim left As Integer = indicatorW + If(c._columnIndex = 0, indent + If(r = 0, ImageWidth, 0), c._left)
                    Dim right As Integer = indicatorW + c._left + c.Width
                    cells.Add(New CellInfo(c, New Rectangle(left, ri.Bounds.Y + r * h, Math.Max(0, right - left), h)))
                Next
            Next
            Return cells
        End Function

        ''' <summary>What lies under a client point: button, select image, indent, cell (with column), row, or empty space.</summary>
        Public Function CalcHitInfo(pt As Point) As TreeListHitInfo
            EnsureLayout()
            Dim hi As New TreeListHitInfo() With {.MousePoint = pt}
            If Not ClientRectangle.Contains(pt) Then Return hi
            Dim ri As RowInfo = ViewInfo._rows.RowAt(pt.Y)
            hi.HitInfoType = HitInfoType.Empty
            If ri Is Nothing Then Return hi
            hi.Node = ri.Node
            hi.Bounds = ri.Bounds
            hi.HitInfoType = HitInfoType.Row
            If ri.IndicatorBounds.Contains(pt) Then
                hi.HitInfoType = HitInfoType.RowIndicator
            ElseIf ri.ButtonBounds.Contains(pt) Then
                hi.HitInfoType = HitInfoType.Button
                hi.Bounds = ri.ButtonBounds
            ElseIf ri.SelectImageBounds.Contains(pt) Then
                hi.HitInfoType = HitInfoType.SelectImage
                hi.Bounds = ri.SelectImageBounds
            ElseIf ri.IndentInfo.Bounds.Contains(pt) Then
                hi.HitInfoType = HitInfoType.RowIndent
            Else
                Dim cell As CellInfo = ri.Cells.FirstOrDefault(Function(c) c.Bounds.Contains(pt))
                If cell IsNot Nothing Then
                    hi.HitInfoType = HitInfoType.Cell
                    hi.Column = cell.Column
                    hi.Bounds = cell.Bounds
                End If
            End If
            Return hi
        End Function

        ' ---- Painting ----

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            ' The background is painted in OnPaint, through the same off-screen buffer as the rows.
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            EnsureLayout()
            ' Only the part that can be seen is buffered and drawn; the tree may be far taller.
            Dim clip As Rectangle = Rectangle.Intersect(Rectangle.Intersect(e.ClipRectangle, ClientRectangle), VisibleArea())
            If clip.Width > 0 AndAlso clip.Height > 0 Then
                Using bmp As New Bitmap(clip.Width, clip.Height), g As Graphics = Graphics.FromImage(bmp)
                    g.TranslateTransform(-clip.X, -clip.Y)
                    PaintContent(g, clip)
                    e.Graphics.DrawImage(bmp, clip)
                End Using
            End If
            MyBase.OnPaint(e)
        End Sub

        ''' <summary>The client area not cut off by the parents, in client coordinates.</summary>
        Private Function VisibleArea() As Rectangle
            If Parent Is Nothing OrElse Not IsHandleCreated Then Return ClientRectangle
            Dim r As Rectangle = RectangleToScreen(ClientRectangle)
            Dim p As Control = Parent
            While p IsNot Nothing
                r = Rectangle.Intersect(r, p.RectangleToScreen(p.ClientRectangle))
                p = p.Parent
            End While
            Return RectangleToClient(r)
        End Function

        Private Sub PaintContent(g As Graphics, clip As Rectangle)
            Using back As New SolidBrush(BackColor)
                g.FillRectangle(back, clip)
            End Using
            Dim empty As New Rectangle(0, _contentBottom, ClientSize.Width, ClientSize.Height - _contentBottom)
            If empty.Height > 0 AndAlso empty.IntersectsWith(clip) Then
                RaiseEvent CustomDrawEmptyArea(Me, New CustomDrawEmptyAreaEventArgs(g, empty, Appearance.Empty))
            End If
            ' Rows go top to bottom, each covering what the one above drew below its bounds; so a row
            ' just above the clip is drawn too.
            For Each ri As RowInfo In ViewInfo._rows
                If ri.Bounds.Bottom + ri.Bounds.Height < clip.Top Then Continue For
                If ri.Bounds.Top > clip.Bottom Then Exit For
                DrawRow(g, ri)
            Next
        End Sub

        Private Sub DrawRow(g As Graphics, ri As RowInfo)
            Dim node As TreeListNode = ri.Node
            If ri.IndicatorBounds.Width > 0 Then
                Dim ie As New CustomDrawNodeIndicatorEventArgs(g, ri.IndicatorBounds, Appearance.HeaderPanel, node)
                RaiseEvent CustomDrawNodeIndicator(Me, ie)
                ' The default indicator is only a filled rectangle, darker for the focused node;
                ' DevExpress draws a focus glyph in the focused row's indicator.
                If Not ie.Handled Then g.FillRectangle(If(node.Selected, SystemBrushes.ControlDark, SystemBrushes.Control), ri.IndicatorBounds)
            End If
            If ri.IndentInfo.Bounds.Width > 0 Then
                ' Handled is not checked, and nothing is drawn when no handler paints the indent,
                ' whereas DevExpress paints the indent area itself.
                RaiseEvent CustomDrawNodeIndent(Me, New CustomDrawNodeIndentEventArgs(g, ri.IndentInfo.Bounds, Appearance.TreeLine, node))
            End If
            If Not ri.ButtonBounds.IsEmpty Then
                Dim args As New OpenCloseButtonInfoArgs() With {.Graphics = g, .Bounds = ri.ButtonBounds, .Opened = node.Expanded}
                Dim be As New CustomDrawNodeButtonEventArgs(g, Appearance.TreeLine, node, args, _buttonPainter)
                RaiseEvent CustomDrawNodeButton(Me, be)
                If Not be.Handled Then _buttonPainter.DrawObject(args)
            End If
            For Each cell As CellInfo In ri.Cells
                ' Every value is drawn as text here; DevExpress draws each cell through its
                ' column's editor, so a Boolean value, for one, shows as a check box.
                Dim value As Object = node.GetValue(cell.Column)
                Dim ce As New CustomDrawNodeCellEventArgs(g, cell.Bounds, Appearance.Row, node, cell.Column, value, cell.Column.GetDisplayText(value))
                RaiseEvent CustomDrawNodeCell(Me, ce)
                If Not ce.Handled Then DrawCell(g, ce)
            Next
        End Sub

        Private Sub DrawCell(g As Graphics, e As CustomDrawNodeCellEventArgs)
            Dim selected As Boolean = e.Node.Selected AndAlso OptionsSelection.EnableAppearanceFocusedRow
            Dim a As AppearanceObject = If(selected, Appearance.FocusedRow, Appearance.Row)
            Dim back As Color = If(a.Options.UseBackColor, a.BackColor, If(selected, SystemColors.Highlight, BackColor))
            Dim fore As Color = If(a.Options.UseForeColor, a.ForeColor, If(selected, SystemColors.HighlightText, ForeColor))
            Dim b As Rectangle = e.Bounds
            Using backBrush As New SolidBrush(back), foreBrush As New SolidBrush(fore), pen As New Pen(Color.Gainsboro)
                g.FillRectangle(backBrush, b)
                g.DrawString(e.CellText, RowFont, foreBrush, New RectangleF(b.X + 2, b.Y, Math.Max(0, b.Width - 4), b.Height), e.Appearance.GetStringFormat())
                If OptionsView.ShowHorzLines Then g.DrawLine(pen, b.Left, b.Bottom - 1, b.Right - 1, b.Bottom - 1)
                If OptionsView.ShowVertLines Then g.DrawLine(pen, b.Right - 1, b.Top, b.Right - 1, b.Bottom - 1)
            End Using
        End Sub

        ' ---- Mouse ----

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If CanFocus AndAlso Not Focused Then Focus()
            Dim hi As TreeListHitInfo = CalcHitInfo(e.Location)
            If e.Button <> MouseButtons.Left OrElse hi.Node Is Nothing Then Return
            If hi.HitInfoType = HitInfoType.Button Then
                hi.Node.Expanded = Not hi.Node.Expanded
            Else
                If hi.Column IsNot Nothing Then FocusedColumn = hi.Column
                FocusedNode = hi.Node
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim hi As TreeListHitInfo = CalcHitInfo(e.Location)
            If e.Button = MouseButtons.Left AndAlso OptionsBehavior.AllowExpandOnDblClick AndAlso hi.Node IsNot Nothing AndAlso
               hi.Node.HasChildren AndAlso hi.HitInfoType <> HitInfoType.Button AndAlso hi.HitInfoType <> HitInfoType.RowIndicator Then
                hi.Node.Expanded = Not hi.Node.Expanded
            End If
        End Sub

        ''' <summary>
        ''' A wheel turn is raised as this tree's MouseWheel and never handled natively. If no handler
        ''' moved the enclosing scrollable panel, the panel gets the turn as its own wheel: it scrolls
        ''' (and raises its Scroll) just as for a wheel over its background.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg <> WM_MOUSEWHEEL Then
                MyBase.WndProc(m)
                Return
            End If
            Dim delta As Integer = SignedWord(m.WParam.ToInt64() >> 16)
            Dim screenPt As New Point(SignedWord(m.LParam.ToInt64()), SignedWord(m.LParam.ToInt64() >> 16))
            Dim pt As Point = PointToClient(screenPt)
            Dim host As ScrollableControl = ScrollHost()
            Dim before As Integer = If(host Is Nothing, 0, host.VerticalScroll.Value)
            OnMouseWheel(New HandledMouseEventArgs(MouseButtons.None, 0, pt.X, pt.Y, delta))
            If host IsNot Nothing AndAlso Not host.IsDisposed AndAlso host.VerticalScroll.Value = before Then
                Dim hostPt As Point = host.PointToClient(screenPt)
                OnMouseWheelMethod.Invoke(host, New Object() {New HandledMouseEventArgs(MouseButtons.None, 0, hostPt.X, hostPt.Y, delta)})
            End If
            m.Result = IntPtr.Zero
        End Sub

        Private Shared Function SignedWord(v As Long) As Integer
            Dim w As Integer = CInt(v And &HFFFFL)
            Return If(w > 32767, w - 65536, w)
        End Function

        Private Function ScrollHost() As ScrollableControl
            Dim p As Control = Parent
            While p IsNot Nothing
                If TypeOf p Is ScrollableControl AndAlso DirectCast(p, ScrollableControl).AutoScroll Then Return DirectCast(p, ScrollableControl)
                p = p.Parent
            End While
            Return Nothing
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _view IsNot Nothing Then RemoveHandler _view.ListChanged, AddressOf View_ListChanged
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
