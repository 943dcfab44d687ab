Imports BOM_WO_Compare.BOMHelper
Imports BOM_WO_Compare.M_FlashWindow
Imports DevExpress.XtraTreeList.Nodes
Imports gssComponents
Imports gssComponents.Animation.gssAnimationController
Imports gssComponents.Animation
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors
Imports gssComponents.Utils
Imports gssComponents.Fonts
Imports DevExpress.XtraTreeList
Imports System.Windows.Forms
Imports System.Drawing
Partial Public Class F_Main
    Inherits gssComponents.Forms.gssXtraForm

#Region "Tooltip"

    'Collapses all nodes of both trees from the right click menu
    Private Sub cmdCollapseAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles cmdCollapseAll.ItemClick

        ' Layout work is held off while both trees change and is released only after both are
        ' done. Before the first compare there are no trees to change.
        If TreeFormatter Is Nothing Then Exit Sub
        TreeFormatter.LayoutSuspended = True
        TreeFormatter.LayoutAutoResume = False

        treeListBOM.CollapseAll()
        treeListWO.CollapseAll()

        'Hide the menu
        mnuRightClick.HidePopup()

        TreeFormatter.LayoutSuspended = False
        TreeFormatter.LayoutAutoResume = True

    End Sub

    'Expands all nodes of both trees from the right click menu
    Private Sub cmdExpandAll_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles cmdExpandAll.ItemClick
        ' Layout work is held off while both trees change and is released only after both are
        ' done. Before the first compare there are no trees to change.
        If TreeFormatter Is Nothing Then Exit Sub
        TreeFormatter.LayoutSuspended = True
        TreeFormatter.LayoutAutoResume = False

        treeListBOM.ExpandAll()
        treeListWO.ExpandAll()

        'Hide the right click menu
        mnuRightClick.HidePopup()

        TreeFormatter.LayoutSuspended = False
        TreeFormatter.LayoutAutoResume = True
    End Sub


#Region "Tooltip Logic"

    Private Sub TipTimerTick() Handles _timerToolTip.Tick
        ' Stopped first so each hover shows at most one tooltip per tick.
        _timerToolTip.Stop()
        showTooltip(_nodeCurrent)
    End Sub

    ''' <summary>For the specified node, show its tooltip if it has any suppressed information</summary>
    Private Sub showTooltip(node As TreeListNode)
        'Our node is the same as the previous node, don't show a toolip
        If node Is _lNode Then Exit Sub

        'Don't show tooltip if menu is visible
        If mnuRightClick.Visible Then Exit Sub

        'Don't show if the panel is expanded
        If cmdSettingsBtn.Panel.Expanded Then
            Dim mousePoint As Point = cmdSettingsBtn.Panel.PointToClient(Cursor.Position)
            ' Only a cursor inside the expanded panel's height, at non-negative coordinates,
            ' blocks the tooltip.
            If (mousePoint.Y < cmdSettingsBtn.Panel.Height) AndAlso (mousePoint.Y >= 0) AndAlso (mousePoint.X >= 0) Then Exit Sub
        End If

        'Get rid of the old
        'Our node is already the displayed node
        If (Not _lNode Is Nothing) AndAlso (_lNode Is node) Then Exit Sub

        'Hide existing
        If _tooltip IsNot Nothing Then
            _tooltip.Hide()
        End If

        'Get the mouse
        Dim HitInfo As TreeListHitInfo = node.TreeList.CalcHitInfo(node.TreeList.PointToClient(Cursor.Position))

        'Determine if we hit the node's image
        If HitInfo.HitInfoType <> DevExpress.XtraTreeList.HitInfoType.SelectImage Then Exit Sub

        'Get the row
        If Me.SetupTooltip(node) Then
            'Store the node
            _lNode = node

            'Show the new
            If _tooltip Is Nothing Then
                _tooltip = New BOMTooltipContainer(_tooltipControl)
                _tooltip.Show(New Point((Cursor.Position.X + 10), (Cursor.Position.Y + 10)))
            End If

            'Hide the old
            _tooltip.Hide()

            'Create new
            _tooltip = New BOMTooltipContainer(_tooltipControl)

            'Show
            _tooltip.Show(New Point((Cursor.Position.X + 1), (Cursor.Position.Y + 1)))

            'Manually run mouse move so the tooltip shows up immediately
            TreeListMouseMove(node.TreeList, Nothing)
        Else
            ' Clearing the last node lets the same node be tried again on a later hover.
            _lNode = Nothing
        End If
    End Sub
#End Region


    ''' <summary>Handles mouse move events for the tree's, and places them in the tooltip queue</summary>
    Private Sub TreeListMouseMove(sender As TreeList, e As EventArgs) Handles treeListBOM.MouseMove, treeListWO.MouseMove
        ' The timer is created on the first mouse move; its 250 ms interval is how long the cursor
        ' must rest before a tooltip.
        If _timerToolTip Is Nothing Then
            _timerToolTip = New System.Windows.Forms.Timer
            _timerToolTip.Interval = 250
        End If

        'Discern the point
        If Not _lastMousePoint = sender.PointToClient(Cursor.Position) Then
            'Update the new point
            _lastMousePoint = sender.PointToClient(Cursor.Position)

            'Check if we hit a spot we're supposed to have a tooltip on
            Dim HitInfo = sender.CalcHitInfo(_lastMousePoint)
            If HitInfo.HitInfoType = DevExpress.XtraTreeList.HitInfoType.SelectImage Then

                'Get rid of old tooltip stuff
                If _tooltip IsNot Nothing Then
                    ' Staying on the same node's image keeps its tooltip; moving to another node's
                    ' image hides it.
                    If Not _nodeCurrent Is HitInfo.Node Then
                        _tooltip.Hide()
                    End If
                End If

                'Discern the node
                _nodeCurrent = HitInfo.Node

                'Start tick
                _timerToolTip.Stop()
                ' Stop then Start restarts the full 250 ms countdown on every move.
                _timerToolTip.Start()
            End If
        End If


    End Sub

    ''' <summary>Attempts to setup the tooltip for the specified row, and returns whether an operation was successfuly setup to be displayed.</summary>
    Private Function SetupTooltip(TreeNode As TreeListNode) As Boolean

        'Get the row for the node
        Dim row As DataRow = Me.BOM.Table.Rows.Find(TreeNode("ID"))
        ' A node with no matching row by ID gets no tooltip.
        If row Is Nothing Then Return False

        'Do we even need to?
        If Me.BOM(CType(row("NodeID"), Integer)).HasCompareDifferences = False AndAlso My.Settings.toolTipAll = False Then Return False

        'This is the container for the tooltip items of each field.
        '0 - text item of the job
        '1 - text item of the BOM
        '2 - caption of the field
        Dim items As New Queue(Of Object)

        Dim bomHasPartNoValue As Boolean = Not gssTools.IsNullOrNothing(row(FieldCols.PartNo.ToString & "BOM"))
        Dim woHasPartNoValue As Boolean = Not gssTools.IsNullOrNothing(row(FieldCols.PartNo.ToString & "WO"))

        Dim fieldColumns As New Queue(Of Object)
        ' collect the caption and the WO and BOM column of each field shown in the tooltip
        For Each fieldItem As BOMField In BOMFields.Fields.Values
            If fieldItem.TooltipVisibility Then
                ' Index 0 is the caption with ": " added, 1 the WO column and 2 the BOM column; a
                ' field code PartNo gives "PartNoWO" and "PartNoBOM".
                fieldColumns.Enqueue(New String() {fieldItem.Caption & ": ", fieldItem.FieldCode.ToString & "WO", fieldItem.FieldCode.ToString & "BOM"})
            End If
        Next

        For Each col In fieldColumns

            ' The branch is chosen from the runtime type of the WO value, so a null WO date sends
            ' both sides through the plain text branch.
            If row(col(1)).GetType Is GetType(DateTime) Then

                'Date Fields: shown as short dates
                Dim leftIndentedLineBOM As New gssTooltipItem With {.Text = If(Not gssTools.IsNullOrNothing(row(col(2))), DirectCast(row(col(2)), DateTime).ToShortDateString, "").Trim, .LeftIndent = 0}
                Dim leftIndentedLineWO As New gssTooltipItem With {.Text = If(Not gssTools.IsNullOrNothing(row(col(1))), DirectCast(row(col(1)), DateTime).ToShortDateString, "").Trim, .LeftIndent = 0}
                items.Enqueue(New Object() {leftIndentedLineWO, leftIndentedLineBOM, col(0)})

            Else

                Dim lineBOM As New gssTooltipItem With {.Text = If(Not gssTools.IsNullOrNothing(row(col(2))), row(col(2)).ToString, "").Trim, .LeftIndent = 0}
                Dim lineWO As New gssTooltipItem With {.Text = If(Not gssTools.IsNullOrNothing(row(col(1))), row(col(1)).ToString, "").Trim, .LeftIndent = 0}
                items.Enqueue(New Object() {lineWO, lineBOM, col(0)})

            End If

        Next

        If woHasPartNoValue = False Then
            ' The first visible field line carries "Part Not Found" for a side whose part number
            ' is empty.
            items.ElementAtOrDefault(0)(0).text = "Part Not Found"
        End If

        If bomHasPartNoValue = False Then
            items.ElementAtOrDefault(0)(1).text = "Part Not Found"
        End If

        Dim BOM_ITEMS As New List(Of gssTooltipItem)
        Dim WO_ITEMS As New List(Of gssTooltipItem)

        BOM_ITEMS.Add(New gssTooltipItem With {.Text = "From BOM", .LeftIndent = 0, .Font = gssFonts.fontSubtitle})
        WO_ITEMS.Add(New gssTooltipItem With {.Text = "From WO", .LeftIndent = 0, .Font = gssFonts.fontSubtitle})

        For Each line As Object In items
            Dim woGssTooltipLine As gssTooltipItem = DirectCast(line(0), gssTooltipItem)
            Dim bomGssTooltipLine As gssTooltipItem = DirectCast(line(1), gssTooltipItem)

            'These lines are equal, grey them out and hide them unless all fields are shown
            If IsEqual(bomGssTooltipLine.Text, woGssTooltipLine.Text, False) Then
                ' With toolTipAll off, both texts are blanked, so they compare equal below and
                ' neither line is added.
                bomGssTooltipLine.GrayedOut = True : woGssTooltipLine.GrayedOut = True
                If My.Settings.toolTipAll = False Then bomGssTooltipLine.Text = "" : woGssTooltipLine.Text = ""
            End If

            If (Not (IsEqual(bomGssTooltipLine.Text, woGssTooltipLine.Text, False))) OrElse My.Settings.toolTipAll Then

                'Prefix the caption, unless the part is missing on that side
                bomGssTooltipLine.Text = If(bomGssTooltipLine.Text = "Part Not Found", bomGssTooltipLine.Text, If(bomHasPartNoValue, line(2) + bomGssTooltipLine.Text, ""))
                woGssTooltipLine.Text = If(woGssTooltipLine.Text = "Part Not Found", woGssTooltipLine.Text, If(woHasPartNoValue, line(2) + woGssTooltipLine.Text, ""))

                'Place the lines in the tooltip, but only if they aren't empty strings
                If Not bomGssTooltipLine.Text = "" Then BOM_ITEMS.Add(bomGssTooltipLine)

            End If
        Next

        ' Relies on the first loop having prefixed or blanked each WO text before it is added
        ' here.
        For Each line As Object In items
            Dim woGssTooltipLine As gssTooltipItem = DirectCast(line(0), gssTooltipItem)
            Dim bomGssTooltipLine As gssTooltipItem = DirectCast(line(1), gssTooltipItem)


            'If The line isn't empty then insert it to the tooltip.
            If Not woGssTooltipLine.Text = "" Then WO_ITEMS.Add(woGssTooltipLine)
        Next

        'Add all the items to the tooltip
        Me._tooltipControl.SetTooltip(TreeNode.GetValue("PartNum"), BOM_ITEMS, WO_ITEMS)

        ' Returns True even when both lists hold only their titles.
        Return True

    End Function

    ''' <summary>Get rid of tooltips that might still be floating around</summary>
    Private Sub treeList_MouseLeave(sender As Object, e As EventArgs) Handles treeListBOM.MouseLeave, treeListWO.MouseLeave
        If _timerToolTip IsNot Nothing Then
            _timerToolTip.Stop()
        End If
        If _tooltip IsNot Nothing Then
            _tooltip.Hide()
        End If
        ' Forgetting the last node lets re-entering the same node show its tooltip again.
        _lNode = Nothing
    End Sub

#End Region

#Region "Loading"

    ''' <summary>Shows the loading panel with the specified text. Null value to change the parameter indicates that the prompt should not be changed</summary>
    Private Sub ShowLoading(Optional ByVal Caption As String = Nothing, Optional ByVal Detail As String = Nothing)

        'Change lines if necessary
        If pnlLoading.InvokeRequired Then
            ' Marshals to the UI thread and waits; Nothing arguments pass through unchanged.
            pnlLoading.Invoke(New ShowLoading_Del(AddressOf ShowLoading), Caption, Detail)
            Return
        End If

        ' Nothing keeps the current text, while an empty string clears it.
        If Not Caption Is Nothing Then pnlLoading.Caption = Caption
        If Not Detail Is Nothing Then pnlLoading.Detail = Detail

        'Show
        pnlLoading.Visible = True
        pnlLoading.BringToFront()
    End Sub

    ''' <summary>Hides the loading panel after file loading is done</summary>
    Private Sub HideLoading()

        'Change lines if necessary
        If pnlLoading.InvokeRequired Then
            ' Marshals to the UI thread before touching the panel.
            pnlLoading.Invoke(New MethodInvoker(AddressOf HideLoading))
            Return
        End If

        pnlLoading.Visible = False

        'Format
        If TreeFormatter IsNot Nothing Then TreeFormatter.FormatGrid()

    End Sub

#End Region

    Private Sub SetDetailText()
        If Me.BOM IsNot Nothing Then
            ' The format shows up to six decimals with no trailing zeros and no forced leading
            ' zero, so 12.5 prints "12.5", 0.5 prints ".5" and 0 prints an empty string.
            lblDetail.Text = Me.BOM.BOMDescription & " (Qty. " & Me.BOM.JobQuantity.ToString("################.######") & ")"
        ElseIf (cboBOM.SelectedItem.GetType Is GetType(String)) AndAlso (cboWO.SelectedItem.GetType Is GetType(String)) Then
            lblDetail.Text = "Please select a BOM and Job"
        ElseIf (cboBOM.SelectedItem.GetType Is GetType(String)) Then
            lblDetail.Text = "Please select a BOM to compare with " & cboWO.SelectedItem.ToString & ", Qty. " & _qtySelectedWO.ToString("################.######")
        ElseIf cboWO.SelectedItem.GetType Is GetType(String) Then
            lblDetail.Text = "Please select a Job to compare with " & cboBOM.SelectedItem.ToString
        Else
            lblDetail.Text = "Click the check button to compare " & DirectCast(cboBOM.SelectedItem, BOMItem).Part & " to " & DirectCast(cboWO.SelectedItem, BOMItem).Job & ", Qty. " & _qtySelectedWO.ToString("################.######")
        End If
    End Sub

    Private Sub SetTitleText()
        If Me.BOM Is Nothing Then
            lblTitle.Text = "No BOM or Job Loaded"
        Else
            lblTitle.Text = "Comparing " & Me.BOM.BOMName & " to Job " & Me.BOM.Job & Me.BOM.SuffixString
        End If
    End Sub

    Private Sub ClearFiles()

        'CHANGE LINES IF NECESSARY
        If Me.InvokeRequired Then
            ' Runs on the UI thread because it unbinds and disposes objects the trees display.
            Me.Invoke(New ClearFiles_Del(AddressOf ClearFiles))
            Return
        End If

        ' The trees are unbound before the BOM they display is disposed.
        treeListBOM.DataSource = Nothing
        treeListWO.DataSource = Nothing

        If Me.BOM IsNot Nothing Then
            Me.BOM.Dispose()
            Me.BOM = Nothing
        End If

        If Me.TreeFormatter IsNot Nothing Then
            Me.TreeFormatter.Dispose()
            Me.TreeFormatter = Nothing
        End If
    End Sub

    Private Sub ResetUIClear()

        'CHANGE LINES IF NECESSARY
        If Me.InvokeRequired Then
            Me.Invoke(New ResetUIClear_Del(AddressOf ResetUIClear))
            Return
        End If

        'Clear
        ClearFiles()
        SetTitleText()
        SetDetailText()
        HideLoading()
    End Sub

    ''' <summary>Handles all applying of settings</summary>
    Private Sub ApplySettings(Optional sender As Control = Nothing) Handles FormHelper.SettingsChange

        'show/hide key
        If My.Settings.showKey = True AndAlso pnlKey.Height < 70 Then
            Slide(pnlKey, 500, 0, 70, -1, Interpolation.EaseInOut, True, True)
            AddHandler GetAnimation(pnlKey).AnimationComplete,
            Sub()
                ' The grid is formatted after the slide ends, when pnlKey has its final height.
                FormatGridHandler()
            End Sub
        ElseIf My.Settings.showKey = False AndAlso pnlKey.Height > 0 Then
            Slide(pnlKey, 500, 0, 0, -1, Interpolation.EaseInOut, True, True)
            AddHandler GetAnimation(pnlKey).AnimationComplete, Sub()
                                                                   FormatGridHandler()
                                                               End Sub
        End If

        'can do global color change and format grid
        If Me.BOM IsNot Nothing Then
            ' True only while settings are being applied and reset at the end.
            _bFromSettings = True
            ' The right-click toggles show the stored choices; their handlers skip their work meanwhile.
            Me.chkShowDifferences.Checked = My.Settings.showDifferences
            Me.tglSort.Checked = My.Settings.SortByFileName
            ' A caller that holds the layout itself (a new compare) has auto-resume off already;
            ' a settings change has it on and gets the layout resumed below.
            Dim bAutoResume As Boolean = TreeFormatter.LayoutAutoResume
            TreeFormatter.LayoutAutoResume = False
            TreeFormatter.LayoutSuspended = True
            If My.Settings.UseParentLine Then
                ' With the parent line option off, parents use the same color as the title.
                BOMColor.Color_Parent = My.Settings.colorParent
            Else
                BOMColor.Color_Parent = BOMColor.Same_Title
            End If
            If My.Settings.useChildLine Then
                ' With the child line option off, children use the same color as the title.
                BOMColor.Color_Child = My.Settings.colorChild
            Else
                BOMColor.Color_Child = BOMColor.Same_Title
            End If

            'Rest of settings
            If TreeFormatter IsNot Nothing Then
                TreeFormatter.LayoutSuspended = True
                TreeFormatter.ApplyVisibility()
                Me.treeListBOM.InvalidateNodes()
                Me.treeListWO.InvalidateNodes()
                Select Case If(sender Is Nothing AndAlso My.Settings.SortByFileName, "chkSortBySeq", sender?.Name)
                    ' Only the sequence sort toggle, or a new compare (no sender) with the name sort
                    ' stored, changes the sort order (a new compare is loaded in sequence order);
                    ' other settings only change visibility.
                    Case "chkSortBySeq"
                        If My.Settings.SortByFileName Then
                            ' Part numbers are sorted first, then sequence, so matching parts
                            ' stay together in both trees.
                            Me.BOM.TableView.Sort = "PartNoBOM asc, PartNoWO asc, SequenceBOM asc, SequenceWO asc"
                        Else
                            Me.BOM.TableView.Sort = "SequenceBOM asc, SequenceWO asc"
                        End If
                        ' After the resort the two trees are scrolled back into line.
                        TreeFormatter.SyncScrolls()

                End Select
                TreeFormatter.LayoutAutoResume = bAutoResume
                If TreeFormatter.LayoutAutoResume Then
                    TreeFormatter.LayoutSuspended = False
                End If
            End If

            TreeFormatter.FormatGrid()
            _bFromSettings = False
        End If

    End Sub

    Private Sub cmdCloseKey_Click(sender As Object, e As EventArgs) Handles cmdCloseKey.Click

        ' Toggling the settings switch, rather than writing the setting, lets the change go
        ' through the settings panel.
        Dim chkKey As DevExpress.XtraEditors.ToggleSwitch = DirectCast(cmdSettingsBtn.Panel.UserControl("chkKey"), ToggleSwitch)
        ' Only turns the key off; if it is already off nothing happens.
        If CType(chkKey.EditValue, Boolean) = True Then
            chkKey.Toggle()
        End If
    End Sub

    Private Function LaunchPurchasingAsync(PO As String) As Boolean


        ' Processes open before the launch; a new purchasing window is detected only as a rise in
        ' this count.
        Dim startProcs = GetPurchasingHwnds()
        Dim currentProcs As New List(Of Process)
        Dim count As Integer = 0

        'Start Purchasing
        Sys100.LaunchPurchasing(uApp.DefaultCoCode, PO, Me._userAccessPurch)

        'Loop until we get more handles (Or obviously we timed out)
        Do
            currentProcs = GetPurchasingHwnds()

            Thread.Sleep(50)
            Application.DoEvents()
            count += 1
        Loop While startProcs.Count = currentProcs.Count AndAlso count < 250

        'If we actually found another process, then try to flash it
        If startProcs.Count < currentProcs.Count Then
            For Each p In currentProcs
                If startProcs.Exists(Function(sp) sp.Id = p.Id) = False Then FlashWindow(FindWindow(Nothing, p.MainWindowTitle), enuFlashOptions.FLASHW_ALL, 5)
            Next
        End If

        ' The result depends only on the poll count, so a process first seen on the 250th poll
        ' still returns False.
        If count >= 250 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
