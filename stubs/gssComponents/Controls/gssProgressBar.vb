' Stand-in for the ERP vendor's gssComponents library: gssProgressBar.
Imports System.ComponentModel

Namespace gssComponents.Controls

    ''' <summary>
    ''' A painted progress bar with an optional text line above it.
    ''' Determinate: the bar fills with (Value - Minimum) / (Maximum - Minimum).
    ''' Continuous: the bar is filled (busy, no measure of progress).
    ''' Marquee: a block runs along the bar on a timer while the control has a window handle.
    ''' The text line shows Caption on the left (per CaptionMode) and, in Determinate mode, the
    ''' progress on the right (per ShowProgressMode). The control sets its own Height from the
    ''' text line and BarHeight; the host sets its Width.
    ''' Minimum, Maximum and Value never throw: each setter moves the others so that
    ''' Minimum &lt;= Value &lt;= Maximum holds.
    ''' This class is type-imported by the program, so it has no public shared members.
    ''' </summary>
    Public Class gssProgressBar
        Inherits Control

        Public Enum ProgressModes
            Determinate = 0
            Continuous
            Marquee
        End Enum

        Public Enum CaptionModes
            ''' <summary>The caption as it is.</summary>
            CustomCaption = 0
            ''' <summary>The caption followed by the percentage (Determinate mode only).</summary>
            PercentCaption
            ''' <summary>No caption.</summary>
            NoCaption
        End Enum

        Public Enum ShowProgressModes
            ''' <summary>"45%" at the right of the text line.</summary>
            Percent = 0
            ''' <summary>"Value / Maximum" at the right of the text line.</summary>
            Value
            ''' <summary>No progress text.</summary>
            None
        End Enum

        Private _mode As ProgressModes = ProgressModes.Determinate
        Private _minimum As Integer = 0
        Private _maximum As Integer = 100
        Private _value As Integer = 0
        Private _caption As String = ""
        Private _captionMode As CaptionModes = CaptionModes.CustomCaption
        Private _showProgressMode As ShowProgressModes = ShowProgressModes.Percent
        Private _barHeight As Integer = 14
        Private _marqueePos As Integer
        Private WithEvents _marqueeTimer As New Timer With {.Interval = 30}

        Public Sub New()
            MyBase.New()
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.Selectable, False)
            TabStop = False
            Font = New Font("Segoe UI", 8.25!)
            ForeColor = Color.FromArgb(51, 51, 51)
            Width = 200
            UpdateHeight()
        End Sub

#Region "Properties"

        <DefaultValue(GetType(ProgressModes), "Determinate")>
        Public Property ProgressMode As ProgressModes
            Get
                Return _mode
            End Get
            Set(value As ProgressModes)
                _mode = value
                _marqueePos = 0
                UpdateTimer()
                Invalidate()
            End Set
        End Property

        <DefaultValue(0)>
        Public Property Minimum As Integer
            Get
                Return _minimum
            End Get
            Set(value As Integer)
                _minimum = value
                If _maximum < _minimum Then _maximum = _minimum
                _value = Math.Max(_minimum, Math.Min(_maximum, _value))
                Invalidate()
            End Set
        End Property

        <DefaultValue(100)>
        Public Property Maximum As Integer
            Get
                Return _maximum
            End Get
            Set(value As Integer)
                _maximum = value
                If _minimum > _maximum Then _minimum = _maximum
                _value = Math.Max(_minimum, Math.Min(_maximum, _value))
                Invalidate()
            End Set
        End Property

        ''' <summary>The position, clamped into Minimum..Maximum.</summary>
        <DefaultValue(0)>
        Public Property Value As Integer
            Get
                Return _value
            End Get
            Set(value As Integer)
                _value = Math.Max(_minimum, Math.Min(_maximum, value))
                Invalidate()
            End Set
        End Property

        ''' <summary>Progress as a fraction 0..1 (0 when Maximum = Minimum).</summary>
        <Browsable(False)>
        Public ReadOnly Property Fraction As Double
            Get
                If _maximum <= _minimum Then Return 0.0R
                Return (_value - _minimum) / CDbl(_maximum - _minimum)
            End Get
        End Property

        ''' <summary>Text shown above the bar.</summary>
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                UpdateHeight()
                Invalidate()
            End Set
        End Property

        Public Property CaptionMode As CaptionModes
            Get
                Return _captionMode
            End Get
            Set(value As CaptionModes)
                _captionMode = value
                UpdateHeight()
                Invalidate()
            End Set
        End Property

        Public Property ShowProgressMode As ShowProgressModes
            Get
                Return _showProgressMode
            End Get
            Set(value As ShowProgressModes)
                _showProgressMode = value
                UpdateHeight()
                Invalidate()
            End Set
        End Property

        ''' <summary>Thickness of the bar in pixels.</summary>
        <DefaultValue(14)>
        Public Property BarHeight As Integer
            Get
                Return _barHeight
            End Get
            Set(value As Integer)
                _barHeight = Math.Max(2, value)
                UpdateHeight()
                Invalidate()
            End Set
        End Property

        Public Property BarColor As Color = Color.FromArgb(82, 145, 204)
        Public Property BarBackColor As Color = Color.FromArgb(225, 225, 225)

#End Region

#Region "Layout and painting"

        Private ReadOnly Property HasTextLine As Boolean
            Get
                Return (_captionMode <> CaptionModes.NoCaption AndAlso _caption <> "") OrElse _showProgressMode <> ShowProgressModes.None
            End Get
        End Property

        Private ReadOnly Property TextLineHeight As Integer
            Get
                Return If(HasTextLine, Font.Height + 3, 0)
            End Get
        End Property

        Private Sub UpdateHeight()
            Dim h = TextLineHeight + _barHeight
            If Height <> h Then Height = h
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            UpdateHeight()
        End Sub

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Return New Size(Math.Max(Width, 50), TextLineHeight + _barHeight)
        End Function

        ''' <summary>The caption as drawn.</summary>
        Private Function CaptionText() As String
            If _captionMode = CaptionModes.NoCaption Then Return ""
            If _captionMode = CaptionModes.PercentCaption AndAlso _mode = ProgressModes.Determinate Then
                Return (_caption & " " & CInt(Fraction * 100).ToString() & "%").Trim()
            End If
            Return _caption
        End Function

        ''' <summary>The progress text as drawn ("" outside Determinate mode).</summary>
        Private Function ProgressText() As String
            If _mode <> ProgressModes.Determinate Then Return ""
            If _captionMode = CaptionModes.PercentCaption Then Return ""
            Select Case _showProgressMode
                Case ShowProgressModes.Percent
                    Return CInt(Fraction * 100).ToString() & "%"
                Case ShowProgressModes.Value
                    Return _value.ToString() & " / " & _maximum.ToString()
                Case Else
                    Return ""
            End Select
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim lineH = TextLineHeight
            If lineH > 0 Then
                Dim lineRect As New Rectangle(0, 0, Width, lineH)
                Dim flags = TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine
                Dim progress = ProgressText()
                Dim progressWidth = If(progress = "", 0, TextRenderer.MeasureText(progress, Font).Width)
                TextRenderer.DrawText(g, CaptionText(), Font, New Rectangle(0, 0, Math.Max(0, Width - progressWidth), lineH), ForeColor,
                                      flags Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
                If progress <> "" Then TextRenderer.DrawText(g, progress, Font, lineRect, ForeColor, flags Or TextFormatFlags.Right)
            End If

            Dim bar As New Rectangle(0, lineH, Width, Math.Min(_barHeight, Math.Max(0, Height - lineH)))
            If bar.Width <= 0 OrElse bar.Height <= 0 Then Exit Sub
            Using back As New SolidBrush(BarBackColor), fore As New SolidBrush(BarColor)
                g.FillRectangle(back, bar)
                Select Case _mode
                    Case ProgressModes.Determinate
                        Dim w = CInt(bar.Width * Fraction)
                        If w > 0 Then g.FillRectangle(fore, bar.X, bar.Y, w, bar.Height)
                    Case ProgressModes.Continuous
                        g.FillRectangle(fore, bar)
                    Case ProgressModes.Marquee
                        Dim blockW = Math.Max(10, bar.Width \ 4)
                        Dim x = _marqueePos - blockW
                        Dim r = Rectangle.Intersect(bar, New Rectangle(x, bar.Y, blockW, bar.Height))
                        If r.Width > 0 Then g.FillRectangle(fore, r)
                End Select
            End Using
        End Sub

#End Region

#Region "Marquee timer"

        Private Sub UpdateTimer()
            Dim run = _mode = ProgressModes.Marquee AndAlso IsHandleCreated AndAlso Not IsDisposed
            If run AndAlso Not _marqueeTimer.Enabled Then
                _marqueeTimer.Start()
            ElseIf Not run AndAlso _marqueeTimer.Enabled Then
                _marqueeTimer.Stop()
            End If
        End Sub

        Private Sub MarqueeTick(sender As Object, e As EventArgs) Handles _marqueeTimer.Tick
            Dim blockW = Math.Max(10, Width \ 4)
            _marqueePos += Math.Max(2, Width \ 60)
            If _marqueePos > Width + blockW Then _marqueePos = 0
            Invalidate()
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            UpdateTimer()
        End Sub

        Protected Overrides Sub OnHandleDestroyed(e As EventArgs)
            _marqueeTimer.Stop()
            MyBase.OnHandleDestroyed(e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _marqueeTimer.Stop()
                _marqueeTimer.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

    End Class

End Namespace
