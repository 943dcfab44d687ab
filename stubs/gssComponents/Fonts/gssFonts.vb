' Stand-in for the ERP vendor's gssComponents library: gssFonts.
Namespace gssComponents.Fonts

    ''' <summary>The library's shared fonts. Missing families are substituted by the system.</summary>
    Public NotInheritable Class gssFonts

        Private Sub New()
        End Sub

        ''' <summary>Bold text, used for line titles in tooltips.</summary>
        Public Shared ReadOnly fontEmphasis As New Font("Segoe UI", 9.0!, FontStyle.Bold)
        ''' <summary>Sub-heading text.</summary>
        Public Shared ReadOnly fontSubtitle As New Font("Segoe UI Semibold", 10.0!, FontStyle.Regular)
        ''' <summary>Ordinary label text.</summary>
        Public Shared ReadOnly fontLabel As New Font("Segoe UI", 8.25!, FontStyle.Regular)
        ''' <summary>Large heading text (the loading panel's caption).</summary>
        Friend Shared ReadOnly fontTitle As New Font("Segoe UI Semibold", 14.25!, FontStyle.Regular)

    End Class

End Namespace
