Imports gssComponents.Forms
Imports gssComponents.Controls
Imports gssComponents.Colors.Colors
Imports gssComponents.Icons.gssIcons

Partial Class F_Main
    Inherits gssXtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_Main))
        Me.mnuRightClick = New DevExpress.XtraBars.PopupMenu(Me.components)
        Me.cmdExpandAll = New DevExpress.XtraBars.BarButtonItem()
        Me.cmdCollapseAll = New DevExpress.XtraBars.BarButtonItem()
        Me.cmdShowDifferences = New DevExpress.XtraBars.BarButtonItem()
        Me.chkShowDifferences = New DevExpress.XtraBars.BarToggleSwitchItem()
        Me.tglSort = New DevExpress.XtraBars.BarToggleSwitchItem()
        Me.BarManager1 = New DevExpress.XtraBars.BarManager(Me.components)
        Me.barDockControlTop = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlBottom = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlLeft = New DevExpress.XtraBars.BarDockControl()
        Me.barDockControlRight = New DevExpress.XtraBars.BarDockControl()
        Me.cmdFullReport = New DevExpress.XtraBars.BarButtonItem()
        Me.cmdChangesReport = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.pnlHeader = New gssComponents.Controls.gssShadowPanel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblDetail = New DevExpress.XtraEditors.LabelControl()
        Me.lblQty = New DevExpress.XtraEditors.LabelControl()
        Me.cmdReport = New gssComponents.Controls.gssPictureButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.cmdSettingsBtn = New gssComponents.Settings.gssSettingsButton()
        Me.pnlContentContainer = New DevExpress.XtraEditors.PanelControl()
        Me.pnlMainContainer = New DevExpress.XtraEditors.PanelControl()
        Me.pnlContentScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.pnlSplitMain = New DevExpress.XtraEditors.SplitContainerControl()
        Me.pnlTreeLeftScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.treeListBOM = New gssTreeList()
        Me.pnlHeaderBOMContainer = New DevExpress.XtraEditors.PanelControl()
        Me.pnlColumnHeaderBOM = New gssComponents.Controls.gssPanel()
        Me.pnlBOMHeaderSelectContainer = New System.Windows.Forms.Panel()
        Me.cboBOM = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.pnlRightContainer = New System.Windows.Forms.Panel()
        Me.pnlTreeRightScroll = New DevExpress.XtraEditors.XtraScrollableControl()
        Me.treeListWO = New gssTreeList()
        Me.RepositoryItemToggleSwitch2 = New DevExpress.XtraEditors.Repository.RepositoryItemToggleSwitch()
        Me.pnlHeaderWOContainer = New DevExpress.XtraEditors.PanelControl()
        Me.pnlColumnHeaderWO = New gssComponents.Controls.gssPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmdGo = New gssComponents.Controls.gssPictureButton()
        Me.cboWO = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.pnlKey = New DevExpress.XtraEditors.PanelControl()
        Me.pnlKeyContent = New gssComponents.Controls.gssPanel()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.cmdCloseKey = New gssComponents.Controls.gssPictureButton()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKey2 = New DevExpress.XtraEditors.LabelControl()
        Me.lblKey1 = New DevExpress.XtraEditors.LabelControl()
        Me.DefaultLookAndFeel1 = New DevExpress.LookAndFeel.DefaultLookAndFeel(Me.components)
        Me.mnuReport = New DevExpress.XtraBars.PopupMenu(Me.components)
        CType(Me.mnuRightClick, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdSettingsBtn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdSettingsBtn.Panel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlContentContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContentContainer.SuspendLayout()
        CType(Me.pnlMainContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMainContainer.SuspendLayout()
        Me.pnlContentScroll.SuspendLayout()
        CType(Me.pnlSplitMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSplitMain.SuspendLayout()
        Me.pnlTreeLeftScroll.SuspendLayout()
        CType(Me.treeListBOM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlHeaderBOMContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeaderBOMContainer.SuspendLayout()
        Me.pnlColumnHeaderBOM.SuspendLayout()
        Me.pnlBOMHeaderSelectContainer.SuspendLayout()
        CType(Me.cboBOM.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRightContainer.SuspendLayout()
        Me.pnlTreeRightScroll.SuspendLayout()
        CType(Me.treeListWO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemToggleSwitch2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlHeaderWOContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeaderWOContainer.SuspendLayout()
        Me.pnlColumnHeaderWO.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.cboWO.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlKey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlKey.SuspendLayout()
        Me.pnlKeyContent.SuspendLayout()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuReport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnuRightClick
        '
        Me.mnuRightClick.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmdExpandAll), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdCollapseAll), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdShowDifferences), New DevExpress.XtraBars.LinkPersistInfo(Me.chkShowDifferences), New DevExpress.XtraBars.LinkPersistInfo(Me.tglSort)})
        Me.mnuRightClick.Manager = Me.BarManager1
        Me.mnuRightClick.MenuAppearance.AppearanceMenu.Normal.BackColor = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.AppearanceMenu.Normal.BackColor2 = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.AppearanceMenu.Normal.Options.UseBackColor = True
        Me.mnuRightClick.MenuAppearance.HeaderItemAppearance.BackColor = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.HeaderItemAppearance.BackColor2 = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.HeaderItemAppearance.Options.UseBackColor = True
        Me.mnuRightClick.MenuAppearance.MenuBar.BackColor = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.MenuBar.BackColor2 = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.MenuBar.Options.UseBackColor = True
        Me.mnuRightClick.MenuAppearance.MenuCaption.BackColor = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.MenuCaption.BackColor2 = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.MenuCaption.Options.UseBackColor = True
        Me.mnuRightClick.MenuAppearance.SideStrip.BackColor = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.SideStrip.BackColor2 = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.SideStrip.Options.UseBackColor = True
        Me.mnuRightClick.MenuAppearance.SideStripNonRecent.BackColor = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.SideStripNonRecent.BackColor2 = System.Drawing.Color.White
        Me.mnuRightClick.MenuAppearance.SideStripNonRecent.Options.UseBackColor = True
        Me.mnuRightClick.Name = "mnuRightClick"
        '
        'cmdExpandAll
        '
        Me.cmdExpandAll.Caption = "Expand All"
        Me.cmdExpandAll.Glyph = CType(resources.GetObject("cmdExpandAll.Glyph"), System.Drawing.Image)
        Me.cmdExpandAll.Id = 7
        Me.cmdExpandAll.LargeGlyph = CType(resources.GetObject("cmdExpandAll.LargeGlyph"), System.Drawing.Image)
        Me.cmdExpandAll.Name = "cmdExpandAll"
        '
        'cmdCollapseAll
        '
        Me.cmdCollapseAll.Caption = "Collapse All"
        Me.cmdCollapseAll.Glyph = My.Resources.Resources.collapse_glyph
        Me.cmdCollapseAll.Id = 8
        Me.cmdCollapseAll.Name = "cmdCollapseAll"
        '
        'cmdShowDifferences
        '
        Me.cmdShowDifferences.Caption = "Expand Changes"
        Me.cmdShowDifferences.Glyph = CType(resources.GetObject("cmdShowDifferences.Glyph"), System.Drawing.Image)
        Me.cmdShowDifferences.Id = 9
        Me.cmdShowDifferences.LargeGlyph = CType(resources.GetObject("cmdShowDifferences.LargeGlyph"), System.Drawing.Image)
        Me.cmdShowDifferences.Name = "cmdShowDifferences"
        '
        'chkShowDifferences
        '
        Me.chkShowDifferences.Caption = "Show Only Changes"
        Me.chkShowDifferences.Glyph = CType(resources.GetObject("chkShowDifferences.Glyph"), System.Drawing.Image)
        Me.chkShowDifferences.Id = 10
        Me.chkShowDifferences.LargeGlyph = CType(resources.GetObject("chkShowDifferences.LargeGlyph"), System.Drawing.Image)
        Me.chkShowDifferences.Name = "chkShowDifferences"
        '
        'tglSort
        '
        Me.tglSort.Caption = "Sort by Filename"
        Me.tglSort.Glyph = CType(resources.GetObject("tglSort.Glyph"), System.Drawing.Image)
        Me.tglSort.Id = 18
        Me.tglSort.LargeGlyph = CType(resources.GetObject("tglSort.LargeGlyph"), System.Drawing.Image)
        Me.tglSort.Name = "tglSort"
        '
        'BarManager1
        '
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.cmdExpandAll, Me.cmdCollapseAll, Me.cmdShowDifferences, Me.chkShowDifferences, Me.tglSort, Me.cmdFullReport, Me.cmdChangesReport})
        Me.BarManager1.MaxItemId = 21
        '
        'barDockControlTop
        '
        Me.barDockControlTop.CausesValidation = False
        Me.barDockControlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.barDockControlTop.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlTop.Size = New System.Drawing.Size(1022, 0)
        '
        'barDockControlBottom
        '
        Me.barDockControlBottom.CausesValidation = False
        Me.barDockControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barDockControlBottom.Location = New System.Drawing.Point(0, 767)
        Me.barDockControlBottom.Size = New System.Drawing.Size(1022, 0)
        '
        'barDockControlLeft
        '
        Me.barDockControlLeft.CausesValidation = False
        Me.barDockControlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.barDockControlLeft.Location = New System.Drawing.Point(0, 0)
        Me.barDockControlLeft.Size = New System.Drawing.Size(0, 767)
        '
        'barDockControlRight
        '
        Me.barDockControlRight.CausesValidation = False
        Me.barDockControlRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.barDockControlRight.Location = New System.Drawing.Point(1022, 0)
        Me.barDockControlRight.Size = New System.Drawing.Size(0, 767)
        '
        'cmdFullReport
        '
        Me.cmdFullReport.Caption = "Export full report"
        Me.cmdFullReport.Id = 19
        Me.cmdFullReport.Name = "cmdFullReport"
        '
        'cmdChangesReport
        '
        Me.cmdChangesReport.Caption = "Export report with changes only"
        Me.cmdChangesReport.Id = 20
        Me.cmdChangesReport.Name = "cmdChangesReport"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 747)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Nothing
        Me.RibbonStatusBar.Size = New System.Drawing.Size(1022, 20)
        Me.RibbonStatusBar.Visible = False
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderColor = System.Drawing.Color.FromArgb(CType(CType(49, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(122, Byte), Integer))
        Me.pnlHeader.BorderSize = New System.Windows.Forms.Padding(1)
        Me.pnlHeader.BorderVisible = False
        Me.pnlHeader.ContentBackColor = System.Drawing.Color.FromArgb(CType(CType(82, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.pnlHeader.ContentGSSColor = gssComponents.Colors.Colors.ColorCodes.GSSBlue
        Me.pnlHeader.ContentOffset = New System.Windows.Forms.Padding(0)
        Me.pnlHeader.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlHeader.Controls.Add(Me.cmdReport)
        Me.pnlHeader.Controls.Add(Me.Panel1)
        Me.pnlHeader.Controls.Add(Me.PictureBox1)
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Controls.Add(Me.cmdSettingsBtn)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(10, 7, 10, 7)
        Me.pnlHeader.ShadowColor = System.Drawing.Color.Black
        Me.pnlHeader.ShadowOffset = New System.Windows.Forms.Padding(0)
        Me.pnlHeader.ShadowOpacity = 0.3R
        Me.pnlHeader.ShadowSize = 5
        Me.pnlHeader.Size = New System.Drawing.Size(1022, 64)
        Me.pnlHeader.TabIndex = 2
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(82, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.FlowLayoutPanel1.Controls.Add(Me.lblDetail)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblQty)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(74, 33)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(871, 28)
        Me.FlowLayoutPanel1.TabIndex = 1000000
        '
        'lblDetail
        '
        Me.lblDetail.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetail.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblDetail.Location = New System.Drawing.Point(3, 3)
        Me.lblDetail.Name = "lblDetail"
        Me.lblDetail.Size = New System.Drawing.Size(160, 17)
        Me.lblDetail.TabIndex = 2
        Me.lblDetail.Text = "Please Select a BOM and Job"
        '
        'lblQty
        '
        Me.lblQty.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQty.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblQty.Location = New System.Drawing.Point(169, 3)
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(0, 17)
        Me.lblQty.TabIndex = 3
        '
        'cmdReport
        '
        Me.cmdReport.BackColor = System.Drawing.Color.Transparent
        Me.cmdReport.BadgeColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.cmdReport.BadgeCount = 0
        Me.cmdReport.BadgeFont = New System.Drawing.Font("Segoe UI", 7.25!)
        Me.cmdReport.ButtonTheme = gssComponents.Controls.gssPictureButton.Themes.Mint
        Me.cmdReport.ButtonType = gssComponents.Controls.gssPictureButton.ButtonTypes.ImageTextDefaultToolbar
        Me.cmdReport.CustomButtonCode = gssComponents.Icons.gssIcons.IconImage.ExportFileCSV
        Me.cmdReport.CustomButtonColorDisabled = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(180, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.cmdReport.CustomButtonColorOver = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.cmdReport.CustomButtonColorUp = System.Drawing.Color.White
        Me.cmdReport.CustomButtonSize = New System.Drawing.Size(30, 30)
        Me.cmdReport.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdReport.Enabled = False
        Me.cmdReport.Location = New System.Drawing.Point(948, 7)
        Me.cmdReport.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdReport.Name = "cmdReport"
        Me.cmdReport.ShowBadgeMode = gssComponents.Controls.gssPictureButton.ShowBadgeModes.NeverShow
        Me.cmdReport.Size = New System.Drawing.Size(32, 50)
        Me.cmdReport.TabIndex = 0
        Me.cmdReport.TabStop = False
        Me.cmdReport.ToolTipText = "Save as CSV"
        Me.cmdReport.ToolTipTitle = "Save as CSV"
        Me.cmdReport.UseCustomTip = True
        Me.cmdReport.UseDefaultTheme = False
        Me.cmdReport.VisbileFocusCues = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(980, 7)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(5, 50)
        Me.Panel1.TabIndex = 7
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox1.Image = My.Resources.Resources.bom_compare_header_2
        Me.PictureBox1.Location = New System.Drawing.Point(10, 7)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(46, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Appearance.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(62, 7)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(199, 25)
        Me.lblTitle.TabIndex = 999999
        Me.lblTitle.Text = "No BOM or Job Loaded"
        '
        'cmdSettingsBtn
        '
        Me.cmdSettingsBtn.BadgeColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.cmdSettingsBtn.BadgeCount = 0
        Me.cmdSettingsBtn.BadgeFont = New System.Drawing.Font("Segoe UI", 7.25!)
        Me.cmdSettingsBtn.ButtonTheme = gssComponents.Controls.gssPictureButton.Themes.BlueishGrey
        Me.cmdSettingsBtn.ButtonType = gssComponents.Controls.gssPictureButton.ButtonTypes.Settings
        Me.cmdSettingsBtn.CustomButtonCode = gssComponents.Icons.gssIcons.IconImage.NoImage
        Me.cmdSettingsBtn.CustomButtonColorDisabled = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.cmdSettingsBtn.CustomButtonColorOver = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.cmdSettingsBtn.CustomButtonColorUp = System.Drawing.Color.White
        Me.cmdSettingsBtn.CustomButtonSize = New System.Drawing.Size(24, 24)
        Me.cmdSettingsBtn.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdSettingsBtn.Location = New System.Drawing.Point(985, 7)
        Me.cmdSettingsBtn.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdSettingsBtn.Name = "cmdSettingsBtn"
        '
        'cmdSettingsBtn.Panel
        '
        Me.cmdSettingsBtn.Panel.Location = New System.Drawing.Point(0, 0)
        Me.cmdSettingsBtn.Panel.Name = "SettingsPanel"
        Me.cmdSettingsBtn.Panel.PanelControl = Nothing
        Me.cmdSettingsBtn.Panel.PanelMode = gssComponents.Settings.gssSettingsPanel.PanelModes.Settings
        Me.cmdSettingsBtn.Panel.ProgramName = ""
        Me.cmdSettingsBtn.Panel.ScreenName = ""
        Me.cmdSettingsBtn.Panel.SettingsContainer.AutoScroll = True
        Me.cmdSettingsBtn.Panel.SettingsContainer.BackColor = System.Drawing.Color.White
        Me.cmdSettingsBtn.Panel.SettingsContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdSettingsBtn.Panel.SettingsContainer.Location = New System.Drawing.Point(2, 2)
        Me.cmdSettingsBtn.Panel.SettingsContainer.Name = "pnlCatScroll"
        Me.cmdSettingsBtn.Panel.SettingsContainer.Size = New System.Drawing.Size(252, 507)
        Me.cmdSettingsBtn.Panel.SettingsContainer.TabIndex = 28
        Me.cmdSettingsBtn.Panel.ShowGSSLogo = True
        Me.cmdSettingsBtn.Panel.Size = New System.Drawing.Size(256, 554)
        Me.cmdSettingsBtn.Panel.TabIndex = 0
        Me.cmdSettingsBtn.Panel.Version = ""
        Me.cmdSettingsBtn.ShowBadgeMode = gssComponents.Controls.gssPictureButton.ShowBadgeModes.NeverShow
        Me.cmdSettingsBtn.Size = New System.Drawing.Size(27, 50)
        Me.cmdSettingsBtn.TabIndex = 1
        Me.cmdSettingsBtn.TabStop = False
        Me.cmdSettingsBtn.ToolTipText = "Settings"
        Me.cmdSettingsBtn.ToolTipTitle = "Settings"
        Me.cmdSettingsBtn.UseCustomTip = False
        Me.cmdSettingsBtn.UseDefaultTheme = False
        Me.cmdSettingsBtn.VisbileFocusCues = False
        '
        'pnlContentContainer
        '
        Me.pnlContentContainer.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlContentContainer.Appearance.Options.UseBackColor = True
        Me.pnlContentContainer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlContentContainer.Controls.Add(Me.pnlMainContainer)
        Me.pnlContentContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContentContainer.Location = New System.Drawing.Point(0, 64)
        Me.pnlContentContainer.Name = "pnlContentContainer"
        Me.pnlContentContainer.Padding = New System.Windows.Forms.Padding(0, 5, 0, 0)
        Me.pnlContentContainer.Size = New System.Drawing.Size(1022, 683)
        Me.pnlContentContainer.TabIndex = 5
        '
        'pnlMainContainer
        '
        Me.pnlMainContainer.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlMainContainer.Appearance.Options.UseBackColor = True
        Me.pnlMainContainer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlMainContainer.Controls.Add(Me.pnlContentScroll)
        Me.pnlMainContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMainContainer.Location = New System.Drawing.Point(0, 5)
        Me.pnlMainContainer.Name = "pnlMainContainer"
        Me.pnlMainContainer.Size = New System.Drawing.Size(1022, 678)
        Me.pnlMainContainer.TabIndex = 3
        '
        'pnlContentScroll
        '
        Me.pnlContentScroll.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlContentScroll.Appearance.Options.UseBackColor = True
        Me.pnlContentScroll.Controls.Add(Me.pnlSplitMain)
        Me.pnlContentScroll.Controls.Add(Me.pnlKey)
        Me.pnlContentScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContentScroll.Location = New System.Drawing.Point(0, 0)
        Me.pnlContentScroll.Name = "pnlContentScroll"
        Me.pnlContentScroll.Size = New System.Drawing.Size(1022, 678)
        Me.pnlContentScroll.TabIndex = 2
        '
        'pnlSplitMain
        '
        Me.pnlSplitMain.AllowDrop = True
        Me.pnlSplitMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSplitMain.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.None
        Me.pnlSplitMain.IsSplitterFixed = True
        Me.pnlSplitMain.Location = New System.Drawing.Point(0, 75)
        Me.pnlSplitMain.Name = "pnlSplitMain"
        '
        'pnlSplitMain.Panel1
        '
        Me.pnlSplitMain.Panel1.AutoScroll = True
        Me.pnlSplitMain.Panel1.Controls.Add(Me.pnlTreeLeftScroll)
        Me.pnlSplitMain.Panel1.Controls.Add(Me.pnlHeaderBOMContainer)
        Me.pnlSplitMain.Panel1.MinSize = 400
        Me.pnlSplitMain.Panel1.Text = "Panel1"
        '
        'pnlSplitMain.Panel2
        '
        Me.pnlSplitMain.Panel2.Controls.Add(Me.pnlRightContainer)
        Me.pnlSplitMain.Panel2.MinSize = 600
        Me.pnlSplitMain.Panel2.Text = "Panel2"
        Me.pnlSplitMain.Size = New System.Drawing.Size(1022, 603)
        Me.pnlSplitMain.SplitterPosition = 410
        Me.pnlSplitMain.TabIndex = 3
        Me.pnlSplitMain.Text = "SplitContainerControl1"
        '
        'pnlTreeLeftScroll
        '
        Me.pnlTreeLeftScroll.Controls.Add(Me.treeListBOM)
        Me.pnlTreeLeftScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTreeLeftScroll.Location = New System.Drawing.Point(0, 55)
        Me.pnlTreeLeftScroll.Name = "pnlTreeLeftScroll"
        Me.pnlTreeLeftScroll.Size = New System.Drawing.Size(410, 548)
        Me.pnlTreeLeftScroll.TabIndex = 3
        '
        'treeListBOM
        '
        Me.treeListBOM.AllowDrop = True
        Me.treeListBOM.Appearance.FixedLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.treeListBOM.Appearance.FixedLine.Options.UseBackColor = True
        Me.treeListBOM.Appearance.HeaderPanel.BackColor2 = System.Drawing.Color.Transparent
        Me.treeListBOM.Appearance.OddRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.treeListBOM.Appearance.OddRow.Options.UseBackColor = True
        Me.treeListBOM.Appearance.Row.BorderColor = System.Drawing.Color.Gray
        Me.treeListBOM.Appearance.Row.Options.UseBorderColor = True
        Me.treeListBOM.Appearance.Row.Options.UseTextOptions = True
        Me.treeListBOM.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.treeListBOM.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.treeListBOM.Appearance.SelectedRow.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.treeListBOM.Appearance.SelectedRow.Options.UseBackColor = True
        Me.treeListBOM.Appearance.SelectedRow.Options.UseBorderColor = True
        Me.treeListBOM.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.treeListBOM.Cursor = System.Windows.Forms.Cursors.Default
        Me.treeListBOM.CustomizationFormBounds = New System.Drawing.Rectangle(75, 443, 218, 242)
        Me.treeListBOM.Font = New System.Drawing.Font("Segoe UI Semibold", 8.25!, System.Drawing.FontStyle.Bold)
        Me.treeListBOM.LayoutAutoResume = True
        Me.treeListBOM.Location = New System.Drawing.Point(0, 0)
        Me.treeListBOM.LookAndFeel.SkinName = "Office 2013"
        Me.treeListBOM.LookAndFeel.UseDefaultLookAndFeel = False
        Me.treeListBOM.Name = "treeListBOM"
        Me.treeListBOM.OptionsBehavior.AutoNodeHeight = False
        Me.treeListBOM.OptionsBehavior.PopulateServiceColumns = True
        Me.treeListBOM.OptionsBehavior.ShowToolTips = False
        Me.treeListBOM.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.treeListBOM.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.treeListBOM.OptionsView.AllowBandColumnsMultiRow = True
        Me.treeListBOM.OptionsView.AutoWidth = False
        Me.treeListBOM.OptionsView.ExpandButtonCentered = False
        Me.treeListBOM.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
        Me.treeListBOM.OptionsView.ShowBandsMode = DevExpress.Utils.DefaultBoolean.[False]
        Me.treeListBOM.OptionsView.ShowColumns = False
        Me.treeListBOM.OptionsView.ShowHorzLines = False
        Me.treeListBOM.OptionsView.ShowIndicator = False
        Me.treeListBOM.OptionsView.ShowVertLines = False
        Me.treeListBOM.Padding = New System.Windows.Forms.Padding(10)
        Me.treeListBOM.ParentFieldName = "PARENTID"
        Me.treeListBOM.Size = New System.Drawing.Size(410, 325)
        Me.treeListBOM.TabIndex = 0
        Me.treeListBOM.TreeLayout = BOMLayouts.Layouts.NotSet
        Me.treeListBOM.VertScrollVisibility = DevExpress.XtraTreeList.ScrollVisibility.Never
        '
        'pnlHeaderBOMContainer
        '
        Me.pnlHeaderBOMContainer.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlHeaderBOMContainer.Appearance.Options.UseBackColor = True
        Me.pnlHeaderBOMContainer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeaderBOMContainer.Controls.Add(Me.pnlColumnHeaderBOM)
        Me.pnlHeaderBOMContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeaderBOMContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeaderBOMContainer.Name = "pnlHeaderBOMContainer"
        Me.pnlHeaderBOMContainer.Padding = New System.Windows.Forms.Padding(18, 0, 0, 5)
        Me.pnlHeaderBOMContainer.Size = New System.Drawing.Size(410, 55)
        Me.pnlHeaderBOMContainer.TabIndex = 2
        '
        'pnlColumnHeaderBOM
        '
        Me.pnlColumnHeaderBOM.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.pnlColumnHeaderBOM.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.pnlColumnHeaderBOM.BorderSize = New System.Windows.Forms.Padding(1)
        Me.pnlColumnHeaderBOM.BorderVisible = True
        Me.pnlColumnHeaderBOM.Controls.Add(Me.pnlBOMHeaderSelectContainer)
        Me.pnlColumnHeaderBOM.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlColumnHeaderBOM.GSSColor = gssComponents.Colors.Colors.ColorCodes.GSSBlue
        Me.pnlColumnHeaderBOM.Location = New System.Drawing.Point(18, 0)
        Me.pnlColumnHeaderBOM.Name = "pnlColumnHeaderBOM"
        Me.pnlColumnHeaderBOM.Padding = New System.Windows.Forms.Padding(0)
        Me.pnlColumnHeaderBOM.Size = New System.Drawing.Size(392, 50)
        Me.pnlColumnHeaderBOM.TabIndex = 1
        '
        'pnlBOMHeaderSelectContainer
        '
        Me.pnlBOMHeaderSelectContainer.Controls.Add(Me.cboBOM)
        Me.pnlBOMHeaderSelectContainer.Controls.Add(Me.LabelControl3)
        Me.pnlBOMHeaderSelectContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlBOMHeaderSelectContainer.Location = New System.Drawing.Point(1, 1)
        Me.pnlBOMHeaderSelectContainer.Name = "pnlBOMHeaderSelectContainer"
        Me.pnlBOMHeaderSelectContainer.Padding = New System.Windows.Forms.Padding(5, 3, 0, 0)
        Me.pnlBOMHeaderSelectContainer.Size = New System.Drawing.Size(390, 27)
        Me.pnlBOMHeaderSelectContainer.TabIndex = 20
        '
        'cboBOM
        '
        Me.cboBOM.Dock = System.Windows.Forms.DockStyle.Left
        Me.cboBOM.EditValue = ""
        Me.cboBOM.Location = New System.Drawing.Point(47, 3)
        Me.cboBOM.MaximumSize = New System.Drawing.Size(214, 24)
        Me.cboBOM.MinimumSize = New System.Drawing.Size(79, 24)
        Me.cboBOM.Name = "cboBOM"
        Me.cboBOM.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.cboBOM.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!)
        Me.cboBOM.Properties.Appearance.Options.UseBackColor = True
        Me.cboBOM.Properties.Appearance.Options.UseFont = True
        Me.cboBOM.Properties.Appearance.Options.UseTextOptions = True
        Me.cboBOM.Properties.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.cboBOM.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.cboBOM.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboBOM.Properties.DropDownRows = 21
        Me.cboBOM.Properties.LookAndFeel.SkinName = "Metropolis"
        Me.cboBOM.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.cboBOM.Properties.NullValuePrompt = "Select a BOM"
        Me.cboBOM.Properties.NullValuePromptShowForEmptyValue = True
        Me.cboBOM.Size = New System.Drawing.Size(114, 24)
        Me.cboBOM.TabIndex = 0
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!)
        Me.LabelControl3.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelControl3.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelControl3.Location = New System.Drawing.Point(5, 3)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.LabelControl3.Size = New System.Drawing.Size(42, 22)
        Me.LabelControl3.TabIndex = 20
        Me.LabelControl3.Text = "BOM: "
        '
        'pnlRightContainer
        '
        Me.pnlRightContainer.Controls.Add(Me.pnlTreeRightScroll)
        Me.pnlRightContainer.Controls.Add(Me.pnlHeaderWOContainer)
        Me.pnlRightContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRightContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlRightContainer.Name = "pnlRightContainer"
        Me.pnlRightContainer.Padding = New System.Windows.Forms.Padding(0, 0, 18, 0)
        Me.pnlRightContainer.Size = New System.Drawing.Size(600, 603)
        Me.pnlRightContainer.TabIndex = 4
        '
        'pnlTreeRightScroll
        '
        Me.pnlTreeRightScroll.Controls.Add(Me.treeListWO)
        Me.pnlTreeRightScroll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTreeRightScroll.Location = New System.Drawing.Point(0, 55)
        Me.pnlTreeRightScroll.Name = "pnlTreeRightScroll"
        Me.pnlTreeRightScroll.Size = New System.Drawing.Size(582, 548)
        Me.pnlTreeRightScroll.TabIndex = 4
        '
        'treeListWO
        '
        Me.treeListWO.AllowDrop = True
        Me.treeListWO.Appearance.FixedLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.treeListWO.Appearance.FixedLine.Options.UseBackColor = True
        Me.treeListWO.Appearance.OddRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.treeListWO.Appearance.OddRow.Options.UseBackColor = True
        Me.treeListWO.Appearance.Row.BorderColor = System.Drawing.Color.Gray
        Me.treeListWO.Appearance.Row.Options.UseBorderColor = True
        Me.treeListWO.Appearance.Row.Options.UseTextOptions = True
        Me.treeListWO.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.treeListWO.Appearance.SelectedRow.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.treeListWO.Appearance.SelectedRow.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.treeListWO.Appearance.SelectedRow.Options.UseBackColor = True
        Me.treeListWO.Appearance.SelectedRow.Options.UseBorderColor = True
        Me.treeListWO.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.treeListWO.Cursor = System.Windows.Forms.Cursors.Default
        Me.treeListWO.CustomizationFormBounds = New System.Drawing.Rectangle(729, 466, 218, 242)
        Me.treeListWO.Font = New System.Drawing.Font("Segoe UI Semibold", 8.25!, System.Drawing.FontStyle.Bold)
        Me.treeListWO.LayoutAutoResume = True
        Me.treeListWO.Location = New System.Drawing.Point(0, 0)
        Me.treeListWO.LookAndFeel.SkinName = "Office 2013"
        Me.treeListWO.LookAndFeel.UseDefaultLookAndFeel = False
        Me.treeListWO.Name = "treeListWO"
        Me.treeListWO.OptionsBehavior.AutoNodeHeight = False
        Me.treeListWO.OptionsBehavior.PopulateServiceColumns = True
        Me.treeListWO.OptionsBehavior.ShowToolTips = False
        Me.treeListWO.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.treeListWO.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.treeListWO.OptionsView.AllowBandColumnsMultiRow = True
        Me.treeListWO.OptionsView.AutoWidth = False
        Me.treeListWO.OptionsView.ExpandButtonCentered = False
        Me.treeListWO.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
        Me.treeListWO.OptionsView.ShowBandsMode = DevExpress.Utils.DefaultBoolean.[False]
        Me.treeListWO.OptionsView.ShowColumns = False
        Me.treeListWO.OptionsView.ShowHorzLines = False
        Me.treeListWO.OptionsView.ShowIndicator = False
        Me.treeListWO.OptionsView.ShowVertLines = False
        Me.treeListWO.Padding = New System.Windows.Forms.Padding(10, 10, 17, 10)
        Me.treeListWO.ParentFieldName = "PARENTID"
        Me.treeListWO.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemToggleSwitch2})
        Me.treeListWO.Size = New System.Drawing.Size(413, 265)
        Me.treeListWO.TabIndex = 1
        Me.treeListWO.TreeLayout = BOMLayouts.Layouts.NotSet
        '
        'RepositoryItemToggleSwitch2
        '
        Me.RepositoryItemToggleSwitch2.Appearance.ForeColor = System.Drawing.Color.Black
        Me.RepositoryItemToggleSwitch2.Appearance.Options.UseForeColor = True
        Me.RepositoryItemToggleSwitch2.AutoHeight = False
        Me.RepositoryItemToggleSwitch2.GlyphAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RepositoryItemToggleSwitch2.LookAndFeel.SkinName = "Visual Studio 2013 Blue"
        Me.RepositoryItemToggleSwitch2.LookAndFeel.UseDefaultLookAndFeel = False
        Me.RepositoryItemToggleSwitch2.Name = "RepositoryItemToggleSwitch2"
        Me.RepositoryItemToggleSwitch2.OffText = "Use File"
        Me.RepositoryItemToggleSwitch2.OnText = "Keep BOM"
        '
        'pnlHeaderWOContainer
        '
        Me.pnlHeaderWOContainer.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlHeaderWOContainer.Appearance.Options.UseBackColor = True
        Me.pnlHeaderWOContainer.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeaderWOContainer.Controls.Add(Me.pnlColumnHeaderWO)
        Me.pnlHeaderWOContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeaderWOContainer.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeaderWOContainer.Name = "pnlHeaderWOContainer"
        Me.pnlHeaderWOContainer.Padding = New System.Windows.Forms.Padding(18, 0, 0, 5)
        Me.pnlHeaderWOContainer.Size = New System.Drawing.Size(582, 55)
        Me.pnlHeaderWOContainer.TabIndex = 3
        '
        'pnlColumnHeaderWO
        '
        Me.pnlColumnHeaderWO.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.pnlColumnHeaderWO.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.pnlColumnHeaderWO.BorderSize = New System.Windows.Forms.Padding(1)
        Me.pnlColumnHeaderWO.BorderVisible = True
        Me.pnlColumnHeaderWO.Controls.Add(Me.Panel2)
        Me.pnlColumnHeaderWO.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlColumnHeaderWO.GSSColor = gssComponents.Colors.Colors.ColorCodes.GSSBlue
        Me.pnlColumnHeaderWO.Location = New System.Drawing.Point(18, 0)
        Me.pnlColumnHeaderWO.Name = "pnlColumnHeaderWO"
        Me.pnlColumnHeaderWO.Padding = New System.Windows.Forms.Padding(0)
        Me.pnlColumnHeaderWO.Size = New System.Drawing.Size(564, 50)
        Me.pnlColumnHeaderWO.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.cmdGo)
        Me.Panel2.Controls.Add(Me.cboWO)
        Me.Panel2.Controls.Add(Me.LabelControl12)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(1, 1)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(5, 3, 0, 0)
        Me.Panel2.Size = New System.Drawing.Size(562, 27)
        Me.Panel2.TabIndex = 21
        '
        'cmdGo
        '
        Me.cmdGo.BackColor = System.Drawing.Color.Transparent
        Me.cmdGo.BadgeColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.cmdGo.BadgeCount = 0
        Me.cmdGo.BadgeFont = New System.Drawing.Font("Segoe UI", 7.25!)
        Me.cmdGo.ButtonTheme = gssComponents.Controls.gssPictureButton.Themes.Orange
        Me.cmdGo.ButtonType = gssComponents.Controls.gssPictureButton.ButtonTypes.ImageTextDefaultToolbar
        Me.cmdGo.CustomButtonCode = gssComponents.Icons.gssIcons.IconImage.ArrowRight
        Me.cmdGo.CustomButtonColorDisabled = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.cmdGo.CustomButtonColorOver = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.cmdGo.CustomButtonColorUp = System.Drawing.Color.White
        Me.cmdGo.CustomButtonSize = New System.Drawing.Size(24, 24)
        Me.cmdGo.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdGo.Location = New System.Drawing.Point(536, 3)
        Me.cmdGo.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.ShowBadgeMode = gssComponents.Controls.gssPictureButton.ShowBadgeModes.NeverShow
        Me.cmdGo.Size = New System.Drawing.Size(26, 24)
        Me.cmdGo.TabIndex = 1
        Me.cmdGo.TabStop = False
        Me.cmdGo.ToolTipText = "Load BOM and WO"
        Me.cmdGo.ToolTipTitle = "Load BOM and WO"
        Me.cmdGo.UseCustomTip = True
        Me.cmdGo.UseDefaultTheme = True
        Me.cmdGo.VisbileFocusCues = True
        '
        'cboWO
        '
        Me.cboWO.Dock = System.Windows.Forms.DockStyle.Left
        Me.cboWO.EditValue = ""
        Me.cboWO.Location = New System.Drawing.Point(38, 3)
        Me.cboWO.MaximumSize = New System.Drawing.Size(570, 24)
        Me.cboWO.MinimumSize = New System.Drawing.Size(79, 24)
        Me.cboWO.Name = "cboWO"
        Me.cboWO.Properties.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.cboWO.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!)
        Me.cboWO.Properties.Appearance.Options.UseBackColor = True
        Me.cboWO.Properties.Appearance.Options.UseFont = True
        Me.cboWO.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.cboWO.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboWO.Properties.DropDownRows = 21
        Me.cboWO.Properties.LookAndFeel.SkinName = "Metropolis"
        Me.cboWO.Properties.LookAndFeel.UseDefaultLookAndFeel = False
        Me.cboWO.Properties.NullValuePrompt = "Select a Job"
        Me.cboWO.Properties.NullValuePromptShowForEmptyValue = True
        Me.cboWO.Size = New System.Drawing.Size(102, 24)
        Me.cboWO.TabIndex = 0
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Font = New System.Drawing.Font("Segoe UI Semibold", 11.0!)
        Me.LabelControl12.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LabelControl12.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelControl12.Location = New System.Drawing.Point(5, 3)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.LabelControl12.Size = New System.Drawing.Size(33, 22)
        Me.LabelControl12.TabIndex = 21
        Me.LabelControl12.Text = "WO: "
        '
        'pnlKey
        '
        Me.pnlKey.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlKey.Appearance.Options.UseBackColor = True
        Me.pnlKey.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlKey.Controls.Add(Me.pnlKeyContent)
        Me.pnlKey.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlKey.Location = New System.Drawing.Point(0, 0)
        Me.pnlKey.LookAndFeel.SkinName = "Office 2013"
        Me.pnlKey.LookAndFeel.UseDefaultLookAndFeel = False
        Me.pnlKey.Name = "pnlKey"
        Me.pnlKey.Padding = New System.Windows.Forms.Padding(18, 0, 17, 5)
        Me.pnlKey.Size = New System.Drawing.Size(1022, 75)
        Me.pnlKey.TabIndex = 1
        '
        'pnlKeyContent
        '
        Me.pnlKeyContent.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.pnlKeyContent.BorderColor = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.pnlKeyContent.BorderSize = New System.Windows.Forms.Padding(1)
        Me.pnlKeyContent.BorderVisible = True
        Me.pnlKeyContent.Controls.Add(Me.PictureBox8)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl2)
        Me.pnlKeyContent.Controls.Add(Me.cmdCloseKey)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl11)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl10)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl9)
        Me.pnlKeyContent.Controls.Add(Me.PictureBox5)
        Me.pnlKeyContent.Controls.Add(Me.PictureBox6)
        Me.pnlKeyContent.Controls.Add(Me.PictureBox7)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl8)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl6)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl7)
        Me.pnlKeyContent.Controls.Add(Me.PictureBox4)
        Me.pnlKeyContent.Controls.Add(Me.PictureBox3)
        Me.pnlKeyContent.Controls.Add(Me.PictureBox2)
        Me.pnlKeyContent.Controls.Add(Me.LabelControl1)
        Me.pnlKeyContent.Controls.Add(Me.lblKey2)
        Me.pnlKeyContent.Controls.Add(Me.lblKey1)
        Me.pnlKeyContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlKeyContent.GSSColor = gssComponents.Colors.Colors.ColorCodes.GSSBlue
        Me.pnlKeyContent.Location = New System.Drawing.Point(18, 0)
        Me.pnlKeyContent.Name = "pnlKeyContent"
        Me.pnlKeyContent.Padding = New System.Windows.Forms.Padding(1)
        Me.pnlKeyContent.Size = New System.Drawing.Size(987, 70)
        Me.pnlKeyContent.TabIndex = 0
        '
        'PictureBox8
        '
        Me.PictureBox8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox8.Image = My.Resources.Resources.key_gray
        Me.PictureBox8.Location = New System.Drawing.Point(466, 20)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(18, 18)
        Me.PictureBox8.TabIndex = 22
        Me.PictureBox8.TabStop = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LabelControl2.Location = New System.Drawing.Point(492, 23)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(233, 13)
        Me.LabelControl2.TabIndex = 21
        Me.LabelControl2.Text = "On Sequence indicates lines are out of order."
        '
        'cmdCloseKey
        '
        Me.cmdCloseKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCloseKey.BackColor = System.Drawing.Color.Transparent
        Me.cmdCloseKey.BadgeColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(105, Byte), Integer), CType(CType(74, Byte), Integer))
        Me.cmdCloseKey.BadgeCount = 0
        Me.cmdCloseKey.BadgeFont = New System.Drawing.Font("Segoe UI", 7.25!)
        Me.cmdCloseKey.ButtonTheme = gssComponents.Controls.gssPictureButton.Themes.Orange
        Me.cmdCloseKey.ButtonType = gssComponents.Controls.gssPictureButton.ButtonTypes.Close
        Me.cmdCloseKey.CustomButtonCode = gssComponents.Icons.gssIcons.IconImage.NoImage
        Me.cmdCloseKey.CustomButtonColorDisabled = System.Drawing.Color.FromArgb(CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(171, Byte), Integer))
        Me.cmdCloseKey.CustomButtonColorOver = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(218, Byte), Integer), CType(CType(35, Byte), Integer))
        Me.cmdCloseKey.CustomButtonColorUp = System.Drawing.Color.White
        Me.cmdCloseKey.CustomButtonSize = New System.Drawing.Size(20, 20)
        Me.cmdCloseKey.Location = New System.Drawing.Point(967, 1)
        Me.cmdCloseKey.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdCloseKey.Name = "cmdCloseKey"
        Me.cmdCloseKey.ShowBadgeMode = gssComponents.Controls.gssPictureButton.ShowBadgeModes.NeverShow
        Me.cmdCloseKey.Size = New System.Drawing.Size(18, 18)
        Me.cmdCloseKey.TabIndex = 20
        Me.cmdCloseKey.TabStop = False
        Me.cmdCloseKey.ToolTipText = "Close"
        Me.cmdCloseKey.ToolTipTitle = "Close"
        Me.cmdCloseKey.UseCustomTip = False
        Me.cmdCloseKey.UseDefaultTheme = True
        Me.cmdCloseKey.VisbileFocusCues = False
        '
        'LabelControl11
        '
        Me.LabelControl11.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl11.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LabelControl11.Location = New System.Drawing.Point(227, 46)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(158, 13)
        Me.LabelControl11.TabIndex = 19
        Me.LabelControl11.Text = "PO Complete or WO in Process"
        '
        'LabelControl10
        '
        Me.LabelControl10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl10.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LabelControl10.Location = New System.Drawing.Point(122, 46)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl10.TabIndex = 18
        Me.LabelControl10.Text = "PO In Process"
        '
        'LabelControl9
        '
        Me.LabelControl9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl9.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LabelControl9.Location = New System.Drawing.Point(42, 46)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(46, 13)
        Me.LabelControl9.TabIndex = 17
        Me.LabelControl9.Text = "PO Exists"
        '
        'PictureBox5
        '
        Me.PictureBox5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox5.Image = My.Resources.Resources.circle_icon_full
        Me.PictureBox5.Location = New System.Drawing.Point(211, 47)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(10, 10)
        Me.PictureBox5.TabIndex = 16
        Me.PictureBox5.TabStop = False
        '
        'PictureBox6
        '
        Me.PictureBox6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox6.Image = My.Resources.Resources.circle_icon_2_3
        Me.PictureBox6.Location = New System.Drawing.Point(104, 47)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(10, 10)
        Me.PictureBox6.TabIndex = 15
        Me.PictureBox6.TabStop = False
        '
        'PictureBox7
        '
        Me.PictureBox7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox7.Image = My.Resources.Resources.circle_icon_1_3
        Me.PictureBox7.Location = New System.Drawing.Point(20, 47)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(10, 10)
        Me.PictureBox7.TabIndex = 14
        Me.PictureBox7.TabStop = False
        '
        'LabelControl8
        '
        Me.LabelControl8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl8.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl8.Location = New System.Drawing.Point(16, 4)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(19, 13)
        Me.LabelControl8.TabIndex = 13
        Me.LabelControl8.Text = "Key"
        '
        'LabelControl6
        '
        Me.LabelControl6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LabelControl6.Location = New System.Drawing.Point(522, 46)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(124, 13)
        Me.LabelControl6.TabIndex = 12
        Me.LabelControl6.Text = "Line is not Material Type"
        '
        'LabelControl7
        '
        Me.LabelControl7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl7.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic)
        Me.LabelControl7.Location = New System.Drawing.Point(466, 46)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl7.TabIndex = 11
        Me.LabelControl7.Text = "Italic Text:"
        '
        'PictureBox4
        '
        Me.PictureBox4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox4.Image = My.Resources.Resources.key_orange
        Me.PictureBox4.Location = New System.Drawing.Point(340, 20)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(18, 18)
        Me.PictureBox4.TabIndex = 8
        Me.PictureBox4.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox3.Image = My.Resources.Resources.key_blue
        Me.PictureBox3.Location = New System.Drawing.Point(160, 20)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(18, 18)
        Me.PictureBox3.TabIndex = 7
        Me.PictureBox3.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.Image = My.Resources.Resources.key_purple
        Me.PictureBox2.Location = New System.Drawing.Point(16, 20)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(18, 18)
        Me.PictureBox2.TabIndex = 6
        Me.PictureBox2.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.LabelControl1.Location = New System.Drawing.Point(186, 23)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(143, 13)
        Me.LabelControl1.TabIndex = 5
        Me.LabelControl1.Text = "Part not found in new BOM"
        '
        'lblKey2
        '
        Me.lblKey2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKey2.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblKey2.Location = New System.Drawing.Point(42, 23)
        Me.lblKey2.Name = "lblKey2"
        Me.lblKey2.Size = New System.Drawing.Size(109, 13)
        Me.lblKey2.TabIndex = 4
        Me.lblKey2.Text = "Part not found in job"
        '
        'lblKey1
        '
        Me.lblKey1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblKey1.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.lblKey1.Location = New System.Drawing.Point(366, 23)
        Me.lblKey1.Name = "lblKey1"
        Me.lblKey1.Size = New System.Drawing.Size(87, 13)
        Me.lblKey1.TabIndex = 3
        Me.lblKey1.Text = "Part has changes"
        '
        'DefaultLookAndFeel1
        '
        Me.DefaultLookAndFeel1.LookAndFeel.SkinMaskColor = System.Drawing.Color.FromArgb(CType(CType(82, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.DefaultLookAndFeel1.LookAndFeel.SkinMaskColor2 = System.Drawing.Color.White
        Me.DefaultLookAndFeel1.LookAndFeel.SkinName = "Office 2013"
        '
        'mnuReport
        '
        Me.mnuReport.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.cmdFullReport), New DevExpress.XtraBars.LinkPersistInfo(Me.cmdChangesReport)})
        Me.mnuReport.Manager = Me.BarManager1
        Me.mnuReport.MenuAppearance.AppearanceMenu.Normal.BackColor = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.AppearanceMenu.Normal.BackColor2 = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.AppearanceMenu.Normal.Options.UseBackColor = True
        Me.mnuReport.MenuAppearance.HeaderItemAppearance.BackColor = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.HeaderItemAppearance.BackColor2 = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.HeaderItemAppearance.Options.UseBackColor = True
        Me.mnuReport.MenuAppearance.MenuBar.BackColor = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.MenuBar.BackColor2 = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.MenuBar.Options.UseBackColor = True
        Me.mnuReport.MenuAppearance.MenuCaption.BackColor = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.MenuCaption.BackColor2 = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.MenuCaption.Options.UseBackColor = True
        Me.mnuReport.MenuAppearance.SideStrip.BackColor = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.SideStrip.BackColor2 = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.SideStrip.Options.UseBackColor = True
        Me.mnuReport.MenuAppearance.SideStripNonRecent.BackColor = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.SideStripNonRecent.BackColor2 = System.Drawing.Color.White
        Me.mnuReport.MenuAppearance.SideStripNonRecent.Options.UseBackColor = True
        Me.mnuReport.Name = "mnuReport"
        '
        'F_Main
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1022, 767)
        Me.Controls.Add(Me.pnlContentContainer)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "GSS Style Small Light"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = "F_Main"
        Me.OverrideFormIconInTitleBar = gssComponents.Forms.FormIconMode.USERDEFINED
        Me.Text = "BOM to Work Order Compare"
        Me.TitleBarColor = System.Drawing.Color.FromArgb(CType(CType(82, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.TitleBarIcon = gssComponents.Icons.gssIcons.IconImage.Compare
        Me.UseSmallTitleBar = True
        CType(Me.mnuRightClick, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdSettingsBtn.Panel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdSettingsBtn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlContentContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContentContainer.ResumeLayout(False)
        CType(Me.pnlMainContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMainContainer.ResumeLayout(False)
        Me.pnlContentScroll.ResumeLayout(False)
        CType(Me.pnlSplitMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSplitMain.ResumeLayout(False)
        Me.pnlTreeLeftScroll.ResumeLayout(False)
        CType(Me.treeListBOM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlHeaderBOMContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeaderBOMContainer.ResumeLayout(False)
        Me.pnlColumnHeaderBOM.ResumeLayout(False)
        Me.pnlBOMHeaderSelectContainer.ResumeLayout(False)
        Me.pnlBOMHeaderSelectContainer.PerformLayout()
        CType(Me.cboBOM.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRightContainer.ResumeLayout(False)
        Me.pnlTreeRightScroll.ResumeLayout(False)
        CType(Me.treeListWO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemToggleSwitch2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlHeaderWOContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeaderWOContainer.ResumeLayout(False)
        Me.pnlColumnHeaderWO.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.cboWO.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlKey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlKey.ResumeLayout(False)
        Me.pnlKeyContent.ResumeLayout(False)
        Me.pnlKeyContent.PerformLayout()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuReport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
