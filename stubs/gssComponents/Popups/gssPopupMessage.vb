' Stand-in for the ERP vendor's gssComponents library: gssPopupMessage.
Imports System.ComponentModel

Namespace gssComponents.Popups

    ''' <summary>
    ''' A toast window: a coloured band with the icon on the left, the title, message lines and any
    ''' hosted controls (such as progress bars) on the right, and a close cross.
    ''' Build it, then pass it to gssPopupController.AddMessage to show it. HideMessage closes it;
    ''' the user can close it at any time by clicking it.
    ''' Create and use it on the UI thread; HideMessage may also be called from other threads.
    ''' </summary>
    Public Class gssPopupMessage
        Inherits Form

        Public Enum TextType
            Normal = 0
            Bold
            Italic
            Small
        End Enum

        Private Const PopupWidth As Integer = 340
        Private Const BandWidth As Integer = 52
        Private Const Pad As Integer = 10

        Private ReadOnly _color As Color
        Private ReadOnly _icon As Icons.gssIcons.IconImage
        Private ReadOnly _title As Label
        Private ReadOnly _closeBox As Label
        Private ReadOnly _items As New List(Of ItemLayout)
        Private _hidden As Boolean

        Private Class ItemLayout
            Public Control As Control
            Public FillWidth As Boolean
            Public Center As Boolean
            Public SpaceAfter As Boolean
        End Class

        ''' <summary>
        ''' A popup with a title, band colour and icon. closeOnClick True (the default) lets a click
        ''' anywhere on the popup close it; the close cross always does.
        ''' </summary>
        Public Sub New(ByVal title As String, ByVal bandColor As Color, ByVal icon As Icons.gssIcons.IconImage,
                       Optional ByVal closeOnClick As Boolean = True)
            MyBase.New()
            _color = If(bandColor.IsEmpty, Colors.Colors.MenuTileBlue, bandColor)
            _icon = icon
            Me.CloseOnClick = closeOnClick
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            TopMost = True
            BackColor = Color.White
            Font = New Font("Segoe UI", 9.0!)
            Text = If(title, "")
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            ClientSize = New Size(PopupWidth, 80)

            _title = New Label With {
                .AutoSize = False,
                .Text = If(title, ""),
                .Font = New Font("Segoe UI Semibold", 11.0!),
                .ForeColor = _color,
                .BackColor = Color.Transparent,
                .UseMnemonic = False}
            _closeBox = New Label With {
                .AutoSize = False,
                .Text = "×",
                .Font = New Font("Segoe UI", 11.0!),
                .ForeColor = Color.Gray,
                .TextAlign = ContentAlignment.MiddleCenter,
                .BackColor = Color.Transparent,
                .Cursor = Cursors.Hand}
            AddHandler _closeBox.Click, Sub() HideMessage()
            AddHandler _closeBox.MouseEnter, Sub() _closeBox.ForeColor = Color.Black
            AddHandler _closeBox.MouseLeave, Sub() _closeBox.ForeColor = Color.Gray
            Controls.Add(_title)
            Controls.Add(_closeBox)
            HookClick(_title)
        End Sub

        ''' <summary>True to close the popup when it is clicked anywhere.</summary>
        <DefaultValue(True)>
        Public Property CloseOnClick As Boolean

        ''' <summary>The band colour.</summary>
        Public ReadOnly Property TitleColor As Color
            Get
                Return _color
            End Get
        End Property

        ''' <summary>True once HideMessage has run or the popup was closed.</summary>
        Public ReadOnly Property IsHidden As Boolean
            Get
                Return _hidden OrElse IsDisposed
            End Get
        End Property

        ' Shown without taking the focus from the program's window.
        Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property CreateParams As CreateParams
            Get
                Const WS_EX_TOOLWINDOW As Integer = &H80
                Const WS_EX_NOACTIVATE As Integer = &H8000000
                Dim cp = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or WS_EX_TOOLWINDOW Or WS_EX_NOACTIVATE
                Return cp
            End Get
        End Property

#Region "Content"

        ''' <summary>
        ''' Adds a line of text. emphasize draws it in the band colour. linkText and tag are kept
        ''' with the line (as the label's AccessibleDescription and Tag).
        ''' </summary>
        Public Sub AddMessage(ByVal text As String, Optional ByVal emphasize As Boolean = False,
                              Optional ByVal linkText As String = "", Optional ByVal tag As Object = Nothing,
                              Optional ByVal textType As TextType = TextType.Normal)
            Dim style = FontStyle.Regular
            Dim size = 9.0!
            Select Case textType
                Case TextType.Bold : style = FontStyle.Bold
                Case TextType.Italic : style = FontStyle.Italic
                Case TextType.Small : size = 8.0!
            End Select
            Dim lbl As New Label With {
                .AutoSize = False,
                .Text = If(text, ""),
                .Font = New Font("Segoe UI", size, style),
                .ForeColor = If(emphasize, _color, Color.FromArgb(51, 51, 51)),
                .BackColor = Color.Transparent,
                .UseMnemonic = False,
                .Tag = tag,
                .AccessibleDescription = linkText}
            HookClick(lbl)
            AddItem(lbl, True, False, False)
        End Sub

        ''' <summary>Adds a progress bar across the popup.</summary>
        Public Sub AddProgress(ByVal progressBar As Global.gssComponents.Controls.gssProgressBar,
                               Optional ByVal center As Boolean = False, Optional ByVal fillWidth As Boolean = True)
            AddItem(progressBar, fillWidth, center, True)
        End Sub

        ''' <summary>
        ''' Adds any control. fillWidth stretches it across the popup, center centres it (when it
        ''' keeps its own width), spaceAfter leaves a gap under it.
        ''' </summary>
        Public Sub AddControl(ByVal ctrl As Control, Optional ByVal fillWidth As Boolean = True,
                              Optional ByVal center As Boolean = False, Optional ByVal spaceAfter As Boolean = True)
            AddItem(ctrl, fillWidth, center, spaceAfter)
        End Sub

        Private Sub AddItem(ByVal ctrl As Control, ByVal fillWidth As Boolean, ByVal center As Boolean, ByVal spaceAfter As Boolean)
            If ctrl Is Nothing Then Throw New ArgumentNullException(NameOf(ctrl))
            _items.Add(New ItemLayout With {.Control = ctrl, .FillWidth = fillWidth, .Center = center, .SpaceAfter = spaceAfter})
            Controls.Add(ctrl)
            AddHandler ctrl.SizeChanged, AddressOf ItemSizeChanged
            LayoutContent()
        End Sub

        Private Sub ItemSizeChanged(sender As Object, e As EventArgs)
            LayoutContent()
        End Sub

        ''' <summary>Stacks title, lines and controls and sets the popup's height to fit.</summary>
        Private Sub LayoutContent()
            Dim left = BandWidth + Pad
            Dim width = PopupWidth - left - Pad
            _closeBox.SetBounds(PopupWidth - 24, 2, 22, 22)
            _title.SetBounds(left, Pad - 2, width - 14, _title.Font.Height + 4)
            Dim y = _title.Bottom + 4
            For Each it In _items
                Dim c = it.Control
                RemoveHandler c.SizeChanged, AddressOf ItemSizeChanged
                If TypeOf c Is Label Then
                    Dim measured = TextRenderer.MeasureText(c.Text, c.Font, New Size(width, Integer.MaxValue), TextFormatFlags.WordBreak)
                    c.SetBounds(left, y, width, measured.Height + 2)
                ElseIf it.FillWidth Then
                    c.SetBounds(left, y, width, c.Height)
                ElseIf it.Center Then
                    c.Location = New Point(left + Math.Max(0, (width - c.Width) \ 2), y)
                Else
                    c.Location = New Point(left, y)
                End If
                AddHandler c.SizeChanged, AddressOf ItemSizeChanged
                y = c.Bottom + If(it.SpaceAfter, 8, 3)
            Next
            ClientSize = New Size(PopupWidth, Math.Max(64, y + Pad - 3))
            Invalidate()
        End Sub

        Private Sub HookClick(ByVal c As Control)
            AddHandler c.Click, AddressOf ContentClicked
        End Sub

        Private Sub ContentClicked(sender As Object, e As EventArgs)
            If CloseOnClick Then HideMessage()
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            If CloseOnClick Then HideMessage()
        End Sub

#End Region

        ''' <summary>Closes the popup. Safe to call more than once and from any thread.</summary>
        Public Sub HideMessage()
            If IsDisposed Then Exit Sub
            If InvokeRequired Then
                BeginInvoke(New MethodInvoker(AddressOf HideMessage))
                Exit Sub
            End If
            If _hidden Then Exit Sub
            _hidden = True
            Close()
            ' A popup that was never shown is not disposed by Close.
            If Not IsDisposed AndAlso Not Visible Then Dispose()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            Using band As New SolidBrush(_color)
                g.FillRectangle(band, 0, 0, BandWidth, ClientSize.Height)
            End Using
            Dim iconSize = 28
            Icons.IconPainter.Draw(g, _icon, New Rectangle((BandWidth - iconSize) \ 2, Pad, iconSize, iconSize), Color.White)
            Using border As New Pen(Colors.Colors.Blend(_color, Color.Gray, 0.5R))
                g.DrawRectangle(border, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End Using
        End Sub

    End Class

End Namespace
