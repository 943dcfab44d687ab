' Stand-in for the DevExpress WinForms controls: DevExpress.Utils.Drawing (painter arguments, the expand-button painter, graphics info).
Namespace DevExpress.Utils.Drawing

    ''' <summary>What a painter needs to draw one element: where, and on which Graphics.</summary>
    Public Class ObjectInfoArgs
        Public Property Bounds As Rectangle
        Public Property Graphics As Graphics
    End Class

    ''' <summary>Arguments of an expand/collapse button.</summary>
    Public Class OpenCloseButtonInfoArgs
        Inherits ObjectInfoArgs
        Public Property Opened As Boolean
    End Class

    Public Class ObjectPainter
        Public Overridable Sub DrawObject(e As ObjectInfoArgs)
        End Sub
    End Class

    ''' <summary>The default tree button: a grey-framed box with a minus (opened) or a plus.</summary>
    Public Class OpenCloseButtonObjectPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(e As ObjectInfoArgs)
            Dim r As Rectangle = e.Bounds
            If e.Graphics Is Nothing OrElse r.Width < 5 OrElse r.Height < 5 Then Return
            Dim cx As Integer = r.X + (r.Width - 1) \ 2
            Dim cy As Integer = r.Y + (r.Height - 1) \ 2
            Using frame As New Pen(Color.FromArgb(145, 145, 145)), sign As New Pen(Color.FromArgb(64, 64, 64))
                e.Graphics.FillRectangle(Brushes.White, r.X, r.Y, r.Width - 1, r.Height - 1)
                e.Graphics.DrawRectangle(frame, r.X, r.Y, r.Width - 1, r.Height - 1)
                e.Graphics.DrawLine(sign, r.X + 2, cy, r.Right - 3, cy)
                Dim args As OpenCloseButtonInfoArgs = TryCast(e, OpenCloseButtonInfoArgs)
                If args Is Nothing OrElse Not args.Opened Then e.Graphics.DrawLine(sign, cx, r.Y + 2, cx, r.Bottom - 3)
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' Lends a Graphics for measuring. AddGraphics(Nothing) makes one of its own; calls nest, and
    ''' the last ReleaseGraphics frees what was made here.
    ''' </summary>
    Public Class GraphicsInfo
        Private _graphics As Graphics
        Private _bitmap As Bitmap
        Private _count As Integer

        Public ReadOnly Property Graphics As Graphics
            Get
                If _graphics Is Nothing Then
                    ' Not lent: make a measuring one that the next release frees.
                    AddGraphics(Nothing)
                    _count -= 1
                End If
                Return _graphics
            End Get
        End Property

        Public Sub AddGraphics(g As Graphics)
            _count += 1
            If _graphics IsNot Nothing AndAlso _count > 1 Then Return
            FreeOwn()
            If g IsNot Nothing Then
                _graphics = g
            Else
                _bitmap = New Bitmap(1, 1)
                _graphics = System.Drawing.Graphics.FromImage(_bitmap)
            End If
        End Sub

        Public Sub ReleaseGraphics()
            If _count > 0 Then _count -= 1
            If _count = 0 Then FreeOwn()
        End Sub

        Private Sub FreeOwn()
            If _bitmap IsNot Nothing Then
                _graphics.Dispose()
                _bitmap.Dispose()
            End If
            _graphics = Nothing
            _bitmap = Nothing
        End Sub
    End Class

End Namespace
