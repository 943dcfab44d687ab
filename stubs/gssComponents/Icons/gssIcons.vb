' Stand-in for the ERP vendor's gssComponents library: gssIcons.
Namespace gssComponents.Icons

    ''' <summary>
    ''' The library's icon set. The vendor's images are not available: each IconImage is a blank
    ''' placeholder (see IconPainter).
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

    ''' <summary>The vendor's icon images are missing art: every IconImage is a blank placeholder.</summary>
    Friend NotInheritable Class IconPainter

        Private Sub New()
        End Sub

        Friend Shared Sub Draw(ByVal g As Graphics, ByVal icon As gssIcons.IconImage, ByVal r As Rectangle, ByVal color As Color)
        End Sub

    End Class

End Namespace
