' Stand-in for the ERP vendor's gssComponents library: Colors.
Namespace gssComponents.Colors

    ''' <summary>
    ''' The library's colour constants and colour arithmetic.
    ''' The class is type-imported by some program files, so only the members the program uses
    ''' are Public; helpers are Friend.
    ''' </summary>
    Public NotInheritable Class Colors

        Private Sub New()
        End Sub

        ''' <summary>Named colours that controls can take as their colour scheme.</summary>
        Public Enum ColorCodes
            None = 0
            GSSBlue
            GSSDarkBlue
            GSSGray
            Tan
            White
        End Enum

        ''' <summary>How GetColorByDifference shifts a colour.</summary>
        Public Enum ColorModes
            ''' <summary>Dark colours get lighter and light colours get darker.</summary>
            Normal = 0
            Lighter
            Darker
        End Enum

        ''' <summary>Title colour of popup messages.</summary>
        Public Shared ReadOnly MenuTileBlue As Color = Color.FromArgb(0, 114, 198)
        ''' <summary>Text colour used on dark backgrounds.</summary>
        Public Shared ReadOnly TextLight As Color = Color.FromArgb(240, 240, 240)
        ''' <summary>Text colour used on light backgrounds.</summary>
        Public Shared ReadOnly TextDark As Color = Color.FromArgb(51, 51, 51)

        ''' <summary>
        ''' Returns baseColor moved by difference steps (0-255) on each channel, with the given alpha.
        ''' Normal mode lightens a dark colour and darkens a light one, so the result always
        ''' stands apart from the input.
        ''' </summary>
        Public Shared Function GetColorByDifference(ByVal baseColor As Color, ByVal difference As Integer,
                                                    Optional ByVal mode As ColorModes = ColorModes.Normal,
                                                    Optional ByVal alpha As Integer = 255) As Color
            Dim lighten As Boolean
            Select Case mode
                Case ColorModes.Lighter
                    lighten = True
                Case ColorModes.Darker
                    lighten = False
                Case Else
                    lighten = baseColor.GetBrightness() < 0.5F
            End Select
            Dim d As Integer = If(lighten, Math.Abs(difference), -Math.Abs(difference))
            Return Color.FromArgb(Clamp(alpha), Clamp(baseColor.R + d), Clamp(baseColor.G + d), Clamp(baseColor.B + d))
        End Function

        ''' <summary>The colour for a colour code. GSSBlue is the program's header blue.</summary>
        Friend Shared Function GetColor(ByVal code As ColorCodes) As Color
            Select Case code
                Case ColorCodes.GSSBlue
                    Return Color.FromArgb(82, 145, 204)
                Case ColorCodes.GSSDarkBlue
                    Return Color.FromArgb(49, 87, 122)
                Case ColorCodes.GSSGray
                    Return Color.FromArgb(237, 237, 237)
                Case ColorCodes.Tan
                    Return Color.FromArgb(222, 207, 178)
                Case ColorCodes.White
                    Return Color.White
                Case Else
                    Return Color.Empty
            End Select
        End Function

        ''' <summary>Blends two colours; amount 0 gives a, 1 gives b.</summary>
        Friend Shared Function Blend(ByVal a As Color, ByVal b As Color, ByVal amount As Double) As Color
            amount = Math.Max(0.0R, Math.Min(1.0R, amount))
            Return Color.FromArgb(Clamp(CInt(a.A + (CInt(b.A) - a.A) * amount)),
                                  Clamp(CInt(a.R + (CInt(b.R) - a.R) * amount)),
                                  Clamp(CInt(a.G + (CInt(b.G) - a.G) * amount)),
                                  Clamp(CInt(a.B + (CInt(b.B) - a.B) * amount)))
        End Function

        Private Shared Function Clamp(ByVal v As Integer) As Integer
            Return Math.Max(0, Math.Min(255, v))
        End Function

    End Class

End Namespace
