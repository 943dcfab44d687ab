' Builds the settings panel on F_Main and keeps My.Settings in step with it. SetupSettingsPanel
' creates the categories and fills them with toggles, check boxes, color pickers and labels made
' by the Get* factories, each seeded from a My.Settings value. Every editable control shares the
' settingsChanged handler. That handler uses the control's Name to pick the setting to write,
' saves all settings, and raises SettingsChange. A control's Name is therefore the link between
' the factory call and the handler, so both must change together.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Friend Class F_MainHelper

    Friend Sub SetupSettingsPanel(form As F_Main)
        ' Categories are created before any AddControl call refers to them by key. The
        ' "visiblecolumns" category is created but hidden, and it receives no controls here.
        With form
            .cmdSettingsBtn.Panel.SetColorByMainFormColor(.pnlHeader.ContentBackColor)
            .cmdSettingsBtn.Panel.AddOrEditCategory("view", "View")
            .cmdSettingsBtn.Panel.AddOrEditCategory("datalayout", "Data Layout")
            .cmdSettingsBtn.Panel.AddOrEditCategory("visiblecolumns", "Visible Columns")
            .cmdSettingsBtn.Panel.SetCategoryVisible("visiblecolumns", False)

            ' Each toggle Name passed here must match a Case in settingsChanged. Otherwise a
            ' change still saves and raises the event but updates no setting.
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkLockScroll", My.Settings.lockScrolls, "Scroll Independently", "Lock Scrolls",
                                                       "Off: Each view scrolls independently" & Environment.NewLine & "On: Scroll bars are linked"),
                                             "view", True, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkKey", My.Settings.showKey, "Key is Off", "Key is On",
                                                       "Off: Color key is hidden" & Environment.NewLine & "On: Color key is shown"),
                                             "view", True, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkHeaders", My.Settings.showColumns, "Hiding Column Headers", "Showing Column Headers",
                                                       "Off: Column headers are hidden" & Environment.NewLine & "On: Column headers are shown"),
                                             "view", True, True, True)

            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkDifferences", My.Settings.showDifferences, "Show All Parts", "Show Only Differences",
                                                       "Off: Shows all parts" & Environment.NewLine & "On: Shows only parts that have differences or have children with differences"),
                                             "datalayout", True, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkMaterialOnly", My.Settings.MaterialOnly, "Show All Lines", "Show Material",
                                                       "Off: Shows all lines" & Environment.NewLine & "On: Shows only material type lines"),
                                             "datalayout", True, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkToolTipAll", My.Settings.toolTipAll, "Tooltip: Show only differences", "Tooltip: Show all data",
                                                       "Off: Mouse-over shows only differences" & Environment.NewLine & "On: Mouse-over shows all part data"),
                                             "datalayout", True, True, True)
            ' The Name chkSortBySeq maps to My.Settings.SortByFileName, so On means sort by name
            ' and Off means sort by sequence.
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkSortBySeq", My.Settings.SortByFileName, "Sort parts by Sequence", "Sort parts by name",
                                                       "Off: Sort parts by Sequence" & Environment.NewLine & "On: Sort parts by name"),
                                             "datalayout", True, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetToggle("chkShowLines", My.Settings.showLines, "Tree Lines Hidden", "Tree Lines Shown",
                                                       "Off: Lines between parts are hidden" & Environment.NewLine & "On: Lines between parts are shown"),
                                             "datalayout", True, True, True)
            ' Labels are created without a handler, so they never reach settingsChanged.
            .cmdSettingsBtn.Panel.AddControl(GetLabel("lblParentLine", "Parent Line Color"),
                                             "datalayout", False, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetLabel("lblChildLine", "Child Line Color"),
                                             "datalayout", True, True, True)
            .cmdSettingsBtn.Panel.AddControl(GetCheck("chkUseParentLine", My.Settings.UseParentLine, "When checked, the lines between the selected part and all of its parents will be colored"),
                                             "datalayout", False, True, False)
            .cmdSettingsBtn.Panel.AddControl(GetColorPickEdit("colorPickParent", My.Settings.colorParent, "Selects the color of lines between the selected node and its parents"),
                                             "datalayout", False, False, False)
            ' An unnamed spacer with no handler, added between the parent color picker and the
            ' child check box.
            Dim tinyPanel As New Panel
            tinyPanel.Size = New Size(16, 10)
            tinyPanel.BackColor = Color.Transparent
            .cmdSettingsBtn.Panel.AddControl(tinyPanel,
                                             "datalayout", False, True, False)
            .cmdSettingsBtn.Panel.AddControl(GetCheck("chkUseChildLine", My.Settings.useChildLine, "When checked, the lines between the selected part and all of its children will be colored"),
                                             "datalayout", False, True, False)
            .cmdSettingsBtn.Panel.AddControl(GetColorPickEdit("colorPickChild", My.Settings.colorChild, "Selects the color of lines between the selected node and its children"),
                                             "datalayout", False, False, False)
        End With
    End Sub

    ''' <summary>
    ''' Properties are set inside BeginInit/EndInit. The handler is attached only after EditValue is
    ''' set, so the initial color does not trigger a save.
    ''' </summary>
    Friend Function GetColorPickEdit(ByVal Name As String, ByVal Color As Color, ByVal Tooltip As String) As ColorPickEdit
        Dim X As New ColorPickEdit
        With X
            CType(.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            .EditValue = Color
            .Name = Name
            ' Adds the Combo button that opens the color dropdown.
            .Properties.Buttons.AddRange(New EditorButton() {New EditorButton(ButtonPredefines.Combo)})
            .Size = New Size(52, 20)
            .SuperTip = New SuperToolTip
            Dim t As New ToolTipItem
            t.Text = Tooltip
            .SuperTip.Items.Add(t)
            CType(.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        End With
        AddHandler X.EditValueChanged, AddressOf settingsChanged
        Return X
    End Function

    ''' <summary>
    ''' Each Case casts sender to the control type its factory created. If a Name is reused on a
    ''' different control type, this raises InvalidCastException.
    ''' </summary>
    Private Sub settingsChanged(sender As Control, e As EventArgs)
        Select Case sender.Name
            Case "chkLockScroll"
                My.Settings.lockScrolls = CType(sender, ToggleSwitch).IsOn
            Case "chkKey"
                My.Settings.showKey = CType(sender, ToggleSwitch).IsOn
            Case "chkHeaders"
                My.Settings.showColumns = CType(sender, ToggleSwitch).IsOn
            Case "chkPreview"
            Case "chkDifferences"
                My.Settings.showDifferences = CType(sender, ToggleSwitch).IsOn
            Case "chkShowLines"
                My.Settings.showLines = CType(sender, ToggleSwitch).IsOn
            Case "chkUseParentLine"
                My.Settings.UseParentLine = CType(sender, CheckEdit).Checked
            Case "chkUseChildLine"
                My.Settings.useChildLine = CType(sender, CheckEdit).Checked
            Case "colorPickParent"
                ' EditValue is typed Object, so it is converted back to Color before storing.
                My.Settings.colorParent = CType(CType(sender, ColorPickEdit).EditValue, Color)
            Case "colorPickChild"
                My.Settings.colorChild = CType(CType(sender, ColorPickEdit).EditValue, Color)
            Case "chkToolTipAll"
                My.Settings.toolTipAll = CType(sender, ToggleSwitch).IsOn
            Case "chkSortBySeq"
                My.Settings.SortByFileName = CType(sender, ToggleSwitch).IsOn
            Case "chkMaterialOnly"
                My.Settings.MaterialOnly = CType(sender, ToggleSwitch).IsOn
        End Select
        ' This line and the event below run for every sender, including names with no Case or an
        ' empty Case.
        My.Settings.Save()
        ' Raised after My.Settings is updated and saved, so subscribers read the new values.
        RaiseEvent SettingsChange(sender)
    End Sub

    ''' <summary>
    ''' The empty caption and 19x19 size leave just the box. Checked is set before the handler is
    ''' attached, so the initial value does not fire settingsChanged.
    ''' </summary>
    Friend Function GetCheck(ByVal Name As String, ByVal Checked As Boolean, ByVal Tooltip As String) As CheckEdit
        Dim CE As New CheckEdit With {.Name = Name}
        CE.Properties.Caption = ""
        CE.Size = New Size(19, 19)
        CE.SuperTip = New SuperToolTip
        Dim t As New ToolTipItem
        t.Text = Tooltip
        CE.SuperTip.Items.Add(t)
        CE.Checked = Checked
        AddHandler CE.CheckedChanged, AddressOf settingsChanged
        Return CE
    End Function

    ''' <summary>
    ''' The initial state goes through EditValue before Toggled is hooked, so building the toggle
    ''' does not rewrite the setting.
    ''' </summary>
    Friend Function GetToggle(ByVal Name As String, ByVal Checked As Boolean, ByVal OffText As String, ByVal OnText As String, ByVal Tooltip As String) As ToggleSwitch
        Dim X As New ToggleSwitch With {.Name = Name}
        With X
            .Properties.Appearance.Font = New Font("Segoe UI", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            .Properties.Appearance.Options.UseFont = True
            .Properties.LookAndFeel.SkinName = "Visual Studio 2013 Blue"
            .Properties.OffText = OffText
            .Properties.OnText = OnText
            .Size = New Size(219, 25)
            .SuperTip = New SuperToolTip
            Dim t As New ToolTipItem
            t.Text = Tooltip
            .SuperTip.Items.Add(t)
            .EditValue = Checked
        End With
        AddHandler X.Toggled, AddressOf settingsChanged
        Return X
    End Function

    Friend Function GetLabel(ByVal Name As String, ByVal Text As String) As LabelControl
        Dim X As New LabelControl With {.Name = Name}
        With X
            .Appearance.Font = New Font("Segoe UI", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            .Appearance.Options.UseFont = True
            .Size = New Size(100, 15)
            ' Horizontal auto-size lets the width follow Text, so 100 is only a starting width.
            .AutoSizeMode = LabelAutoSizeMode.Horizontal
            .Text = Text
        End With
        Return X
    End Function

    Private Sub CheckPartsExist()

    End Sub

    ''' <summary>
    ''' Raised by settingsChanged with the control that changed. Subscribers can tell settings apart
    ''' by sender.Name.
    ''' </summary>
    Friend Event SettingsChange(sender As Control)

End Class
