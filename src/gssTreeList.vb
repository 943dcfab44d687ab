' Displays a BOM comparison as a DevExpress tree list and draws every cell, indent line, expand
' button and empty area itself. Initialize picks the layout, which may restore columns from an XML
' file, and the side (BOM or WO) whose text is shown. LoadTreeList then binds the BOM's TableView,
' and the draw handlers look up each row in that BOM by its NodeID and PARENTID values.
' GetCellBGColor turns a node's membership flags, difference flags and selection state into one
' color, which the cell, border, editor and text-color code all reuse. Connector lines are colored
' by where selected nodes sit among siblings and descendants, so a focus change repaints all
' nodes.
Imports gssComponents.Utils
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.ViewInfo
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Drawing
Imports System.IO

Public Class gssTreeList
    Inherits TreeList

    Enum TreeListSource
        WO
        BOM
    End Enum

    ''' <summary>
    ''' Subtracted from the indent height to find the middle of a connector line, and from the first
    ''' column's stacked height.
    ''' </summary>
    Private Const _iCellPadding As Integer = 6
    ''' <summary>
    ''' Height in pixels of every cell's drawing area and of the active editor, and the base of the
    ''' node-height and control-height formulas.
    ''' </summary>
    Private Const _iRowHeight As Integer = 22
    ''' <summary>
    ''' Count of stacked column rows per node. It is held as Object, so all arithmetic on it is late
    ''' bound; with the value 1, _iNumRows + 1 is 2 throughout the height math.
    ''' </summary>
    Private _iNumRows As Object = 1

    ''' <summary>
    ''' Set by LoadTreeList; every non-blank cell color lookup indexes it by NodeID, so drawing
    ''' needs it assigned.
    ''' </summary>
    Private _bom As BOM
    Private _layout As BOMLayouts.Layouts = BOMLayouts.Layouts.NotSet
    ''' <summary>
    ''' Chosen in Initialize. It decides which column suffix gets custom formatters and which
    ''' membership test gates cell text.
    ''' </summary>
    Private _source As BOMNode.Source

    Private _LayoutAutoResume As Boolean

    Public Sub New()
        Me.LayoutAutoResume = True
        InitializeComponent()
    End Sub

#Region "Public Properties"
    ''' <summary>
    ''' When False, setHeight leaves layout suspended and the caller must call ResumeLayout.
    ''' </summary>
    Public Property LayoutAutoResume As Boolean
        Get
            Return Me._LayoutAutoResume
        End Get
        Set(ByVal value As Boolean)
            Me._LayoutAutoResume = value
        End Set
    End Property

    Public Property TreeLayout As BOMLayouts.Layouts
        Get
            Return _layout
        End Get
        Set(value As BOMLayouts.Layouts)
            ' Assigning the current layout again does not reload the layout file, and a layout
            ' without a file keeps the columns it has.
            If value <> _layout Then
                _layout = value
                If GetLayoutPath(_layout) IsNot Nothing Then RestoreLayoutFromXml(GetLayoutPath(_layout))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the layout first so that any restored columns exist before they are looked up by name.
    ''' Only DualDetailBOM shows the BOM side; every other layout, NotSet included, uses WO.
    ''' </summary>
    Public Sub Initialize(Layout As BOMLayouts.Layouts)
        Me.TreeLayout = Layout
        If Layout = BOMLayouts.Layouts.DualDetailBOM Then
            _source = BOMNode.Source.BOM
        Else
            _source = BOMNode.Source.WO
        End If


        'All columns set to not allow edit
        For Each column As DevExpress.XtraTreeList.Columns.TreeListColumn In Me.Columns
            ' Cells are read-only; the editor handlers below only color and position an editor
            ' when one is shown.
            column.OptionsColumn.AllowEdit = False
        Next

        'set column masks
        For Each field As BOMField In BOMFields.Fields.Values
            If field.FormatType = DevExpress.Utils.FormatType.Custom Then
                ' Columns are named field code plus source, so PartNo under the WO source is
                ' "PartNoWO". A column of that name must exist for each custom-format field.
                Me.Columns(field.FieldCode.ToString & _source.ToString).Format.Format = New CustomCellFormatter
            End If
        Next
    End Sub

#End Region
    ''' <summary>
    ''' Keeps the BOM for the color and text lookups, then binds its TableView. Each bound row must
    ''' supply NodeID, PARENTID and the LMO columns that are read while drawing.
    ''' </summary>
    Friend Sub LoadTreeList(BOM As BOM)
        _bom = BOM
        Me.DataSource = _bom.TableView
    End Sub


#Region "TreeList functions"

    Private Sub treeList_CustomDrawNodeCell(ByVal sender As TreeList, ByVal e As CustomDrawNodeCellEventArgs) Handles Me.CustomDrawNodeCell
        ' Cells without a column are left to default drawing.
        If e.Column Is Nothing Then Exit Sub
        'Hitung posisi cell yang mau digambar
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.TextContrast = 6

        ' Text color follows the background: GetCellTextColor picks black or white from its
        ' brightness.
        Dim backColor As Color = Me.GetCellBGColor(e.Node, e.Column)
        Dim textColor As Color = Me.GetCellTextColor(backColor)
        Dim textFont As Font = Me.GetCellFont(e.Node, e.Column)
        Dim padding As Integer = 5
        ' With _iNumRows at 1 this is Floor(16 / 2) = 8, so a column on row index 1 is drawn 8
        ' pixels below the node's top.
        Dim iRowY As Integer = Math.Floor(16 / (_iNumRows + 1))
        Dim rect As Rectangle = New Rectangle(e.Bounds.X, e.Bounds.Y + iRowY * e.Column.RowIndex, e.Bounds.Width, _iRowHeight)
        If e.Column.RowIndex = 0 Then
            rect.Height = rect.Height + 1
        End If
        ' The first column holds the tree and spans every stacked row. With a bounds height of 14
        ' it gets 14 * 2 - 6 = 22 pixels, plus 1 on a single-row layout, and 127 extra pixels of
        ' width.
        If e.Column.ColumnIndex = 0 Then
            rect.Width = rect.Width + 127
            rect.Height = (e.Bounds.Height * (_iNumRows + 1)) - _iCellPadding ' untuk treeview
            If e.Column.RowIndex = 0 AndAlso _iNumRows = 1 Then
                rect.Height = rect.Height + 1
            End If
        End If
        ' The blank column is painted white. Only an expanded parent with lines enabled keeps a
        ' 1-pixel strip, colored like the indent lines, which the background fill below draws; a
        ' zero width skips that fill.
        If e.Column.Name = "colBlank" Then
            e.Graphics.FillRectangle(New SolidBrush(Color.White), rect.X, rect.Y, rect.Width, rect.Height)
            If My.Settings.showLines AndAlso e.Node.HasChildren AndAlso e.Node.Expanded Then
                backColor = BOMColor.Same_Title
                If e.Node.Selected Then
                    backColor = BOMColor.Color_Child
                ElseIf Me.HasSelectedChildren(e.Node) Then
                    backColor = BOMColor.Color_Parent
                End If
                rect.Width = 1
            Else
                rect.Width = 0
            End If
        End If

        ' The text area is inset 5 pixels on each side, at the same row offset as the background.
        Dim rectCell As Rectangle = New Rectangle(e.Bounds.X + padding, e.Bounds.Y + iRowY * e.Column.RowIndex, e.Bounds.Width - (padding * 2), _iRowHeight)

        'Gambar background warna
        If rect.Width > 0 Then
            e.Graphics.FillRectangle(New SolidBrush(backColor), rect.X, rect.Y, rect.Width, rect.Height)
        End If

        'Tulis teks di cell
        If rectCell.Width > 0 Then
            Dim sText As String = e.CellText
            'ganti teks dengan ... kalau lebih panjang dari kolomnya
            If (e.Graphics.MeasureString(e.CellText, textFont)).Width > rectCell.Width Then
                Do While e.Graphics.MeasureString(sText & "...", textFont).Width > rectCell.Width AndAlso sText.Length > 0
                    sText = e.CellText.Substring(0, sText.Length - 1)
                Loop
                sText = sText.Trim()
                Do Until sText.EndsWith("...")
                    sText &= "."
                Loop
            End If

            'Tulis teks di cell

            If _source = BOMNode.Source.BOM AndAlso _bom(e.Node("NodeID")).IsInBOM(e.Node("PARENTID")) OrElse _source = BOMNode.Source.WO AndAlso _bom(e.Node("NodeID")).IsInWO(e.Node("PARENTID")) Then
                If e.Column.Name.Contains("Status") Then
                    ' Status values other than 1, 2 and 3, including 0, draw nothing.
                    Select Case sText
                        Case "0"
                        Case "1"
                            e.Graphics.DrawImageUnscaled(My.Resources.circle_icon_1_3, rectCell.Location) 'of both sides but different quantities
                        Case "2"
                            e.Graphics.DrawImage(My.Resources.circle_icon_2_3, rectCell.Location.X, rectCell.Location.Y + 7, 10, 10) 'of one side only
                        Case "3"
                            e.Graphics.DrawImageUnscaled(My.Resources.circle_icon_full, rectCell.Location) 'in sync
                    End Select
                Else
                    e.Graphics.DrawString(sText, textFont, New SolidBrush(textColor), rectCell, e.Appearance.GetStringFormat)
                End If

            End If
        End If


        ' tarik garis border bila perlu
        Dim borderColor As Color = Me.GetCellBGColor(e.Node, sender.Columns(BOMHelper.FieldCols.PartNo.ToString & "BOM"))

        ' Borders take the color of the row's PartNo BOM title cell, so every cell of a row shares
        ' one border color; CellHasBorder decides which edges are drawn.
        If CellHasBorder(e.Column, Border.Top) Then
            e.Graphics.DrawLine(New Pen(borderColor), rect.X, rect.Y, rect.X + rect.Width, rect.Y)
        End If
        If CellHasBorder(e.Column, Border.Bottom) Then
            e.Graphics.DrawLine(New Pen(borderColor), rect.X, rect.Y + rect.Height - 1, rect.X + rect.Width, rect.Y + rect.Height - 1)
        End If
        If CellHasBorder(e.Column, Border.Right) Then
            e.Graphics.DrawLine(New Pen(borderColor), rect.X + rect.Width - 1, rect.Y, rect.X + rect.Width - 1, rect.Y + rect.Height - 1)
        End If

        ' GetCellFont makes a new font for every cell, released once the cell is drawn.
        textFont.Dispose()
        ' Suppresses the control's own cell painting.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Matches the open editor to the focused cell's background and a contrasting text color. It
    ''' then forces the editor to the 22-pixel row height and moves it to 1 pixel below the top of
    ''' the focused cell as laid out in the view info.
    ''' </summary>
    Private Sub treeList_ShownEditor(ByVal sender As TreeList, ByVal e As EventArgs) Handles Me.ShownEditor
        sender.ActiveEditor.BackColor = GetCellBGColor(sender.FocusedNode, sender.FocusedColumn)
        sender.ActiveEditor.ForeColor = GetCellTextColor(sender.ActiveEditor.BackColor)
        Dim r As Rectangle = sender.ActiveEditor.Bounds
        r.Height = _iRowHeight
        Dim ci As CellInfo = TryCast(sender.ViewInfo.RowsInfo(sender.FocusedNode).Cells(sender.FocusedColumn.ColumnIndex), CellInfo)
        sender.ActiveEditor.SetBounds(r.X, ci.Bounds.Y + 1, r.Width, r.Height)
    End Sub

    ''' <summary>
    ''' The editor used for editing takes the node's PartNum column color, so it looks like the
    ''' row's title cell rather than the edited cell.
    ''' </summary>
    Private Sub treeList_CustomNodeCellEditing(ByVal sender As Object, ByVal e As GetCustomNodeCellEditEventArgs) Handles Me.CustomNodeCellEditForEditing
        e.RepositoryItem.Appearance.BackColor = GetCellBGColor(e.Node, Me.Columns("PartNum"))
        e.RepositoryItem.Appearance.ForeColor = GetCellTextColor(e.RepositoryItem.Appearance.BackColor)
    End Sub

    ''' <summary>
    ''' Both branches set the same contrasting text color for the PartNum background, whatever the
    ''' selection.
    ''' </summary>
    Private Sub treeList_CustomNodeCellEdit(sender As Object, e As GetCustomNodeCellEditEventArgs) Handles Me.CustomNodeCellEdit
        If e.Node.Selected Then
            e.RepositoryItem.Appearance.ForeColor = Me.GetCellTextColor(Me.GetCellBGColor(e.Node, Me.Columns("PartNum")))
        Else
            e.RepositoryItem.Appearance.ForeColor = Me.GetCellTextColor(Me.GetCellBGColor(e.Node, Me.Columns("PartNum")))
        End If
    End Sub

    ''' <summary>
    ''' Moves the expand button 3 pixels up and 1 to the right. With lines on it draws a plus or
    ''' minus image by expanded state; otherwise the painter draws the default button at the moved
    ''' bounds.
    ''' </summary>
    Private Sub treeList_CustomDrawNodeButton(sender As Object, e As CustomDrawNodeButtonEventArgs) Handles Me.CustomDrawNodeButton
        Dim r As Rectangle = e.ObjectArgs.Bounds
        r.Y = r.Y - 3
        r.X = r.X + 1
        e.ObjectArgs.Bounds = r

        If My.Settings.showLines Then
            If e.Node.Expanded Then
                e.Graphics.DrawImage(My.Resources.treelist_minus, e.ObjectArgs.Bounds)
            Else
                e.Graphics.DrawImage(My.Resources.treelist_plus, e.ObjectArgs.Bounds)
            End If
        Else
            e.Painter.DrawObject(e.ObjectArgs)
        End If
        e.Handled = True
    End Sub

    Private Sub treeList_CustomDrawNodeIndent(ByVal sender As TreeList, ByVal e As CustomDrawNodeIndentEventArgs) Handles Me.CustomDrawNodeIndent
        ' Clearing the brush stops the built-in tree lines, and the white fill erases the indent
        ' before the custom lines go on it.
        sender.ViewInfo.RowsInfo(e.Node).IndentInfo.TreeLineBrush = Nothing
        e.Graphics.FillRectangle(New SolidBrush(Color.White), e.Bounds)
        ' Root nodes get no connector, and with lines off the indent stays blank.
        If e.Node.Level = 0 OrElse Not My.Settings.showLines Then
            e.Handled = True
            Exit Sub
        End If


        ' Any exception ends the line drawing silently with what was already drawn; the default
        ' indent is still suppressed below.
        Try
            ' iX is the x of this node's connector, one level width left of the indent's right
            ' edge. iY is the line's height within the row, e.g. (14 - 6) / 2 = 4 for a 14-pixel
            ' row.
            Dim iX As Integer = e.Bounds.Width - sender.TreeLevelWidth
            Dim iY As Integer = (e.Bounds.Height - _iCellPadding) / 2

            Dim pNode As TreeListNode = e.Node.ParentNode

            Dim lineColor As Color = BOMColor.Same_Title
            Dim lineColorHori As Color
            ' The horizontal stub and the upper vertical half turn Color_Parent when the path to a
            ' selected node passes through them. The lower half does so only when a later sibling
            ' or its subtree is selected, since that is where the path continues.
            If e.Node.Selected OrElse Me.HasSelectedChildren(e.Node) Then
                lineColor = BOMColor.Color_Parent
            End If

            lineColorHori = BOMColor.Same_Title
            If e.Node.Selected OrElse Me.HasSelectedSibling(e.Node, True) OrElse Me.HasSelectedChildren(e.Node) Then
                lineColorHori = BOMColor.Color_Parent
            End If

            Dim hasLaterVisibleNode = False


            ' A node that is not its parent's last visible child needs its vertical line carried
            ' down to the next sibling.
            If Not Me.IsLastVisibleNode(e.Node) Then
                hasLaterVisibleNode = True
            End If
            Dim lineColorVerti As Color

            lineColorVerti = BOMColor.Same_Title
            If hasLaterVisibleNode AndAlso Me.HasSelectedSibling(e.Node, True) Then
                lineColorVerti = BOMColor.Color_Parent
            End If

            ' A selected parent overrides all three colors, marking every child's connector as
            ' belonging to it.
            If pNode IsNot Nothing AndAlso pNode.Selected Then
                lineColorVerti = BOMColor.Color_Child
                lineColorHori = BOMColor.Color_Child
                lineColor = BOMColor.Color_Child
            End If

            Dim iWidth = e.Bounds.Width
            ' With visible children the stub is only 5 pixels wide; otherwise it runs to the
            ' indent's right edge.
            If Me.HasVisibleChildren(e.Node) Then
                iWidth = 5
            End If
            e.Graphics.DrawLine(New Pen(New SolidBrush(lineColor)), New Point(iX, e.Bounds.Y + iY), New Point(iX + iWidth, e.Bounds.Y + iY))
            e.Graphics.DrawLine(New Pen(New SolidBrush(lineColorHori)), New Point(iX, e.Bounds.Y), New Point(iX, e.Bounds.Y + iY))
            If hasLaterVisibleNode Then
                e.Graphics.DrawLine(New Pen(New SolidBrush(lineColorVerti)), New Point(iX, e.Bounds.Y + iY + 1), New Point(iX, e.Bounds.Y + e.Bounds.Height))
            End If
            'continue until root
            iX -= 18
            ' Walks up the ancestors at 18 pixels per level. It draws a full-height line for each
            ' ancestor that still has a later visible sibling, so branches from higher levels pass
            ' through this row.
            Do While iX > 0
                lineColorVerti = BOMColor.Same_Title
                ' An ancestor's line is Color_Child when the ancestor's parent is selected, and
                ' Color_Parent when a later sibling of the ancestor, or that sibling's subtree, is
                ' selected.
                If pNode.ParentNode.Selected Then
                    lineColorVerti = BOMColor.Color_Child
                ElseIf Me.HasSelectedSibling(pNode, True) Then
                    lineColorVerti = BOMColor.Color_Parent
                End If
                If Not Me.IsLastVisibleNode(pNode) Then
                    e.Graphics.DrawLine(New Pen(New SolidBrush(lineColorVerti)), New Point(iX, e.Bounds.Y), New Point(iX, e.Bounds.Y + e.Bounds.Height))
                End If
                pNode = pNode.ParentNode
                iX -= 18
            Loop
        Catch ex As Exception
        End Try
        e.Handled = True
    End Sub

    Private Sub treeList_CalcNodeHeight(ByVal sender As Object, ByVal e As CalcNodeHeightEventArgs) Handles Me.CalcNodeHeight
        ' With _iNumRows at 1: (22 * 2 - 16) / 2 = 14 pixels per node.
        e.NodeHeight = ((_iRowHeight * (_iNumRows + 1)) - 16) / (_iNumRows + 1)
    End Sub

    Private Sub treeList_CustomDrawEmptyArea(ByVal sender As Object, ByVal e As CustomDrawEmptyAreaEventArgs) Handles Me.CustomDrawEmptyArea
        ' Empty space below the last node is painted white.
        e.Graphics.FillRectangle(New SolidBrush(Color.White), e.Bounds)
        e.Handled = True
    End Sub

    Private Sub treeList_CustomDrawNodeIndicator(ByVal sender As Object, ByVal e As CustomDrawNodeIndicatorEventArgs) Handles Me.CustomDrawNodeIndicator
        ' Handling the event without drawing leaves the row indicator blank.
        e.Handled = True
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Averages the red, green and blue channels: above 180 gives black text, otherwise white.
    ''' (200, 200, 200) averages 200 and gets black; (100, 150, 200) averages 150 and gets white.
    ''' </summary>
    Private Function GetCellTextColor(backColor As Color) As Color
        Dim c As Color
        If CInt((Integer.Parse(CStr(backColor.R)) + Integer.Parse(CStr(backColor.G)) + Integer.Parse(CStr(backColor.B))) / 3) > 180 Then
            c = Color.Black
        Else
            c = Color.White
        End If
        Return c
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: missing from the BOM side first, then missing from the WO side,
    ''' then the difference flags, each with a selected variant. A node absent from both sides
    ''' therefore gets the not-in-BOM color. Title columns (PartNum and the two PartNo columns) use
    ''' title colors; every other column uses data colors.
    ''' </summary>
    Private Function GetCellBGColor(treeListNode As TreeListNode, treeListColumn As TreeListColumn) As Color
        ' A missing column yields red.
        If treeListColumn Is Nothing Then Return Color.Red
        If treeListColumn.Name = "colBlank" Then
            Return uApp.MenuTheme.GridBackColor.Color
        ElseIf treeListColumn.Name = "PartNum" OrElse treeListColumn.Name = BOMHelper.FieldCols.PartNo.ToString & "BOM" OrElse treeListColumn.Name = BOMHelper.FieldCols.PartNo.ToString & "WO" Then

            Dim BOMNode = _bom(treeListNode("NodeID"))

            If Not BOMNode.IsInBOM(treeListNode("PARENTID")) Then
                If treeListNode.Selected Then
                    Return BOMColor.Not_BOM_Title_Sel
                Else

                    Return BOMColor.Not_BOM_Title
                End If
            ElseIf Not BOMNode.IsInWO(treeListNode("PARENTID")) Then
                If treeListNode.Selected Then
                    Return BOMColor.Not_WO_Title_Sel
                Else
                    Return BOMColor.Not_WO_Title
                End If
            ElseIf BOMNode.HasDifferences Then
                If BOMNode.HasCompareDifferences Then
                    If treeListNode.Selected Then
                        Return BOMColor.Diff_Title_Sel
                    Else
                        Return BOMColor.Diff_Title
                    End If
                Else
                    If treeListNode.Selected Then
                        Return BOMColor.Same_Title_Sel
                    Else
                        Return BOMColor.Same_Title
                    End If
                End If
            Else
                If treeListNode.Selected Then
                    Return BOMColor.Same_Title_Sel
                Else
                    Return BOMColor.Same_Title
                End If
            End If
        Else
            Dim BOMNode = _bom(treeListNode("NodeID"))

            If Not BOMNode.IsInBOM(treeListNode("PARENTID")) Then
                If treeListNode.Selected Then
                    Return BOMColor.Not_BOM_Data_Sel
                Else
                    Return BOMColor.Not_BOM_Data
                End If
            ElseIf Not BOMNode.IsInWO(treeListNode("PARENTID")) Then
                If treeListNode.Selected Then
                    Return BOMColor.Not_WO_Data_Sel
                Else
                    Return BOMColor.Not_WO_Data
                End If
            Else
                ' TrimEndString is applied to the column name for "BOM" and then for "WO" before
                ' the name is looked up as a field. This way each side's copy of a field maps to
                ' one field code, which is checked against the node's Differences.
                Dim sName As String = TrimEndString(TrimEndString(treeListColumn.Name, "BOM"), "WO")
                If BOMNode.HasDifferences Then
                    ' A differing field gets source colors only when HasCompareDifferences is set.
                    ' Otherwise it falls back to Same_Title_Sel when selected and Same_Data_Sel
                    ' when not.
                    If BOMNode.Differences.Contains(BOMFields.GetFieldByString(sName).FieldCode) Then
                        If treeListNode.Selected Then
                            If BOMNode.HasCompareDifferences Then
                                Return BOMColor.Diff_Source_Sel
                            Else
                                Return BOMColor.Same_Title_Sel
                            End If
                        Else
                            If BOMNode.HasCompareDifferences Then
                                Return BOMColor.Diff_Source
                            Else
                                Return BOMColor.Same_Data_Sel
                            End If

                        End If
                    Else
                        If treeListNode.Selected Then
                            If BOMNode.HasCompareDifferences Then
                                Return BOMColor.Diff_Data_Sel
                            Else
                                Return BOMColor.Same_Data_Sel
                            End If
                        Else
                            If BOMNode.HasCompareDifferences Then
                                Return BOMColor.Diff_Data
                            Else
                                Return BOMColor.Same_Data
                            End If

                        End If
                    End If
                Else
                    If treeListNode.Selected Then
                        Return BOMColor.Same_Data_Sel
                    Else
                        Return BOMColor.Same_Data
                    End If
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' A top edge is drawn only on row index 0 and a bottom edge only on the last stacked row
    ''' (index _iNumRows - 1). A right edge is drawn only for columns whose visible index the layout
    ''' lists in LayoutOpt.RightColumn, and never for a column at row index _iNumRows.
    ''' </summary>
    Private Function CellHasBorder(column As TreeListColumn, borderType As Border) As Boolean
        Select Case borderType
            Case Border.Bottom
                If column.RowIndex + 1 = _iNumRows Then
                    Return True
                End If
            Case Border.Top
                If column.RowIndex = 0 Then
                    Return True
                End If
            Case Border.Right
                If column.RowIndex = _iNumRows Then
                    Return False
                End If
                Return LayoutOpt.RightColumn(Me.TreeLayout).Contains(column.VisibleIndex)
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Italic marks nodes whose LMO value is "L" or "O". The LMOBOM field is read when the owning
    ''' tree list's Name contains "BOM", and LMOWO otherwise; a null value leaves the font regular.
    ''' </summary>
    Private Function GetCellFont(treeListNode As TreeListNode, treeListColumn As TreeListColumn) As Font
        Dim fontStyle As FontStyle = FontStyle.Regular

        'set font italic

        If treeListColumn.TreeList.Name.Contains("BOM") Then
            If Not gssTools.IsNullOrNothing(treeListNode("LMOBOM")) AndAlso (treeListNode("LMOBOM") = "L" OrElse treeListNode("LMOBOM") = "O") Then
                fontStyle = FontStyle.Italic
            End If
        Else
            If Not gssTools.IsNullOrNothing(treeListNode("LMOWO")) AndAlso (treeListNode("LMOWO") = "L" OrElse treeListNode("LMOWO") = "O") Then
                fontStyle = FontStyle.Italic
            End If
        End If

        ' Title columns get 9-point semibold; all other columns get 8.25-point Segoe UI.
        If treeListColumn.Name = "PartNum" OrElse treeListColumn.Name = BOMHelper.FieldCols.PartNo.ToString & "WO" OrElse treeListColumn.Name = BOMHelper.FieldCols.PartNo.ToString & "BOM" Then
            ' A new Font is made on every call; the caller disposes it.
            Return New Font("Segoe UI Semibold", 9, fontStyle)
        Else
            Return New Font("Segoe UI", 8.25, fontStyle)
        End If
    End Function


    ''' <summary>
    ''' Sizes the control to fit every visible node. With _iNumRows at 1, each node adds 22 * 2 - 16
    ''' = 28 pixels on top of one 22-pixel row, so 5 visible nodes give 162; then the column header
    ''' panel height and 10 more pixels are added. If the calculation throws, the node part falls
    ''' back to zero.
    ''' </summary>
    Public Sub setHeight()
        Me.SuspendLayout()

        Dim iHeight As Integer = 0
        Try
            iHeight = ((_iRowHeight * (_iNumRows + 1)) - 16) * Me.VisibleNodesCount + _iRowHeight
        Catch ex As Exception
        End Try
        iHeight = iHeight + ViewInfo.ViewRects.ColumnPanel.Height
        Height = iHeight + 10

        If Me.TreeLayout = BOMLayouts.Layouts.DualDetailWO OrElse Me.TreeLayout = BOMLayouts.Layouts.DualDetailBOM Then Height = iHeight + 10

        ' Layout stays suspended when LayoutAutoResume is False, leaving ResumeLayout to the
        ' caller.
        If Me.LayoutAutoResume Then Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Only siblings after the node count: the match flag is set after the check at each index, so
    ''' the node itself and earlier siblings are never tested. With bIncludeChildren, a selected
    ''' descendant of a later sibling counts too. Root nodes return False.
    ''' </summary>
    Private Function HasSelectedSibling(treeListNode As TreeListNode, Optional bIncludeChildren As Boolean = False) As Boolean
        If treeListNode.ParentNode Is Nothing Then Return False
        Dim bSeen As Boolean = False
        Dim bSeenSelected As Boolean = False
        For x = 0 To treeListNode.ParentNode.Nodes.Count - 1
            If bIncludeChildren Then
                If bSeen AndAlso (treeListNode.ParentNode.Nodes(x).Selected OrElse Me.HasSelectedChildren(treeListNode.ParentNode.Nodes(x))) Then
                    bSeenSelected = True
                    Exit For
                End If
            Else
                If bSeen AndAlso treeListNode.ParentNode.Nodes(x).Selected Then
                    bSeenSelected = True
                    Exit For
                End If
            End If
            If treeListNode.ParentNode.Nodes(x) Is treeListNode Then
                bSeen = True
            End If

        Next
        Return bSeenSelected
    End Function

    ''' <summary>
    ''' Remembers the parent's last visible child and compares it to the node. For a root node the
    ''' parent is Nothing, the exception is swallowed and the result is False.
    ''' </summary>
    Private Function IsLastVisibleNode(treeListNode As TreeListNode) As Boolean
        Dim lastNode As TreeListNode

        Try
            For x = 0 To treeListNode.ParentNode.Nodes.Count - 1
                If treeListNode.ParentNode.Nodes(x).Visible Then
                    lastNode = treeListNode.ParentNode.Nodes(x)
                End If
            Next
            If lastNode IsNot Nothing AndAlso lastNode Is treeListNode Then Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    Private Function HasVisibleChildren(treeListNode As TreeListNode) As Boolean
        If Not treeListNode.HasChildren Then Return False
        For Each _node As TreeListNode In treeListNode.Nodes
            If _node.Visible Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Breadth-first search through every descendant, one level per pass; the node itself is not
    ''' tested. Returns True at the first selected descendant at any depth.
    ''' </summary>
    Private Function HasSelectedChildren(treeListNode As TreeListNode) As Boolean
        Dim nodes As List(Of TreeListNode) = treeListNode.Nodes.ToList()

        Do While nodes.Count > 0
            Dim temp As List(Of TreeListNode) = nodes
            nodes = New List(Of TreeListNode)()
            For Each node As TreeListNode In temp
                If node.Selected Then
                    Return True
                Else
                    For Each child As TreeListNode In node.Nodes
                        nodes.Add(child)
                        If child.Selected Then
                            Return True
                        End If
                    Next
                End If
            Next
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Only the two dual-detail layouts have files, both in the GetDebugDir folder; every other
    ''' layout returns Nothing.
    ''' </summary>
    Private Function GetLayoutPath(Layout As BOMLayouts.Layouts) As String
        Select Case Layout
            Case BOMLayouts.Layouts.DualDetailBOM
                Return Path.Combine(GetDebugDir, "DualDetailBOMBOM2WO.xml")
            Case BOMLayouts.Layouts.DualDetailWO
                Return Path.Combine(GetDebugDir, "DualDetailWOBOM2WO.xml")
        End Select
        Return Nothing
    End Function


#End Region

#Region "Changes"

    Private Sub gssTreeList_FocusedNodeChanged(sender As Object, e As FocusedNodeChangedEventArgs) Handles Me.FocusedNodeChanged
        ' Line and cell colors depend on the selection of siblings, parents and descendants, so
        ' every node is repainted, not just the old and new focused ones.
        InvalidateNodes()
    End Sub

#End Region


End Class
