''' <summary>
''' Gathers small UI helpers: a cache of brushes and pens, a formatter that turns cell values into
''' display strings, a wrapper over the Windows FlashWindowEx call, and a drop-down that shows a
''' control as a tooltip. GetBrush and GetPen both add the color to ColorList first. They then key
''' their dictionaries by the color's index there, so a brush and a pen for one color share a key.
''' The Form overload of FlashWindow passes the form's handle to the handle overload.
''' </summary>
Module M_UIHelpers
    ''' <summary>
    ''' Keyed by index into ColorList, so each brush is created once and handed back on later calls.
    ''' </summary>
    Dim _dictColorBrushes As New Dictionary(Of Integer, SolidBrush)
    Dim _dictColorPens As New Dictionary(Of Integer, System.Drawing.Pen)
    Friend ColorList As New List(Of Color)
    Friend FontList As New List(Of Font)
    ''' <summary>
    ''' Separate locks serialize Add calls on ColorList and FontList.
    ''' </summary>
    Private colorAddLock As New Object
    Private fontAddLock As New Object

    ''' <summary>
    ''' Adds a color to ColorList
    ''' </summary>
    Friend Sub AddColorToList(color As Color)
        SyncLock colorAddLock
            ColorList.Add(color)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Adds a font to FontList
    ''' </summary>
    Friend Sub AddFontToList(font As Font)
        SyncLock fontAddLock
            FontList.Add(font)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Gets existing brush for specified color if exists, or adds the color & creates a new brush if it doesnt
    ''' </summary>
    ''' <returns>Brush</returns>
    Friend Function GetBrush(bgColor As Color) As Brush
        ' Contains uses Color.Equals, which compares names as well as ARGB values, so Color.Red
        ' and Color.FromArgb(255, 0, 0) get separate entries and separate brushes.
        If Not ColorList.Contains(bgColor) Then AddColorToList(bgColor)
        If _dictColorBrushes.ContainsKey(ColorList.IndexOf(bgColor)) = False Then
            _dictColorBrushes.Add(ColorList.IndexOf(bgColor), New SolidBrush(bgColor))
        End If
        ' Every caller asking for the same color gets this same instance.
        Return _dictColorBrushes.Item(ColorList.IndexOf(bgColor))
    End Function
    ''' <summary>
    ''' Gets existing pen for specified color if exists, or adds the color & creates a new pen if it doesnt
    ''' </summary>
    Friend Function GetPen(borderColor As Color) As Pen
        If Not ColorList.Contains(borderColor) Then AddColorToList(borderColor)
        If _dictColorPens.ContainsKey(ColorList.IndexOf(borderColor)) = False Then
            ' Pens are made with the default width of 1.
            _dictColorPens.Add(ColorList.IndexOf(borderColor), New Pen(borderColor))
        End If
        Return _dictColorPens.Item(ColorList.IndexOf(borderColor))
    End Function
End Module


Friend Class CustomCellFormatter
    Implements IFormatProvider, ICustomFormatter
    ''' <summary>
    ''' Returning itself for any requested type makes String.Format route every placeholder through
    ''' Format.
    ''' </summary>
    Public Function GetFormat(type As Type) As Object Implements IFormatProvider.GetFormat
        Return Me
    End Function
    ''' <summary>
    '''   Used to return Strings for the Cell.Values 
    ''' </summary>
    Public Function Format(formatString As String, arg As Object, formatProvider As IFormatProvider) As String Implements ICustomFormatter.Format
        ' formatString is the text after the colon in a placeholder, as in {0:LMO}; format strings
        ' and values that match no case fall through to arg.ToString().
        Select Case formatString
            Case "TOGGLE"
                ' Not is late-bound on the object, so True yields False, which is returned as the
                ' text False.
                Return Not arg
            Case "SOURCE"
                Select Case arg.ToString
                    Case "M"
                        Return "MS"
                    Case "F"
                        Return "MJ"
                    Case "P"
                        Return "PS"
                    Case "J"
                        Return "PJ"
                    Case "C"
                        Return "CJ"
                    Case "G"
                        Return "CS"
                    ' Unknown codes give an empty string instead of falling through.
                    Case Else
                        Return ""
                End Select
            Case "LMO"
                Select Case arg.ToString
                    Case "L", "l"
                        Return "Labor"
                    Case "M", "m"
                        Return "Material"
                    Case "O", "o"
                        Return "Outside"
                End Select
            Case "STATUS"
                ' 0 to 3 return their own digits, other integers fall through to ToString, and
                ' text that is not an integer throws.
                Select Case Integer.Parse(arg)
                    Case 0
                        Return "0"
                    Case 1
                        Return "1"
                    Case 2
                        Return "2"
                    Case 3
                        Return "3"
                End Select
        End Select
        Return arg.ToString()
    End Function
End Class
Friend Module M_FlashWindow
    ''' <summary>
    ''' Field order matches the native FLASHWINFO layout that FlashWindowEx reads.
    ''' </summary>
    Public Structure FlashWindowInfo
        Public cbSize As Integer
        Public hwnd As IntPtr
        Public dwFlags As UInteger
        Public uCount As UInteger
        Public dwTimeout As UInteger
    End Structure
    Public Enum enuFlashOptions As UInteger
        FLASHW_ALL = 3
        FLASHW_CAPTION = 1
        FLASHW_STOP = 0
        FLASHW_TIMER = 4
        FLASHW_TIMERNOFG = 12
        FLASHW_TRAY = 2
    End Enum
    Public Declare Function FlashWindowEx Lib "user32.dll" (ByRef pInfo As FlashWindowInfo) As Boolean
    Public Sub FlashWindow(frmForm As Form, FlashWindowInfoFlags As enuFlashOptions, Optional ByVal intFlashTimes As UInteger = 5)
        FlashWindow(frmForm.Handle, FlashWindowInfoFlags, intFlashTimes)
    End Sub
    Public Sub FlashWindow(hWnd As IntPtr, FlashWindowInfoFlags As enuFlashOptions, Optional ByVal intFlashTimes As UInteger = 5)
        Dim pFlashWindowInfo As M_FlashWindow.FlashWindowInfo
        With pFlashWindowInfo
            ' FlashWindowEx needs cbSize set to the structure's size; dwTimeout 0 below means the
            ' default cursor blink rate.
            .cbSize = System.Runtime.InteropServices.Marshal.SizeOf(pFlashWindowInfo)
            .dwFlags = FlashWindowInfoFlags
            .dwTimeout = 0
            .hwnd = hWnd
            .uCount = intFlashTimes
        End With
        FlashWindowEx(pFlashWindowInfo)
    End Sub
End Module
Public Class BOMTooltipContainer
    Inherits ToolStripDropDown
    Dim _content As Control
    Dim _host As ToolStripControlHost
    Sub New(content As Control)
        Me.AutoSize = False
        Me.DoubleBuffered = True
        Me.ResizeRedraw = True
        _content = content
        _host = New ToolStripControlHost(content)
        ' Content of 200 by 100 gives a 197 by 97 drop-down, and equal minimum and maximum sizes
        ' fix it there.
        Dim s As New Size(content.Size.Width - 3, content.Size.Height - 3)
        Me.MinimumSize = s
        Me.MaximumSize = s
        Me.Size = s
        content.Location = Point.Empty
        Me.Items.Add(_host)
    End Sub
End Class
