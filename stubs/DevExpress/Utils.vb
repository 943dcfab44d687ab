' Stand-in for DevExpress.Utils: formats, appearances, text options and super tooltips.
Imports System.Globalization

Namespace DevExpress.Utils

    ''' <summary>How a FormatInfo turns a value into text. None must stay 0 (the program uses Nothing for it).</summary>
    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum VertAlignment
        [Default] = 0
        Top = 1
        Center = 2
        Bottom = 3
    End Enum

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum Trimming
        [Default] = 0
        None = 1
        Character = 2
        Word = 3
        EllipsisCharacter = 4
        EllipsisWord = 5
        EllipsisPath = 6
    End Enum

    Public Enum WordWrap
        [Default] = 0
        Wrap = 1
        NoWrap = 2
    End Enum

    ''' <summary>Format settings of a column or editor.</summary>
    Public Class FormatInfo
        Private _formatString As String = ""

        Public Property FormatType As FormatType = FormatType.None

        Public Property FormatString As String
            Get
                Return _formatString
            End Get
            Set(value As String)
                _formatString = If(value, "")
            End Set
        End Property

        ''' <summary>Provider used for FormatType.Custom (and for the others when set).</summary>
        Public Property Format As IFormatProvider

        ''' <summary>"" for Nothing/DBNull; ToString for None; otherwise String.Format(Format, "{0:FormatString}", value).</summary>
        Public Function GetDisplayText(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return ""
            If FormatType = FormatType.None OrElse (_formatString = "" AndAlso Format Is Nothing) Then
                Return Convert.ToString(value, CultureInfo.CurrentCulture)
            End If
            Dim pattern As String = If(_formatString = "", "{0}", "{0:" & _formatString & "}")
            Try
                Return String.Format(If(Format, CultureInfo.CurrentCulture), pattern, value)
            Catch ex As FormatException
                Return Convert.ToString(value, CultureInfo.CurrentCulture)
            End Try
        End Function
    End Class

    ''' <summary>Which settings of an AppearanceObject are in force.</summary>
    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseFont As Boolean
        Public Property UseBorderColor As Boolean
        Public Property UseTextOptions As Boolean
        Public Property UseImage As Boolean
    End Class

    ''' <summary>Text layout settings of an AppearanceObject.</summary>
    Public Class TextOptions
        Public Property HAlignment As HorzAlignment = HorzAlignment.Default
        Public Property VAlignment As VertAlignment = VertAlignment.Default
        Public Property Trimming As Trimming = Trimming.Default
        Public Property WordWrap As WordWrap = WordWrap.Default

        ''' <summary>A StringFormat for these options (Default means near, vertically centred, no wrap, ellipsis).</summary>
        Public Function GetStringFormat() As StringFormat
            Dim sf As New StringFormat(StringFormat.GenericDefault)
            Select Case HAlignment
                Case HorzAlignment.Center : sf.Alignment = StringAlignment.Center
                Case HorzAlignment.Far : sf.Alignment = StringAlignment.Far
                Case Else : sf.Alignment = StringAlignment.Near
            End Select
            Select Case VAlignment
                Case VertAlignment.Top : sf.LineAlignment = StringAlignment.Near
                Case VertAlignment.Bottom : sf.LineAlignment = StringAlignment.Far
                Case Else : sf.LineAlignment = StringAlignment.Center
            End Select
            If WordWrap <> WordWrap.Wrap Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
            Select Case Trimming
                Case Trimming.None : sf.Trimming = StringTrimming.None
                Case Trimming.Character : sf.Trimming = StringTrimming.Character
                Case Trimming.Word : sf.Trimming = StringTrimming.Word
                Case Trimming.EllipsisWord : sf.Trimming = StringTrimming.EllipsisWord
                Case Trimming.EllipsisPath : sf.Trimming = StringTrimming.EllipsisPath
                Case Else : sf.Trimming = StringTrimming.EllipsisCharacter
            End Select
            Return sf
        End Function
    End Class

    ''' <summary>
    ''' Colours, font and text options of a control or a part of it. Setting BackColor, ForeColor or Font also switches
    ''' the matching Use* option on, as DevExpress does, and raises Changed (owners apply the appearance then).
    ''' </summary>
    Public Class AppearanceObject
        Private _backColor As Color = Color.Empty
        Private _foreColor As Color = Color.Empty
        Private _font As Font

        Public Event Changed As EventHandler

        Public Property BackColor2 As Color = Color.Empty
        Public Property BorderColor As Color = Color.Empty
        Public ReadOnly Property Options As New AppearanceOptions()
        Public ReadOnly Property TextOptions As New TextOptions()

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                If Not value.IsEmpty Then Options.UseBackColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                If Not value.IsEmpty Then Options.UseForeColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The font; when none was set, the WinForms default font.</summary>
        Public Property Font As Font
            Get
                Return If(_font, Control.DefaultFont)
            End Get
            Set(value As Font)
                _font = value
                If value IsNot Nothing Then Options.UseFont = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Function GetStringFormat() As StringFormat
            Return TextOptions.GetStringFormat()
        End Function

        ''' <summary>Copies the settings in force (Use* options) onto a WinForms control.</summary>
        Public Sub ApplyTo(target As Control)
            If target Is Nothing Then Return
            If Options.UseBackColor AndAlso Not _backColor.IsEmpty Then
                Try
                    target.BackColor = _backColor
                Catch ex As ArgumentException
                    ' Transparent is refused by controls without SupportsTransparentBackColor.
                End Try
            End If
            If Options.UseForeColor AndAlso Not _foreColor.IsEmpty Then target.ForeColor = _foreColor
            If Options.UseFont AndAlso _font IsNot Nothing Then target.Font = _font
        End Sub
    End Class

    ''' <summary>One line of a SuperToolTip.</summary>
    Public Class ToolTipItem
        Public Property Text As String = ""

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Class ToolTipItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of ToolTipItem)
    End Class

    ''' <summary>A rich tooltip; the editors show its items' text, one per line, as a plain ToolTip.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New ToolTipItemCollection()

        Public Function GetText() As String
            Return String.Join(Environment.NewLine, Items.Select(Function(i) If(i.Text, "")))
        End Function
    End Class

End Namespace
