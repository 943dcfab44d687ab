' Stand-in for the ERP vendor's gssComponents library: gssSettingsPanel.
Imports System.ComponentModel

Namespace gssComponents.Settings

    ''' <summary>
    ''' The drop-down settings panel of a gssSettingsButton: a coloured frame with a title bar and a
    ''' scrolling SettingsContainer holding titled categories. The caller's controls are added to
    ''' the categories as they are (the same instances), so their own events keep working, and
    ''' UserControl(name) returns them again.
    ''' The button shows the panel on its form, right-aligned below the button's container.
    ''' </summary>
    Public Class gssSettingsPanel
        Inherits Panel
        Implements ISupportInitialize

        Public Enum PanelModes
            Settings = 0
            Custom
        End Enum

        Private ReadOnly _titleBar As Label
        Private ReadOnly _versionLabel As Label
        Private ReadOnly _container As FlowLayoutPanel
        Private ReadOnly _categories As New List(Of gssSettingsCategory)
        Private ReadOnly _addedControls As New List(Of Control)
        Private _mainColor As Color = Colors.Colors.GetColor(Colors.Colors.ColorCodes.GSSBlue)
        Private _expanded As Boolean
        Private _owner As Control
        Private _filter As OutsideClickFilter

        Public Sub New()
            MyBase.New()
            Visible = False
            Padding = New Padding(2)
            BackColor = _mainColor
            Size = New Size(256, 554)

            _container = New FlowLayoutPanel With {
                .Name = "pnlCatScroll",
                .FlowDirection = FlowDirection.TopDown,
                .WrapContents = False,
                .AutoScroll = True,
                .BackColor = Color.White,
                .Dock = DockStyle.Fill}
            _titleBar = New Label With {
                .Name = "lblSettingsTitle",
                .Dock = DockStyle.Top,
                .Height = 30,
                .TextAlign = ContentAlignment.MiddleLeft,
                .Padding = New Padding(6, 0, 0, 0),
                .Font = New Font("Segoe UI Semibold", 11.0!),
                .ForeColor = Color.White,
                .BackColor = Color.Transparent}
            _versionLabel = New Label With {
                .Name = "lblSettingsVersion",
                .Dock = DockStyle.Right,
                .AutoSize = True,
                .TextAlign = ContentAlignment.MiddleRight,
                .Font = New Font("Segoe UI", 7.5!),
                .ForeColor = Color.White,
                .BackColor = Color.Transparent}
            ' Fill first, so the docked title takes its space before it.
            Controls.Add(_container)
            Controls.Add(_titleBar)
            _titleBar.Controls.Add(_versionLabel)
            AddHandler _container.ClientSizeChanged, Sub() FitCategoryWidths()
            UpdateTitle()
        End Sub

#Region "Designer properties"

        ''' <summary>The scrolling area holding the categories.</summary>
        <Browsable(False)>
        Public ReadOnly Property SettingsContainer As Panel
            Get
                Return _container
            End Get
        End Property

        ' Designer-set values. The title bar shows ScreenName (or ProgramName) and Version;
        ' PanelControl and PanelMode are kept only.
        Public Property PanelControl As Control
        Public Property PanelMode As PanelModes = PanelModes.Settings
        Public Property ProgramName As String = ""
        Public Property ScreenName As String = ""
        Public Property ShowGSSLogo As Boolean = True
        Public Property Version As String = ""

        Private Sub UpdateTitle()
            Dim name = If(ScreenName <> "", ScreenName, If(ProgramName, ""))
            _titleBar.Text = If(name = "", "Settings", name & " Settings")
            _versionLabel.Text = If(String.IsNullOrEmpty(Version), "", "v" & Version & " ")
        End Sub

#End Region

#Region "Categories and controls"

        ''' <summary>Adds a category (at the end) or, if the key exists, changes its caption.</summary>
        Public Sub AddOrEditCategory(ByVal key As String, ByVal caption As String)
            Dim cat = FindCategory(key)
            If cat Is Nothing Then
                cat = New gssSettingsCategory(key, caption, _mainColor)
                _categories.Add(cat)
                _container.Controls.Add(cat)
                FitCategoryWidths()
            Else
                cat.Caption = caption
            End If
        End Sub

        ''' <summary>Shows or hides a whole category. Unknown keys are ignored.</summary>
        Public Sub SetCategoryVisible(ByVal key As String, ByVal visible As Boolean)
            Dim cat = FindCategory(key)
            If cat IsNot Nothing Then cat.Visible = visible
        End Sub

        ''' <summary>
        ''' Appends ctrl to the category (created with the key as caption if missing).
        ''' newLineAfter ends the row after ctrl; spaceBefore puts a gap to its left; spaceBelow
        ''' puts a gap under its row.
        ''' </summary>
        Public Sub AddControl(ByVal ctrl As Control, ByVal categoryKey As String,
                              Optional ByVal newLineAfter As Boolean = True,
                              Optional ByVal spaceBefore As Boolean = True,
                              Optional ByVal spaceBelow As Boolean = True)
            If ctrl Is Nothing Then Throw New ArgumentNullException(NameOf(ctrl))
            If FindCategory(categoryKey) Is Nothing Then AddOrEditCategory(categoryKey, categoryKey)
            FindCategory(categoryKey).AddItem(ctrl, newLineAfter, spaceBefore, spaceBelow)
            _addedControls.Remove(ctrl)
            _addedControls.Add(ctrl)
        End Sub

        ''' <summary>
        ''' The control added with AddControl whose Name is name (ignoring case), or Nothing.
        ''' </summary>
        Public Function UserControl(ByVal name As String) As Control
            For Each c In _addedControls
                If String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Return Nothing
        End Function

        ''' <summary>Colours the frame, title bar and category captions after the main form's colour.</summary>
        Public Sub SetColorByMainFormColor(ByVal color As Color)
            If color.IsEmpty OrElse color.A = 0 Then Exit Sub
            _mainColor = color
            BackColor = color
            For Each cat In _categories
                cat.CaptionColor = color
            Next
        End Sub

        Private Function FindCategory(ByVal key As String) As gssSettingsCategory
            For Each cat In _categories
                If String.Equals(cat.Key, key, StringComparison.OrdinalIgnoreCase) Then Return cat
            Next
            Return Nothing
        End Function

        Private Sub FitCategoryWidths()
            Dim w = Math.Max(50, _container.ClientSize.Width - _container.Padding.Horizontal - 6)
            For Each cat In _categories
                If cat.Width <> w Then cat.Width = w
            Next
        End Sub

#End Region

#Region "Showing and hiding"

        ''' <summary>True while the panel is shown.</summary>
        <Browsable(False)>
        Public Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(value As Boolean)
                If value Then
                    ShowPanel()
                Else
                    HidePanel()
                End If
            End Set
        End Property

        ''' <summary>The button the panel drops down from.</summary>
        Friend Property Owner As Control
            Get
                Return _owner
            End Get
            Set(value As Control)
                _owner = value
            End Set
        End Property

        ''' <summary>
        ''' Puts the panel on the owner's form, right-aligned just below the owner's container (the
        ''' header), and shows it above everything else.
        ''' </summary>
        Friend Sub ShowPanel()
            Dim form = If(_owner IsNot Nothing, _owner.FindForm(), Nothing)
            If form Is Nothing Then Exit Sub
            If Parent IsNot form Then
                If Parent IsNot Nothing Then Parent.Controls.Remove(Me)
                form.Controls.Add(Me)
                AddHandler form.ClientSizeChanged, Sub() If _expanded Then PlaceOnForm()
            End If
            UpdateTitle()
            PlaceOnForm()
            Visible = True
            BringToFront()
            _expanded = True
            If _filter Is Nothing Then
                _filter = New OutsideClickFilter(Me)
                Application.AddMessageFilter(_filter)
            End If
        End Sub

        Friend Sub HidePanel()
            _expanded = False
            Visible = False
            If _filter IsNot Nothing Then
                Application.RemoveMessageFilter(_filter)
                _filter = Nothing
            End If
        End Sub

        Private _wantedHeight As Integer = -1

        Private Sub PlaceOnForm()
            Dim form = TryCast(Parent, Form)
            If form Is Nothing OrElse _owner Is Nothing Then Exit Sub
            If _wantedHeight < 0 Then _wantedHeight = Height
            Dim anchorCtl = If(_owner.Parent, _owner)
            Dim top = form.PointToClient(anchorCtl.PointToScreen(New Point(0, anchorCtl.Height))).Y
            top = Math.Max(0, Math.Min(top, form.ClientSize.Height - 50))
            Dim h = Math.Max(50, Math.Min(_wantedHeight, form.ClientSize.Height - top))
            SetBounds(Math.Max(0, form.ClientSize.Width - Width), top, Width, h)
            Anchor = AnchorStyles.Top Or AnchorStyles.Right
        End Sub

        ''' <summary>True if c is the panel, its owner, or inside either.</summary>
        Friend Function IsOverPanelOrOwner(ByVal c As Control) As Boolean
            While c IsNot Nothing
                If c Is Me OrElse c Is _owner Then Return True
                c = c.Parent
            End While
            Return False
        End Function

        ''' <summary>Closes the panel when the mouse is pressed on another control of the same form.</summary>
        Private NotInheritable Class OutsideClickFilter
            Implements IMessageFilter

            Private ReadOnly _panel As gssSettingsPanel

            Public Sub New(ByVal panel As gssSettingsPanel)
                _panel = panel
            End Sub

            Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                Const WM_LBUTTONDOWN As Integer = &H201
                Const WM_RBUTTONDOWN As Integer = &H204
                If m.Msg <> WM_LBUTTONDOWN AndAlso m.Msg <> WM_RBUTTONDOWN Then Return False
                If Not _panel._expanded OrElse _panel.IsDisposed Then Return False
                Dim target = Control.FromHandle(m.HWnd)
                If target Is Nothing OrElse _panel.IsOverPanelOrOwner(target) Then Return False
                ' Only clicks on the panel's own form close it; other windows (drop-downs,
                ' dialogs opened from the panel) do not.
                If target.FindForm() Is _panel.FindForm() Then _panel.HidePanel()
                Return False
            End Function
        End Class

#End Region

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout(False)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _filter IsNot Nothing Then
                Application.RemoveMessageFilter(_filter)
                _filter = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>One titled section of a gssSettingsPanel, laying out its controls in rows.</summary>
    Friend Class gssSettingsCategory
        Inherits Panel

        Private Class Item
            Public Control As Control
            Public NewLineAfter As Boolean
            Public SpaceBefore As Boolean
            Public SpaceBelow As Boolean
        End Class

        Private ReadOnly _caption As Label
        Private ReadOnly _items As New List(Of Item)
        Private _captionColor As Color

        Public ReadOnly Key As String

        Public Sub New(ByVal key As String, ByVal caption As String, ByVal captionColor As Color)
            Me.Key = key
            Name = "cat_" & key
            BackColor = Color.White
            Margin = New Padding(3, 3, 3, 6)
            _captionColor = captionColor
            _caption = New Label With {
                .AutoSize = False,
                .Text = If(caption, ""),
                .Font = New Font("Segoe UI Semibold", 9.75!),
                .ForeColor = captionColor,
                .TextAlign = ContentAlignment.BottomLeft,
                .Name = "lblCategory"}
            Controls.Add(_caption)
        End Sub

        Public Property Caption As String
            Get
                Return _caption.Text
            End Get
            Set(value As String)
                _caption.Text = If(value, "")
            End Set
        End Property

        Public Property CaptionColor As Color
            Get
                Return _captionColor
            End Get
            Set(value As Color)
                _captionColor = value
                _caption.ForeColor = value
                Invalidate()
            End Set
        End Property

        Public Sub AddItem(ByVal ctrl As Control, ByVal newLineAfter As Boolean, ByVal spaceBefore As Boolean, ByVal spaceBelow As Boolean)
            _items.Add(New Item With {.Control = ctrl, .NewLineAfter = newLineAfter, .SpaceBefore = spaceBefore, .SpaceBelow = spaceBelow})
            Controls.Add(ctrl)
            AddHandler ctrl.SizeChanged, Sub() PerformLayout()
            PerformLayout()
        End Sub

        ' Rows: controls side by side until one asks for a new line or the next does not fit.
        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If _caption Is Nothing Then Exit Sub
            Const leftEdge As Integer = 4
            _caption.SetBounds(2, 0, Math.Max(10, Width - 4), _caption.Font.Height + 8)
            Dim y = _caption.Bottom + 6
            Dim x = leftEdge
            Dim rowH = 0
            Dim rowGap = 2
            For Each it In _items
                Dim c = it.Control
                If c.Parent IsNot Me Then Continue For
                Dim gap = If(it.SpaceBefore, 6, 2)
                If x > leftEdge AndAlso x + gap + c.Width > Width Then
                    y += rowH + rowGap
                    x = leftEdge
                    rowH = 0
                    rowGap = 2
                End If
                If x = leftEdge Then gap = If(it.SpaceBefore, 4, 0)
                c.Location = New Point(x + gap, y)
                x += gap + c.Width
                rowH = Math.Max(rowH, c.Height)
                If it.SpaceBelow Then rowGap = 6
                If it.NewLineAfter Then
                    y += rowH + rowGap
                    x = leftEdge
                    rowH = 0
                    rowGap = 2
                End If
            Next
            Dim h = y + rowH + 6
            If Height <> h Then Height = h
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim lineY = _caption.Bottom + 2
            Using p As New Pen(Colors.Colors.Blend(_captionColor, Color.White, 0.5R))
                e.Graphics.DrawLine(p, 2, lineY, Width - 4, lineY)
            End Using
        End Sub

    End Class

End Namespace
