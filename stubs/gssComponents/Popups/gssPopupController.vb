' Stand-in for the ERP vendor's gssComponents library: gssPopupController.
Namespace gssComponents.Popups

    ''' <summary>
    ''' Shows gssPopupMessage windows stacked upwards from the bottom-right corner of the primary
    ''' screen's working area, oldest at the bottom, and closes the gaps when one goes away.
    ''' Use it on the UI thread.
    ''' </summary>
    Public Class gssPopupController

        Private Const Margin As Integer = 10
        Private Const Gap As Integer = 6
        Private ReadOnly _shown As New List(Of gssPopupMessage)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Shows message. bringToFront True also raises the popups above other topmost windows
        ''' again; every popup is topmost anyway. A popup that is hidden or already shown is ignored.
        ''' </summary>
        Public Sub AddMessage(ByVal message As gssPopupMessage, Optional ByVal bringToFront As Boolean = False)
            If message Is Nothing OrElse message.IsHidden OrElse _shown.Contains(message) Then Exit Sub
            _shown.Add(message)
            AddHandler message.FormClosed, AddressOf MessageFormClosed
            Arrange()
            message.Show()
            If bringToFront Then message.BringToFront()
        End Sub

        Private Sub MessageFormClosed(sender As Object, e As FormClosedEventArgs)
            Dim m = DirectCast(sender, gssPopupMessage)
            RemoveHandler m.FormClosed, AddressOf MessageFormClosed
            _shown.Remove(m)
            Arrange()
        End Sub

        ''' <summary>Places the popups bottom-up in the bottom-right corner.</summary>
        Private Sub Arrange()
            Dim area = Screen.PrimaryScreen.WorkingArea
            Dim bottom = area.Bottom - Margin
            For Each m In _shown
                If m.IsDisposed Then Continue For
                m.Location = New Point(area.Right - m.Width - Margin, bottom - m.Height)
                bottom -= m.Height + Gap
            Next
        End Sub

    End Class

End Namespace
