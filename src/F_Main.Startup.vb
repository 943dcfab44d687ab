Imports System.ComponentModel
Imports gssComponents
Imports gssComponents.gsDx
Imports gssComponents.Controls.Messages
Imports gssComponents.Security
Imports System.Text
Imports System.Xml
Imports gssComponents.Classes
Imports gssComponents.Components
Imports gssComponents.Controls
Imports gssComponents.Settings
Imports gssComponents.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports System.Drawing
Imports gssComponents.Classes.ApplicationExtensions
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports BOM_WO_Compare.BOMFields
Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports System.Linq

Partial Public Class F_Main
    Inherits gssComponents.Forms.gssXtraForm

    'Main Form, which has essentially two parts:

    ' 1) The toolbar and header with the parts/wos to select as well as the label which displays toolbar
    '    information when hovered over a toolbar control

    ' 2) The main grid where information is displayed

#Region "Declarations"

    Private WithEvents FormHelper As New F_MainHelper
    Friend WithEvents pnlLoading As New gssLoadingPanel("Loading", "Please Wait...")

    Private dictBOMParts As New Dictionary(Of String, BOMItem)
    Private lJobs As New List(Of BOMItem)
    Private _bFromSettings As Boolean = False
    Private _bIsLoaded As Boolean = False
    Private _tooltipControl As New BOMTooltip

    Private _bUploadComplete As Boolean = False
    Private _bPartsUpdateComplete As Boolean = False

    Private FolderDownloads As New Guid("374DE290-123F-4565-9164-39C4925E467B")

    Private _userAccessPurch As AccessLevel = AccessLevel.NotSet
    Private _userAccessJob As AccessLevel = AccessLevel.NotSet

    Dim ptrEnable As New IntPtr(5555)
    Dim ptrDisable As New IntPtr(5556)

#End Region


    'Startup:

    'Constructor: calls InitializeComponent() and keeps the form within the primary screen
    'Initialize(): loads the fields, generates the layouts and loads the BOM and job lists
    'InitializeTreeLists(): initializes each tree list with its layout
    'SetupLoadingPanel(): adds and hides the loading panel
    'LoadBOMWO(): shows the loading panel and starts loading the selected BOM and WO

#Region "Startup"

    ''' <summary>
    ''' Runs once before any F_Main is created, so skins are enabled and the bonus skins registered
    ''' before the first form is skinned.
    ''' </summary>
    Shared Sub New()
        SkinManager.EnableFormSkins()
        SkinManager.EnableMdiFormSkins()
        DevExpress.UserSkins.BonusSkins.Register()
        SkinManager.EnableFormSkins()
        SkinManager.EnableMdiFormSkins()
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        If Me.Height > Screen.PrimaryScreen.WorkingArea.Height Then
            Me.Height = Screen.PrimaryScreen.WorkingArea.Height - 20
        End If
        If Me.Width > Screen.PrimaryScreen.WorkingArea.Width Then
            Me.Width = Screen.PrimaryScreen.WorkingArea.Width - 20
        End If
        If Me.Location.X + Me.Width > Screen.PrimaryScreen.WorkingArea.Width _
            OrElse Me.Location.Y + Me.Height > Screen.PrimaryScreen.WorkingArea.Height Then
            Me.StartPosition = FormStartPosition.CenterScreen
        End If
    End Sub

    ''' <summary>
    ''' LoadFields runs before GenerateLayouts, and the lists are filled last. This always returns
    ''' True, so failures surface only as exceptions.
    ''' </summary>
    Public Function Initialize() As Boolean
        BOMFields.LoadFields()
        M_Main.LayoutOpt.GenerateLayouts()
        dictBOMParts = GetBOMList()
        lJobs = GetJobList()
        Return True
    End Function


#End Region


#Region "Themes"

    'Reapply the picture button theme when the form is shown

    Private Sub F_Main_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' Assigning the current value back runs the Theme setter again.
        gssPictureButton.Theme = gssPictureButton.Theme
    End Sub

#End Region


#Region "Setup Treelists & Panels"


    Private Sub InitializeTreeLists()
        'Initialize each tree list with its layout
        treeListBOM.Initialize(BOMLayouts.Layouts.DualDetailBOM)
        treeListWO.Initialize(BOMLayouts.Layouts.DualDetailWO)
    End Sub

    Private Sub SetupLoadingPanel()
        'Add new loading panel and hide
        pnlLoading.ProgressBarVisible = False
        ' Sized to the form and anchored on all four sides, so the panel keeps covering the whole
        ' form when it is resized.
        pnlLoading.Size = New Size(Me.Width, Me.Height)
        pnlLoading.Location = New Point(0, 0)
        pnlLoading.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
        pnlLoading.BorderVisible = False
        Me.Controls.Add(pnlLoading)
        ' Keeps the panel above the trees so it covers them when shown.
        pnlLoading.BringToFront()
        HideLoading()
    End Sub


#End Region


#Region "General"

    Friend Sub Set_Theme()
    End Sub

#End Region


#Region "Load BOM and WO comparisons"

    Friend Sub LoadBOMWO(BOMPart As String, Quantity As Double, Job As String, JobSfx As String, DateDue As Date)

        ShowLoading(, "Loading Part " & BOMPart & "...")

        If _bIsLoaded Then

            'Disable the Report button; it is re-enabled when a new BOM/WO is selected
            cmdReport.Enabled = False

            ' Lets the disabled button and the loading panel repaint before the load starts.
            Application.DoEvents()

            'Clear existing BOMs
            BOM = Nothing
            TreeFormatter = Nothing

            LoadBOMWOAsync(BOMPart, Quantity, Job, JobSfx, DateDue)
        End If

    End Sub

    Private Sub BOMUpdate(sender As Object, e As BOMUpdateEventArgs) Handles BOM.Update
        'This is called when we get an update on our asynchronous BOM load
        If Me.pnlLoading.InvokeRequired Then
            Me.pnlLoading.Invoke(New BOMUpdate_Del(AddressOf BOMUpdate), New Object() {sender, e})
        Else
            If e.ShowOrHideLoading = BOMUpdateEventArgs.LoadingVisibility.ShowLoading Then
                ShowLoading()
            ElseIf e.ShowOrHideLoading = BOMUpdateEventArgs.LoadingVisibility.HideLoading Then
                HideLoading()
                ' After hiding, the progress and caption fields of the event are ignored.
                Exit Sub
            End If
            pnlLoading.ProgressBarVisible = e.ShowProgress
            If e.ShowProgress Then
                pnlLoading.ProgressBar.ProgressMode = e.ProgressMode
                '0 = determinate progress mode
                If e.ProgressMode = gssProgressBar.ProgressModes.Determinate Then
                    pnlLoading.ProgressBar.Minimum = e.Min
                    pnlLoading.ProgressBar.Maximum = e.Max
                    pnlLoading.ProgressBar.Value = e.Value
                End If
            End If
            pnlLoading.Caption = e.Title
            pnlLoading.Detail = e.Detail
        End If

    End Sub

#End Region


#Region "Get Lists (BOMs, WOs)"

    Private Function GetJobList(Optional PartName As String = "") As List(Of BOMItem)

        'Get the open jobs, optionally only those for the given part

        Dim lOpenJobs As New List(Of BOMItem)

        Dim results As DataSet
        ' DATE_DUE is read as a six-character MMDDYY string, and two-digit years below '78' become
        ' 20xx, the rest 19xx. For example '071524' gives 2024-07-15 and '120385' gives
        ' 1985-12-03.
        If PartName <> "" Then
            ' Single quotes in the part name are doubled so the name stays inside the SQL string
            ' literal. Only jobs with open quantity, an unset DATE_CLOSED and a BOM_MSTR row with
            ' SEQUENCE_BOM '0000' are returned.
            results = daCon.GetDataSet("select JOB, SUFFIX, JOB_HEADER.PART, JOB_HEADER.DESCRIPTION, QTY_ORDER, (QTY_ORDER-QTY_COMPLETED) as QTY_OPEN, Convert(Case when substring(DATE_DUE,5,2) < '78' Then '20' + substring(DATE_DUE,5,2) Else '19' + substring(DATE_DUE,5,2) end + '-' + substring(DATE_DUE,1,2) + '-' + substring(DATE_DUE,3,2), SQL_DATE) as DateDue from JOB_HEADER join BOM_MSTR on JOB_HEADER.PART=BOM_MSTR.PARENT where BOM_MSTR.SEQUENCE_BOM='0000' and QTY_OPEN>0 and DATE_CLOSED='000000' and JOB_HEADER.PART='" & PartName.Replace("'", "''") & "';")
        Else
            results = daCon.GetDataSet("select JOB, SUFFIX, JOB_HEADER.PART, JOB_HEADER.DESCRIPTION, QTY_ORDER, (QTY_ORDER-QTY_COMPLETED) as QTY_OPEN, Convert(Case when substring(DATE_DUE,5,2) < '78' Then '20' + substring(DATE_DUE,5,2) Else '19' + substring(DATE_DUE,5,2) end + '-' + substring(DATE_DUE,1,2) + '-' + substring(DATE_DUE,3,2), SQL_DATE) as DateDue from JOB_HEADER join BOM_MSTR on JOB_HEADER.PART=BOM_MSTR.PARENT where BOM_MSTR.SEQUENCE_BOM='0000' and QTY_OPEN>0 and DATE_CLOSED='000000';")
        End If

        For Each row As DataRow In results.Table.Rows
            lOpenJobs.Add(New BOMItem(row))
        Next
        Return lOpenJobs
    End Function

    Private Function GetBOMList() As Dictionary(Of String, BOMItem)

        Dim dictTempBOMList As New Dictionary(Of String, BOMItem)

        'Get list of parts with a BOM.
        Dim results As DataSet = daCon.GetDataSet("select Distinct PARENT as PART, Description from BOM_MSTR join BOM_ENG on BOM_MSTR.PARENT=BOM_ENG.PART where Sequence_BOM='0000' order by PARENT asc;")
        For Each row As DataRow In results.Table.Rows
            ' Keys are trimmed part numbers. Dictionary.Add throws if two rows trim to the same
            ' part, which DISTINCT over PARENT and Description does not exclude.
            dictTempBOMList.Add(row("PART").ToString.Trim, New BOMItem(row))
        Next
        Return dictTempBOMList

    End Function

#End Region


#Region "Formatting"

    Private Sub FormatGridHandler()
        Try
            TreeFormatter.FormatGrid()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub F_Main_SizeChanged(sender As Object, e As System.EventArgs) Handles MyBase.SizeChanged
        'Handle size changes by restarting the resize timer
        Try
            If _timerResize Is Nothing Then
                ' Assigning the WithEvents field hooks resizeTick to this timer's Tick.
                _timerResize = New Windows.Forms.Timer
                _timerResize.Interval = 250
            End If
            ' Each size change restarts the 250 ms timer, so FormatGrid runs once, 250 ms after
            ' the last change in a drag.
            _timerResize.Stop()
            _timerResize.Start()
        Catch ex As Exception

        End Try
    End Sub


    Private Sub resizeTick() Handles _timerResize.Tick
        'Handle a tick of the resize timer by reformatting the grid
        _timerResize.Stop()
        ' TreeFormatter is Nothing before the first load and while a new load is running.
        If TreeFormatter IsNot Nothing Then
            TreeFormatter.FormatGrid()
        End If
    End Sub

#End Region


#Region "Selections"

    Private Sub cmdGo_Click(sender As Object, e As System.EventArgs) Handles cmdGo.Click
        'Load BOM, once both pickers hold one of their items (not nothing, not typed text)
        If TypeOf cboWO.SelectedItem Is BOMItem AndAlso TypeOf cboBOM.SelectedItem Is BOMItem Then
            ResetUIClear()
            LoadBOMWO(DirectCast(cboBOM.SelectedItem, BOMItem).Part, DirectCast(cboWO.SelectedItem, BOMItem).Quantity, DirectCast(cboWO.SelectedItem, BOMItem).Job, DirectCast(cboWO.SelectedItem, BOMItem).Suffix, DirectCast(cboWO.SelectedItem, BOMItem).DateDue)
        End If
    End Sub

    Private Function GetDownloadFolder() As String

        ' Stays empty if the shell call throws.
        Dim default_download_path = ""
        Try
            ' The shell call fills this 128-character buffer with the folder path.
            Dim sb As New System.Text.StringBuilder(128)
            SHGetKnownFolderPath(FolderDownloads, 0, IntPtr.Zero, sb)
            default_download_path = sb.ToString
        Catch ex As Exception

        End Try

        Return default_download_path

    End Function


    Private Sub cboBOM_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboBOM.SelectedIndexChanged
        'Update WO cbo options to only be those associated with current BOM
        If cboBOM.SelectedItem.ToString <> "" AndAlso Not _bChangingCbo AndAlso cboBOM.SelectedItem.GetType Is GetType(BOMItem) Then
            ' _bChangingCbo stops the two combo handlers from re-triggering each other. Setting
            ' cboWO.EditValue here, or cboBOM.EditValue in the WO handler, raises the other
            ' combo's events while the flag is set.
            _bChangingCbo = True
            lJobs = GetJobList(DirectCast(cboBOM.SelectedItem, BOMItem).Part)
            Me.cboWO.EditValue = ""
            cboWO.Size = New Size(102, 24)
            cboWO.Properties.Items.Clear()
            cboWO.Properties.Items.AddRange(lJobs)
            If cboWO.SelectedItem.ToString <> "" AndAlso cboBOM.SelectedItem.ToString <> "" Then
                cmdReport.Enabled = True
            End If
            _bChangingCbo = False
        End If
        SetTitleText()
        SetDetailText()
    End Sub

    Private Sub cboWO_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboWO.SelectedIndexChanged
        'Change BOM cbo to match the BOM of the selected WO
        If cboWO.SelectedItem.ToString <> "" AndAlso Not _bChangingCbo AndAlso cboWO.SelectedItem.GetType Is GetType(BOMItem) Then
            _bChangingCbo = True
            _qtySelectedWO = DirectCast(cboWO.SelectedItem, BOMItem).Quantity
            SetDetailText()
            ' Keys were trimmed in GetBOMList, so the lookup matches the trimmed part. A part
            ' with no BOM in the list leaves the BOM picker as it is.
            If dictBOMParts.ContainsKey(DirectCast(cboWO.SelectedItem, BOMItem).Part.Trim) Then
                cboBOM.EditValue = dictBOMParts(DirectCast(cboWO.SelectedItem, BOMItem).Part.Trim)
            End If
            If cboWO.SelectedItem.ToString <> "" AndAlso cboBOM.SelectedItem.ToString <> "" Then
                cmdReport.Enabled = True
            End If
            _bChangingCbo = False
        End If
        SetTitleText()
        SetDetailText()
    End Sub

#End Region


#Region "User Actions (scrolling, sizing, key presses)"

    Private Sub pnlTreeLeftScroll_Scroll(sender As Object, e As DevExpress.XtraEditors.XtraScrollEventArgs) Handles pnlTreeLeftScroll.Scroll
        'If the user setting is set to lock scrolls, make trees scroll together
        If My.Settings.lockScrolls Then
            pnlTreeRightScroll.VerticalScroll.Value = pnlTreeLeftScroll.VerticalScroll.Value
        End If
    End Sub

    Private Sub pnlTreeRightScroll_Scroll(sender As Object, e As DevExpress.XtraEditors.XtraScrollEventArgs) Handles pnlTreeRightScroll.Scroll
        'If the user setting is set to lock scrolls, make trees scroll together
        If My.Settings.lockScrolls Then
            pnlTreeLeftScroll.VerticalScroll.Value = pnlTreeRightScroll.VerticalScroll.Value
        End If
    End Sub

    Private Sub cboBOM_KeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles cboBOM.PreviewKeyDown, cboWO.PreviewKeyDown, cmdGo.PreviewKeyDown
        'Tab through controls and click cmdGo when enter key is pressed
        If e.KeyCode = Keys.Tab Then
            Select Case sender.name
                Case cboBOM.Name
                    cboWO.Focus()
                Case cboWO.Name
                    cmdGo.Focus()
                Case cmdGo.Name
                    cboBOM.Focus()
            End Select
            ' Marking Tab as an input key keeps the default tab order from moving focus a second
            ' time. The only cycle is cboBOM, then cboWO, then cmdGo.
            e.IsInputKey = True
            Exit Sub
        End If
        If e.KeyCode = Keys.Enter Then
            cmdGo.PerformClick()
        End If
    End Sub

    Private Sub cboWO_EditValueChanged(sender As DevExpress.XtraEditors.ComboBoxEdit, e As System.EventArgs) Handles cboBOM.EditValueChanged, cboWO.EditValueChanged
        'Resize the combo box to fit its text

        'When the text is cleared, shrink the combo box; when the BOM is cleared, reload all open jobs
        If sender.Text = "" Then
            sender.Width = 114
            ' Clearing the BOM reloads every open job into cboWO. The flag is set so the WO
            ' handlers do not push a BOM back.
            If sender Is cboBOM Then
                _bChangingCbo = True
                lJobs = GetJobList()
                Me.cboWO.EditValue = ""
                cboWO.Size = New Size(102, 24)
                cboWO.Properties.Items.Clear()
                cboWO.Properties.Items.AddRange(lJobs)
                _bChangingCbo = False
            End If
        Else

            ' Caps cboBOM at the inner width of its header container so the measured width below
            ' cannot push it past the panel.
            cboBOM.MaximumSize = New Size((pnlBOMHeaderSelectContainer.Width - pnlBOMHeaderSelectContainer.Padding.Left) - pnlBOMHeaderSelectContainer.Padding.Right(), 24)

            'Resizing sender based on selection
            Dim strLength As SizeF
            Using g As Graphics = CreateGraphics()
                strLength = g.MeasureString(sender.Text, sender.Font)
            End Using
            ' The 21 pixels added to the measured text width leave room beyond the text itself.
            sender.Width = strLength.Width + 21
        End If

        'Clear the quantity label when no part/job item is selected
        If sender.SelectedItem.GetType IsNot GetType(BOMItem) Then
            lblQty.Text = ""
        End If

    End Sub

#End Region


#Region "Right Click Menu"

    Private Sub chkShowDifferences_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles chkShowDifferences.CheckedChanged
        'Handle showing/hiding differences of existent elements
        'Note: the item might not be shown if it is new - this shows/hides differing items
        'based on what is shown (due to it not existing or appearance/disappearance
        'of elements) + modifications to elements
        If Not _bFromSettings Then
            DirectCast(cmdSettingsBtn.Panel.UserControl("chkDifferences"), DevExpress.XtraEditors.ToggleSwitch).IsOn = DirectCast(sender, DevExpress.XtraBars.BarToggleSwitchItem).Checked
            Me.mnuRightClick.HidePopup()
        End If
    End Sub

    Private Sub tglSort_CheckedChanged(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles tglSort.CheckedChanged
        'Handle re-sequencing grid. The flag bFromSettings tells this function if it is being invoked by the settings or the toggle switch,
        'as one will change the value of the other, and we don't want another resequence call then happening.
        If Not _bFromSettings Then
            DirectCast(cmdSettingsBtn.Panel.UserControl("chkSortBySeq"), DevExpress.XtraEditors.ToggleSwitch).IsOn = DirectCast(sender, DevExpress.XtraBars.BarToggleSwitchItem).Checked
            Me.mnuRightClick.HidePopup()
        End If
    End Sub

    Private Sub treeList_Click(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles treeListBOM.Click, treeListWO.Click
        'Show the right click
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.mnuRightClick.ShowPopup(Cursor.Position)
        End If
    End Sub

    Private Sub cmdShowDifferences_ItemClick(sender As System.Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles cmdShowDifferences.ItemClick
        ' ApplyVisibility runs with layout suspended and auto-resume off. Both flags are restored
        ' afterwards, LayoutSuspended first. Before the first compare there is nothing to show.
        If TreeFormatter Is Nothing Then Exit Sub
        TreeFormatter.LayoutSuspended = True
        TreeFormatter.LayoutAutoResume = False
        TreeFormatter.ApplyVisibility()
        Me.mnuRightClick.HidePopup()
        TreeFormatter.LayoutSuspended = False
        TreeFormatter.LayoutAutoResume = True
    End Sub

#End Region


End Class
