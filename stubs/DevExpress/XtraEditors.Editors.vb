' Stand-in for the DevExpress editors: repository items (editor settings), editor buttons, BaseEdit,
' ComboBoxEdit, ToggleSwitch, CheckEdit and ColorPickEdit.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>Border styles of DevExpress editors and panels.</summary>
    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
        Flat = 3
        HotFlat = 4
        UltraFlat = 5
        Style3D = 6
        Office2003 = 7
    End Enum

    Public Enum ButtonPredefines
        Glyph = 0
        Close = 1
        Right = 2
        Left = 3
        Up = 4
        Down = 5
        Ellipsis = 6
        Combo = 7
        OK = 12
        Delete = 13
        Plus = 16
        Minus = 17
        Search = 18
        Clear = 19
        DropDown = 20
    End Enum

    ''' <summary>A button of a button editor (stored; the stand-in editors draw their own).</summary>
    Public Class EditorButton
        Public Sub New()
            Me.New(ButtonPredefines.Ellipsis)
        End Sub

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
        Public Property Caption As String = ""
        Public Property Visible As Boolean = True
    End Class

    Public Class EditorButtonCollection
        Inherits Collection(Of EditorButton)

        Public Sub AddRange(buttons As IEnumerable(Of EditorButton))
            If buttons Is Nothing Then Return
            For Each b As EditorButton In buttons
                Add(b)
            Next
        End Sub
    End Class

    ''' <summary>Items of a combo box. Changed is raised once per Clear, Add, AddRange or Remove.</summary>
    Public Class ComboBoxItemCollection
        Inherits Collection(Of Object)

        Private _inRange As Boolean

        Public Event Changed As EventHandler

        ''' <summary>Adds every element of any sequence (List, Dictionary.ValueCollection, array ...).</summary>
        Public Sub AddRange(items As IEnumerable)
            If items Is Nothing Then Return
            _inRange = True
            Try
                For Each it As Object In items
                    Add(it)
                Next
            Finally
                _inRange = False
            End Try
            OnChanged()
        End Sub

        Private Sub OnChanged()
            If Not _inRange Then RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            OnChanged()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As Object)
            MyBase.SetItem(index, item)
            OnChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            OnChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            OnChanged()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' Settings of an editor (a standalone editor's Properties, or an in-place cell editor). PropertiesChanged is
    ''' raised after EndInit and after each Appearance change outside BeginInit/EndInit.
    ''' </summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly _lookAndFeel As New UserLookAndFeel(Me)
        Private _initCount As Integer

        Public Event PropertiesChanged As EventHandler

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) OnPropertiesChanged()
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()
        Public ReadOnly Property DisplayFormat As New FormatInfo()
        Public Property Name As String = ""
        Public Property AutoHeight As Boolean = True
        ''' <summary>
        ''' Stored only. ComboBoxEdit, ToggleSwitch and CheckEdit ignore it and still take user
        ''' changes, while in DevExpress a read-only editor blocks edits. Of these editors, only
        ''' ColorPickEdit reads it, and only to skip opening its dialog on a click.
        ''' </summary>
        Public Property [ReadOnly] As Boolean

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        ''' <summary>True between BeginInit and EndInit; the owner editor raises no value events then.</summary>
        Public ReadOnly Property IsLoading As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            OnPropertiesChanged()
        End Sub

        Protected Sub OnPropertiesChanged()
            If _initCount = 0 Then RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Display text of a value, using DisplayFormat.</summary>
        Public Overridable Function GetDisplayText(value As Object) As String
            Return DisplayFormat.GetDisplayText(value)
        End Function
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItem

        Private _borderStyle As BorderStyles = BorderStyles.Default

        Public ReadOnly Property Buttons As New EditorButtonCollection()
        ''' <summary>
        ''' Stored only: no editor in this stub draws the prompt. DevExpress shows the prompt greyed
        ''' in an editor whose value is null, and also when the value is empty if
        ''' NullValuePromptShowForEmptyValue is set.
        ''' </summary>
        Public Property NullValuePrompt As String = ""
        Public Property NullValuePromptShowForEmptyValue As Boolean

        ''' <summary>DevExpress border style (NoBorder gives the editor a flat look).</summary>
        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property Items As New ComboBoxItemCollection()
        Public Property DropDownRows As Integer = 7
    End Class

    Public Class RepositoryItemToggleSwitch
        Inherits RepositoryItem

        Public Property OnText As String = "On"
        Public Property OffText As String = "Off"
        Public Property ShowText As Boolean = True
        ''' <summary>
        ''' Stored only: ToggleSwitch always draws the track at the left, with the text to its
        ''' right. In DevExpress, GlyphAlignment moves the switch.
        ''' </summary>
        Public Property GlyphAlignment As HorzAlignment = HorzAlignment.Default

        Public Overrides Function GetDisplayText(value As Object) As String
            Return If(value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso CBool(value), OnText, OffText)
        End Function
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String = ""

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                OnPropertiesChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemColorPickEdit
        Inherits RepositoryItemButtonEdit

        Public Property ShowCustomColors As Boolean = True
    End Class

    ''' <summary>Repository items registered with a control (for example TreeList.RepositoryItems).</summary>
    Public Class RepositoryItemCollection
        Inherits Collection(Of RepositoryItem)

        Public Sub AddRange(items As IEnumerable(Of RepositoryItem))
            If items Is Nothing Then Return
            For Each it As RepositoryItem In items
                Add(it)
            Next
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As RepositoryItem
            Get
                Return Me.FirstOrDefault(Function(r) r.Name = name)
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>Shows an editor's SuperTip as a plain WinForms tooltip; the text is re-read when the mouse enters.</summary>
    Friend NotInheritable Class SuperTipHost
        Private Shared ReadOnly _tip As New ToolTip() With {.ShowAlways = True}
        Private Shared ReadOnly _tips As New Dictionary(Of Control, SuperToolTip)

        Private Sub New()
        End Sub

        Friend Shared Sub Attach(target As Control, tip As SuperToolTip)
            If Not _tips.ContainsKey(target) Then
                AddHandler target.MouseEnter, AddressOf Refresh
                AddHandler target.Disposed, Sub(s, e) _tips.Remove(DirectCast(s, Control))
            End If
            _tips(target) = tip
            Refresh(target, EventArgs.Empty)
        End Sub

        Private Shared Sub Refresh(sender As Object, e As EventArgs)
            Dim c = DirectCast(sender, Control)
            Dim tip As SuperToolTip = Nothing
            _tips.TryGetValue(c, tip)
            Dim text As String = If(tip Is Nothing, "", tip.GetText())
            If _tip.GetToolTip(c) <> text Then _tip.SetToolTip(c, text)
        End Sub
    End Class

    ''' <summary>A plain text editor (what TreeList.ActiveEditor is typed as). EditValue follows Text.</summary>
    Public Class BaseEdit
        Inherits TextBox

        Public Event EditValueChanged As EventHandler

        ''' <summary>
        ''' The getter always returns Text, which is a String, so an Integer or Date that was
        ''' assigned reads back as its text. DevExpress keeps the object that was assigned.
        ''' </summary>
        Public Property EditValue As Object
            Get
                Return Text
            End Get
            Set(value As Object)
                Text = If(value Is Nothing OrElse TypeOf value Is DBNull, "", value.ToString())
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Editable drop-down list. EditValue is the selected item or the typed text; SelectedItem returns EditValue ("" when
    ''' Nothing). SelectedIndexChanged fires when the index of EditValue in the items changes, then EditValueChanged (sender
    ''' = the combo) after every EditValue change, with Text already updated; both for user and code changes.
    ''' </summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Private ReadOnly _properties As New RepositoryItemComboBox()
        Private _editValue As Object
        Private _superTip As SuperToolTip
        Private _syncing As Integer
        Private _rebuilding As Boolean
        Private _raisedIndex As Integer = -1

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDown
            AddHandler _properties.Items.Changed, AddressOf ItemsChanged
            AddHandler _properties.PropertiesChanged, AddressOf PropertiesChangedHandler
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return _properties
            End Get
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTipHost.Attach(Me, value)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                Dim changed As Boolean = Not SameValue(_editValue, value)
                _editValue = value
                _syncing += 1
                Try
                    ShowEditValue()
                Finally
                    _syncing -= 1
                End Try
                If changed Then OnEditValueChanged(EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Equals EditValue ("" when EditValue is Nothing); assigning it sets EditValue.</summary>
        Public Shadows Property SelectedItem As Object
            Get
                Return If(_editValue, CObj(""))
            End Get
            Set(value As Object)
                EditValue = value
            End Set
        End Property

        Protected Overridable Sub OnEditValueChanged(e As EventArgs)
            If Not _properties.IsLoading Then RaiseEvent EditValueChanged(Me, e)
        End Sub

        Private Shared Function SameValue(a As Object, b As Object) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.GetType() Is b.GetType() AndAlso Object.Equals(a, b)
        End Function

        ''' <summary>Puts EditValue into the native list and text box.</summary>
        Private Sub ShowEditValue()
            Dim idx As Integer = If(_editValue Is Nothing, -1, _properties.Items.IndexOf(_editValue))
            If idx >= 0 AndAlso idx < MyBase.Items.Count Then
                If MyBase.SelectedIndex <> idx Then MyBase.SelectedIndex = idx
            Else
                If MyBase.SelectedIndex <> -1 Then MyBase.SelectedIndex = -1
                Dim t As String = If(_editValue Is Nothing OrElse TypeOf _editValue Is DBNull, "", _editValue.ToString())
                If MyBase.Text <> t Then MyBase.Text = t
            End If
        End Sub

        ''' <summary>Takes the value the user picked or typed.</summary>
        Private Sub TakeValueFromControl()
            If _syncing > 0 OrElse _rebuilding Then Return
            Dim idx As Integer = MyBase.SelectedIndex
            Dim value As Object = MyBase.Text
            If idx >= 0 AndAlso idx < _properties.Items.Count AndAlso MyBase.Items(idx).ToString() = MyBase.Text Then
                value = _properties.Items(idx)
            End If
            Dim changed As Boolean = Not SameValue(_editValue, value)
            If changed Then _editValue = value
            RaiseSelectedIndexChangedIfNeeded()
            If changed Then OnEditValueChanged(EventArgs.Empty)
        End Sub

        ''' <summary>Raises SelectedIndexChanged once per change of the native index (WinForms and Mono differ in event order).</summary>
        Private Sub RaiseSelectedIndexChangedIfNeeded()
            If MyBase.SelectedIndex = _raisedIndex Then Return
            _raisedIndex = MyBase.SelectedIndex
            If Not _properties.IsLoading Then MyBase.OnSelectedIndexChanged(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            If _rebuilding Then
                _raisedIndex = MyBase.SelectedIndex
            ElseIf _syncing > 0 Then
                RaiseSelectedIndexChangedIfNeeded()
            Else
                TakeValueFromControl()
            End If
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            TakeValueFromControl()
        End Sub

        ''' <summary>Copies Properties.Items into the native list; EditValue is kept and no event is raised.</summary>
        Private Sub ItemsChanged(sender As Object, e As EventArgs)
            _rebuilding = True
            _syncing += 1
            Try
                BeginUpdate()
                MyBase.Items.Clear()
                If _properties.Items.Count > 0 Then MyBase.Items.AddRange(_properties.Items.ToArray())
                EndUpdate()
                ShowEditValue()
                ' The list is at least as wide as the widest item (the editor itself may be narrow).
                Dim widest As Integer = 0
                For Each it As Object In _properties.Items
                    widest = Math.Max(widest, TextRenderer.MeasureText(If(it, "").ToString(), Font).Width)
                Next
                DropDownWidth = Math.Max(Math.Max(1, Width), widest + SystemInformation.VerticalScrollBarWidth + 8)
            Finally
                _syncing -= 1
                _rebuilding = False
            End Try
        End Sub

        Private Sub PropertiesChangedHandler(sender As Object, e As EventArgs)
            _properties.Appearance.ApplyTo(Me)
            MaxDropDownItems = Math.Min(100, Math.Max(1, _properties.DropDownRows))
            FlatStyle = If(_properties.BorderStyle = BorderStyles.NoBorder, FlatStyle.Flat, FlatStyle.Standard)
        End Sub
    End Class

    ''' <summary>
    ''' On/off switch drawn as a track with a knob and Properties.OnText/OffText. IsOn mirrors Checked; Toggled and
    ''' EditValueChanged (sender = the switch) fire on every change, in code too.
    ''' </summary>
    Public Class ToggleSwitch
        Inherits CheckBox

        Private ReadOnly _properties As New RepositoryItemToggleSwitch()
        Private _superTip As SuperToolTip

        Public Event Toggled As EventHandler
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw, True)
            AutoSize = False
            Size = New Size(160, 24)
            AddHandler _properties.PropertiesChanged, Sub(s, e) Invalidate()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemToggleSwitch
            Get
                Return _properties
            End Get
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTipHost.Attach(Me, value)
            End Set
        End Property

        Public Property IsOn As Boolean
            Get
                Return Checked
            End Get
            Set(value As Boolean)
                Checked = value
            End Set
        End Property

        ''' <summary>A Boolean; Nothing/DBNull count as off.</summary>
        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso CBool(value)
            End Set
        End Property

        Public Sub Toggle()
            IsOn = Not IsOn
        End Sub

        ''' <summary>The text shown: OnText or OffText.</summary>
        Public Overrides Property Text As String
            Get
                Return If(Checked, _properties.OnText, _properties.OffText)
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            Invalidate()
            If _properties.IsLoading Then Return
            RaiseEvent Toggled(Me, EventArgs.Empty)
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim back As Color = If(BackColor.A = 255, BackColor, If(Parent IsNot Nothing AndAlso Parent.BackColor.A = 255, Parent.BackColor, SystemColors.Control))
            g.Clear(back)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim h As Integer = Math.Max(10, Math.Min(ClientSize.Height - 6, 18))
            Dim track As New Rectangle(2, (ClientSize.Height - h) \ 2, h * 2, h)
            Dim onColor As Color = If(Enabled, Color.FromArgb(82, 145, 204), SystemColors.GrayText)
            Using path As New Drawing2D.GraphicsPath(), br As New SolidBrush(If(Checked, onColor, Color.FromArgb(200, 200, 200)))
                path.AddArc(track.X, track.Y, h, h, 90, 180)
                path.AddArc(track.Right - h, track.Y, h, h, 270, 180)
                path.CloseFigure()
                g.FillPath(br, path)
            End Using
            g.FillEllipse(Brushes.White, New Rectangle(If(Checked, track.Right - h + 2, track.X + 2), track.Y + 2, h - 4, h - 4))
            If _properties.ShowText Then
                Dim a As AppearanceObject = _properties.Appearance
                Dim textRect As New Rectangle(track.Right + 6, 0, Math.Max(0, ClientSize.Width - track.Right - 6), ClientSize.Height)
                TextRenderer.DrawText(g, Text, If(a.Options.UseFont, a.Font, Font), textRect,
                                      If(Not Enabled, SystemColors.GrayText, If(a.Options.UseForeColor, a.ForeColor, ForeColor)),
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            End If
            If Focused AndAlso ShowFocusCues Then ControlPaint.DrawFocusRectangle(g, ClientRectangle)
        End Sub
    End Class

    ''' <summary>Check box. Properties.Caption is its text; EditValue mirrors Checked; CheckedChanged is inherited.</summary>
    Public Class CheckEdit
        Inherits CheckBox

        Private ReadOnly _properties As New RepositoryItemCheckEdit()
        Private _superTip As SuperToolTip

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            AddHandler _properties.PropertiesChanged, Sub(s, e)
                                                          Text = _properties.Caption
                                                          _properties.Appearance.ApplyTo(Me)
                                                      End Sub
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return _properties
            End Get
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTipHost.Attach(Me, value)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso CBool(value)
            End Set
        End Property

        Protected Overrides Sub OnCheckedChanged(e As EventArgs)
            MyBase.OnCheckedChanged(e)
            If Not _properties.IsLoading Then RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' Colour chooser: a swatch button that opens a ColorDialog. EditValue is a Color (an Integer ARGB or a colour name
    ''' is converted); EditValueChanged (sender = the editor) fires when it changes, by a pick or in code.
    ''' </summary>
    Public Class ColorPickEdit
        Inherits Button

        Private ReadOnly _properties As New RepositoryItemColorPickEdit()
        Private _superTip As SuperToolTip
        Private _color As Color = Color.Black

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Size = New Size(52, 20)
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderColor = Color.Gray
            BackColor = Color.White
        End Sub

        Public ReadOnly Property Properties As RepositoryItemColorPickEdit
            Get
                Return _properties
            End Get
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                SuperTipHost.Attach(Me, value)
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return _color
            End Get
            Set(value As Object)
                Dim c As Color = Color.Empty
                If TypeOf value Is Color Then
                    c = DirectCast(value, Color)
                ElseIf TypeOf value Is Integer Then
                    c = Color.FromArgb(CInt(value))
                ElseIf value IsNot Nothing AndAlso Not TypeOf value Is DBNull Then
                    c = Color.FromName(value.ToString())
                End If
                If c = _color Then Return
                _color = c
                Invalidate()
                If Not _properties.IsLoading Then RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Opens the colour dialog, as a click does.</summary>
        Public Sub ShowPopup()
            ' DevExpress opens a drop-down colour palette. This stub opens the system ColorDialog
            ' instead, and ShowCustomColors only decides whether the dialog's custom-colour
            ' section starts expanded.
            Using dlg As New ColorDialog() With {.Color = If(_color.IsEmpty, Color.Black, _color), .FullOpen = _properties.ShowCustomColors, .AnyColor = True}
                If dlg.ShowDialog(FindForm()) = DialogResult.OK Then EditValue = dlg.Color
            End Using
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            If Not _properties.ReadOnly Then ShowPopup()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim swatch As New Rectangle(3, 3, Math.Max(1, ClientSize.Width - 19), Math.Max(1, ClientSize.Height - 7))
            If Not _color.IsEmpty Then
                Using br As New SolidBrush(_color)
                    e.Graphics.FillRectangle(br, swatch)
                End Using
            End If
            e.Graphics.DrawRectangle(Pens.DimGray, swatch)
            Dim cx As Integer = ClientSize.Width - 9, cy As Integer = ClientSize.Height \ 2
            e.Graphics.FillPolygon(If(Enabled, Brushes.DimGray, Brushes.LightGray),
                                   New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 2)})
        End Sub
    End Class

End Namespace
