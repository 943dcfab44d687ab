' Stand-in for DevExpress.LookAndFeel, DevExpress.Skins and DevExpress.UserSkins.
' Skin names and colours are stored; they have no visual effect.
Imports System.ComponentModel

Namespace DevExpress.LookAndFeel

    ''' <summary>The look and feel of a control, a form or the whole application (Default). Store-only.</summary>
    Public Class UserLookAndFeel
        Private Shared _default As UserLookAndFeel

        Public Shared ReadOnly Property [Default] As UserLookAndFeel
            Get
                If _default Is Nothing Then _default = New UserLookAndFeel()
                Return _default
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(owner As Object)
            OwnerControl = owner
        End Sub

        ''' <summary>The control or component this look and feel belongs to, if any.</summary>
        Public ReadOnly Property OwnerControl As Object
        Public Property SkinName As String = "DevExpress Style"
        Public Property UseDefaultLookAndFeel As Boolean = True
        Public Property SkinMaskColor As Color = Color.Empty
        Public Property SkinMaskColor2 As Color = Color.Empty

        ''' <summary>The skin in force: the own one, or the default one when UseDefaultLookAndFeel is set.</summary>
        Public ReadOnly Property ActiveSkinName As String
            Get
                Return If(UseDefaultLookAndFeel AndAlso Me IsNot _default, [Default].SkinName, SkinName)
            End Get
        End Property

        Public Sub SetSkinStyle(skinName As String)
            Me.SkinName = skinName
        End Sub
    End Class

    ''' <summary>Component that holds the application-wide look and feel (UserLookAndFeel.Default).</summary>
    Public Class DefaultLookAndFeel
        Inherits Component

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return UserLookAndFeel.Default
            End Get
        End Property

        Public Property EnableBonusSkins As Boolean
    End Class

End Namespace

Namespace DevExpress.Skins

    ''' <summary>Skin switches; enabling form skins only records the request.</summary>
    Public NotInheritable Class SkinManager
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property FormSkinsEnabled As Boolean
        Public Shared ReadOnly Property MdiFormSkinsEnabled As Boolean

        Public Shared Sub EnableFormSkins()
            _FormSkinsEnabled = True
        End Sub

        Public Shared Sub EnableMdiFormSkins()
            _MdiFormSkinsEnabled = True
        End Sub
    End Class

End Namespace

Namespace DevExpress.UserSkins

    ''' <summary>The bonus skin pack; Register() only records the call.</summary>
    Public NotInheritable Class BonusSkins
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Registered As Boolean

        Public Shared Sub Register()
            _Registered = True
        End Sub
    End Class

End Namespace
