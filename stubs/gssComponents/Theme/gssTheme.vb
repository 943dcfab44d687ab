' Stand-in for the ERP vendor's gssComponents library: gssTheme.
Namespace gssComponents.Theme

    ''' <summary>
    ''' Holds the menu's theme colour string. Nothing in the program reaches this at run time.
    ''' </summary>
    Public NotInheritable Class gssTheme

        Private Sub New()
        End Sub

        Private Shared _themeString As String = ""

        ''' <summary>The theme string last passed to SetTheme ("" until then).</summary>
        Public Shared ReadOnly Property CurrentThemeString As String
            Get
                Return _themeString
            End Get
        End Property

        ''' <summary>Stores the theme colour string ("name|colour|colour|...").</summary>
        Public Shared Sub SetTheme(ByVal themeColorString As String)
            _themeString = If(themeColorString, "")
        End Sub

    End Class

    ''' <summary>Reads the menu's theme colour string.</summary>
    Public NotInheritable Class MenuTheme

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The theme colour string the ERP menu publishes in GSTHEMECOLORS, or "" when it is not set.
        ''' </summary>
        Public Shared Function GetThemeColorString() As String
            Return If(Environment.GetEnvironmentVariable("GSTHEMECOLORS"), "")
        End Function

    End Class

End Namespace
