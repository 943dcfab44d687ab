' Keeps two gssTreeList controls in step and lays them out side by side in a split form. Nodes are
' paired by their position in a depth-first walk of each tree, so both trees must hold the same
' node structure in the same order. FormatGrid is the main entry: it mirrors expansion from
' _tree1, sizes columns through FormatColumns, GetTreeColumnSizes and CalcBestWidth, then rebuilds
' the header labels. The expand and collapse handlers mirror user changes and reformat once both
' trees have reported. _bCheckChanging mutes those handlers during bulk changes, and _bSyncing
' stops a mirrored change from being mirrored back.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Nodes.Operations
Imports gssComponents.Controls
Imports gssComponents.Fonts
Public Class TreeListFormatter
    Implements IDisposable

    ''' <summary>
    ''' Header container height when column labels are shown (My.Settings.showColumns); the
    ''' collapsed value is used otherwise.
    ''' </summary>
    Private Const iHeaderHtExpanded As Integer = 55
    Private Const iHeaderHtCollapsed As Integer = 38

#Region "Local Variables"

    ''' <summary>
    ''' WithEvents binds the expand, collapse and wheel handlers below; _tree1 is measured against
    ''' the left scroll panel and Panel1, _tree2 against the right panel and Panel2.
    ''' </summary>
    Private WithEvents _tree1 As gssTreeList
    Private WithEvents _tree2 As gssTreeList
    Private _bom As BOM
    Private _form As F_Main

    'Header labels and trees to format
    Private _lColHeaders As New List(Of LabelControl)
    ''' <summary>
    ''' Trees that have raised an after-expand or after-collapse event since the last before-event;
    ''' once both are in it, the pair has settled and is reformatted.
    ''' </summary>
    Private _lToFormat As New List(Of TreeList)

    'Flags for handling events
    Private _bCheckChanging As Boolean = False
    ''' <summary>
    ''' True while SyncExpandedNodes writes to the other tree, so the events that tree raises do not
    ''' start a sync back.
    ''' </summary>
    Private _bSyncing As Boolean = False
    ''' <summary>
    ''' Whether the left scroll panel showed a vertical scrollbar before an expand or collapse, so
    ''' the after-handler can tell whether the bar appeared or vanished.
    ''' </summary>
    Private _bWasScrolling As Boolean = False

#End Region

#Region "Private Property"

    'Class to hold column width calcs for comparing formatting options
    Public Class ColumnSizeObject

        ''' <summary>
        ''' Fixed-width fields, each holding the widest best width found among that field's columns
        ''' in the tree.
        ''' </summary>
        Public Property colSizes As New Dictionary(Of BOMField, Integer)
        ''' <summary>
        ''' Visible columns whose name matched no BOMField, keyed by the reduced field name.
        ''' </summary>
        Public Property colSizeShared As New Dictionary(Of String, Integer)
        ''' <summary>
        ''' Fields that split expandWidth equally between them.
        ''' </summary>
        Public Property colExpand As New List(Of BOMField)
        Public Property totalBestWidth As Integer
        Public ReadOnly Property totalWidth As Integer
            Get
                Return totalBestWidth + expandWidth
            End Get
        End Property
        Public Property expandWidth As Integer
        Public ReadOnly Property minimumWidth As Integer
            Get
                ' Each expand field is allowed at least 60 px; for example a totalBestWidth of 400
                ' with 2 expand fields gives 520.
                Return totalBestWidth + (colExpand.Count * 60)
            End Get
        End Property
    End Class

#End Region

#Region "Internal Properties"

    ''' <summary>
    ''' Lets outside callers mute the expand and collapse handlers while they change many nodes.
    ''' </summary>
    Friend Property CheckChanging() As Boolean
        Get
            Return _bCheckChanging
        End Get
        Set(ByVal value As Boolean)
            _bCheckChanging = value
        End Set
    End Property

    ''' <summary>
    ''' Read from _tree1 only but written to both; when False, FormatGrid and SyncExpandedNodes
    ''' leave the trees suspended for the caller to resume.
    ''' </summary>
    Friend Property LayoutAutoResume As Boolean
        Get
            Return _tree1.LayoutAutoResume
        End Get
        Set(value As Boolean)
            _tree1.LayoutAutoResume = value
            _tree2.LayoutAutoResume = value
        End Set
    End Property

    ''' <summary>
    ''' WinForms counts nested SuspendLayout calls, so each True should be balanced by a False
    ''' before layout runs again.
    ''' </summary>
    Friend WriteOnly Property LayoutSuspended As Boolean
        Set(value As Boolean)
            If (value) Then
                _tree1.SuspendLayout()
                _tree2.SuspendLayout()
            Else
                _tree1.ResumeLayout()
                _tree2.ResumeLayout()
            End If
        End Set

    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Flattens the tree depth-first with each parent before its children and siblings in order,
    ''' including collapsed and hidden nodes; roots A(B,C) and D give A,B,C,D. This order is what
    ''' lets index i name the same node in both trees.
    ''' </summary>
    Private ReadOnly Property AllNodes(tree As TreeList, Optional beginNode As TreeListNode = Nothing) As List(Of TreeListNode)
        Get
            Dim lForReturn As New List(Of TreeListNode)
            If beginNode Is Nothing Then
                For Each beginNodeChild As TreeListNode In tree.Nodes
                    lForReturn.AddRange(AllNodes(tree, beginNodeChild))
                Next
            Else
                lForReturn.Add(beginNode)
                For Each child As TreeListNode In beginNode.Nodes
                    lForReturn.AddRange(AllNodes(tree, child))
                Next
            End If
            Return lForReturn
        End Get
    End Property

#End Region

#Region "Internal Methods"

    ''' <summary>
    ''' Only stores references; nothing is formatted until FormatGrid is called.
    ''' </summary>
    Sub New(TreeList1 As gssTreeList, TreeList2 As gssTreeList, BOM As BOM, form As F_Main)
        _tree1 = TreeList1
        _tree2 = TreeList2
        _bom = BOM
        _form = form
    End Sub

    ''' <summary>
    ''' Does nothing when there is no BOM. The header panels are offset by TreeLevelWidth so the
    ''' labels start where the columns start, past the tree's level indent.
    ''' </summary>
    Friend Sub FormatGrid()
        If (Not _bom Is Nothing) Then
            LayoutSuspended = True
            _form.pnlColumnHeaderBOM.Location = New System.Drawing.Point(_tree1.TreeLevelWidth, 0)
            _form.pnlColumnHeaderWO.Location = New System.Drawing.Point(_tree1.TreeLevelWidth, 0)
            Dim dHeaderTrees As New Dictionary(Of gssPanel, gssTreeList)
            Dim iHeaderHt As Integer = If(My.Settings.showColumns, iHeaderHtExpanded, iHeaderHtCollapsed)
            ' Only the BOM tree's layout fills dHeaderTrees, so other layouts get no header labels.
            Select Case _tree1.TreeLayout
                Case BOMLayouts.Layouts.DualDetailBOM
                    dHeaderTrees.Add(_form.pnlColumnHeaderWO, _tree2) 'Key=Panel, Value=TreeList
                    dHeaderTrees.Add(_form.pnlColumnHeaderBOM, _tree1)
                    _form.pnlSplitMain.PanelVisibility = SplitPanelVisibility.Both
                    _form.pnlHeaderBOMContainer.Height = iHeaderHt
                    _form.pnlHeaderWOContainer.Height = iHeaderHt
            End Select
            ' Expansion is copied from _tree1 to _tree2 before measuring, so best widths cover the
            ' same expanded rows in both trees.
            SyncExpandedNodes(_tree1)
            FormatColumns()
            ' Old labels are removed even when showColumns is off, so switching the setting off
            ' clears the headers.
            ClearColumnHeaders()
            If My.Settings.showColumns = True Then
                For Each v As KeyValuePair(Of gssPanel, gssTreeList) In dHeaderTrees
                    v.Key.Parent.Height = iHeaderHt
                    ' Maps visible position + 1 to column width, with key 0 holding a 10 px left
                    ' margin; only the first row-0 column at a given visible index is kept.
                    Dim dBestWidth As New Dictionary(Of Integer, Integer)
                    dBestWidth.Add(0, 10)
                    For Each col As TreeListColumn In v.Value.Columns
                        If col.RowIndex = 0 Then
                            If col.Visible = True Then
                                If Not dBestWidth.ContainsKey(col.VisibleIndex + 1) Then
                                    dBestWidth.Add(col.VisibleIndex + 1, col.VisibleWidth)
                                End If
                            End If
                        End If
                    Next
                    ' Turns widths into running sums; keys must run 0,1,2… without gaps because
                    ' each key reads the one before it.
                    For iColCounter As Integer = 1 To dBestWidth.Count - 1
                        dBestWidth(iColCounter) += dBestWidth(iColCounter - 1)
                    Next
                    ' With a first column 100 wide, the label at visible index 0 sits at 10 and
                    ' the label at index 1 sits at 10+100-24 = 86.
                    For icolcounter As Integer = 1 To dBestWidth.Count - 1
                        dBestWidth(icolcounter) -= 24
                    Next
                    For Each col As TreeListColumn In v.Value.Columns
                        If col.RowIndex = 0 Then
                            If col.Visible = True Then
                                ' Layouts whose name contains "Collapse" get no labels even when
                                ' columns are shown.
                                If Not v.Value.TreeLayout.ToString.Contains("Collapse") Then
                                    Dim l As New LabelControl
                                    l.Font = gssComponents.Fonts.gssFonts.fontLabel
                                    l.Text = col.Caption
                                    ' Places the label 23 px above the bottom of the header panel.
                                    l.Location = New Point(dBestWidth(col.VisibleIndex), v.Key.Height - 23)
                                    v.Key.Controls.Add(l)
                                    ' Tracked so the next FormatGrid or Dispose can remove it.
                                    _lColHeaders.Add(l)
                                End If
                            End If
                        End If
                    Next
                Next
            End If
            If LayoutAutoResume Then LayoutSuspended = False
        End If
    End Sub

    ''' <summary>
    ''' Detaches each label from its panel before disposing it, then empties the list so labels are
    ''' never disposed twice.
    ''' </summary>
    Private Sub ClearColumnHeaders()
        For Each l As LabelControl In _lColHeaders
            If Not l.Parent Is Nothing Then l.Parent.Controls.Remove(l)
            l.Dispose()
            l = Nothing
        Next
        _lColHeaders.Clear()
    End Sub

    ''' <summary>
    ''' Sizes columns in two passes: the first pass, with no target width, gives minimum widths for
    ''' the panel and form limits and the splitter; the second uses the real panel widths so the
    ''' expand columns fill the space.
    ''' </summary>
    Private Sub FormatColumns()
        Dim colSizesBOM As ColumnSizeObject = GetTreeColumnSizes(_tree1, If(_form.pnlTreeLeftScroll.VerticalScroll.Visible, SystemInformation.VerticalScrollBarWidth + 5, 0))
        Dim colSizesWO As ColumnSizeObject = GetTreeColumnSizes(_tree2, If(_form.pnlTreeRightScroll.VerticalScroll.Visible, SystemInformation.VerticalScrollBarWidth + 5, 0))

        _form.SuspendLayout()
        _tree1.SuspendLayout()
        _tree2.SuspendLayout()
        ' The minimum adds room for the vertical scrollbar plus 5 when it shows; the right panel
        ' also keeps an 18 px margin.
        _form.pnlSplitMain.Panel1.MinimumSize = New Size(colSizesBOM.minimumWidth + If(_form.pnlTreeLeftScroll.VerticalScroll.Visible, SystemInformation.VerticalScrollBarWidth + 5, 0), 1)
        _form.pnlSplitMain.Panel2.MinimumSize = New Size(colSizesWO.minimumWidth + If(_form.pnlTreeRightScroll.VerticalScroll.Visible, SystemInformation.VerticalScrollBarWidth + 5 + 18, 18), 1)

        Dim iMinTotal As Integer = colSizesBOM.minimumWidth + colSizesWO.minimumWidth + 18 + 12 + 40 + (2 * SystemInformation.VerticalScrollBarWidth) '+18 for paint margin left;+12 for width of splitter;+40 for form frame
        ' The form only grows in width here; its height is kept, and its minimum height is fixed
        ' at 400.
        If _form.Width < iMinTotal Then _form.Size = New Size(iMinTotal, _form.Size.Height)
        _form.MinimumSize = New Size(iMinTotal, 400)

        ' Lets the pending resize messages run so the panel widths read below are current.
        Application.DoEvents()
        ' Splits the spare width evenly after both minimums: panel width 1000, minimums 300 and
        ' 400 give 7+300+(1000-300-400-18)/2 = 448.
        _form.pnlSplitMain.SplitterPosition = 7 + colSizesBOM.minimumWidth + ((_form.pnlSplitMain.Width - colSizesBOM.minimumWidth - colSizesWO.minimumWidth - 18) / 2)

        colSizesBOM = GetTreeColumnSizes(_tree1, If(_form.pnlTreeLeftScroll.VerticalScroll.Visible, SystemInformation.VerticalScrollBarWidth + 5, 0), _form.pnlSplitMain.Panel1.Width)
        colSizesWO = GetTreeColumnSizes(_tree2, If(_form.pnlTreeRightScroll.VerticalScroll.Visible, SystemInformation.VerticalScrollBarWidth + 5, 0), _form.pnlSplitMain.Panel2.Width - 18)

        ' Setting the tree to the summed width makes it fill its panel unless the 60 px floor
        ' forced it wider.
        _tree1.Width = colSizesBOM.totalWidth
        _tree2.Width = colSizesWO.totalWidth

        For Each kvp As KeyValuePair(Of BOMField, Integer) In colSizesBOM.colSizes
            ' Each field has a WO and a BOM column in the same tree, and both get the same width
            ' so the two halves line up.
            _tree1.Columns(kvp.Key.FieldCode.ToString & "WO").Width = kvp.Value
            _tree1.Columns(kvp.Key.FieldCode.ToString & "BOM").Width = kvp.Value
        Next
        For Each bfWidth As BOMField In colSizesBOM.colExpand
            ' Expand fields share expandWidth equally; the Double quotient is converted to the
            ' Integer width.
            _tree1.Columns(bfWidth.FieldCode.ToString & "WO").Width = colSizesBOM.expandWidth / colSizesBOM.colExpand.Count
            _tree1.Columns(bfWidth.FieldCode.ToString & "BOM").Width = colSizesBOM.expandWidth / colSizesBOM.colExpand.Count
        Next
        For Each kvp As KeyValuePair(Of String, Integer) In colSizesBOM.colSizeShared
            ' Of the shared columns only "lbl" is resized here, though every shared width counts
            ' toward totalBestWidth.
            If kvp.Key = "lbl" Then
                _tree1.Columns(kvp.Key & "WO").Width = kvp.Value
                _tree1.Columns(kvp.Key & "BOM").Width = kvp.Value
            End If
        Next
        ' colBlank spans the whole tree width.
        _tree1.Columns("colBlank").Width = colSizesBOM.totalWidth

        ' Same steps as for _tree1, using the WO size results.
        For Each kvp As KeyValuePair(Of BOMField, Integer) In colSizesWO.colSizes
            _tree2.Columns(kvp.Key.FieldCode.ToString & "WO").Width = kvp.Value
            _tree2.Columns(kvp.Key.FieldCode.ToString & "BOM").Width = kvp.Value
        Next
        For Each bfWidth As BOMField In colSizesWO.colExpand
            _tree2.Columns(bfWidth.FieldCode.ToString & "WO").Width = colSizesWO.expandWidth / colSizesWO.colExpand.Count
            _tree2.Columns(bfWidth.FieldCode.ToString & "BOM").Width = colSizesWO.expandWidth / colSizesWO.colExpand.Count
        Next
        For Each kvp As KeyValuePair(Of String, Integer) In colSizesWO.colSizeShared
            If kvp.Key = "lbl" Then
                _tree2.Columns(kvp.Key & "WO").Width = kvp.Value
                _tree2.Columns(kvp.Key & "BOM").Width = kvp.Value
            End If
        Next
        _tree2.Columns("colBlank").Width = colSizesWO.totalWidth

        _form.ResumeLayout()
        _tree1.ResumeLayout()
        _tree2.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Runs the DevExpress best-width operation over every node; the first column gets 3 px more
    ''' per level past the first, so a MaxLevel of 5 adds 12.
    ''' </summary>
    Private Function CalcBestWidth(column As TreeListColumn, tree As gssTreeList) As Double
        Dim iSpecialAddBestWidth As Integer = 0
        If column.ColumnIndex = 0 Then iSpecialAddBestWidth += (_bom.MaxLevel - 1) * 3
        Dim op As New TreeListOperationColumnBestWidth(tree, column)
        ' The measuring graphics are taken before the walk and released in Finally even when it
        ' throws; an exception is swallowed and the width found so far is returned.
        tree.ViewInfo.GInfo.AddGraphics(Nothing)
        Try
            tree.NodesIterator.DoOperation(op)
        Catch ex As Exception
        Finally
            tree.ViewInfo.GInfo.ReleaseGraphics()
        End Try
        Return op.BestWidth + iSpecialAddBestWidth
    End Function

    Friend Sub setHeight()
        _tree1.setHeight()
        _tree2.setHeight()
    End Sub

    ''' <summary>
    ''' Copies visibility and expansion from the sender's tree to the other; _tree1 as sender copies
    ''' to _tree2, and any other sender copies _tree2 to _tree1. Nodes are paired by index from
    ''' AllNodes, and any exception is ignored.
    ''' </summary>
    Friend Sub SyncExpandedNodes(ByVal sender As TreeList)
        LayoutSuspended = True
        Dim lFrom As List(Of TreeListNode) = AllNodes(_tree2)
        Dim lTo As List(Of TreeListNode) = AllNodes(_tree1)
        If sender Is _tree1 Then
            lTo = lFrom
            lFrom = AllNodes(_tree1)
        End If
        Try
            _bSyncing = True
            For iCounter As Integer = 0 To lFrom.Count - 1
                ' Visibility is copied only while the sender is shown; expansion is always copied.
                If sender.Visible Then lTo(iCounter).Visible = lFrom(iCounter).Visible
                lTo(iCounter).Expanded = lFrom(iCounter).Expanded
            Next
            _bSyncing = False
        Catch ex As Exception

        End Try
        If LayoutAutoResume Then LayoutSuspended = False
    End Sub

    ''' <summary>
    ''' Collapses both trees, then opens every node whose BOM node reports differences, together
    ''' with all its ancestors, in both trees. The BOM node is found through the NodeID cell of the
    ''' _tree2 node, and the _tree1 node at the same index is treated as the same node.
    ''' </summary>
    Friend Sub ExpandDifferences()
        Dim lNodesWO As List(Of TreeListNode) = AllNodes(_tree2)
        Dim lNodesBOM As List(Of TreeListNode) = AllNodes(_tree1)

        ' Mutes the expand handlers so the many changes below do not each sync and reformat.
        _bCheckChanging = True

        Dim lChangedIndex As New List(Of Integer)
        For iCounter As Integer = 0 To lNodesWO.Count - 1
            If _bom.Node(lNodesWO(iCounter)("NodeID")).HasDifferences Then lChangedIndex.Add(iCounter)
        Next

        _tree1.CollapseAll()
        _tree2.CollapseAll()

        For Each iNodeIdx As Integer In lChangedIndex
            lNodesWO(iNodeIdx).Expanded = True
            lNodesBOM(iNodeIdx).Expanded = True
            Dim nParent As TreeListNode = lNodesWO(iNodeIdx).ParentNode
            Do Until nParent Is Nothing
                nParent.Expanded = True
                nParent = nParent.ParentNode
            Loop
            nParent = lNodesBOM(iNodeIdx).ParentNode
            Do Until nParent Is Nothing
                nParent.Expanded = True
                nParent = nParent.ParentNode
            Loop
        Next

        _bCheckChanging = False

        setHeight()
        FormatGrid()
    End Sub

    ''' <summary>
    ''' Shows a node only if it passes both filters: showDifferences keeps nodes with differences,
    ''' and MaterialOnly keeps nodes whose preferred LMO value is "m" in any case; a filter that is
    ''' off passes every node.
    ''' </summary>
    Friend Sub ApplyVisibility()
        Dim lNodesWO As List(Of TreeListNode) = AllNodes(_tree2)
        Dim lNodesBOM As List(Of TreeListNode) = AllNodes(_tree1)

        _bCheckChanging = True

        Dim lChangedIndex As New List(Of Integer)
        Dim lMaterialIndex As New List(Of Integer)

        For iCounter As Integer = 0 To lNodesWO.Count - 1

            If My.Settings.showDifferences Then
                If _bom.Node(lNodesWO(iCounter)("NodeID")).HasDifferences Then lChangedIndex.Add(iCounter)
            Else
                lChangedIndex.Add(iCounter)
            End If

            If My.Settings.MaterialOnly Then
                If _bom.Node(lNodesWO(iCounter)("NodeID")).PropertiesPreferred(BOMHelper.FieldCols.LMO).ToString.ToLower = "m" Then
                    lMaterialIndex.Add(iCounter)
                End If
            Else
                lMaterialIndex.Add(iCounter)
            End If
        Next

        _tree1.CollapseAll()
        _tree2.CollapseAll()

        ' Everything is hidden first, so a node failing a filter stays hidden unless it is an
        ' ancestor of a node that passes.
        For iIdx As Integer = 0 To lNodesWO.Count - 1
            lNodesWO(iIdx).Visible = False
            lNodesBOM(iIdx).Visible = False
        Next

        For i As Integer = 0 To lNodesWO.Count - 1
            If lChangedIndex.Contains(i) AndAlso lMaterialIndex.Contains(i) Then
                lNodesWO(i).Expanded = True
                lNodesWO(i).Visible = True
                lNodesBOM(i).Expanded = True
                lNodesBOM(i).Visible = True
                ' Ancestors are shown and expanded so the matching node can be reached in the
                ' tree.
                Dim nParent As TreeListNode = lNodesWO(i).ParentNode
                Do Until nParent Is Nothing
                    nParent.Visible = True
                    nParent.Expanded = True
                    nParent = nParent.ParentNode
                Loop
                nParent = lNodesBOM(i).ParentNode
                Do Until nParent Is Nothing
                    nParent.Visible = True
                    nParent.Expanded = True
                    nParent = nParent.ParentNode
                Loop
            End If
        Next

        _bCheckChanging = False

        setHeight()
        FormatGrid()
    End Sub

    ''' <summary>
    ''' Opens an expand or collapse cycle: suspends layout, forgets which trees have reported, and
    ''' records the scrollbar state; it does nothing during bulk changes.
    ''' </summary>
    Private Sub treeList_BeforeExpand(sender As gssTreeList, e As EventArgs) Handles _tree1.BeforeCollapse, _tree2.BeforeCollapse, _tree1.BeforeExpand, _tree2.BeforeExpand
        If Not _bCheckChanging Then
            LayoutSuspended = True
            _lToFormat.Clear()
            _bWasScrolling = _form.pnlTreeLeftScroll.VerticalScroll.Visible
        End If
    End Sub

    Private Sub treeList_AfterExpand(sender As TreeList, e As NodeEventArgs) Handles _tree1.AfterCollapse, _tree2.AfterCollapse, _tree1.AfterExpand, _tree2.AfterExpand
        If Not _bCheckChanging Then
            ' Mirroring here makes the other tree raise its own events, which adds it to
            ' _lToFormat before this sender is added.
            If Not _bSyncing Then SyncExpandedNodes(sender)
            If Not _lToFormat.Contains(sender) Then
                _lToFormat.Add(sender)
                If _lToFormat.Count = 2 Then
                    setHeight()
                    If LayoutAutoResume Then LayoutSuspended = False
                    ' Runs FormatGrid only when the scrollbar appeared or vanished, since that
                    ' changes the width the columns can fill.
                    If (_bWasScrolling AndAlso Not _form.pnlTreeLeftScroll.VerticalScroll.Visible) OrElse (Not _bWasScrolling AndAlso _form.pnlTreeLeftScroll.VerticalScroll.Visible) Then
                        FormatGrid()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub treeList_MouseWheel(sender As Object, e As MouseEventArgs) Handles _tree2.MouseWheel, _tree1.MouseWheel
        If My.Settings.lockScrolls Then
            If sender Is _tree1 Then
                ' Delta is positive when the wheel turns away from the user, so subtracting it
                ' scrolls up. Max stops at the top and Min at the bottom. With lockScrolls on, the
                ' opposite panel is driven.
                _form.pnlTreeRightScroll.VerticalScroll.Value = Math.Min(Math.Max(_form.pnlTreeLeftScroll.VerticalScroll.Value - e.Delta, 0), _form.pnlTreeRightScroll.VerticalScroll.Maximum)
            Else
                ' Example: right panel at 300 and Delta 120 puts the left panel at 180, clamped to
                ' 0 and to the left panel's Maximum.
                _form.pnlTreeLeftScroll.VerticalScroll.Value = Math.Min(Math.Max(_form.pnlTreeRightScroll.VerticalScroll.Value - e.Delta, 0), _form.pnlTreeLeftScroll.VerticalScroll.Maximum)
            End If
        Else
            ' Without lockScrolls each tree scrolls only its own panel.
            If sender Is _tree1 Then
                _form.pnlTreeLeftScroll.VerticalScroll.Value = Math.Min(Math.Max(_form.pnlTreeLeftScroll.VerticalScroll.Value - e.Delta, 0), _form.pnlTreeLeftScroll.VerticalScroll.Maximum)
            Else
                _form.pnlTreeRightScroll.VerticalScroll.Value = Math.Min(Math.Max(_form.pnlTreeRightScroll.VerticalScroll.Value - e.Delta, 0), _form.pnlTreeRightScroll.VerticalScroll.Maximum)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the top visible row and its pixel offset from _tree1 to _tree2 only.
    ''' </summary>
    Friend Sub SyncScrolls()
        _tree2.TopVisibleNodeIndex = _tree1.TopVisibleNodeIndex
        _tree2.TopVisibleNodePixel = _tree1.TopVisibleNodePixel
    End Sub

    ''' <summary>
    ''' Each visible column's FieldName goes through TrimEndString with "WO" and then "BOM" before
    ''' lookup. Names that match a BOMField are grouped under that field, keeping the widest best
    ''' width; other names go into colSizeShared by name.
    ''' </summary>
    Private Function GetTreeColumnSizes(tree As gssTreeList, widthOffset As Integer, Optional targetWidth As Integer = -1) As ColumnSizeObject
        Dim colList As New ColumnSizeObject
        For Each col As TreeListColumn In tree.Columns
            If col.Visible Then
                Dim fieldName As String = TrimEndString(TrimEndString(col.FieldName, "WO"), "BOM")
                Dim bf As BOMField = BOMFields.GetFieldByString(fieldName)
                If Not bf Is Nothing Then
                    If Not bf.ExpandToFill Then
                        If colList.colSizes.ContainsKey(bf) Then
                            colList.colSizes(bf) = Math.Max(colList.colSizes(bf), CalcBestWidth(col, tree))
                        Else
                            colList.colSizes.Add(bf, CalcBestWidth(col, tree))
                        End If
                    Else
                        If Not colList.colExpand.Contains(bf) Then colList.colExpand.Add(bf)
                    End If
                Else
                    If colList.colSizeShared.ContainsKey(fieldName) Then
                        colList.colSizeShared(fieldName) = Math.Max(colList.colSizeShared(fieldName), CalcBestWidth(col, tree))
                    Else
                        colList.colSizeShared.Add(fieldName, CalcBestWidth(col, tree))
                    End If
                End If
            End If
        Next
        ' With no expand field, the last fixed field becomes the expand field, so at least one
        ' fixed field is needed here; Last throws on an empty collection.
        If colList.colExpand.Count = 0 Then
            colList.colExpand.Add(colList.colSizes.Last.Key)
            colList.colSizes.Remove(colList.colExpand.First)
        End If
        colList.totalBestWidth = colList.colSizes.Values.ToList.Sum + colList.colSizeShared.Values.ToList.Sum
        ' The default targetWidth of -1 makes this negative, so the 60 px floor applies. With
        ' target 900, best 500, offset 0 and 2 expand fields, each gets 200.
        colList.expandWidth = targetWidth - colList.totalBestWidth - widthOffset
        If colList.expandWidth / colList.colExpand.Count < 60 Then
            colList.expandWidth = colList.colExpand.Count * 60
        End If

        Return colList
    End Function

#End Region

#Region "IDisposable Support"

    Private disposedValue As Boolean

    ''' <summary>
    ''' Disposing only removes the header labels; the trees, form and BOM are left to their owners.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ClearColumnHeaders()
            End If

        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
