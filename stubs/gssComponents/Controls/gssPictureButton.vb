' Stand-in for the ERP vendor's gssComponents library: gssPictureButton.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace gssComponents.Controls

    ''' <summary>
    ''' A flat button that shows a glyph (and its Text, if any, under it).
    ''' The glyph is the Settings gear or the Close cross for those ButtonTypes, and the
    ''' CustomButtonCode icon otherwise. It is drawn in CustomButtonColorUp, in CustomButtonColorOver
    ''' while the mouse is over or presses it, and in CustomButtonColorDisabled when disabled.
    ''' A button with UseDefaultTheme has a filled background in the colour of the shared Theme;
    ''' any other button is see-through and shows a tint of its own ButtonTheme while hovered.
    ''' Click comes from the mouse, the Space key and PerformClick. Enter does not click (the
    ''' program handles Enter itself in PreviewKeyDown).
    ''' </summary>
    Public Class gssPictureButton
        Inherits Control

        Public Enum Themes
            Office2013 = 0
            MetropolisDark
            MetropolisLight
            DevExpress
            Office2010Black
            Office2010Blue
            SevenClassic
            VisualStudio2013Blue
            Office2007Blue
            Office2007Silver
            Office2007Black
            Mint
            BlueishGrey
            Orange
        End Enum

        Public Enum ButtonTypes
            ImageTextDefaultToolbar = 0
            Settings
            Close
        End Enum

        Public Enum ShowBadgeModes
            NeverShow = 0
            ShowWhenNotZero
            AlwaysShow
        End Enum

#Region "Shared theme"

        Private Shared _theme As Themes = Themes.Office2013
        Private Shared ReadOnly _instances As New List(Of WeakReference(Of gssPictureButton))

        ''' <summary>
        ''' The theme of every button with UseDefaultTheme. Setting it (even to the current value)
        ''' repaints all such buttons.
        ''' </summary>
        Public Shared Property Theme As Themes
            Get
                Return _theme
            End Get
            Set(value As Themes)
                _theme = value
                For Each b In LiveInstances()
                    If b.UseDefaultTheme Then b.RepaintFromAnyThread()
                Next
            End Set
        End Property

        Private Shared Function LiveInstances() As List(Of gssPictureButton)
            Dim result As New List(Of gssPictureButton)
            SyncLock _instances
                For i = _instances.Count - 1 To 0 Step -1
                    Dim b As gssPictureButton = Nothing
                    If _instances(i).TryGetTarget(b) AndAlso Not b.IsDisposed Then
                        result.Add(b)
                    Else
                        _instances.RemoveAt(i)
                    End If
                Next
            End SyncLock
            Return result
        End Function

        ''' <summary>The main colour of a theme.</summary>
        Friend Shared Function ThemeColor(ByVal t As Themes) As Color
            Select Case t
                Case Themes.MetropolisDark : Return Color.FromArgb(64, 64, 64)
                Case Themes.MetropolisLight : Return Color.FromArgb(0, 122, 204)
                Case Themes.DevExpress : Return Color.FromArgb(90, 130, 190)
                Case Themes.Office2010Black : Return Color.FromArgb(70, 70, 70)
                Case Themes.Office2010Blue : Return Color.FromArgb(85, 125, 180)
                Case Themes.SevenClassic : Return Color.FromArgb(60, 120, 200)
                Case Themes.VisualStudio2013Blue : Return Color.FromArgb(41, 57, 85)
                Case Themes.Office2007Blue : Return Color.FromArgb(100, 145, 205)
                Case Themes.Office2007Silver : Return Color.FromArgb(130, 140, 150)
                Case Themes.Office2007Black : Return Color.FromArgb(50, 50, 50)
                Case Themes.Mint : Return Color.FromArgb(86, 187, 148)
                Case Themes.BlueishGrey : Return Color.FromArgb(96, 125, 139)
                Case Themes.Orange : Return Color.FromArgb(237, 125, 49)
                Case Else : Return Color.FromArgb(43, 87, 154) ' Office2013
            End Select
        End Function

#End Region

        Private _toolTipText As String = ""
        Private _toolTipTitle As String = ""
        Private _useCustomTip As Boolean

        Private _hover As Boolean
        Private _pressed As Boolean
        Private _toolTip As ToolTip

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or
                     ControlStyles.StandardClick, True)
            ' Every click is a Click, however fast the clicks come.
            SetStyle(ControlStyles.StandardDoubleClick, False)
            BackColor = Color.Transparent
            AccessibleRole = AccessibleRole.PushButton
            Size = New Size(32, 32)
            SyncLock _instances
                _instances.Add(New WeakReference(Of gssPictureButton)(Me))
            End SyncLock
        End Sub

#Region "Properties"

        ' Designer-set look; the button is painted after InitializeComponent has set them.
        Public Property BadgeColor As Color = Color.FromArgb(215, 105, 74)
        Public Property BadgeCount As Integer
        Public Property BadgeFont As Font = New Font("Segoe UI", 7.25!)
        Public Property ShowBadgeMode As ShowBadgeModes = ShowBadgeModes.NeverShow
        ''' <summary>The theme of this button when UseDefaultTheme is False.</summary>
        Public Property ButtonTheme As Themes = Themes.Office2013
        Public Property ButtonType As ButtonTypes = ButtonTypes.ImageTextDefaultToolbar
        ''' <summary>The icon shown by an ImageTextDefaultToolbar button.</summary>
        Public Property CustomButtonCode As Icons.gssIcons.IconImage = Icons.gssIcons.IconImage.NoImage
        Public Property CustomButtonColorDisabled As Color = Color.FromArgb(171, 171, 171)
        Public Property CustomButtonColorOver As Color = Color.FromArgb(238, 218, 35)
        Public Property CustomButtonColorUp As Color = Color.White
        ''' <summary>Size of the glyph, centred in the button.</summary>
        Public Property CustomButtonSize As Size = New Size(24, 24)
        ''' <summary>True to follow the shared Theme instead of ButtonTheme.</summary>
        Public Property UseDefaultTheme As Boolean
        ''' <summary>True to draw a focus rectangle while the button has the focus (spelling as in the vendor's API).</summary>
        Public Property VisbileFocusCues As Boolean = True

        ''' <summary>Text of the hover tip ("" for none).</summary>
        Public Property ToolTipText As String
            Get
                Return _toolTipText
            End Get
            Set(value As String)
                _toolTipText = If(value, "")
                UpdateToolTip()
            End Set
        End Property

        ''' <summary>Title of the hover tip; shown when UseCustomTip is True.</summary>
        Public Property ToolTipTitle As String
            Get
                Return _toolTipTitle
            End Get
            Set(value As String)
                _toolTipTitle = If(value, "")
                UpdateToolTip()
            End Set
        End Property

        ''' <summary>True to show ToolTipTitle above ToolTipText in the hover tip.</summary>
        <DefaultValue(False)>
        Public Property UseCustomTip As Boolean
            Get
                Return _useCustomTip
            End Get
            Set(value As Boolean)
                _useCustomTip = value
                UpdateToolTip()
            End Set
        End Property

        ''' <summary>The theme in effect: the shared Theme or ButtonTheme.</summary>
        Protected ReadOnly Property EffectiveTheme As Themes
            Get
                Return If(UseDefaultTheme, _theme, ButtonTheme)
            End Get
        End Property

        ''' <summary>The icon drawn: the ButtonType's own glyph or CustomButtonCode.</summary>
        Protected Overridable ReadOnly Property GlyphIcon As Icons.gssIcons.IconImage
            Get
                Select Case ButtonType
                    Case ButtonTypes.Settings : Return Icons.gssIcons.IconImage.Settings
                    Case ButtonTypes.Close : Return Icons.gssIcons.IconImage.Close
                    Case Else : Return CustomButtonCode
                End Select
            End Get
        End Property

#End Region

#Region "Clicking"

        ''' <summary>Raises Click, as a mouse click would, if the button is visible and enabled.</summary>
        Public Sub PerformClick()
            If CanSelect Then OnClick(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            _hover = True
            Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            _hover = False
            _pressed = False
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                _pressed = True
                If TabStop AndAlso CanFocus Then Focus()
                Invalidate()
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            _pressed = False
            Invalidate()
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            If e.KeyCode = Keys.Space AndAlso Not e.Handled Then PerformClick()
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            If Not Enabled Then
                _hover = False
                _pressed = False
            End If
            Invalidate()
            MyBase.OnEnabledChanged(e)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            Invalidate()
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides ReadOnly Property ShowFocusCues As Boolean
            Get
                Return VisbileFocusCues
            End Get
        End Property

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim bounds = ClientRectangle
            If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Exit Sub
            Dim tc As Color = ThemeColor(EffectiveTheme)

            ' Background
            Dim face = bounds
            face.Inflate(-1, -1)
            If UseDefaultTheme Then
                Dim fill As Color = tc
                If Not Enabled Then
                    fill = Colors.Colors.Blend(tc, Color.FromArgb(200, 200, 200), 0.7R)
                ElseIf _pressed Then
                    fill = Colors.Colors.Blend(tc, Color.Black, 0.2R)
                ElseIf _hover Then
                    fill = Colors.Colors.Blend(tc, Color.White, 0.2R)
                End If
                FillRounded(g, face, fill)
            ElseIf Enabled AndAlso (_hover OrElse _pressed) Then
                FillRounded(g, face, Color.FromArgb(If(_pressed, 110, 60), tc))
            End If

            ' Glyph and text
            Dim glyphColor As Color = If(Not Enabled, CustomButtonColorDisabled, If(_hover OrElse _pressed, CustomButtonColorOver, CustomButtonColorUp))
            Dim glyphSize As New Size(Math.Min(CustomButtonSize.Width, bounds.Width), Math.Min(CustomButtonSize.Height, bounds.Height))
            Dim textHeight As Integer = If(String.IsNullOrEmpty(Text), 0, Font.Height)
            If glyphSize.Height + textHeight > bounds.Height Then textHeight = 0
            Dim top = bounds.Y + (bounds.Height - glyphSize.Height - textHeight) \ 2
            Dim glyphRect As New Rectangle(bounds.X + (bounds.Width - glyphSize.Width) \ 2, top, glyphSize.Width, glyphSize.Height)
            Icons.IconPainter.Draw(g, GlyphIcon, glyphRect, glyphColor)
            If textHeight > 0 Then
                Dim textRect As New Rectangle(bounds.X, glyphRect.Bottom, bounds.Width, textHeight)
                TextRenderer.DrawText(g, Text, Font, textRect, glyphColor,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            End If

            ' Badge
            If ShowBadgeMode = ShowBadgeModes.AlwaysShow OrElse (ShowBadgeMode = ShowBadgeModes.ShowWhenNotZero AndAlso BadgeCount <> 0) Then
                Dim s = BadgeCount.ToString()
                Dim d = Math.Max(BadgeFont.Height + 2, TextRenderer.MeasureText(s, BadgeFont).Width)
                Dim badge As New Rectangle(bounds.Right - d - 1, bounds.Y + 1, d, BadgeFont.Height + 2)
                Dim oldMode = g.SmoothingMode
                g.SmoothingMode = SmoothingMode.AntiAlias
                Using b As New SolidBrush(BadgeColor)
                    g.FillEllipse(b, badge)
                End Using
                g.SmoothingMode = oldMode
                TextRenderer.DrawText(g, s, BadgeFont, badge, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If

            If Focused AndAlso VisbileFocusCues Then
                Dim fr = bounds
                fr.Inflate(-2, -2)
                ControlPaint.DrawFocusRectangle(g, fr)
            End If
        End Sub

        Private Shared Sub FillRounded(ByVal g As Graphics, ByVal r As Rectangle, ByVal color As Color)
            If r.Width <= 0 OrElse r.Height <= 0 Then Exit Sub
            Dim radius = Math.Max(1, Math.Min(4, Math.Min(r.Width, r.Height) \ 4))
            Using path As New GraphicsPath, b As New SolidBrush(color)
                path.AddArc(r.X, r.Y, radius * 2, radius * 2, 180, 90)
                path.AddArc(r.Right - radius * 2, r.Y, radius * 2, radius * 2, 270, 90)
                path.AddArc(r.Right - radius * 2, r.Bottom - radius * 2, radius * 2, radius * 2, 0, 90)
                path.AddArc(r.X, r.Bottom - radius * 2, radius * 2, radius * 2, 90, 90)
                path.CloseFigure()
                Dim oldMode = g.SmoothingMode
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.FillPath(b, path)
                g.SmoothingMode = oldMode
            End Using
        End Sub

        ''' <summary>Repaints now on the UI thread, or posts the repaint there from another thread.</summary>
        Friend Sub RepaintFromAnyThread()
            If IsDisposed Then Exit Sub
            If InvokeRequired Then
                If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf Invalidate))
            Else
                Invalidate()
            End If
        End Sub

#End Region

        Private Sub UpdateToolTip()
            If _toolTipText = "" AndAlso Not (_useCustomTip AndAlso _toolTipTitle <> "") Then
                If _toolTip IsNot Nothing Then _toolTip.SetToolTip(Me, Nothing)
                Exit Sub
            End If
            If _toolTip Is Nothing Then _toolTip = New ToolTip With {.ShowAlways = True}
            _toolTip.ToolTipTitle = If(_useCustomTip, _toolTipTitle, "")
            _toolTip.SetToolTip(Me, If(_toolTipText = "", _toolTipTitle, _toolTipText))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _toolTip IsNot Nothing Then
                _toolTip.Dispose()
                _toolTip = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
