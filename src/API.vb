' Holds process-wide settings in a module, and a theme class that turns a pipe-delimited theme
' string into one font and a set of colors and then paints a Windows Forms control tree with them.
' A gsMenuTheme always starts from Clear, which sets every default. When a string is given,
' PopulateFromString then overwrites the font and colors, and each color falls back to its own
' default when its entry is missing or malformed. InitializeForm walks the control tree once to
' set flat borders and owner-draw combo boxes, then walks it again through ApplyThemeToForm to
' assign colors. Combo boxes stay drawn by this theme's handlers until they are disposed, and the
' theme owns the font that Dispose releases.
Imports BOM_WO_Compare.M_Defs
Imports System.Text.RegularExpressions

''' <summary>
''' Module fields are shared by every part of the project and keep their values for the life of the
''' process.
''' </summary>
Public Module M_Defs
    Friend ExitCode As Integer = 0
    Friend FIPMH As F_IPM
    Friend daCon As New gsDataAccess
    Friend daConC As New gsDataAccess
    ''' <summary>
    ''' AppData is a structure, so reading uApp into a local variable copies it, and changes made to
    ''' that copy never reach the shared field.
    ''' </summary>
    Friend uApp As AppData
    Public Enum LogID
        VbNet = 5000
    End Enum
    ''' <summary>
    ''' Most fields are plain values, but MenuTheme is a class reference, so every copy of the
    ''' structure points at the same theme object.
    ''' </summary>
    Public Structure AppData
        Friend Terminal As String
        Friend Debug As Boolean
        Friend DefaultCoCode As String
        Friend GlobalDir As String
        Friend FileDir As String
        Friend TempDir As String
        Friend PluginsDir As String
        Friend SP2Dir As String
        Friend PgrmDir As String
        Friend BIDir As String
        Friend WrunDir As String
        Friend ETCDir As String
        Friend LC1 As String
        Friend LC2 As String
        Friend GSSVersion As String
        Friend CommonDB As String
        Friend User As String
        Friend UserID As Integer
        Friend MenuIPM As String
        Friend Server As String
        Friend PID As Integer
        Friend SelectionID As Integer
        Friend SelectionSeq As Integer
        Friend MenuThemeColorString As String
        Friend MenuTheme As gsMenuTheme
        Friend ThemeName As String
        Friend ThemeIsDark As Boolean
    End Structure
End Module

''' <summary>
''' Contains the font settings and color settings of the application
''' </summary>
Public Class gsMenuTheme
    Implements IDisposable

    ''' <summary>
    ''' Pairs the current color with the color it was constructed with. SetValue never changes
    ''' DefaultColor, so any later failed parse restores the construction value, not an earlier
    ''' parsed one.
    ''' </summary>
    Public Class ColorType
        Friend Color As Color
        Friend DefaultColor As Color
        Public Sub New(ByVal Value As Color)
            DefaultColor = Value
            Color = Value
        End Sub
        ''' <summary>
        ''' A string that fails the format check resets Color to DefaultColor rather than keeping
        ''' the previous value.
        ''' </summary>
        Friend Sub SetValue(ByVal sValue As String)
            Color = GetColorByString(sValue, DefaultColor)
        End Sub
        ''' <summary>
        ''' The bounds check lets callers ask for indexes past the end of a short theme string. For
        ''' example, with 12 fields, index 20 simply restores the default, and so does any negative
        ''' index.
        ''' </summary>
        Friend Sub SetValue(ByVal sColors() As String, ByVal iIndex As Integer)
            If iIndex >= 0 AndAlso iIndex < sColors.Length Then
                SetValue(sColors(iIndex))
            Else
                Color = DefaultColor
            End If
        End Sub
    End Class

    Private _ThemeName As String
    Private _ThemeID As Integer
    ''' <summary>
    ''' The only member holding a disposable resource; Dispose releases it.
    ''' </summary>
    Private _font As Font
    Private _BackColor As ColorType
    Private _ForeColor As ColorType
    Private _Border As ColorType
    Private _FieldBackColor As ColorType
    Private _FieldForeColor As ColorType
    Private _SelectionFocusedColor As ColorType
    Private _SelectionUnfocusedColor As ColorType
    Private _ButtonBackColor As ColorType
    Private _CheckedButtonBackColor As ColorType
    Private _ButtonMDBackColor As ColorType
    Private _ButtonMOBackColor As ColorType
    Private _GridLinesColor As ColorType
    Private _GridBackColor As ColorType
    Private _GridCHBackColor As ColorType
    Private _GridCHForeColor As ColorType
    Private _GridCHSelBackColor As ColorType
    Private _GridCHSelForeColor As ColorType
    Private _GridRHBackColor As ColorType
    Private _GridRHForeColor As ColorType
    Private _GridRHSelBackColor As ColorType
    Private _GridRHSelForeColor As ColorType
    Private _GridCellBackColor As ColorType
    Private _GridCellForeColor As ColorType
    Private _GridCellSelBackColor As ColorType
    Private _GridCellSelForeColor As ColorType

    Public Property ThemeName As String
        Get
            Return _ThemeName
        End Get
        Friend Set(value As String)
            _ThemeName = value
        End Set
    End Property

    Public Property ThemeID As Integer
        Get
            Return _ThemeID
        End Get
        Friend Set(value As Integer)
            _ThemeID = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, the setter is public, and replacing the font here does not
    ''' dispose the previous one.
    ''' </summary>
    Public Property Font As Font
        Get
            Return _font
        End Get
        Set(value As Font)
            _font = value
        End Set
    End Property
    Public Property BackColor As ColorType
        Get
            Return _BackColor
        End Get
        Friend Set(value As ColorType)
            _BackColor = value
        End Set
    End Property
    Public Property ForeColor As ColorType
        Get
            Return _ForeColor
        End Get
        Friend Set(value As ColorType)
            _ForeColor = value
        End Set
    End Property
    Public Property Border As ColorType
        Get
            Return _Border
        End Get
        Friend Set(value As ColorType)
            _Border = value
        End Set
    End Property

    Public Property FieldBackColor As ColorType
        Get
            Return _FieldBackColor
        End Get
        Friend Set(value As ColorType)
            _FieldBackColor = value
        End Set
    End Property
    Public Property FieldForeColor As ColorType
        Get
            Return _FieldForeColor
        End Get
        Friend Set(value As ColorType)
            _FieldForeColor = value
        End Set
    End Property
    Public Property SelectionFocusedColor As ColorType
        Get
            Return _SelectionFocusedColor
        End Get
        Friend Set(value As ColorType)
            _SelectionFocusedColor = value
        End Set
    End Property
    Public Property SelectionUnfocusedColor As ColorType
        Get
            Return _SelectionUnfocusedColor
        End Get
        Friend Set(value As ColorType)
            _SelectionUnfocusedColor = value
        End Set
    End Property

    Public Property ButtonBackColor As ColorType
        Get
            Return _ButtonBackColor
        End Get
        Friend Set(value As ColorType)
            _ButtonBackColor = value
        End Set
    End Property
    Public Property CheckedButtonBackColor As ColorType
        Get
            Return _CheckedButtonBackColor
        End Get
        Friend Set(value As ColorType)
            _CheckedButtonBackColor = value
        End Set
    End Property
    Public Property ButtonMDBackColor As ColorType
        Get
            Return _ButtonMDBackColor
        End Get
        Friend Set(value As ColorType)
            _ButtonMDBackColor = value
        End Set
    End Property
    Public Property ButtonMOBackColor As ColorType
        Get
            Return _ButtonMOBackColor
        End Get
        Friend Set(value As ColorType)
            _ButtonMOBackColor = value
        End Set
    End Property

    Public Property GridLinesColor As ColorType
        Get
            Return _GridLinesColor
        End Get
        Friend Set(value As ColorType)
            _GridLinesColor = value
        End Set
    End Property
    Public Property GridBackColor As ColorType
        Get
            Return _GridBackColor
        End Get
        Friend Set(value As ColorType)
            _GridBackColor = value
        End Set
    End Property

    Public Property GridCHBackColor As ColorType
        Get
            Return _GridCHBackColor
        End Get
        Friend Set(value As ColorType)
            _GridCHBackColor = value
        End Set
    End Property
    Public Property GridCHForeColor As ColorType
        Get
            Return _GridCHForeColor
        End Get
        Friend Set(value As ColorType)
            _GridCHForeColor = value
        End Set
    End Property
    Public Property GridCHSelBackColor As ColorType
        Get
            Return _GridCHSelBackColor
        End Get
        Friend Set(value As ColorType)
            _GridCHSelBackColor = value
        End Set
    End Property
    Public Property GridCHSelForeColor As ColorType
        Get
            Return _GridCHSelForeColor
        End Get
        Friend Set(value As ColorType)
            _GridCHSelForeColor = value
        End Set
    End Property

    Public Property GridRHBackColor As ColorType
        Get
            Return _GridRHBackColor
        End Get
        Friend Set(value As ColorType)
            _GridRHBackColor = value
        End Set
    End Property
    Public Property GridRHForeColor As ColorType
        Get
            Return _GridRHForeColor
        End Get
        Friend Set(value As ColorType)
            _GridRHForeColor = value
        End Set
    End Property
    Public Property GridRHSelBackColor As ColorType
        Get
            Return _GridRHSelBackColor
        End Get
        Friend Set(value As ColorType)
            _GridRHSelBackColor = value
        End Set
    End Property
    Public Property GridRHSelForeColor As ColorType
        Get
            Return _GridRHSelForeColor
        End Get
        Friend Set(value As ColorType)
            _GridRHSelForeColor = value
        End Set
    End Property

    Public Property GridCellBackColor As ColorType
        Get
            Return _GridCellBackColor
        End Get
        Friend Set(value As ColorType)
            _GridCellBackColor = value
        End Set
    End Property
    Public Property GridCellForeColor As ColorType
        Get
            Return _GridCellForeColor
        End Get
        Friend Set(value As ColorType)
            _GridCellForeColor = value
        End Set
    End Property
    Public Property GridCellSelBackColor As ColorType
        Get
            Return _GridCellSelBackColor
        End Get
        Friend Set(value As ColorType)
            _GridCellSelBackColor = value
        End Set
    End Property
    Public Property GridCellSelForeColor As ColorType
        Get
            Return _GridCellSelForeColor
        End Get
        Friend Set(value As ColorType)
            _GridCellSelForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Clearing the field after disposing makes a second call do nothing. The ColorType objects
    ''' hold no resources and are left as they are.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _font IsNot Nothing Then _font.Dispose() : _font = Nothing
    End Sub

    ''' <summary>
    ''' Clear gives every ColorType a value, so the properties are never Nothing after construction.
    ''' </summary>
    Public Sub New()
        Call Clear()
    End Sub

    ''' <summary>
    ''' Clear must run first, because PopulateFromString calls SetValue on existing ColorType
    ''' objects and would fail on Nothing without it.
    ''' </summary>
    Public Sub New(ByVal sThemeString As String)
        Call Clear()
        Call PopulateFromString(sThemeString)
    End Sub

    ''' <summary>
    ''' Set all options to their default settings.
    ''' </summary>
    Public Sub Clear()
        ' Creates new ColorType objects on every call, so references to the old objects taken
        ' earlier keep their old colors. The string "9" has no decimal separator, so CSng gives 9
        ' in any culture.
        Me.Font = New Font("Segoe UI", CSng("9"))
        Me.BackColor = New ColorType(Color.FromArgb(255, 240, 240, 240))
        Me.ForeColor = New ColorType(Color.FromArgb(255, 0, 0, 0))
        Me.Border = New ColorType(Color.FromArgb(255, 160, 160, 160))

        Me.FieldBackColor = New ColorType(Color.FromArgb(255, 255, 255, 255))
        Me.FieldForeColor = New ColorType(Color.FromArgb(255, 0, 0, 0))
        Me.SelectionFocusedColor = New ColorType(Color.FromArgb(255, 51, 153, 255))
        Me.SelectionUnfocusedColor = New ColorType(Color.FromArgb(255, 211, 211, 211))

        Me.ButtonBackColor = New ColorType(Color.FromArgb(255, 240, 240, 240))
        Me.CheckedButtonBackColor = New ColorType(Color.FromArgb(255, 206, 229, 252))
        Me.ButtonMDBackColor = New ColorType(Color.FromArgb(255, 206, 229, 252))
        Me.ButtonMOBackColor = New ColorType(Color.FromArgb(255, 225, 239, 252))

        Me.GridLinesColor = New ColorType(Color.FromArgb(255, 160, 160, 160))
        Me.GridBackColor = New ColorType(Color.FromArgb(255, 171, 171, 171))

        Me.GridCHBackColor = New ColorType(Color.FromArgb(255, 240, 240, 240))
        Me.GridCHForeColor = New ColorType(Color.FromArgb(255, 0, 0, 0))
        Me.GridCHSelBackColor = New ColorType(Color.FromArgb(255, 51, 153, 255))
        Me.GridCHSelForeColor = New ColorType(Color.FromArgb(255, 255, 255, 255))

        Me.GridRHBackColor = New ColorType(Color.FromArgb(255, 240, 240, 240))
        Me.GridRHForeColor = New ColorType(Color.FromArgb(255, 0, 0, 0))
        Me.GridRHSelBackColor = New ColorType(Color.FromArgb(255, 51, 153, 255))
        Me.GridRHSelForeColor = New ColorType(Color.FromArgb(255, 255, 255, 255))

        Me.GridCellBackColor = New ColorType(Color.FromArgb(255, 255, 255, 255))
        Me.GridCellForeColor = New ColorType(Color.FromArgb(255, 0, 0, 0))
        Me.GridCellSelBackColor = New ColorType(Color.FromArgb(255, 51, 153, 255))
        Me.GridCellSelForeColor = New ColorType(Color.FromArgb(255, 255, 255, 255))
    End Sub

    ''' <summary>
    ''' Accepts only "#" followed by exactly eight hex digits, so "#FF3399FF" is passed to
    ''' ColorTranslator.FromHtml while "#3399FF" or a color name returns the default. A null string
    ''' makes Regex.Match throw, and the Catch turns that into the default as well.
    ''' </summary>
    Private Shared Function GetColorByString(ByVal sValue As String, ByVal defaultValue As Color) As Color
        Dim value As Color = defaultValue
        Try
            If Regex.Match(sValue, "^\#[0-9a-fA-F]{8}$").Success = True Then
                value = ColorTranslator.FromHtml(sValue)
            Else
                value = defaultValue
            End If
        Catch ex As Exception
            value = defaultValue
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Reads text shaped like Font.ToString output, e.g. "[Font: Name=Arial, Size=10, Units=3,
    ''' GdiCharSet=1, GdiVerticalFont=False]". Keys are case-sensitive, unknown keys and parts
    ''' without "=" are ignored, and style is never read, so the result is always Regular.
    ''' Conversion errors from CSng, CInt, CByte or CBool are not caught here and reach the caller.
    ''' </summary>
    Private Shared Function GetFontByString(ByVal sFont As String) As Font
        Dim sFontName As String = "Segoe UI"
        Dim sngFontSize As Single = 9
        Dim fntStyle As FontStyle = FontStyle.Regular
        Dim fntUnit As GraphicsUnit = GraphicsUnit.Point
        Dim fontCharSet As Byte
        Dim fntVertical As Boolean

        ' A blank string skips parsing and yields the starting values: Segoe UI, 9, Regular,
        ' Point.
        If sFont.Trim <> "" Then
            ' Removing the brackets and the "Font:" label leaves only comma-separated key=value
            ' pairs. For example, "[Font: Name=Arial, Size=10]" becomes " Name=Arial, Size=10".
            If Left(sFont.Trim, 1) = "[" Then sFont = sFont.Substring(1)
            If Right(sFont.Trim, 1) = "]" Then sFont = Left(sFont, sFont.Length - 1)
            sFont = Replace(sFont, "Font:", vbNullString)
            Dim sProp() As String = M_VBHelper.Split(sFont, ",")
            For Each item As String In sProp
                ' Each item is trimmed before the split, so "Name=Arial" matches. The key and
                ' value are not trimmed after it, so "Name = Arial" would have the key "Name " and
                ' be ignored.
                Dim sKeyValue() As String = M_VBHelper.Split(Trim(item), "=")
                ' An upper bound above 0 means the split produced at least a key and a value.
                If sKeyValue.GetUpperBound(0) > 0 Then
                    If sKeyValue(0) = "Name" Then
                        sFontName = sKeyValue(1)
                    ElseIf sKeyValue(0) = "Size" Then
                        sngFontSize = CSng(sKeyValue(1))
                    ElseIf sKeyValue(0) = "Units" Then
                        ' The number is the GraphicsUnit enum value; for example, Units=3 gives
                        ' GraphicsUnit.Point.
                        fntUnit = CInt(sKeyValue(1))
                    ElseIf sKeyValue(0) = "GdiCharSet" Then
                        fontCharSet = CByte(sKeyValue(1))
                    ElseIf sKeyValue(0) = "GdiVerticalFont" Then
                        fntVertical = CBool(sKeyValue(1))
                    End If
                End If
            Next
        End If
        Return New Font(sFontName, sngFontSize, fntStyle, fntUnit, fontCharSet, fntVertical)
    End Function

    ''' <summary>
    ''' A blank string or the literal marker %NF% leaves every default from Clear in place. A string
    ''' with fewer than 10 fields is also ignored as a whole, including its name and ID.
    ''' </summary>
    Private Sub PopulateFromString(ByVal sThemeString As String)
        If sThemeString.Trim <> "" AndAlso sThemeString.Trim <> "%NF%" Then
            sThemeString = sThemeString.Trim
            Dim sThemeValues() As String
            sThemeValues = M_VBHelper.Split(sThemeString, "|")
            If sThemeValues.Length >= 10 Then
                Me.ThemeName = sThemeValues(0).Trim
                ' The ID is passed through a temporary and written back. A non-numeric ID such as
                ' "abc" stores -1, not the 0 that TryParse leaves on failure.
                If Not Integer.TryParse(sThemeValues(1).Trim, Me.ThemeID) Then Me.ThemeID = -1

                ' Field 2 is always parsed; a blank one yields Segoe UI 9 pt. The font Clear made
                ' is released first.
                Me.Font.Dispose()
                Me.Font = GetFontByString(sThemeValues(2))
                ' Colors start at field 10; fields 3 to 9 are never read. With 15 fields, for
                ' example, indexes 10 to 14 set BackColor through FieldForeColor, and every later
                ' color resets to its default through the bounds check.
                Me.BackColor.SetValue(sThemeValues, 10)
                Me.ForeColor.SetValue(sThemeValues, 11)
                Me.Border.SetValue(sThemeValues, 12)

                Me.FieldBackColor.SetValue(sThemeValues, 13)
                Me.FieldForeColor.SetValue(sThemeValues, 14)
                Me.SelectionFocusedColor.SetValue(sThemeValues, 15)
                Me.SelectionUnfocusedColor.SetValue(sThemeValues, 16)

                Me.ButtonBackColor.SetValue(sThemeValues, 17)
                Me.CheckedButtonBackColor.SetValue(sThemeValues, 18)
                Me.ButtonMDBackColor.SetValue(sThemeValues, 19)
                Me.ButtonMOBackColor.SetValue(sThemeValues, 20)

                Me.GridLinesColor.SetValue(sThemeValues, 21)
                Me.GridBackColor.SetValue(sThemeValues, 22)

                Me.GridCHBackColor.SetValue(sThemeValues, 23)
                Me.GridCHForeColor.SetValue(sThemeValues, 24)
                Me.GridCHSelBackColor.SetValue(sThemeValues, 25)
                Me.GridCHSelForeColor.SetValue(sThemeValues, 26)

                Me.GridRHBackColor.SetValue(sThemeValues, 27)
                Me.GridRHForeColor.SetValue(sThemeValues, 28)
                Me.GridRHSelBackColor.SetValue(sThemeValues, 29)
                Me.GridRHSelForeColor.SetValue(sThemeValues, 30)

                Me.GridCellBackColor.SetValue(sThemeValues, 31)
                Me.GridCellForeColor.SetValue(sThemeValues, 32)
                Me.GridCellSelBackColor.SetValue(sThemeValues, 33)
                Me.GridCellSelForeColor.SetValue(sThemeValues, 34)

            End If
        End If
    End Sub

#Region "Form Functions"
    ''' <summary>
    ''' Apply theme settings to the form (control properties, theme)
    ''' </summary>
    ''' <param name="form">The form to be themed</param>
    Public Sub InitializeForm(ByRef form As Form)
        ' Properties must be set first so combo boxes are owner-drawn before they are colored.
        ' Calling this twice on the same form adds a second DrawItem handler to each combo box, so
        ' it belongs once per form.
        Call ChangeControlProperties(form)
        Call ApplyThemeToForm(form)
    End Sub

    ''' <summary>
    ''' Apply theme to form
    ''' </summary>
    ''' <param name="form">The form to be themed</param>
    Public Sub ApplyThemeToForm(ByRef form As Form)
        ' Sets colors only, with no property or handler changes, so it can be called again to
        ' repaint a form after this theme's values change.
        Call ChangeControlColors(form)
    End Sub

    ''' <summary>
    ''' Select Case compares exact runtime types, so a class derived from TextBox or Button gets no
    ''' change here, though the recursion still visits its children.
    ''' </summary>
    Private Sub ChangeControlProperties(ByRef Sender As Control)
        'Change special properties
        Select Case Sender.GetType
            Case GetType(TextBox) : With DirectCast(Sender, TextBox)
                    .BorderStyle = BorderStyle.FixedSingle
                End With
            Case GetType(TreeView) : With DirectCast(Sender, TreeView)
                    .BorderStyle = BorderStyle.FixedSingle
                End With
            Case GetType(ListBox) : With DirectCast(Sender, ListBox)
                    .BorderStyle = BorderStyle.FixedSingle
                End With
            Case GetType(ComboBox) : With DirectCast(Sender, ComboBox)
                    .FlatStyle = FlatStyle.Flat
                    ' Owner drawing hands each item's painting to ComboBox_DrawItem, which uses
                    ' the theme's field and selection colors.
                    .DrawMode = DrawMode.OwnerDrawVariable
                    ' Hooking Disposed lets the DrawItem handler be removed when the combo box
                    ' goes away.
                    AddHandler Sender.Disposed, AddressOf Control_Disposed
                    AddHandler .DrawItem, AddressOf ComboBox_DrawItem
                End With
            Case GetType(Button) : With DirectCast(Sender, Button)
                    .FlatStyle = FlatStyle.Flat
                End With
            Case GetType(RadioButton) : With DirectCast(Sender, RadioButton)
                    .FlatStyle = FlatStyle.Flat
                End With
            Case GetType(CheckBox) : With DirectCast(Sender, CheckBox)
                    .FlatStyle = FlatStyle.Flat
                End With
            Case GetType(ListView) : With DirectCast(Sender, ListView)
                    .BorderStyle = BorderStyle.FixedSingle
                End With
            Case GetType(DataGridView) : With DirectCast(Sender, DataGridView)
                    .BorderStyle = BorderStyle.FixedSingle
                    .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
                    .RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
                    ' Header visual styles must be off, or the header cell style colors set in
                    ' ChangeControlColors would not be shown.
                    .EnableHeadersVisualStyles = False
                    .ColumnHeadersHeight = 30
                End With
        End Select

        'Set recursive on controls
        For Each cOL As Control In Sender.Controls
            ' Recursion reaches controls nested at any depth inside panels, tab pages and other
            ' containers.
            Call ChangeControlProperties(cOL)
        Next
    End Sub

    ''' <summary>
    ''' Removes the DrawItem handler, then this handler itself, so the disposed combo box keeps no
    ''' delegates pointing at this theme.
    ''' </summary>
    Private Sub Control_Disposed(sender As Object, e As EventArgs)
        If sender.GetType Is GetType(ComboBox) Then
            With DirectCast(sender, ComboBox)
                RemoveHandler .DrawItem, AddressOf ComboBox_DrawItem
            End With
        End If
        RemoveHandler DirectCast(sender, Control).Disposed, AddressOf Control_Disposed
    End Sub

    Private Sub ComboBox_DrawItem(sender As Object, e As DrawItemEventArgs)
        ' The index is -1 when there is no item to draw, for example an empty edit area, and then
        ' nothing is painted.
        If e.Index >= 0 Then
            ' Selection is decided by comparing SelectedIndex with the item index, not by the draw
            ' state, and the same bounds are used for the fill and the text.
            DrawItem(DirectCast(sender, Control), DirectCast(sender, ComboBox).Items(e.Index).ToString, DirectCast(sender, ComboBox).SelectedIndex = e.Index, e.Bounds, e.Bounds, e.Graphics)

        End If
    End Sub
    ''' <summary>
    ''' Uses this theme's own selection and field colors for the full overload.
    ''' </summary>
    Private Sub DrawItem(ByVal control As Control, ByVal text As String, ByVal bSelected As Boolean, ByVal RectBounds As Rectangle, ByVal TextBounds As Rectangle, ByRef graphics As Graphics)
        DrawItem(control, text, bSelected, RectBounds, TextBounds, SelectionFocusedColor, SelectionUnfocusedColor, FieldBackColor, FieldForeColor, graphics)
    End Sub
    ''' <summary>
    ''' Fills the background, then draws the text on top. A selected item uses the focused or
    ''' unfocused color depending on whether the control has focus. Text is always drawn in
    ''' FieldForeColor with the theme font, not the control's own font.
    ''' </summary>
    Private Sub DrawItem(ByVal control As Control, ByVal text As String, ByVal bSelected As Boolean, ByVal RectBounds As Rectangle, ByVal TextBounds As Rectangle,
                         ByVal SelectionFocusedColor As ColorType, ByVal SelectionUnfocusedColor As ColorType, ByVal FieldBackColor As ColorType, ByVal FieldForeColor As ColorType,
                         ByRef graphics As Graphics)
        If bSelected = True Then
            If control.Focused = True Then
                Using fill As New SolidBrush(SelectionFocusedColor.Color)
                    graphics.FillRectangle(fill, RectBounds)
                End Using
            Else
                Using fill As New SolidBrush(SelectionUnfocusedColor.Color)
                    graphics.FillRectangle(fill, RectBounds)
                End Using
            End If
        Else
            Using fill As New SolidBrush(FieldBackColor.Color)
                graphics.FillRectangle(fill, RectBounds)
            End Using
        End If
        TextRenderer.DrawText(graphics, text, Me.Font, TextBounds, FieldForeColor.Color)
    End Sub

    ''' <summary>
    ''' Exact-type cases handle the listed framework controls. A derived form falls through to Case
    ''' Else, where TypeOf matches it as a Form and it gets the base colors and font. Any other
    ''' unlisted control, including subclasses of listed types, gets the field colors.
    ''' </summary>
    Private Sub ChangeControlColors(ByRef control As Control)
        Select Case control.GetType
            Case GetType(Button) : With DirectCast(control, Button)
                    ChangeFlatAppearanceColors(.FlatAppearance)
                    control.BackColor = ButtonBackColor.Color
                    control.ForeColor = FieldForeColor.Color
                End With
            Case GetType(RadioButton) : With DirectCast(control, RadioButton)
                    ChangeFlatAppearanceColors(.FlatAppearance)
                End With
            Case GetType(CheckBox) : With DirectCast(control, CheckBox)
                    ChangeFlatAppearanceColors(.FlatAppearance)
                    If .Appearance = Appearance.Button Then
                        control.BackColor = ButtonBackColor.Color
                        control.ForeColor = FieldForeColor.Color
                    End If
                End With
            ' Only items already present are recolored; items added later keep whatever colors
            ' they are given.
            Case GetType(ListView) : With DirectCast(control, ListView)
                    control.BackColor = FieldBackColor.Color
                    control.ForeColor = FieldForeColor.Color
                    'Colors für einige bereits vorhandene Einträge
                    For Each lvi As ListViewItem In DirectCast(control, ListView).Items
                        lvi.BackColor = FieldBackColor.Color
                        lvi.ForeColor = FieldForeColor.Color
                    Next
                End With
            ' DefaultCellStyle and RowsDefaultCellStyle get the same values, because
            ' RowsDefaultCellStyle takes precedence for row cells and would otherwise override
            ' them.
            Case GetType(DataGridView) : With DirectCast(control, DataGridView)
                    .GridColor = GridLinesColor.Color
                    .BackgroundColor = GridBackColor.Color

                    .ColumnHeadersDefaultCellStyle.BackColor = GridCHBackColor.Color
                    .ColumnHeadersDefaultCellStyle.ForeColor = GridCHForeColor.Color
                    .ColumnHeadersDefaultCellStyle.SelectionBackColor = GridCHSelBackColor.Color
                    .ColumnHeadersDefaultCellStyle.SelectionForeColor = GridCHSelForeColor.Color

                    .RowHeadersDefaultCellStyle.BackColor = GridRHBackColor.Color
                    .RowHeadersDefaultCellStyle.ForeColor = GridRHForeColor.Color
                    .RowHeadersDefaultCellStyle.SelectionBackColor = GridRHSelBackColor.Color
                    .RowHeadersDefaultCellStyle.SelectionForeColor = GridRHSelForeColor.Color

                    .DefaultCellStyle.BackColor = GridCellBackColor.Color
                    .DefaultCellStyle.ForeColor = GridCellForeColor.Color
                    .DefaultCellStyle.SelectionBackColor = GridCellSelBackColor.Color
                    .DefaultCellStyle.SelectionForeColor = GridCellSelForeColor.Color
                    .RowsDefaultCellStyle.BackColor = GridCellBackColor.Color
                    .RowsDefaultCellStyle.ForeColor = GridCellForeColor.Color
                    .RowsDefaultCellStyle.SelectionBackColor = GridCellSelBackColor.Color
                    .RowsDefaultCellStyle.SelectionForeColor = GridCellSelForeColor.Color
                End With
            Case GetType(DataGridViewCellStyle) 'No Color prop exists here

            ' Scroll bars are deliberately left with their system colors.
            Case GetType(HScrollBar), GetType(VScrollBar)
            Case GetType(PictureBox), GetType(TabControl) 'Nur ForeColor
                control.ForeColor = FieldForeColor.Color

            ' The parent is colored before its children are visited, so the value passes down the
            ' tree. For example, a Label in a Panel on a Form takes the Panel's color, which was
            ' just copied from the Form's ForeColor.
            Case GetType(Label), GetType(FlowLayoutPanel), GetType(Panel), GetType(SplitContainer), GetType(TableLayoutPanel), GetType(GroupBox) 'Nur ForeColor, der vom Parent vererbt wird
                control.ForeColor = control.Parent.ForeColor

            ' Editable and list controls, and tab pages, take the field colors rather than the
            ' form's base colors.
            Case GetType(ListBox), GetType(ComboBox), GetType(TreeView), GetType(TextBox), GetType(TabPage)
                control.BackColor = FieldBackColor.Color
                control.ForeColor = FieldForeColor.Color
            Case Else

                Select Case True
                    Case TypeOf control Is Form
                        control.BackColor = BackColor.Color
                        control.ForeColor = ForeColor.Color
                        ' The form then uses the same Font object that this theme owns and
                        ' releases in Dispose.
                        control.Font = Font
                    Case Else
                        control.BackColor = FieldBackColor.Color
                        control.ForeColor = FieldForeColor.Color
                End Select
        End Select

        'Set recursive on controls
        For Each cOL As Control In control.Controls
            Call ChangeControlColors(cOL)
        Next
    End Sub
    ''' <summary>
    ''' Sets the colors that flat-style buttons, check boxes and radio buttons use for their border,
    ''' pressed, hover and checked states.
    ''' </summary>
    Private Sub ChangeFlatAppearanceColors(ByRef flatAppearance As FlatButtonAppearance)
        flatAppearance.BorderColor = Border.Color
        flatAppearance.MouseDownBackColor = ButtonMDBackColor.Color
        flatAppearance.MouseOverBackColor = ButtonMOBackColor.Color
        flatAppearance.CheckedBackColor = CheckedButtonBackColor.Color
    End Sub

#End Region

End Class
