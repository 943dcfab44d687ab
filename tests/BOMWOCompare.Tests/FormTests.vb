Imports System.Threading
Imports DevExpress.XtraEditors

' The main window's jobs, driven through its own controls as a user drives them.
<Collection("App")>
Public Class FormTests
    ''' <summary>
    ''' The shared fixture owns the running main form and the helpers that run code on its UI
    ''' thread.
    ''' </summary>
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    Private ReadOnly Property F As F_Main
        Get
            Return App.Form
        End Get
    End Property

    ''' <summary>
    ''' The list is read through App.Ui because the control belongs to the UI thread. Each entry is
    ''' turned into its shown text, such as "ASSY-100: Pump assembly".
    ''' </summary>
    Private Function Items(combo As ComboBoxEdit) As List(Of String)
        Return App.Ui(Function() combo.Properties.Items.Cast(Of Object).Select(Function(i) CStr(i.ToString)).ToList)
    End Function

    <Fact>
    Public Sub Load_FillsBothPickersFromTheCompanyDatabase_WithoutError()
        Assert.Contains("ASSY-100: Pump assembly", Items(F.cboBOM))
        Dim jobs = Items(F.cboWO)
        Assert.Contains("000200-000 - ASSY-100", jobs)
        ' A closed job (000099) and a completed one (000098) are not offered.
        Assert.DoesNotContain(jobs, Function(j) j.StartsWith("000099") OrElse j.StartsWith("000098"))
        ' LoadErrors collects any errors raised while the form loaded, and it must be empty.
        Assert.Empty(App.LoadErrors)
    End Sub

    <Fact>
    Public Sub Pickers_JobSelectsItsBom_AndBomNarrowsTheJobs()
        ' The BOM picker is cleared first, so only the job's selection can fill it.
        App.Ui(Sub() F.cboBOM.EditValue = "")
        ' Picker items are reached late-bound through their Job and Part members.
        App.Ui(Sub() F.cboWO.SelectedItem = F.cboWO.Properties.Items.Cast(Of Object).First(Function(i) i.Job = "000300"))
        Assert.Equal("ASSY-200", App.Ui(Function() CStr(F.cboBOM.SelectedItem.Part)))

        App.Ui(Sub() F.cboBOM.SelectedItem = F.cboBOM.Properties.Items.Cast(Of Object).First(Function(i) i.Part = "ASSY-100"))
        ' Choosing ASSY-100 leaves exactly one job, the one built for that part.
        Assert.Equal({"000200-000 - ASSY-100"}, Items(F.cboWO))

        ' A job whose part is not in the BOM list leaves the BOM picker, and the next job still syncs it.
        App.Ui(Sub() F.cboBOM.EditValue = "")
        App.Ui(Sub() F.cboWO.SelectedItem = F.cboWO.Properties.Items.Cast(Of Object).First(Function(i) i.Job = "000400"))
        ' Job 000300 is picked after 000400, which emptied the BOM side. This checks that syncing
        ' still works afterwards.
        App.Ui(Sub() F.cboWO.SelectedItem = F.cboWO.Properties.Items.Cast(Of Object).First(Function(i) i.Job = "000300"))
        Assert.Equal("ASSY-200", App.Ui(Function() CStr(F.cboBOM.SelectedItem.Part)))
    End Sub

    <Fact>
    Public Sub RightClickMenu_BeforeACompare_LeavesTheEmptyTrees()
        ' The loading panel hides once the form has finished loading. Waiting for that keeps the
        ' load from racing this test.
        App.WaitUntil(Function() Not F.pnlLoading.Visible)
        App.Ui(Sub()
                   ' ResetUIClear is private, so it is called by name. It clears any compare left
                   ' by another test.
                   App.Invoke("ResetUIClear")
                   F.cmdShowDifferences.PerformClick()
                   F.cmdExpandAll.PerformClick()
                   F.cmdCollapseAll.PerformClick()
               End Sub)
        ' With no compare to act on, the clicks raise no error and build no TreeFormatter.
        Assert.Null(F.TreeFormatter)
    End Sub

    <Fact>
    Public Sub Compare_ShowsBothTreesAndColoursEachDifference()
        ' App.Compare picks the part and the job in the pickers and runs the compare.
        App.Compare("ASSY-100", "000200-000")
        Assert.Equal("Comparing ASSY-100 to Job 000200-000", App.Ui(Function() F.lblTitle.Text))

        ' GetCellBGColor is non-public, so it is called through reflection for the node of the
        ' given part and the named column.
        Dim colour = Function(tree As gssTreeList, part As String, column As String) App.Ui(Function() CType(GetType(gssTreeList).GetMethod("GetCellBGColor", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tree, {AppFixture.NodeOf(tree, part), tree.Columns(column)}), Color))
        ' Same line on both sides, a changed quantity, a part only in the job, a part only in the BOM.
        Assert.Equal(BOMColor.Same_Data, colour(F.treeListWO, "MOTOR-10", "QuantityWO"))
        Assert.Equal(BOMColor.Diff_Source, colour(F.treeListWO, "BOLT-M6", "QuantityWO"))
        ' BOLT-M6 gets two colours, Diff_Source on its quantity and Diff_Data on its UM. Colours
        ' are chosen per cell, not per line.
        Assert.Equal(BOMColor.Diff_Data, colour(F.treeListWO, "BOLT-M6", "UMWO"))
        Assert.Equal(BOMColor.Not_BOM_Data, colour(F.treeListWO, "WASHER-M6", "QuantityWO"))
        Assert.Equal(BOMColor.Not_WO_Data, colour(F.treeListBOM, "WC-MACH", "QuantityBOM"))
        ' The sub-assembly's lines come from its own job suffix.
        Assert.Equal(1, App.Ui(Function() CInt(AppFixture.NodeOf(F.treeListWO, "GASKET-22").GetValue("SuffixWO"))))
    End Sub

    <Fact>
    Public Sub RightClickMenu_CollapsesAndExpandsBothTreesTogether_AndShowsOnlyChanges()
        App.Compare("ASSY-100", "000200-000")
        ' HOUSING-20 has children on both sides, so its Expanded state shows what the menu did.
        Dim expanded = Function(tree As gssTreeList) App.Ui(Function() AppFixture.NodeOf(tree, "HOUSING-20").Expanded)

        App.Ui(Sub() F.cmdCollapseAll.PerformClick())
        Assert.False(expanded(F.treeListBOM))
        Assert.False(expanded(F.treeListWO))
        App.Ui(Sub() F.cmdExpandAll.PerformClick())
        Assert.True(expanded(F.treeListBOM))
        Assert.True(expanded(F.treeListWO))

        ' A user collapsing a node in one tree collapses its twin in the other.
        App.Ui(Sub() AppFixture.NodeOf(F.treeListBOM, "HOUSING-20").Expanded = False)
        Assert.False(expanded(F.treeListWO))

        ' Show Only Changes hides the unchanged lines and keeps the changed ones.
        App.Ui(Sub() F.chkShowDifferences.PerformClick())
        ' The check box stores its state in the settings as well as filtering the trees.
        Assert.True(My.Settings.showDifferences)
        Assert.False(App.Ui(Function() AppFixture.NodeOf(F.treeListWO, "MOTOR-10").Visible))
        Assert.True(App.Ui(Function() AppFixture.NodeOf(F.treeListWO, "BOLT-M6").Visible))
        ' A second click turns the filter off and brings back the hidden lines.
        App.Ui(Sub() F.chkShowDifferences.PerformClick())
        Assert.True(App.Ui(Function() AppFixture.NodeOf(F.treeListWO, "MOTOR-10").Visible))
    End Sub

    <Fact>
    Public Sub StoredSortByName_IsAppliedToANewCompare_AndShownOnTheRightClickToggle()
        ' The setting is stored before the compare, since it is applied when a compare is built.
        ' Finally restores it for later tests.
        My.Settings.SortByFileName = True
        Try
            App.Compare("ASSY-100", "000200-000")
            ' These are the children of the BOM tree's first root. Part numbers are trimmed before
            ' they are compared.
            Dim parts = App.Ui(Function() F.treeListBOM.Nodes(0).Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode).Select(Function(n) CStr(n.GetValue("PartNum")).Trim).ToList)
            ' The job's own line (no BOM part) first, then the BOM's part numbers in order.
            Assert.Equal({"WASHER-M6", "BOLT-M6", "HOUSING-20", "MOTOR-10", "OS-PAINT", "WC-ASSY"}, parts)
            ' The right-click toggle shows the sort that was applied.
            Assert.True(App.Ui(Function() F.tglSort.Checked))
        Finally
            My.Settings.SortByFileName = False
        End Try
    End Sub

    <Fact>
    Public Sub Settings_LockScrollsSwitchIsStoredAndLinksTheScrollBars()
        App.Compare("ASSY-100", "000200-000")
        ' The switch is found by name among the settings panel's controls.
        Dim lockSwitch = App.Ui(Function() CType(F.cmdSettingsBtn.Panel.UserControl("chkLockScroll"), ToggleSwitch))

        App.Ui(Sub() lockSwitch.IsOn = False)
        Assert.False(My.Settings.lockScrolls)
        App.Ui(Sub() lockSwitch.IsOn = True)
        Assert.True(My.Settings.lockScrolls)
        ' A settings change hands the trees' layout back to them when it is done.
        Assert.True(App.Ui(Function() F.treeListBOM.LayoutAutoResume AndAlso F.treeListWO.LayoutAutoResume))

        ' With the lock on, scrolling the BOM side moves the job side too.
        App.Ui(Sub()
                   F.pnlTreeLeftScroll.VerticalScroll.Value = 5
                   ' Setting Value does not raise the Scroll event, so the handler is invoked
                   ' directly.
                   App.Invoke("pnlTreeLeftScroll_Scroll", F.pnlTreeLeftScroll, Nothing)
               End Sub)
        Assert.Equal(App.Ui(Function() F.pnlTreeLeftScroll.VerticalScroll.Value), App.Ui(Function() F.pnlTreeRightScroll.VerticalScroll.Value))

        ' A wheel turn toward the user at the bottom keeps the other side at its bottom.
        App.Ui(Sub()
                   F.pnlTreeLeftScroll.VerticalScroll.Value = F.pnlTreeLeftScroll.VerticalScroll.Maximum
                   ' A wheel delta of -120 is one notch toward the user.
                   GetType(Control).GetMethod("OnMouseWheel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F.treeListBOM, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, -120)})
               End Sub)
        Assert.Equal(App.Ui(Function() F.pnlTreeRightScroll.VerticalScroll.Maximum), App.Ui(Function() F.pnlTreeRightScroll.VerticalScroll.Value))
    End Sub

    <Fact>
    Public Sub ColumnHeadersSwitch_ShowsAndHidesTheHeaderLabels()
        App.Compare("ASSY-100", "000200-000")
        ' The header labels are re-read on each call, so every check sees the current state.
        Dim headers = Function() App.Ui(Function() F.pnlColumnHeaderBOM.Controls.OfType(Of LabelControl).Select(Function(l) l.Text).ToList)
        Dim headerSwitch = App.Ui(Function() CType(F.cmdSettingsBtn.Panel.UserControl("chkHeaders"), ToggleSwitch))
        App.Ui(Sub() headerSwitch.IsOn = True)
        Assert.Contains("Qty", headers())
        App.Ui(Sub() headerSwitch.IsOn = False)
        Assert.Empty(headers())
        ' The headers are switched back on so later tests see the default.
        App.Ui(Sub() headerSwitch.IsOn = True)
    End Sub

    <Fact>
    Public Sub ColourKey_CloseButtonTurnsTheKeyOff()
        Dim keySwitch = App.Ui(Function() CType(F.cmdSettingsBtn.Panel.UserControl("chkKey"), ToggleSwitch))
        App.Ui(Sub() keySwitch.IsOn = True)
        ' The key panel grows over time, so the test waits, within a limit of 10, until it has
        ' height.
        App.WaitUntil(Function() F.pnlKey.Height > 0, 10)

        App.Ui(Sub() F.cmdCloseKey.PerformClick())
        Assert.False(My.Settings.showKey)
        App.WaitUntil(Function() F.pnlKey.Height = 0, 10)
        ' The key is switched back on for later tests.
        App.Ui(Sub() keySwitch.IsOn = True)
    End Sub

    <Fact>
    Public Sub Tooltip_ListsTheBomAndJobValuesOfAChangedLine()
        App.Compare("ASSY-100", "000200-000")
        ' SetupTooltip returns whether a tooltip is shown for the node.
        Dim shown = App.Ui(Function() CBool(App.Invoke("SetupTooltip", AppFixture.NodeOf(F.treeListWO, "BOLT-M6"))))
        Assert.True(shown)
        ' The tooltip control is the form's private field.
        Dim tip = CType(App.Field("_tooltipControl"), BOMTooltip)
        Dim texts = Function(flow As FlowLayoutPanel) App.Ui(Function() flow.Controls.Cast(Of Control).Select(Function(c) c.Text).ToList)
        Assert.Equal("BOLT-M6", App.Ui(Function() tip.lblPartNo.Text))
        ' The BOM side shows 40 and the job side 32 for the changed quantity.
        Assert.Contains("Qty: 40", texts(tip.FlowLeft))
        Assert.Contains("Qty: 32", texts(tip.FlowRight))

        ' Showing it again releases the lines of the last time.
        Dim shownBefore = App.Ui(Function() tip.FlowLeft.Controls(0))
        App.Ui(Function() App.Invoke("SetupTooltip", AppFixture.NodeOf(F.treeListWO, "BOLT-M6")))
        Assert.True(shownBefore.IsDisposed)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAStatusCell_AsksForPurchasingRights_WhichStayClosedWithoutTheMenu()
        App.Compare("ASSY-100", "000200-000")
        For Each rights In {"_userAccessPurch", "_userAccessJob"}
            ' Both rights are reset to NotSet, so the double-click has to ask for them.
            CType(App.Member(rights), Reflection.FieldInfo).SetValue(F, F_Main.AccessLevel.NotSet)
        Next
        App.Ui(Sub()
                   Dim node = AppFixture.NodeOf(F.treeListWO, "MOTOR-10")
                   Dim cell = F.treeListWO.ViewInfo.RowsInfo(node).Cells.Cast(Of DevExpress.XtraTreeList.ViewInfo.CellInfo).First(Function(c) c.Column.Name = "StatusWO")
                   ' The event arguments carry point 0,0. The stored last point, two pixels inside
                   ' the StatusWO cell, is what places the click on the status column.
                   CType(App.Member("_lastMousePoint"), Reflection.FieldInfo).SetValue(F, New Point(cell.Bounds.X + 2, cell.Bounds.Y + 2))
                   App.Invoke("treeListWO_DoubleClick", F.treeListWO, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
               End Sub)
        ' The ERP menu does not answer IPM 20100 here: rights are None and nothing is launched.
        App.WaitUntil(Function() App.Field("_userAccessPurch").ToString = "None" OrElse App.Field("_userAccessJob").ToString <> "NotSet", 60)
        Assert.Equal("None", App.Field("_userAccessPurch").ToString)
        Assert.Equal("NotSet", App.Field("_userAccessJob").ToString)
        ' The errors recorded by this expected rights failure are cleared from the shared fixture.
        App.Errors.Clear()
    End Sub

    <Fact>
    Public Sub OpenPurchaseOrderAndJob_BehindTheRightsCheck_HandTheLineToTheErp()
        App.Compare("ASSY-100", "000200-000")
        ' BOM is indexed by the node's NodeID to get the item behind that line.
        Dim item = App.Ui(Function() F.BOM(AppFixture.NodeOf(F.treeListWO, "MOTOR-10")("NodeID")))
        ' Each launch request is checked against this log in the temp folder.
        Dim log = Path.Combine(AppFixture.TempDir, "GSSTASK.log")

        ' Edit rights are set directly, so no rights query runs and the order opens in mode O.
        CType(App.Member("_userAccessPurch"), Reflection.FieldInfo).SetValue(F, F_Main.AccessLevel.Edit)
        App.Invoke("LaunchPOForItem", item)
        App.WaitUntil(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("PUR064GH: open purchase order P000200 in mode O"), 30)

        ' A purchase order is opened under the company asked for. The launcher takes one request at a time.
        Dim launcher = CType(GetType(F_Main).Assembly.GetType("BOM_WO_Compare.Sys100").GetField("bw", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), ComponentModel.BackgroundWorker)
        App.WaitUntil(Function() Not launcher.IsBusy, 30)
        ' Called with company XYZ and View rights, the order opens in mode V.
        Sys100.LaunchPurchasing("XYZ", "P000200", F_Main.AccessLevel.View)
        App.WaitUntil(Function() File.ReadAllText(log).Contains("PUR064GH: open purchase order P000200 in mode V (view only) for company XYZ"), 30)

        ' The job's suffix and its order line reach the ERP as fields of their own.
        Dim subItem = App.Ui(Function() F.BOM(AppFixture.NodeOf(F.treeListWO, "GASKET-22")("NodeID")))
        ' View rights give mode V for the job as well.
        CType(App.Member("_userAccessJob"), Reflection.FieldInfo).SetValue(F, F_Main.AccessLevel.View)
        App.WaitUntil(Function() Not launcher.IsBusy, 30)
        App.Invoke("LaunchJobForItem", subItem)
        ' GASKET-22 comes from suffix 001, so the work order is 000200-001 and its order line goes
        ' separately.
        App.WaitUntil(Function() File.ReadAllText(log).Contains("JB0010GI: open work order 000200-001 in mode V (view only) for company ABC, order line 0"), 30)
        For Each rights In {"_userAccessPurch", "_userAccessJob"}
            ' Rights are reset to NotSet so later tests start without them.
            CType(App.Member(rights), Reflection.FieldInfo).SetValue(F, F_Main.AccessLevel.NotSet)
        Next
    End Sub

    <Fact>
    Public Sub Keyboard_TabMovesToTheJobPicker_EnterCompares()
        App.Ui(Sub()
                   F.cboBOM.SelectedItem = F.cboBOM.Properties.Items.Cast(Of Object).First(Function(i) i.Part = "ASSY-200")
                   F.cboWO.SelectedItem = F.cboWO.Properties.Items.Cast(Of Object).First(Function(i) i.Job = "000300")
                   F.cboBOM.Focus()
                   ' The picker's key handler is invoked with Tab while the BOM picker has focus.
                   App.Invoke("cboBOM_KeyDown", F.cboBOM, New PreviewKeyDownEventArgs(Keys.Tab))
               End Sub)
        Assert.True(App.Ui(Function() F.cboWO.ContainsFocus))
        ' The same handler serves the job picker, where Enter starts the compare.
        App.Ui(Sub() App.Invoke("cboBOM_KeyDown", F.cboWO, New PreviewKeyDownEventArgs(Keys.Enter)))
        App.WaitUntilCompared()
        Assert.Equal("Comparing ASSY-200 to Job 000300-000", App.Ui(Function() F.lblTitle.Text))

        ' Text typed into the job picker is no job: Enter keeps the compare shown.
        App.Ui(Sub() F.cboWO.EditValue = "000999")
        App.Ui(Sub() App.Invoke("cboBOM_KeyDown", F.cboWO, New PreviewKeyDownEventArgs(Keys.Enter)))
        ' TreeFormatter is still set, so the last compare was not cleared.
        Assert.NotNull(F.TreeFormatter)
    End Sub
End Class
