' Stand-in for the ERP vendor's gssComponents library: gssPanel.
Namespace gssComponents.Controls

    ''' <summary>
    ''' A Panel with an optional border. Each side of the border is BorderSize's value for that side
    ''' in pixels, drawn in BorderColor. GSSColor only names the colour scheme; the BackColor set
    ''' on the panel is the one shown.
    ''' </summary>
    Public Class gssPanel
        Inherits Panel

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property BorderColor As Color = Color.FromArgb(171, 171, 171)
        Public Property BorderSize As Padding = New Padding(1)
        Public Property BorderVisible As Boolean
        Public Property GSSColor As Colors.Colors.ColorCodes = Colors.Colors.ColorCodes.None

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If BorderVisible Then PaintBorder(e.Graphics, ClientRectangle, BorderSize, BorderColor)
        End Sub

        ''' <summary>Fills each side of bounds with the thickness given by size.</summary>
        Friend Shared Sub PaintBorder(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal size As Padding, ByVal color As Color)
            If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Exit Sub
            Using b As New SolidBrush(color)
                If size.Top > 0 Then g.FillRectangle(b, bounds.Left, bounds.Top, bounds.Width, size.Top)
                If size.Bottom > 0 Then g.FillRectangle(b, bounds.Left, bounds.Bottom - size.Bottom, bounds.Width, size.Bottom)
                If size.Left > 0 Then g.FillRectangle(b, bounds.Left, bounds.Top, size.Left, bounds.Height)
                If size.Right > 0 Then g.FillRectangle(b, bounds.Right - size.Right, bounds.Top, size.Right, bounds.Height)
            End Using
        End Sub

    End Class

End Namespace
