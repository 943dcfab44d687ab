' Handles the main form's user commands. Double-clicking a cell in the work-order tree opens
' either purchasing or the job screen for that row's BOM item. Two ribbon commands build and open
' the comparison report. Access for each target is looked up once through F_IPM.SendIPMText and
' cached in _userAccessPurch or _userAccessJob. Each slow step shows a popup with a marquee bar,
' runs its work on a pool thread through Await, then hides the popup back on the UI thread.
Imports gssComponents
Imports gssComponents.Icons.gssIcons
Imports gssComponents.Forms
Imports gssComponents.Popups
Imports gssComponents.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraBars
Imports BOM_WO_Compare.M_Main
Imports BOM_WO_Compare.M_BIR
Imports BOM_WO_Compare.BOMHelper

Partial Public Class F_Main
    Inherits gssComponents.Forms.gssXtraForm

#Region " Enumerations "
    Private Delegate Sub BOMUpdate_Del(sender As Object, e As BOMUpdateEventArgs)
    Private Delegate Sub ResetUIClear_Del()
    Private Delegate Sub HideLoading_Del()
    Private Delegate Sub ShowLoading_Del(Caption As String, Detail As String)
    Private Delegate Sub ClearFiles_Del()
    Public Enum MenuCommands
        MF_ENABLED = &H0
        MF_GRAYED = &H1
        MF_DISABLED = &H2
        MF_SEPARATOR = &H800
    End Enum
    ''' <summary>
    ''' NotSet means the level has not been queried yet, so the lookup runs at most once per target;
    ''' None is the cached result when neither check returns 1.
    ''' </summary>
    Public Enum AccessLevel
        NotSet
        None
        View
        Edit
    End Enum
#End Region

    Private Async Sub treeListWO_DoubleClick(sender As Object, e As MouseEventArgs) Handles treeListWO.DoubleClick
        ' The hit test uses the stored _lastMousePoint rather than the event's arguments, and
        ' sender is late-bound, so CalcHitInfo is resolved at run time on the tree list.
        Dim hi = CType(sender.CalcHitInfo(_lastMousePoint), DevExpress.XtraTreeList.TreeListHitInfo)
        If hi.HitInfoType = DevExpress.XtraTreeList.HitInfoType.Cell Then
            ' The row's NodeID cell value is the key into BOM, so every double-clicked cell of a
            ' row maps to the same BOMNode.
            Dim item = BOM(hi.Node("NodeID"))

            ' Only the PO and StatusWO columns open purchasing; every other cell in the tree opens
            ' the job instead.
            If hi.Column.Name = "POWO" OrElse hi.Column.Name = "StatusWO" Then

                If _userAccessPurch = AccessLevel.NotSet Then
                    ' Setting None before querying means that a user who fails both checks is
                    ' cached as None and never queried again.
                    _userAccessPurch = AccessLevel.None
                    ' The edit check runs first, and the view check runs only when it does not
                    ' return 1; the reply is converted with CDbl and compared to 1.
                    If CDbl(F_IPM.SendIPMText(20100, "BOM_WO_Compare.exe",
                                        {uApp.DefaultCoCode, uApp.User, 265, 1}, -1, -1)) = 1 Then
                        _userAccessPurch = AccessLevel.Edit
                    ElseIf CDbl(F_IPM.SendIPMText(20100, "BOM_WO_Compare.exe",
                                        {uApp.DefaultCoCode, uApp.User, 266, 0}, -1, -1)) = 1 Then
                        _userAccessPurch = AccessLevel.View
                    End If
                End If

                ' Edit and View both permit launching; only None blocks it and shows nothing.
                If _userAccessPurch <> AccessLevel.None Then
                    Dim Notice As New gssPopupMessage("Launching Purchasing", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.Source_Purchasing, True)
                    Dim OpenProgress As New gssProgressBar With {
                        .ProgressMode = gssProgressBar.ProgressModes.Marquee,
                        .Caption = "Loading PO " + item.PropertiesWO(BOMHelper.FieldCols.PO),
                        .CaptionMode = gssProgressBar.CaptionModes.PercentCaption,
                        .BarHeight = 14}
                    Notice.AddProgress(OpenProgress, False, True)
                    popupController.AddMessage(Notice, True)


                    ' The launch runs off the UI thread so the popup keeps animating, and
                    ' execution resumes on the UI thread to hide the notice.
                    Await Task.Run(Function() LaunchPOForItem(item))

                    Notice.HideMessage()
                End If
            Else

                If _userAccessJob = AccessLevel.NotSet Then
                    ' The job path follows the same once-only, edit-then-view lookup as
                    ' purchasing, with its own cached field.
                    _userAccessJob = AccessLevel.None
                    If CDbl(F_IPM.SendIPMText(20100, "BOM_WO_Compare.exe",
                                       {uApp.DefaultCoCode, uApp.User, 527, 1}, -1, -1)) = 1 Then
                        _userAccessJob = AccessLevel.Edit
                    ElseIf CDbl(F_IPM.SendIPMText(20100, "BOM_WO_Compare.exe",
                                        {uApp.DefaultCoCode, uApp.User, 536, 0}, -1, -1)) = 1 Then
                        _userAccessJob = AccessLevel.View
                    End If
                End If
                ' As with purchasing, Edit or View permits opening the job.
                If _userAccessJob <> AccessLevel.None Then
                    Dim Notice As New gssPopupMessage("Launching Work Orders", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.JobEstimate, True)
                    Dim OpenProgress As New gssProgressBar With {
                        .ProgressMode = gssProgressBar.ProgressModes.Marquee,
                        .Caption = "Loading Job " + item.PropertiesWO(BOMHelper.FieldCols.Job),
                        .CaptionMode = gssProgressBar.CaptionModes.PercentCaption,
                        .BarHeight = 14}
                    Notice.AddProgress(OpenProgress, False, True)
                    popupController.AddMessage(Notice, True)

                    Await Task.Run(Function() LaunchJobForItem(item))
                    Notice.HideMessage()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps LaunchPurchasingAsync with the item's PO value so it can run inside Task.Run,
    ''' returning that call's Boolean result.
    ''' </summary>
    Private Function LaunchPOForItem(item As BOMNode) As Boolean
        Return LaunchPurchasingAsync(item.PropertiesWO(BOMHelper.FieldCols.PO))
    End Function

    ''' <summary>
    ''' Passes both the job and suffix values of the item to LaunchJobAsync.
    ''' </summary>
    Private Function LaunchJobForItem(item As BOMNode) As Boolean
        Return LaunchJobAsync(item.PropertiesWO(BOMHelper.FieldCols.Job), item.PropertiesWO(BOMHelper.FieldCols.Suffix))
    End Function

    ''' <summary>
    ''' Full report: ONLYCHANGES is 0, so the report is not limited to changes.
    ''' </summary>
    Private Async Sub cmdFullReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdFullReport.ItemClick
        Dim Notice As New gssPopupMessage("BOM to WO Compare", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.PurchaseOrderNew, True)
        Notice.AddMessage("Preparing report, please wait...", False, "", Nothing, gssPopupMessage.TextType.Normal)

        Dim Progress As New gssProgressBar With {
        .ProgressMode = gssProgressBar.ProgressModes.Marquee,
        .ShowProgressMode = gssProgressBar.ShowProgressModes.None,
        .BarHeight = 12}
        Notice.AddControl(Progress, True, False, True)

        popupController.AddMessage(Notice, False)

        ' The run id tags the rows written by PrepareReportTable, and the same id goes to the
        ' report as RUNID so it reads only this run.
        Dim biRunId = M_BIR.GetBIRunID()

        ' The table must be fully filled before the report opens, so the preparation is awaited
        ' before launching.
        Await Task.Run(Function() BOM.PrepareReportTable(biRunId))

        LaunchReportByFilename("BOMWOCOMPARE_4849.rpt", biRunId,
                               New BIParam With {
            .ParamName = "ONLYCHANGES",
            .ParamValue = 0
        },
            New BIParam With {
            .ParamName = "RUNID",
            .ParamValue = biRunId
        })

        Notice.HideMessage()
    End Sub

    ''' <summary>
    ''' Identical to the full report except that ONLYCHANGES is 1, sending the same report file and
    ''' run id.
    ''' </summary>
    Private Async Sub cmdChangesReport_ItemClick(sender As Object, e As ItemClickEventArgs) Handles cmdChangesReport.ItemClick
        Dim Notice As New gssPopupMessage("BOM to WO Compare", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.PurchaseOrderNew, True)
        Notice.AddMessage("Preparing report, please wait...", False, "", Nothing, gssPopupMessage.TextType.Normal)

        Dim Progress As New gssProgressBar With {
        .ProgressMode = gssProgressBar.ProgressModes.Marquee,
        .ShowProgressMode = gssProgressBar.ShowProgressModes.None,
        .BarHeight = 12}
        Notice.AddControl(Progress, True, False, True)

        popupController.AddMessage(Notice, False)

        Dim biRunId = M_BIR.GetBIRunID()

        Await Task.Run(Function() BOM.PrepareReportTable(biRunId))

        LaunchReportByFilename("BOMWOCOMPARE_4849.rpt", biRunId,
                               New BIParam With {
            .ParamName = "ONLYCHANGES",
            .ParamValue = 1
        },
            New BIParam With {
            .ParamName = "RUNID",
            .ParamValue = biRunId
        })

        Notice.HideMessage()
    End Sub

End Class
