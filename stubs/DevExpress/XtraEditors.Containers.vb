' Stand-in for the DevExpress containers and simple controls: XtraForm, XtraMessageBox, LabelControl,
' PanelControl, XtraScrollableControl and SplitContainerControl.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors

    ''' <summary>A Form with DevExpress Appearance (BackColor, ForeColor, Font are applied) and LookAndFeel (stored).</summary>
    Public Class XtraForm
        Inherits Form


        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel(Me)
    End Class

    ''' <summary>DevExpress message box: a plain WinForms MessageBox.</summary>
    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(text As String) As DialogResult
            Return MessageBox.Show(text)
        End Function

        Public Shared Function Show(text As String, caption As String) As DialogResult
            Return MessageBox.Show(text, caption)
        End Function

        Public Shared Function Show(owner As IWin32Window, text As String) As DialogResult
            Return MessageBox.Show(owner, text)
        End Function
    End Class

    Public Enum LabelAutoSizeMode
        [Default] = 0
        None = 1
        Horizontal = 2
        Vertical = 3
    End Enum

    ''' <summary>
    ''' A label that sizes itself to its text (AutoSizeMode Default/Horizontal; None and Vertical keep the set size).
    ''' Transparent background; Appearance font and colours are applied.
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Private _autoSizeMode As LabelAutoSizeMode = LabelAutoSizeMode.Default

        Public Sub New()
            AutoSize = True
            BackColor = Color.Transparent
            AddHandler Appearance.Changed, Sub(s, e) Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        ''' <summary>
        ''' Stored only: the text is always drawn as plain text, so any tags in it show literally.
        ''' In DevExpress, True makes the label render those tags as formatting.
        ''' </summary>
        Public Property AllowHtmlString As Boolean

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                ' Vertical turns AutoSize off, so the label keeps the height it was given. In
                ' DevExpress, Vertical keeps the width and grows the height to fit the wrapped
                ' text.
                AutoSize = (value = LabelAutoSizeMode.Default OrElse value = LabelAutoSizeMode.Horizontal)
            End Set
        End Property

    End Class

    ''' <summary>A Panel with DevExpress Appearance, LookAndFeel and border styles.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles = BorderStyles.Default

        Public Sub New()
            AddHandler Appearance.Changed, Sub(s, e) Appearance.ApplyTo(Me)
            ApplyBorder()
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel(Me)

        ''' <summary>DevExpress border style; NoBorder draws none, Style3D a sunken one, the others a single line.</summary>
        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                ApplyBorder()
            End Set
        End Property

        Private Sub ApplyBorder()
            Select Case _borderStyle
                Case BorderStyles.NoBorder : MyBase.BorderStyle = System.Windows.Forms.BorderStyle.None
                Case BorderStyles.Style3D : MyBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
                Case Else : MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            End Select
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Appearance.ApplyTo(Me)
        End Sub
    End Class

    ''' <summary>Scroll event data of XtraScrollableControl.</summary>
    Public Class XtraScrollEventArgs
        Inherits ScrollEventArgs

        Public Sub New(type As ScrollEventType, oldValue As Integer, newValue As Integer, orientation As ScrollOrientation)
            MyBase.New(type, oldValue, newValue, orientation)
        End Sub

        Public Sub New(e As ScrollEventArgs)
            MyBase.New(e.Type, e.OldValue, e.NewValue, e.ScrollOrientation)
        End Sub
    End Class

    Public Delegate Sub XtraScrollEventHandler(sender As Object, e As XtraScrollEventArgs)

    ''' <summary>
    ''' An AutoScroll panel. Its Scroll event (own delegate, XtraScrollEventArgs) is raised when the user scrolls: the
    ''' scroll bars and the mouse wheel. Setting VerticalScroll.Value in code does not raise it.
    ''' </summary>
    Public Class XtraScrollableControl
        Inherits Panel

        Private Const WM_MOUSEWHEEL As Integer = &H20A
        Private Const WM_MOUSEHWHEEL As Integer = &H20E

        Private _wheelDepth As Integer
        Private _scrollRaisedInWheel As Boolean

        Public Shadows Event Scroll As XtraScrollEventHandler

        Public Sub New()
            AutoScroll = True
            AddHandler Appearance.Changed, Sub(s, e) Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel(Me)

        ''' <summary>When False (default), focusing a child does not scroll it into view (a tall child would jump to its top).</summary>
        Public Property AlwaysScrollActiveControlIntoView As Boolean

        ''' <summary>
        ''' AlwaysScrollActiveControlIntoView defaults to False here, since the auto-property has no
        ''' initializer, so focusing a child leaves the scroll position alone. DevExpress defaults
        ''' this property to True.
        ''' </summary>
        Protected Overrides Function ScrollToControl(activeControl As Control) As Point
            If AlwaysScrollActiveControlIntoView Then Return MyBase.ScrollToControl(activeControl)
            Return DisplayRectangle.Location
        End Function

        Protected Overridable Sub OnXtraScroll(e As XtraScrollEventArgs)
            RaiseEvent Scroll(Me, e)
        End Sub

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            If _wheelDepth > 0 Then _scrollRaisedInWheel = True
            OnXtraScroll(New XtraScrollEventArgs(se))
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            WheelScroll(Sub() MyBase.OnMouseWheel(e))
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_MOUSEWHEEL OrElse m.Msg = WM_MOUSEHWHEEL Then
                Dim msg As Message = m
                WheelScroll(Sub() MyBase.WndProc(msg))
                m.Result = msg.Result
            Else
                MyBase.WndProc(m)
            End If
        End Sub

        ''' <summary>Runs a wheel handler; if it moved the content without raising Scroll, raises Scroll.</summary>
        Private Sub WheelScroll(action As Action)
            Dim oldV As Integer = VerticalScroll.Value
            Dim oldH As Integer = HorizontalScroll.Value
            If _wheelDepth = 0 Then _scrollRaisedInWheel = False
            _wheelDepth += 1
            Try
                action()
            Finally
                _wheelDepth -= 1
            End Try
            If _wheelDepth > 0 OrElse _scrollRaisedInWheel Then Return
            If VerticalScroll.Value <> oldV Then
                _scrollRaisedInWheel = True
                OnXtraScroll(New XtraScrollEventArgs(ScrollEventType.ThumbPosition, oldV, VerticalScroll.Value, ScrollOrientation.VerticalScroll))
            ElseIf HorizontalScroll.Value <> oldH Then
                _scrollRaisedInWheel = True
                OnXtraScroll(New XtraScrollEventArgs(ScrollEventType.ThumbPosition, oldH, HorizontalScroll.Value, ScrollOrientation.HorizontalScroll))
            End If
        End Sub
    End Class

    Public Enum SplitFixedPanel
        None = 0
        Panel1 = 1
        Panel2 = 2
    End Enum

    Public Enum SplitPanelVisibility
        Both = 0
        Panel1 = 1
        Panel2 = 2
    End Enum

    ''' <summary>One side of a SplitContainerControl. MinSize and MinimumSize both limit its size.</summary>
    Public Class SplitGroupPanel
        Inherits XtraScrollableControl

        Private ReadOnly _owner As SplitContainerControl
        Private _minSize As Integer

        Friend Sub New(owner As SplitContainerControl)
            _owner = owner
            AutoScroll = False
        End Sub

        Public ReadOnly Property Owner As SplitContainerControl
            Get
                Return _owner
            End Get
        End Property

        Public Property MinSize As Integer
            Get
                Return _minSize
            End Get
            Set(value As Integer)
                _minSize = Math.Max(0, value)
                _owner?.LayoutPanels()
            End Set
        End Property

        Public Overrides Property MinimumSize As Size
            Get
                Return MyBase.MinimumSize
            End Get
            Set(value As Size)
                MyBase.MinimumSize = value
                _owner?.LayoutPanels()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Two panels side by side (Horizontal) or stacked, with a splitter between them. SplitterPosition is the size of
    ''' Panel1 (of Panel2 when FixedPanel is Panel2); the layout is applied at once. The splitter can be dragged unless
    ''' IsSplitterFixed.
    ''' </summary>
    Public Class SplitContainerControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _panel1 As SplitGroupPanel
        Private ReadOnly _panel2 As SplitGroupPanel
        Private _position As Integer = 100
        Private _fixedPanel As SplitFixedPanel = SplitFixedPanel.Panel1
        Private _visibility As SplitPanelVisibility = SplitPanelVisibility.Both
        Private _horizontal As Boolean = True
        Private _splitterWidth As Integer = 6
        Private _initCount As Integer
        Private _lastTotal As Integer = -1
        Private _dragging As Boolean
        Private _dragOffset As Integer
        Private _inLayout As Boolean

        Public Event SplitterPositionChanged As EventHandler
        Public Event SplitterMoved As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
            _panel1 = New SplitGroupPanel(Me) With {.Name = "Panel1"}
            _panel2 = New SplitGroupPanel(Me) With {.Name = "Panel2"}
            Controls.Add(_panel1)
            Controls.Add(_panel2)
            AddHandler Appearance.Changed, Sub(s, e) Appearance.ApplyTo(Me)
            Size = New Size(400, 200)
        End Sub

        Public ReadOnly Property Panel1 As SplitGroupPanel
            Get
                Return _panel1
            End Get
        End Property

        Public ReadOnly Property Panel2 As SplitGroupPanel
            Get
                Return _panel2
            End Get
        End Property

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel(Me)

        Public Property IsSplitterFixed As Boolean

        ''' <summary>True: panels side by side; False: Panel1 above Panel2.</summary>
        Public Property Horizontal As Boolean
            Get
                Return _horizontal
            End Get
            Set(value As Boolean)
                _horizontal = value
                LayoutPanels()
            End Set
        End Property

        Public Property SplitterWidth As Integer
            Get
                Return _splitterWidth
            End Get
            Set(value As Integer)
                _splitterWidth = Math.Max(1, value)
                LayoutPanels()
            End Set
        End Property

        Public Property FixedPanel As SplitFixedPanel
            Get
                Return _fixedPanel
            End Get
            Set(value As SplitFixedPanel)
                If value = _fixedPanel Then Return
                ' Keep the same geometry; only the meaning of _position changes.
                Dim p1 As Integer = Panel1Size()
                _fixedPanel = value
                _position = If(value = SplitFixedPanel.Panel2, Math.Max(0, TotalSize() - _splitterWidth - p1), p1)
                LayoutPanels()
            End Set
        End Property

        Public Property PanelVisibility As SplitPanelVisibility
            Get
                Return _visibility
            End Get
            Set(value As SplitPanelVisibility)
                _visibility = value
                LayoutPanels()
            End Set
        End Property

        ''' <summary>Size of Panel1 (of Panel2 when FixedPanel = Panel2), in pixels.</summary>
        Public Property SplitterPosition As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                If value = _position Then Return
                _position = Math.Max(0, value)
                LayoutPanels()
                RaiseEvent SplitterPositionChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The splitter rectangle, in client coordinates (empty when a panel is hidden).</summary>
        Public ReadOnly Property SplitterBounds As Rectangle
            Get
                If _visibility <> SplitPanelVisibility.Both Then Return Rectangle.Empty
                Dim p1 As Integer = Panel1Size()
                If _horizontal Then Return New Rectangle(p1, 0, _splitterWidth, ClientSize.Height)
                Return New Rectangle(0, p1, ClientSize.Width, _splitterWidth)
            End Get
        End Property

        Private Function TotalSize() As Integer
            Return If(_horizontal, ClientSize.Width, ClientSize.Height)
        End Function

        Private Shared Function MinOf(p As SplitGroupPanel, horizontal As Boolean) As Integer
            Return Math.Max(p.MinSize, If(horizontal, p.MinimumSize.Width, p.MinimumSize.Height))
        End Function

        ''' <summary>The size Panel1 gets: the requested position, kept within both panels' minimum sizes.</summary>
        Private Function Panel1Size() As Integer
            Dim avail As Integer = Math.Max(0, TotalSize() - _splitterWidth)
            Dim p1 As Integer = If(_fixedPanel = SplitFixedPanel.Panel2, avail - _position, _position)
            Dim min1 As Integer = MinOf(_panel1, _horizontal)
            Dim min2 As Integer = MinOf(_panel2, _horizontal)
            If p1 > avail - min2 Then p1 = avail - min2
            If p1 < min1 Then p1 = min1
            Return Math.Max(0, Math.Min(p1, avail))
        End Function

        ''' <summary>Places the panels now (also while layout is suspended).</summary>
        Friend Sub LayoutPanels()
            If _panel1 Is Nothing OrElse _panel2 Is Nothing OrElse _inLayout Then Return
            _inLayout = True
            Try
                Dim cs As Size = ClientSize
                Select Case _visibility
                    Case SplitPanelVisibility.Panel1
                        _panel2.Visible = False
                        _panel1.Visible = True
                        _panel1.SetBounds(0, 0, cs.Width, cs.Height)
                    Case SplitPanelVisibility.Panel2
                        _panel1.Visible = False
                        _panel2.Visible = True
                        _panel2.SetBounds(0, 0, cs.Width, cs.Height)
                    Case Else
                        _panel1.Visible = True
                        _panel2.Visible = True
                        Dim p1 As Integer = Panel1Size()
                        Dim p2 As Integer = Math.Max(0, TotalSize() - _splitterWidth - p1)
                        If _horizontal Then
                            _panel1.SetBounds(0, 0, p1, cs.Height)
                            _panel2.SetBounds(p1 + _splitterWidth, 0, p2, cs.Height)
                        Else
                            _panel1.SetBounds(0, 0, cs.Width, p1)
                            _panel2.SetBounds(0, p1 + _splitterWidth, cs.Width, p2)
                        End If
                End Select
            Finally
                _inLayout = False
            End Try
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            Dim total As Integer = TotalSize()
            If _fixedPanel = SplitFixedPanel.None AndAlso _lastTotal > _splitterWidth AndAlso total > _splitterWidth AndAlso _initCount = 0 Then
                _position = CInt(Math.Round(_position * CDbl(total - _splitterWidth) / (_lastTotal - _splitterWidth)))
            End If
            _lastTotal = total
            MyBase.OnResize(e)
            LayoutPanels()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            LayoutPanels()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim r As Rectangle = SplitterBounds
            If r.IsEmpty Then Return
            Using br As New SolidBrush(ControlPaint.Dark(If(BackColor.A = 255, BackColor, SystemColors.Control), 0.02F))
                e.Graphics.FillRectangle(br, r)
            End Using
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If IsSplitterFixed OrElse e.Button <> MouseButtons.Left Then Return
            Dim r As Rectangle = SplitterBounds
            If r.Contains(e.Location) Then
                _dragging = True
                _dragOffset = If(_horizontal, e.X - r.X, e.Y - r.Y)
                Capture = True
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _dragging Then
                Dim p1 As Integer = If(_horizontal, e.X, e.Y) - _dragOffset
                Dim avail As Integer = Math.Max(0, TotalSize() - _splitterWidth)
                SplitterPosition = If(_fixedPanel = SplitFixedPanel.Panel2, Math.Max(0, avail - p1), Math.Max(0, p1))
            ElseIf Not IsSplitterFixed Then
                Cursor = If(SplitterBounds.Contains(e.Location), If(_horizontal, Cursors.VSplit, Cursors.HSplit), Cursors.Default)
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _dragging Then
                _dragging = False
                Capture = False
                RaiseEvent SplitterMoved(Me, EventArgs.Empty)
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            _lastTotal = TotalSize()
            LayoutPanels()
        End Sub
    End Class

End Namespace
