Imports System.Drawing.Drawing2D

Namespace gssComponents.Icons

    ''' <summary>
    ''' The library's icon set. The vendor's images are not available: each IconImage is drawn as a
    ''' simple placeholder outline (see IconPainter), and NoImage draws nothing.
    ''' The class is type-imported by some program files, so it has no public shared members.
    ''' </summary>
    Public NotInheritable Class gssIcons

        Private Sub New()
        End Sub

        Public Enum IconImage
            NoImage = 0
            ArrowRight
            ArrowLeft
            Compare
            ExportFileCSV
            Unlock_01
            Lock_01
            Warning
            Information
            Source_Purchasing
            JobEstimate
            PurchaseOrderNew
            Settings
            Close
        End Enum

    End Class

    ''' <summary>Draws the placeholder glyph of an IconImage into a rectangle.</summary>
    Friend NotInheritable Class IconPainter

        Private Sub New()
        End Sub

        Friend Shared Sub Draw(ByVal g As Graphics, ByVal icon As gssIcons.IconImage, ByVal r As Rectangle, ByVal color As Color)
            If icon = gssIcons.IconImage.NoImage OrElse r.Width < 4 OrElse r.Height < 4 Then Exit Sub
            Dim oldMode = g.SmoothingMode
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim w As Single = Math.Max(1.5F, Math.Min(r.Width, r.Height) / 12.0F)
            Using pen As New Pen(color, w), brush As New SolidBrush(color)
                pen.LineJoin = LineJoin.Round
                pen.StartCap = LineCap.Round
                pen.EndCap = LineCap.Round
                Dim x = r.X, y = r.Y, cw = r.Width, ch = r.Height
                Select Case icon
                    Case gssIcons.IconImage.ArrowRight, gssIcons.IconImage.ArrowLeft
                        Dim midY = y + ch / 2.0F
                        Dim pts = {New PointF(x + cw * 0.2F, midY), New PointF(x + cw * 0.8F, midY),
                                   New PointF(x + cw * 0.55F, y + ch * 0.25F), New PointF(x + cw * 0.8F, midY),
                                   New PointF(x + cw * 0.55F, y + ch * 0.75F)}
                        If icon = gssIcons.IconImage.ArrowLeft Then
                            For i = 0 To pts.Length - 1
                                pts(i).X = x + cw - (pts(i).X - x)
                            Next
                        End If
                        g.DrawLine(pen, pts(0), pts(1))
                        g.DrawLines(pen, {pts(2), pts(3), pts(4)})
                    Case gssIcons.IconImage.Compare
                        g.DrawRectangle(pen, x + cw * 0.1F, y + ch * 0.15F, cw * 0.45F, ch * 0.55F)
                        g.DrawRectangle(pen, x + cw * 0.45F, y + ch * 0.3F, cw * 0.45F, ch * 0.55F)
                    Case gssIcons.IconImage.ExportFileCSV, gssIcons.IconImage.PurchaseOrderNew, gssIcons.IconImage.JobEstimate
                        DrawDocument(g, pen, r)
                        If icon = gssIcons.IconImage.PurchaseOrderNew Then
                            g.DrawLine(pen, x + cw * 0.5F, y + ch * 0.45F, x + cw * 0.5F, y + ch * 0.75F)
                            g.DrawLine(pen, x + cw * 0.35F, y + ch * 0.6F, x + cw * 0.65F, y + ch * 0.6F)
                        Else
                            For i = 0 To 2
                                Dim ly = y + ch * (0.45F + i * 0.13F)
                                g.DrawLine(pen, x + cw * 0.33F, ly, x + cw * 0.67F, ly)
                            Next
                        End If
                    Case gssIcons.IconImage.Lock_01, gssIcons.IconImage.Unlock_01
                        g.FillRectangle(brush, x + cw * 0.22F, y + ch * 0.45F, cw * 0.56F, ch * 0.42F)
                        Dim shackle As New RectangleF(x + cw * 0.32F, y + ch * 0.12F, cw * 0.36F, ch * 0.5F)
                        If icon = gssIcons.IconImage.Unlock_01 Then shackle.Offset(cw * 0.18F, -ch * 0.05F)
                        g.DrawArc(pen, shackle, 180, 180)
                        g.DrawLine(pen, shackle.Right, shackle.Y + shackle.Height / 2, shackle.Right, y + ch * 0.45F)
                        If icon = gssIcons.IconImage.Lock_01 Then g.DrawLine(pen, shackle.X, shackle.Y + shackle.Height / 2, shackle.X, y + ch * 0.45F)
                    Case gssIcons.IconImage.Warning
                        g.DrawPolygon(pen, {New PointF(x + cw / 2.0F, y + ch * 0.1F), New PointF(x + cw * 0.92F, y + ch * 0.88F), New PointF(x + cw * 0.08F, y + ch * 0.88F)})
                        g.DrawLine(pen, x + cw / 2.0F, y + ch * 0.38F, x + cw / 2.0F, y + ch * 0.62F)
                        g.FillEllipse(brush, x + cw / 2.0F - w, y + ch * 0.72F - w, w * 2, w * 2)
                    Case gssIcons.IconImage.Information
                        g.DrawEllipse(pen, x + cw * 0.1F, y + ch * 0.1F, cw * 0.8F, ch * 0.8F)
                        g.DrawLine(pen, x + cw / 2.0F, y + ch * 0.45F, x + cw / 2.0F, y + ch * 0.7F)
                        g.FillEllipse(brush, x + cw / 2.0F - w, y + ch * 0.3F - w, w * 2, w * 2)
                    Case gssIcons.IconImage.Source_Purchasing
                        ' A shopping bag: body and handle.
                        g.DrawRectangle(pen, x + cw * 0.2F, y + ch * 0.38F, cw * 0.6F, ch * 0.5F)
                        g.DrawArc(pen, x + cw * 0.35F, y + ch * 0.12F, cw * 0.3F, ch * 0.5F, 180, 180)
                    Case gssIcons.IconImage.Settings
                        DrawGear(g, pen, r)
                    Case gssIcons.IconImage.Close
                        g.DrawLine(pen, x + cw * 0.25F, y + ch * 0.25F, x + cw * 0.75F, y + ch * 0.75F)
                        g.DrawLine(pen, x + cw * 0.75F, y + ch * 0.25F, x + cw * 0.25F, y + ch * 0.75F)
                    Case Else
                        g.DrawRectangle(pen, x + cw * 0.2F, y + ch * 0.2F, cw * 0.6F, ch * 0.6F)
                End Select
            End Using
            g.SmoothingMode = oldMode
        End Sub

        Private Shared Sub DrawDocument(ByVal g As Graphics, ByVal pen As Pen, ByVal r As Rectangle)
            Dim x = r.X, y = r.Y, cw = r.Width, ch = r.Height
            Dim fold = cw * 0.18F
            g.DrawLines(pen, {New PointF(x + cw * 0.78F - fold, y + ch * 0.1F), New PointF(x + cw * 0.22F, y + ch * 0.1F),
                              New PointF(x + cw * 0.22F, y + ch * 0.9F), New PointF(x + cw * 0.78F, y + ch * 0.9F),
                              New PointF(x + cw * 0.78F, y + ch * 0.1F + fold), New PointF(x + cw * 0.78F - fold, y + ch * 0.1F),
                              New PointF(x + cw * 0.78F - fold, y + ch * 0.1F + fold), New PointF(x + cw * 0.78F, y + ch * 0.1F + fold)})
        End Sub

        Private Shared Sub DrawGear(ByVal g As Graphics, ByVal pen As Pen, ByVal r As Rectangle)
            Dim cx = r.X + r.Width / 2.0F, cy = r.Y + r.Height / 2.0F
            Dim outer = Math.Min(r.Width, r.Height) * 0.45F
            Dim inner = outer * 0.62F
            For i = 0 To 7
                Dim a = i * Math.PI / 4
                g.DrawLine(pen, CSng(cx + Math.Cos(a) * inner), CSng(cy + Math.Sin(a) * inner),
                                CSng(cx + Math.Cos(a) * outer), CSng(cy + Math.Sin(a) * outer))
            Next
            g.DrawEllipse(pen, cx - inner, cy - inner, inner * 2, inner * 2)
            g.DrawEllipse(pen, cx - inner * 0.4F, cy - inner * 0.4F, inner * 0.8F, inner * 0.8F)
        End Sub

    End Class

End Namespace
