' Stand-in for the ERP vendor's gssComponents library: gssLoadingPanel.
Imports System.ComponentModel

Namespace gssComponents.Controls

    ''' <summary>
    ''' An overlay that covers its parent while work runs: Caption (heading), Detail (smaller text
    ''' under it) and, when ProgressBarVisible, a gssProgressBar, all centred.
    ''' Worker threads update it through InvokeRequired/Invoke, so the panel creates its window
    ''' handle as soon as it has a parent (a control without a handle reports InvokeRequired =
    ''' False on any thread).
    ''' </summary>
    Public Class gssLoadingPanel
        Inherits Panel

        Private ReadOnly _lblCaption As Label
        Private ReadOnly _lblDetail As Label
        Private ReadOnly _progress As gssProgressBar
        Private _borderVisible As Boolean = True
        Private _progressBarVisible As Boolean = True

        Public Sub New()
            Me.New("Loading", "Please Wait...")
        End Sub

        Public Sub New(ByVal caption As String, ByVal detail As String)
            MyBase.New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
            _lblCaption = New Label With {
                .AutoSize = False,
                .Text = If(caption, ""),
                .Font = Fonts.gssFonts.fontTitle,
                .ForeColor = Color.FromArgb(82, 145, 204),
                .TextAlign = ContentAlignment.BottomCenter,
                .BackColor = Color.Transparent,
                .Name = "lblCaption"}
            _lblDetail = New Label With {
                .AutoSize = False,
                .Text = If(detail, ""),
                .Font = New Font("Segoe UI", 9.75!),
                .ForeColor = Color.FromArgb(90, 90, 90),
                .TextAlign = ContentAlignment.TopCenter,
                .BackColor = Color.Transparent,
                .Name = "lblDetail"}
            _progress = New gssProgressBar With {
                .Name = "ProgressBar",
                .ShowProgressMode = gssProgressBar.ShowProgressModes.None,
                .CaptionMode = gssProgressBar.CaptionModes.NoCaption,
                .BarHeight = 8}
            Controls.Add(_lblCaption)
            Controls.Add(_lblDetail)
            Controls.Add(_progress)
            AddHandler _progress.SizeChanged, Sub() PerformLayout()
        End Sub

        ''' <summary>The heading text.</summary>
        Public Property Caption As String
            Get
                Return _lblCaption.Text
            End Get
            Set(value As String)
                _lblCaption.Text = If(value, "")
                _lblCaption.Refresh()
            End Set
        End Property

        ''' <summary>The text under the heading.</summary>
        Public Property Detail As String
            Get
                Return _lblDetail.Text
            End Get
            Set(value As String)
                _lblDetail.Text = If(value, "")
                _lblDetail.Refresh()
            End Set
        End Property

        ''' <summary>The panel's progress bar (hidden unless ProgressBarVisible).</summary>
        <Browsable(False)>
        Public ReadOnly Property ProgressBar As gssProgressBar
            Get
                Return _progress
            End Get
        End Property

        <DefaultValue(True)>
        Public Property ProgressBarVisible As Boolean
            Get
                Return _progressBarVisible
            End Get
            Set(value As Boolean)
                _progressBarVisible = value
                _progress.Visible = value
                PerformLayout()
            End Set
        End Property

        ''' <summary>True to draw a 1-pixel border round the panel.</summary>
        <DefaultValue(True)>
        Public Property BorderVisible As Boolean
            Get
                Return _borderVisible
            End Get
            Set(value As Boolean)
                _borderVisible = value
                Invalidate()
            End Set
        End Property

        Public Property BorderColor As Color = Color.FromArgb(171, 171, 171)

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If _lblCaption Is Nothing Then Exit Sub
            Dim client = ClientRectangle
            Dim w = Math.Max(50, Math.Min(client.Width - 40, 460))
            Dim left = client.X + (client.Width - w) \ 2
            Dim captionH = _lblCaption.Font.Height + 8
            Dim detailH = _lblDetail.Font.Height * 2 + 4
            Dim progressH = If(_progressBarVisible, _progress.Height + 12, 0)
            Dim top = client.Y + Math.Max(0, (client.Height - captionH - detailH - progressH) \ 2)
            _lblCaption.SetBounds(left, top, w, captionH)
            _lblDetail.SetBounds(left, top + captionH, w, detailH)
            _progress.SetBounds(left + w \ 8, top + captionH + detailH + 6, w - w \ 4, _progress.Height)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _borderVisible Then
                Using p As New Pen(BorderColor)
                    e.Graphics.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
                End Using
            End If
        End Sub

        ' Create the window handle as soon as there is a parent with one, so that InvokeRequired
        ' and Invoke work from worker threads even while the panel is hidden.
        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If Parent Is Nothing Then Exit Sub
            If Parent.IsHandleCreated Then
                EnsureHandle()
            Else
                AddHandler Parent.HandleCreated, AddressOf ParentHandleCreated
            End If
        End Sub

        Private Sub ParentHandleCreated(sender As Object, e As EventArgs)
            RemoveHandler DirectCast(sender, Control).HandleCreated, AddressOf ParentHandleCreated
            If sender Is Parent Then EnsureHandle()
        End Sub

        Private Sub EnsureHandle()
            If Not IsHandleCreated AndAlso Not IsDisposed Then
                Dim h As IntPtr = Handle
            End If
        End Sub

    End Class

End Namespace
