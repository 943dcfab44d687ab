' Stand-in for the ERP vendor's gssComponents library: gssShadowPanel.
Namespace gssComponents.Controls

    ''' <summary>
    ''' A Panel whose content area (the client area less ContentOffset) is filled with
    ''' ContentBackColor and has a soft shadow of ShadowSize pixels around it, shifted by
    ''' ShadowOffset, in ShadowColor at ShadowOpacity. The rest of the panel shows the parent's
    ''' background. An optional border is drawn round the content area.
    ''' ContentBackColor, once set, wins over ContentGSSColor; until then the content takes the
    ''' colour of ContentGSSColor.
    ''' </summary>
    Public Class gssShadowPanel
        Inherits Panel

        Private _contentBackColor As Color = Color.Empty

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.Transparent
        End Sub

        Public Property BorderColor As Color = Color.FromArgb(171, 171, 171)
        Public Property BorderSize As Padding = New Padding(1)
        Public Property BorderVisible As Boolean

        ''' <summary>Colour of the content area.</summary>
        Public Property ContentBackColor As Color
            Get
                If _contentBackColor.IsEmpty Then Return Colors.Colors.GetColor(ContentGSSColor)
                Return _contentBackColor
            End Get
            Set(value As Color)
                _contentBackColor = value
                Invalidate()
            End Set
        End Property

        ''' <summary>Colour scheme of the content area, used while ContentBackColor is not set.</summary>
        Public Property ContentGSSColor As Colors.Colors.ColorCodes = Colors.Colors.ColorCodes.GSSBlue
        ''' <summary>Space between the panel's edge and the content area, per side.</summary>
        Public Property ContentOffset As Padding = New Padding(0)
        Public Property ShadowColor As Color = Color.Black
        ''' <summary>Shift of the shadow relative to the content area (Left/Top move it right/down).</summary>
        Public Property ShadowOffset As Padding = New Padding(0)
        ''' <summary>Opacity of the shadow next to the content, 0 to 1.</summary>
        Public Property ShadowOpacity As Double = 0.3R
        ''' <summary>Width of the shadow in pixels.</summary>
        Public Property ShadowSize As Integer = 5

        ''' <summary>The content area in client coordinates.</summary>
        Protected ReadOnly Property ContentRectangle As Rectangle
            Get
                Dim r = ClientRectangle
                Return New Rectangle(r.X + ContentOffset.Left, r.Y + ContentOffset.Top,
                                     Math.Max(0, r.Width - ContentOffset.Horizontal),
                                     Math.Max(0, r.Height - ContentOffset.Vertical))
            End Get
        End Property

        ' Drawn with the background, so transparent child controls show it as well.
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            Dim content = ContentRectangle
            Dim opacity = Math.Max(0.0R, Math.Min(1.0R, ShadowOpacity))
            If content.Width > 0 AndAlso content.Height > 0 Then
                ' Shadow: rings growing outwards, fading with distance.
                If ShadowSize > 0 AndAlso opacity > 0 Then
                    Dim shadow = content
                    shadow.Offset(ShadowOffset.Left - ShadowOffset.Right, ShadowOffset.Top - ShadowOffset.Bottom)
                    For i = ShadowSize To 1 Step -1
                        Dim alpha = CInt(255 * opacity * (1.0R - (i - 1) / CDbl(ShadowSize)) / 2)
                        Using p As New Pen(Color.FromArgb(Math.Max(0, Math.Min(255, alpha)), ShadowColor))
                            Dim ring = shadow
                            ring.Inflate(i, i)
                            e.Graphics.DrawRectangle(p, ring.X, ring.Y, ring.Width - 1, ring.Height - 1)
                        End Using
                    Next
                End If
                Using b As New SolidBrush(ContentBackColor)
                    e.Graphics.FillRectangle(b, content)
                End Using
                If BorderVisible Then gssPanel.PaintBorder(e.Graphics, content, BorderSize, BorderColor)
            End If
        End Sub

    End Class

End Namespace
