' Stand-in for the ERP vendor's gssComponents library: gssSettingsButton.
Imports System.ComponentModel

Namespace gssComponents.Settings

    ''' <summary>
    ''' The gear button that opens and closes its gssSettingsPanel. The panel exists from
    ''' construction on (the designer sets its properties through Panel); it is placed on the
    ''' button's form when first shown.
    ''' </summary>
    Public Class gssSettingsButton
        Inherits Global.gssComponents.Controls.gssPictureButton
        Implements ISupportInitialize

        Private ReadOnly _panel As gssSettingsPanel

        Public Sub New()
            MyBase.New()
            ButtonType = ButtonTypes.Settings
            _panel = New gssSettingsPanel With {.Owner = Me}
        End Sub

        ''' <summary>The settings panel this button opens.</summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
        Public ReadOnly Property Panel As gssSettingsPanel
            Get
                Return _panel
            End Get
        End Property

        ''' <summary>Opens the panel if it is closed, closes it if it is open.</summary>
        Public Sub TogglePanel()
            _panel.Expanded = Not _panel.Expanded
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            TogglePanel()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso Not _panel.IsDisposed Then
                _panel.HidePanel()
                If _panel.Parent Is Nothing Then _panel.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
