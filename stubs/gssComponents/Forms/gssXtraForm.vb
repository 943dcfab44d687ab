' Stand-in for the ERP vendor's gssComponents library: gssXtraForm.
Imports System.ComponentModel

Namespace gssComponents.Forms

    ''' <summary>Where the title bar icon of a gssXtraForm comes from.</summary>
    Public Enum FormIconMode
        ''' <summary>The icon given by TitleBarIcon.</summary>
        [DEFAULT] = 0
        ''' <summary>The form's own Icon property.</summary>
        USERDEFINED
        ''' <summary>No icon.</summary>
        NONE
    End Enum

    ''' <summary>
    ''' Base form of the ERP programs. It is a DevExpress XtraForm (Appearance, LookAndFeel) with
    ''' the vendor's title bar settings. The system draws the title bar here, so those settings are
    ''' kept but change only the icon: with FormIconMode.NONE the form shows no icon.
    ''' Dispose and WndProc are left to derived forms, which override both.
    ''' </summary>
    Public Class gssXtraForm
        Inherits DevExpress.XtraEditors.XtraForm

        Private _iconMode As FormIconMode = FormIconMode.USERDEFINED

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>Where the title bar icon comes from.</summary>
        <DefaultValue(GetType(FormIconMode), "USERDEFINED")>
        Public Property OverrideFormIconInTitleBar As FormIconMode
            Get
                Return _iconMode
            End Get
            Set(value As FormIconMode)
                _iconMode = value
                ShowIcon = (value <> FormIconMode.NONE)
            End Set
        End Property

        ''' <summary>Colour of the vendor's title bar.</summary>
        Public Property TitleBarColor As Color = Colors.Colors.GetColor(Colors.Colors.ColorCodes.GSSBlue)
        ''' <summary>Icon shown in the vendor's title bar when OverrideFormIconInTitleBar is DEFAULT.</summary>
        Public Property TitleBarIcon As Icons.gssIcons.IconImage = Icons.gssIcons.IconImage.NoImage
        ''' <summary>True for the vendor's narrow title bar.</summary>
        Public Property UseSmallTitleBar As Boolean

    End Class

End Namespace
