' Stand-in for DevExpress.XtraBars (bar manager, bar items, popup menus) and DevExpress.XtraBars.Ribbon.
' A PopupMenu is shown as a ContextMenuStrip built from its links each time it opens.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraBars

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem, link As Object)
            Me.Item = item
            Me.Link = link
        End Sub

        Public ReadOnly Property Item As BarItem
        ''' <summary>
        ''' Typed Object in this stub, where DevExpress uses BarItemLink, and PerformClick passes
        ''' Nothing for it.
        ''' </summary>
        Public ReadOnly Property Link As Object
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    ''' <summary>A command of a bar or menu. PerformClick raises ItemClick with the item as sender.</summary>
    Public Class BarItem
        Inherits Component

        Public Event ItemClick As ItemClickEventHandler

        Public Property Caption As String = ""
        Public Property Glyph As Image
        Public Property LargeGlyph As Image
        Public Property Id As Integer = -1
        Public Property Name As String = ""
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Hint As String = ""
        Public Property Manager As BarManager

        ''' <summary>Acts as a click by the user.</summary>
        Public Overridable Sub PerformClick()
            If Not Enabled Then Return
            OnItemClick(New ItemClickEventArgs(Me, Nothing))
        End Sub

        Protected Overridable Sub OnItemClick(e As ItemClickEventArgs)
            RaiseEvent ItemClick(Me, e)
        End Sub

        Public Overrides Function ToString() As String
            Return If(Caption <> "", Caption, Name)
        End Function
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    ''' <summary>An on/off item. A click flips Checked; CheckedChanged fires (item as sender) on every change.</summary>
    Public Class BarToggleSwitchItem
        Inherits BarItem

        Private _checked As Boolean

        Public Event CheckedChanged As ItemClickEventHandler

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If value = _checked Then Return
                _checked = value
                RaiseEvent CheckedChanged(Me, New ItemClickEventArgs(Me, Nothing))
            End Set
        End Property

        Public Overrides Sub PerformClick()
            If Not Enabled Then Return
            Checked = Not Checked
            MyBase.PerformClick()
        End Sub
    End Class

    Public Class BarItems
        Inherits Collection(Of BarItem)

        Public Property Manager As BarManager

        Public Sub AddRange(items As IEnumerable(Of BarItem))
            If items Is Nothing Then Return
            For Each it As BarItem In items
                Add(it)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BarItem)
            MyBase.InsertItem(index, item)
            If item IsNot Nothing AndAlso Manager IsNot Nothing Then item.Manager = Manager
        End Sub
    End Class

    ''' <summary>An (empty) docking strip of a BarManager.</summary>
    Public Class BarDockControl
        Inherits Control

        Public Property Manager As BarManager
    End Class

    Public Class BarDockControls
        Inherits Collection(Of BarDockControl)

        Public Property Manager As BarManager

        Protected Overrides Sub InsertItem(index As Integer, item As BarDockControl)
            MyBase.InsertItem(index, item)
            If item IsNot Nothing AndAlso Manager IsNot Nothing Then item.Manager = Manager
        End Sub
    End Class

    ''' <summary>Owns bar items and dock controls. No toolbars are drawn.</summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize


        Public Sub New()
            Items.Manager = Me
            DockControls.Manager = Me
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Items As New BarItems()
        Public ReadOnly Property DockControls As New BarDockControls()

        ''' <summary>
        ''' Only stored in this stub; DevExpress places the manager's dock controls and bars on this
        ''' form.
        ''' </summary>
        Public Property Form As Control
        Public Property MaxItemId As Integer

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A link of a menu to an item.</summary>
    Public Class LinkPersistInfo
        Public Sub New(item As BarItem)
            Me.New(item, False)
        End Sub

        Public Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public Property Item As BarItem
        Public Property BeginGroup As Boolean
    End Class

    Public Class LinksInfo
        Inherits Collection(Of LinkPersistInfo)

        Public Sub AddRange(links As IEnumerable(Of LinkPersistInfo))
            If links Is Nothing Then Return
            For Each l As LinkPersistInfo In links
                Add(l)
            Next
        End Sub
    End Class

    Public Class StateAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
        Public ReadOnly Property Hovered As New AppearanceObject()
        Public ReadOnly Property Pressed As New AppearanceObject()
    End Class

    ''' <summary>
    ''' BuildMenu reads only the back colour, fore colour and font of AppearanceMenu.Normal and the
    ''' back colour of SideStrip. The hovered, pressed, header, bar and caption appearances are
    ''' stored but have no effect here, unlike DevExpress, which paints with them.
    ''' </summary>
    Public Class MenuAppearance
        Public ReadOnly Property AppearanceMenu As New StateAppearances()
        Public ReadOnly Property HeaderItemAppearance As New AppearanceObject()
        Public ReadOnly Property MenuBar As New AppearanceObject()
        Public ReadOnly Property MenuCaption As New AppearanceObject()
        Public ReadOnly Property SideStrip As New AppearanceObject()
        Public ReadOnly Property SideStripNonRecent As New AppearanceObject()
    End Class

    ''' <summary>Colour table that paints the whole menu (image margin included) in one background colour.</summary>
    Friend Class FlatMenuColors
        Inherits ProfessionalColorTable

        Private ReadOnly _back As Color
        Private ReadOnly _margin As Color

        Public Sub New(back As Color, margin As Color)
            _back = back
            _margin = margin
            UseSystemColors = False
        End Sub

        Public Overrides ReadOnly Property ToolStripDropDownBackground As Color
            Get
                Return _back
            End Get
        End Property

        Public Overrides ReadOnly Property ImageMarginGradientBegin As Color
            Get
                Return _margin
            End Get
        End Property

        Public Overrides ReadOnly Property ImageMarginGradientMiddle As Color
            Get
                Return _margin
            End Get
        End Property

        Public Overrides ReadOnly Property ImageMarginGradientEnd As Color
            Get
                Return _margin
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A context menu of bar items. ShowPopup(screenPoint) shows the linked items; a click on an item raises its
    ''' ItemClick (a BarToggleSwitchItem flips Checked first, raising CheckedChanged). Visible is True while open.
    ''' </summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Private _menu As ContextMenuStrip
        Private _open As Boolean

        Public Event Popup As EventHandler
        Public Event CloseUp As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub New(manager As BarManager)
            Me.Manager = manager
        End Sub

        Public ReadOnly Property LinksPersistInfo As New LinksInfo()
        Public ReadOnly Property MenuAppearance As New MenuAppearance()

        Public Property Manager As BarManager
        Public Property Name As String = ""

        Public ReadOnly Property Visible As Boolean
            Get
                Return _open
            End Get
        End Property

        ''' <summary>
        ''' This stub ignores the manager argument, so Manager keeps whatever it held before. The
        ''' DevExpress overload shows the menu through the manager it is given.
        ''' </summary>
        Public Sub ShowPopup(manager As BarManager, screenPoint As Point)
            ShowPopup(screenPoint)
        End Sub

        ''' <summary>Shows the menu at a screen point.</summary>
        Public Sub ShowPopup(screenPoint As Point)
            Dim old As ContextMenuStrip = _menu
            HidePopup()
            If old IsNot Nothing Then old.Dispose()
            _menu = BuildMenu()
            If _menu.Items.Count = 0 Then Return
            _open = True
            RaiseEvent Popup(Me, EventArgs.Empty)
            _menu.Show(screenPoint)
        End Sub

        Public Sub HidePopup()
            If _menu IsNot Nothing AndAlso _menu.Visible Then _menu.Close()
            _open = False
        End Sub

        Private Function BuildMenu() As ContextMenuStrip
            Dim menu As New ContextMenuStrip()
            Dim normal As AppearanceObject = MenuAppearance.AppearanceMenu.Normal
            Dim back As Color = If(normal.Options.UseBackColor AndAlso Not normal.BackColor.IsEmpty, normal.BackColor, SystemColors.Menu)
            Dim side As AppearanceObject = MenuAppearance.SideStrip
            Dim margin As Color = If(side.Options.UseBackColor AndAlso Not side.BackColor.IsEmpty, side.BackColor, back)
            menu.Renderer = New ToolStripProfessionalRenderer(New FlatMenuColors(back, margin))
            menu.BackColor = back
            If normal.Options.UseFont Then menu.Font = normal.Font
            For Each link As LinkPersistInfo In LinksPersistInfo
                Dim item As BarItem = If(link Is Nothing, Nothing, link.Item)
                If item Is Nothing OrElse Not item.Visible Then Continue For
                If link.BeginGroup AndAlso menu.Items.Count > 0 Then menu.Items.Add(New ToolStripSeparator())
                Dim mi As New ToolStripMenuItem(item.Caption, item.Glyph) With {.Enabled = item.Enabled, .Tag = item, .Name = item.Name}
                If normal.Options.UseForeColor AndAlso Not normal.ForeColor.IsEmpty Then mi.ForeColor = normal.ForeColor
                Dim toggle = TryCast(item, BarToggleSwitchItem)
                If toggle IsNot Nothing Then
                    mi.Image = SwitchGlyph(toggle.Checked)
                    mi.ImageScaling = ToolStripItemImageScaling.None
                End If
                If item.Hint <> "" Then mi.ToolTipText = item.Hint
                AddHandler mi.Click, AddressOf MenuItemClick
                menu.Items.Add(mi)
            Next
            AddHandler menu.Closed, AddressOf MenuClosed
            Return menu
        End Function

        Private Sub MenuItemClick(sender As Object, e As EventArgs)
            Dim mi = DirectCast(sender, ToolStripMenuItem)
            Dim item = TryCast(mi.Tag, BarItem)
            If item Is Nothing Then Return
            item.PerformClick()
            Dim toggle = TryCast(item, BarToggleSwitchItem)
            If toggle IsNot Nothing AndAlso Not mi.IsDisposed Then mi.Image = SwitchGlyph(toggle.Checked)
        End Sub

        ''' <summary>A small on/off switch picture shown in front of a toggle item's caption.</summary>
        Private Shared Function SwitchGlyph(isOn As Boolean) As Image
            Dim bmp As New Bitmap(26, 14)
            Using g = Graphics.FromImage(bmp), path As New Drawing2D.GraphicsPath(),
                  br As New SolidBrush(If(isOn, Color.FromArgb(82, 145, 204), Color.FromArgb(190, 190, 190)))
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                path.AddArc(0, 0, 13, 13, 90, 180)
                path.AddArc(12, 0, 13, 13, 270, 180)
                path.CloseFigure()
                g.FillPath(br, path)
                g.FillEllipse(Brushes.White, If(isOn, 14, 2), 2, 9, 9)
            End Using
            Return bmp
        End Function

        Private Sub MenuClosed(sender As Object, e As ToolStripDropDownClosedEventArgs)
            _open = False
            RaiseEvent CloseUp(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _menu IsNot Nothing Then
                _menu.Dispose()
                _menu = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraBars.Ribbon

    ''' <summary>
    ''' An empty control in this stub that draws nothing and has no pages or groups, unlike the
    ''' DevExpress RibbonControl.
    ''' </summary>
    Public Class RibbonControl
        Inherits Control
    End Class

    ''' <summary>A status strip at the bottom of a form (no ribbon drawing; the program keeps it hidden).</summary>
    Public Class RibbonStatusBar
        Inherits Control

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 20
        End Sub

        Public Property Ribbon As RibbonControl
    End Class

End Namespace
