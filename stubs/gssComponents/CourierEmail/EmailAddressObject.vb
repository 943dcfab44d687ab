' Stand-in for the ERP vendor's gssComponents library: EmailAddressObject.
Namespace gssComponents.CourierEmail

    ''' <summary>One email recipient: an address and the name shown for it. Nothing is sent.</summary>
    Public Class EmailAddressObject

        Public Property Address As String
        Public Property DisplayName As String

        Public Sub New()
            Me.New("", "")
        End Sub

        Public Sub New(ByVal address As String, ByVal displayName As String)
            Me.Address = If(address, "")
            Me.DisplayName = If(displayName, "")
        End Sub

        Public Overrides Function ToString() As String
            If DisplayName = "" Then Return Address
            Return DisplayName & " <" & Address & ">"
        End Function

    End Class

End Namespace
