Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Windows.Forms
Imports System.Collections.ObjectModel
Imports DevExpress.XtraEditors
Imports System.IO
Imports DevExpress

Imports DevExpress.Utils

Public Module M_VBHelper
    Dim _loadedAssemblyInfo As New Dictionary(Of Assembly, AssemblyInfo)
    Dim _entryAssemblyInfo As AssemblyInfo = Nothing

#Region "Debug Methods"
    Private Sub DLVBH(ByVal description As String, Optional ByVal debugLevel As Integer = DebugLevelType.InfoImportant, Optional ByVal memberName As String = "")
        M_LoggingHelper.DL(description, debugLevel, "", memberName, "M_VBHelper", 46)
    End Sub
    Private Sub DLExceptionVBH(ByVal ex As System.Exception, Optional ByVal description As String = "", Optional ByVal memberName As String = "")
        M_LoggingHelper.DLException(ex, description, M_LoggingHelper.DebugLevelType.ErrorCritical, memberName, "M_VBHelper", 55)
    End Sub
    Private Sub RaiseExceptionVBH(ByVal ex As System.Exception, Optional ByVal description As String = "", Optional ByVal memberName As String = "")
        M_LoggingHelper.RaiseException(ex, description, M_LoggingHelper.DebugLevelType.ErrorCritical, , memberName, "M_VBHelper", 65)
    End Sub

#End Region

    ''' <summary>
    ''' The current runtime type of oProp picks the target type, so oProp must already hold a value
    ''' of the wanted type. A Nothing oProp is logged and gives False. DBNull gives False and leaves
    ''' oProp as it was.
    ''' </summary>
    Public Function TryParseObject(ByVal oValue As Object, ByRef oProp As Object) As Boolean
        Try
            If IsDBNull(oValue) Then
                Return False
            End If

            If IsNothing(oProp) Then
                Throw New Exception("Cannot set property since object is nothing")
            End If

            Dim oOldProp As Object = oProp
            Dim bSuccess As Boolean = True
            Select Case oProp.GetType
                Case GetType(Double)
                    bSuccess = Double.TryParse(oValue.ToString(), oProp)
                Case GetType(Integer)
                    ' CInt rounds half to even, so "2.5" becomes 2 and "3.5" becomes 4.
                    bSuccess = TryParseInteger(oValue.ToString(), oProp)
                Case GetType(Long)
                    bSuccess = TryParseLong(oValue.ToString(), oProp)
                Case GetType(Date)
                    bSuccess = DateTime.TryParse(oValue.ToString(), oProp)
                Case GetType(Boolean)
                    bSuccess = Boolean.TryParse(oValue.ToString(), oProp)
                Case GetType(String)
                    oProp = oValue.ToString()
                Case Else
                    If oProp.GetType.IsEnum Then
                        Try
                            ' The parse ignores case. Numeric text is also accepted by Enum.Parse.
                            oProp = [Enum].Parse(oProp.GetType, oValue.ToString, True)
                        Catch exEnum As Exception
                            bSuccess = False
                        End Try
                    Else
                        ' ChangeType throws before assigning, so on failure oProp keeps its value
                        ' and the outer catch returns False.
                        oProp = Convert.ChangeType(oValue, oProp.GetType)
                    End If
            End Select
            ' The framework TryParse calls write their failure default (0, False or Date.MinValue)
            ' back into oProp through the ByRef copy-back. This restore puts the caller's old
            ' value back in that case.
            If Not bSuccess Then oProp = oOldProp
            Return bSuccess

        Catch exFormat As FormatException
            If InIDE() Then Diagnostics.Debugger.Break()
            DLExceptionVBH(exFormat, "Unable to set property due to invalid type", "TryParseObject")
            Return False
        Catch ex As Exception
            If InIDE() Then Diagnostics.Debugger.Break()
            DLExceptionVBH(ex, "Unable to set property", "TryParseObject")
            Return False
        End Try
    End Function
    Public Function TryParseInteger(ByVal value As Object, ByRef result As Integer) As Boolean
        Dim success As Boolean = False
        ' IsNumeric screens out text that CInt cannot read. CInt can still overflow, for example
        ' on "3000000000", and that is caught as a failure. result is written only on success, so
        ' the caller's value survives a failure.
        If (value IsNot Nothing AndAlso IsNumeric(value)) Then
            Try
                result = CInt(value)
                success = True
            Catch ex As Exception
                success = False
            End Try
        End If
        Return success
    End Function
    Public Function TryParseLong(ByVal value As Object, ByRef result As Long) As Boolean
        Dim success As Boolean = False
        If (value IsNot Nothing AndAlso IsNumeric(value)) Then
            Try
                result = CLng(value)
                success = True
            Catch ex As Exception
                success = False
            End Try
        End If
        Return success
    End Function

    ''' <summary>
    ''' Parses object and returns typeof(oProp) version of oValue on success OR original oProp value on fail
    ''' </summary>
    ''' <param name="oValue"></param>
    ''' <param name="oProp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ParseObject(ByVal oValue As Object, ByVal oProp As Object) As Object
        Try
            TryParseObject(oValue, oProp)
        Catch ex As Exception
            If InIDE() Then Diagnostics.Debugger.Break()
            RaiseExceptionVBH(ex, , "ParseObject")
        End Try

        ' oProp is a ByVal copy of the caller's reference. It holds the converted value on success
        ' and the original value on failure.
        Return oProp
    End Function

    Public Function TryConvertStringToIntArray(ByRef iArr() As Integer, sArr() As String) As Boolean
        Try
            ' An empty sArr gives an empty iArr and True. A Nothing sArr makes UBound throw, which
            ' is caught as False. On a failed element, the earlier elements stay parsed and the
            ' rest stay 0.
            ReDim iArr(UBound(sArr))

            For i As Integer = 0 To UBound(sArr)
                If Not TryParseInteger(sArr(i), iArr(i)) Then
                    Return False
                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns string array where each element represents character length of sData except last element
    ''' which merely represents the count of remaining characters of sData
    ''' </summary>
    ''' <param name="sArr"></param>
    ''' <param name="sData"></param>
    ''' <param name="n"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TryPositionalSplit(ByRef sArr() As String, sData As String, n As Integer) As Boolean
        Try
            ' break down string into array of n elements
            Dim iCount As Integer = Math.Ceiling(sData.Length / n)
            ' Floating division keeps the short tail chunk: "ABCDEFG" with n = 3 gives 3 chunks,
            ' "ABC", "DEF" and "G". For a non-empty string, an n of zero or below makes the count
            ' conversion or Range throw, which ends in Nothing and False.
            sArr = Enumerable.Range(0, iCount).Select(Function(i) If(i * n + n > Len(sData), sData.Substring(i * n), sData.Substring(i * n, n))).ToArray
            Return True
        Catch ex As Exception
            sArr = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' returns zero padded integer string of specified length
    ''' </summary>
    ''' <param name="iVal">integer to pad</param>
    ''' <param name="iPadLength">length to pad integer to</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LPadZeroes(ByVal iVal As Integer, ByVal iPadLength As Integer) As String
        Try
            ' The sign does not count toward the width, and longer values are not cut. (42, 5)
            ' gives "00042", (-42, 5) gives "-00042", and (12345, 3) gives "12345". A negative
            ' width makes the format invalid, which returns "".
            Return iVal.ToString("D" & iPadLength)
        Catch ex As Exception
            If InIDE() Then Diagnostics.Debugger.Break()
            DLExceptionVBH(ex, , "LPadZeroes")
            Return ""
        End Try
    End Function
    Public Function FormatCatch(ByVal oValue As Object, ByVal sFormat As String) As String
        Try
            Return Format(oValue, sFormat)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function PDate(ByVal oDate As Object) As String
        Try
            Dim dt As Date = Now

            ' TryParse overwrites dt with Date.MinValue on failure, so unparseable input formats
            ' as "0001-01-01", not as today.
            Date.TryParse(oDate, dt)

            Return FormatCatch(dt, "yyyy-MM-dd")
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function PTime(ByVal oTime As Object) As String
        Try
            Dim dt As Date = Now
            Dim sVal As String = ""

            If Date.TryParse(oTime.ToString, dt) Then
                sVal = FormatCatch(dt, "HH:mm:ss")
            Else
                ' Values that do not parse as dates are handed to Format unchanged. A Nothing
                ' oTime throws on ToString and returns "".
                sVal = FormatCatch(oTime, "HH:mm:ss")
            End If

            Return sVal
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function PDateTime(ByVal oDate As Object) As String
        Try
            Dim sDatepart As String = PDate(oDate)
            Dim sTimepart As String = PTime(oDate)

            Return String.Format("{0} {1}", sDatepart, sTimepart)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function PDateTime(ByVal oDate As Object, ByVal oTime As Object) As String
        Try
            Dim sDatepart As String = PDate(oDate)
            Dim sTimepart As String = PTime(oTime)

            Return String.Format("{0} {1}", sDatepart, sTimepart)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function PInt(ByVal oValue As Object) As Integer
        Try
            Dim iTemp As Integer = -1
            ' DBNull, Nothing and unparseable values all give -1, the same as a real -1.
            TryParseInteger(If(IsDBNull(oValue), "-1", oValue.ToString), iTemp)
            Return iTemp
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function IfDBNull(ByVal oValue As Object, ByVal oFalseValue As Object) As Object
        Try
            ' A value is returned as it is unless it is Nothing or DBNull.
            If oValue Is Nothing Then Return oFalseValue
            If IsDBNull(oValue) Then Return oFalseValue
            Return If(oValue, oFalseValue)
        Catch ex As Exception
            Return oFalseValue
        End Try
    End Function
    Public Function IfDBNull(ByVal value As Object) As Object
        Return IfDBNull(value, Nothing)
    End Function
    Public Function IsDBNullNothing(ByVal value As Object) As Boolean
        If (value Is Nothing OrElse value Is DBNull.Value) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function IfNullOrEmpty(ByVal oValue As Object, ByVal oFalseValue As Object) As Object
        Try
            If oValue Is Nothing Then Return oFalseValue
            Dim oTemp As Object = IfDBNull(oValue, oFalseValue)

            ' A value whose text is empty, such as String.Empty, also falls back to oFalseValue.
            If oTemp.ToString = "" Then Return oFalseValue
            Return oTemp
        Catch ex As Exception
            Return oFalseValue
        End Try
    End Function
    Public Function IfNullOrEmpty(ByVal oValue As Object) As Object
        Try
            If oValue Is Nothing Then Return ""
            Dim oTemp As Object = IfDBNull(oValue, "")

            If oTemp.ToString = "" Then Return ""
            Return oTemp
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Sub AddRangeToCollection(Of t)(ByRef lstSource As ObjectModel.ObservableCollection(Of t), ByVal lstRange As List(Of t))
        Try
            If Not IsNothing(lstSource) Then
                ' Each Add raises its own CollectionChanged. A Nothing lstSource is skipped
                ' silently, while a Nothing lstRange throws into the handler.
                For Each thing As t In lstRange
                    lstSource.Add(thing)
                Next
            End If
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "AddRangeToCollection")
            If (InIDE()) Then Debugger.Break()
        End Try
    End Sub
    Public Sub AddRangeToCollection(Of t)(ByRef lstSource As ObjectModel.ObservableCollection(Of t), ByVal lstRange As ObjectModel.ObservableCollection(Of t))
        Try
            If Not IsNothing(lstSource) Then
                For Each thing As t In lstRange
                    lstSource.Add(thing)
                Next
            End If
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "AddRangeToCollection")
            If (InIDE()) Then Debugger.Break()
        End Try
    End Sub
    ''' <summary>
    ''' </summary>
    ''' <param name="sDateString">YYYYMMDD</param>
    ''' <param name="iYearStart">0-based</param>
    ''' <param name="iYearLength"></param>
    ''' <param name="iMonthStart"></param>
    ''' <param name="iDayStart"></param>
    ''' <returns></returns>
    Public Function GetFormattedDBDate(ByVal sDateString As String, ByVal iYearStart As Integer, ByVal iYearLength As Integer, _
                                       ByVal iMonthStart As Integer, _
                                       ByVal iDayStart As Integer, Optional ByVal oDefault As Date = #1/1/1900#) As Date
        Try
            sDateString = sDateString.Trim

            ' The length must be iYearLength plus 2 month digits plus 2 day digits. For YYYYMMDD
            ' pass 0, 4, 4, 6, which needs 8 characters after trimming.
            If sDateString.Length <> iYearLength + 4 Then Throw New Exception("Invalid date string length")
            Dim iYear As Integer = CInt(sDateString.Substring(iYearStart, iYearLength))
            Dim iMonth As Integer = CInt(sDateString.Substring(iMonthStart, 2))
            Dim iDay As Integer = CInt(sDateString.Substring(iDayStart, 2))

            ' DateSerial rolls out-of-range parts over rather than failing. Month 13 becomes
            ' January of the next year, and day 0 becomes the last day of the previous month.
            Return DateSerial(iYear, iMonth, iDay)

        Catch ex As Exception
            DLExceptionVBH(ex, "Invalid date", "GetFormattedDBDate")
            Return oDefault
        End Try

    End Function
    ''' <summary>
    ''' </summary>
    ''' <param name="sTimeString">HHMMSS</param>
    ''' <returns></returns>
    Public Function GetFormattedDBTime(ByVal sTimeString As String, ByVal iHourStart As Integer, _
                                       ByVal iMinStart As Integer, _
                                       ByVal iSecStart As Integer, Optional ByVal oDefault As Date = Nothing) As Date
        Try
            sTimeString = sTimeString.Trim

            ' Exactly 6 characters are required, so single-digit hours need a leading zero.
            If sTimeString.Length <> 6 Then Throw New Exception("Invalid time string length")
            Dim iHour As Integer = CInt(sTimeString.Substring(iHourStart, 2))
            Dim iMin As Integer = CInt(sTimeString.Substring(iMinStart, 2))
            Dim iSec As Integer = CInt(sTimeString.Substring(iSecStart, 2))

            ' TimeSerial carries overflow, so 61 seconds becomes one minute and one second. The
            ' default oDefault is Date.MinValue, which cannot be told apart from a parsed
            ' midnight.
            Return TimeSerial(iHour, iMin, iSec)

        Catch ex As Exception
            DLExceptionVBH(ex, "Invalid time", "GetFormattedDBTime")
            Return oDefault
        End Try

    End Function

    ''' <summary>
    ''' Adds enum flag to enum value
    ''' </summary>
    ''' <param name="value">Enum</param>
    ''' <param name="flag">Flag</param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub AddEnumFlag(ByRef value As [Enum], flag As [Enum])
        Dim v = value

        ' HasFlag throws when flag is of a different enum type than value. A zero flag always
        ' counts as present, so nothing changes.
        If (Not v.HasFlag(flag)) Then
            v = [Enum].ToObject(v.GetType(), Convert.ToInt64(v) Or Convert.ToInt64(flag))
        End If

        ' ToObject creates a new boxed value, so a reference check shows whether a flag was added.
        If (v IsNot value) Then
            value = v
        End If
    End Sub

    ''' <summary>
    ''' Removes enum flag from enum value
    ''' </summary>
    ''' <param name="value">Enum</param>
    ''' <param name="flag">Flag</param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub RemoveEnumFlag(ByRef value As [Enum], flag As [Enum])
        Dim v = value

        ' Xor is applied only when every bit of flag is set, so it clears exactly those bits. If a
        ' multi-bit flag is only partly set, nothing is removed.
        If (v.HasFlag(flag)) Then
            v = [Enum].ToObject(v.GetType(), Convert.ToInt64(v) Xor Convert.ToInt64(flag))
        End If

        If (v IsNot value) Then
            value = v
        End If
    End Sub

#Region "Custom String Extension Methods"

    ''' <summary>
    ''' Replaces single apostrophe with two apostrophes, making the String safer to use with SQL commands
    ''' and Stored procedures.
    ''' </summary>
    ''' <param name="value">the string to be tested</param>
    ''' <returns>a new 
    ''' <paramref name="value"/>
    ''' 
    ''' 
    ''' with all single apostrophes doubled</returns>
    ''' <example>
    ''' <code>
    ''' Dim safeSQL As String = "my string".MakeSQLFriendly()
    ''' </code>
    ''' </example>
    <Extension()>
    Public Function MakeSQLFriendly(value As String) As String
        Dim ret As String = Replace(value, "'", "''")
        ' VB compares Nothing as "", so this skips both Nothing and empty results. A single
        ' trailing backslash is doubled: "C:\" becomes "C:\\". "O'Neil" becomes "O''Neil".
        If ret <> Nothing AndAlso ret.EndsWith("\") AndAlso Not ret.EndsWith("\\") Then
            ret = ret & "\"
        End If
        Return ret
    End Function
    <Extension()>
    Public Sub AppendLineFormat(ByRef stringBuilder As StringBuilder, format As String, ParamArray args() As Object)
        stringBuilder.AppendLine(String.Format(format, args))
    End Sub
#End Region

    ''' <summary>
    ''' Creates dictionary of specified database fields
    ''' </summary>
    ''' <param name="Fields"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateDBDictionaryFields(ParamArray Fields() As String) As Dictionary(Of String, Object)
        Dim dictReturn As New Dictionary(Of String, Object)
        For Each sFieldName As String In Fields
            ' Duplicate field names make Dictionary.Add throw. Keys are case-sensitive, and every
            ' value starts as "".
            dictReturn.Add(sFieldName, "")
        Next
        Return dictReturn
    End Function

#Region "ToInteger Methods"

    ''' <summary>
    ''' Converts <paramref name="value"/> to its integer equivalent.
    ''' </summary>
    ''' <returns>Returns 1 when <paramref name="value"/> is True.  Returns 0 otherwise.</returns>
    <Extension()>
    Public Function ToInteger(ByVal value As Boolean) As Integer
        If (value = False) Then
            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Converts string <paramref name="value"/> to an integer.
    ''' </summary>
    ''' <returns>Returns string value as integer.  Returns -1 on failure.</returns>
    <Extension()>
    Public Function ToInteger(ByVal value As String) As Integer
        ' Failure and the text "-1" both return -1.
        Dim iResult As Integer = -1

        If (Not TryParseInteger(value, iResult)) Then
            iResult = -1
        End If

        Return iResult
    End Function

#End Region
#Region "Boolean"
    Public Function TryParseBoolean(ByVal value As Object, ByRef result As Boolean) As Boolean
        Dim success As Boolean = True
        Dim sValue As String

        ' Nothing counts as success and leaves result as passed in.
        If (value Is Nothing) Then
            Return True
        End If

        sValue = value.ToString

        ' Boolean.TryParse ignores case and sets result to False when it fails, so result ends as
        ' False on every failed path.
        If (Not Boolean.TryParse(sValue.Trim, result)) Then
            Dim iNum As Integer = 0
            ' Only 0 and 1 are accepted. Through CInt rounding, "0.6" gives True, "0.5" gives
            ' False, and "2" fails.
            Dim bIsInteger As Boolean = TryParseInteger(sValue.Trim(), iNum)
            If (bIsInteger) Then
                If (iNum = 0) Then
                    result = False
                ElseIf (iNum = 1) Then
                    result = True
                Else
                    success = False
                End If
            Else
                success = False
            End If
        End If

        Return success
    End Function

    Public Function IsBoolean(ByVal value As String) As Boolean
        Return TryParseBoolean(value, Nothing)
    End Function
    Public Function IsBoolean(ByVal value As Integer) As Boolean
        Return TryParseBoolean(value, Nothing)
    End Function
    Public Function ToBoolean(ByVal value As String) As Boolean
        Dim bResult As Boolean = False
        If (Not TryParseBoolean(value, bResult)) Then
            bResult = False
        End If
        Return bResult
    End Function
    Public Function ToBoolean(ByVal value As Integer) As Boolean
        Dim bResult As Boolean = False
        If (Not TryParseBoolean(value, bResult)) Then
            bResult = False
        End If
        Return bResult
    End Function
#End Region

#Region "ToDate Methods"

    Public Function TryParseDate(ByVal value As Object, ByRef dtValue As Date) As Boolean
        Dim success As Boolean = True
        Dim sValue As String

        If (value Is Nothing) Then
            Return True
        End If

        sValue = value.ToString.Trim()

        If (Not Date.TryParse(sValue, dtValue)) Then
            ' This is the fallback for plain yyyyMMdd digits, which Date.TryParse does not read.
            ' Out-of-range parts roll over as in DateSerial.
            If (sValue.Length = 8 AndAlso Regex.Match(sValue, "^\d{8}$").Value <> "") Then
                dtValue = DateSerial(CInt(Left(sValue, 4)), CInt(sValue.Substring(4, 2)), CInt(Right(sValue, 2)))
            Else
                success = False
            End If
        Else
            ' Parsed dates are cut to midnight. Date.TryParse reads the text by the current
            ' culture.
            dtValue = dtValue.Date
        End If

        Return success
    End Function

#End Region
#Region "FromDate Methods"

    Public Function TryParseTime(ByVal value As Object, ByRef dtValue As Date) As Boolean
        Dim success As Boolean = True
        Dim sValue As String

        If (value Is Nothing) Then
            Return True
        End If

        sValue = value.ToString.Trim()

        If (Not Date.TryParse(sValue, dtValue)) Then
            If (sValue.Length = 6 AndAlso Regex.Match(sValue, "^\d{6}$").Value <> "") Then
                dtValue = TimeSerial(CInt(Left(sValue, 2)), CInt(sValue.Substring(2, 2)), CInt(Right(sValue, 2)))
            Else
                success = False
            End If
        Else
            ' Only the time of day is kept, so a date part in the input is dropped.
            dtValue = TimeSerial(dtValue.Hour, dtValue.Minute, dtValue.Second)
        End If

        Return success
    End Function

#End Region

    Public Function ObjectsEqual(objectLeft As Object, objectRight As Object) As Boolean
        Dim equal = False

        Try
            ' This covers two Nothing values. Boxed numbers of different types are not equal:
            ' Integer 1 against Long 1 gives False through Int32.Equals.
            If (objectLeft Is objectRight) Then
                equal = True
            ElseIf (objectLeft Is Nothing OrElse objectRight Is Nothing) Then
                equal = False
            Else
                equal = objectLeft.Equals(objectRight)
            End If
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "ObjectsEqual")
            If (InIDE()) Then Debugger.Break()
        End Try

        Return equal
    End Function

    ''' <summary>
    ''' Loads and returns object type specified by fully qualified class name
    ''' </summary>
    ''' <param name="fullyQualifiedClassName">[Assembly Namespace].[Class]</param>
    ''' <returns></returns>
    Public Function FetchObjectInstance(fullyQualifiedClassName As String) As Object
        ' The assembly name is everything before the last dot, so "A.B.C" searches for assembly
        ' "A.B". A name with no dot throws here, outside the Try.
        Dim sAssemblyName As String = fullyQualifiedClassName.Substring(0, fullyQualifiedClassName.LastIndexOf("."c))
        Dim oRetval As Object = Nothing

        Try
            ' Only assemblies referenced by this assembly are searched. The result is Nothing when
            ' no match is found, when the type is missing, or when any load or construction step
            ' throws.
            Dim referencedAssemblies As System.Reflection.AssemblyName() = System.Reflection.Assembly.GetExecutingAssembly.GetReferencedAssemblies
            For Each findAssembly As AssemblyName In referencedAssemblies
                If findAssembly.Name = sAssemblyName Then
                    oRetval = System.Reflection.Assembly.Load(findAssembly).CreateInstance(fullyQualifiedClassName)
                    Exit For
                End If
            Next
        Catch : End Try

        Return oRetval
    End Function

    Public Function ConvertHexStringToArgb(hexValue As String) As Integer
        Dim argb As Integer = -1

        Try
            ' GetColorFromHexString returns White on failure, and White's ARGB value is -1, so a
            ' bad string and white give the same result.
            argb = GetColorFromHexString(hexValue).ToArgb()
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "ConvertHexStringToArgb")
            If (InIDE()) Then Debugger.Break()
        End Try

        Return argb
    End Function

    Public Function GetColorFromHexString(hexValue As String) As Color
        Dim c As Color = Color.White
        Try
            Dim sHex As String = hexValue.Trim.ToUpper

            If sHex.Substring(0, 1) = "#" Then sHex = sHex.Substring(1)
            ' Six digits get an opaque alpha prefix, so both RRGGBB and AARRGGBB reach FromHtml as
            ' eight digits, with or without a leading "#". An empty string throws on Substring and
            ' gives White.
            If sHex.Length = 6 Then sHex = "FF" & sHex
            sHex = "#" & sHex
            c = ColorTranslator.FromHtml(sHex)
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "GetColorFromHexString")
            If (InIDE()) Then Debugger.Break()
        End Try

        Return c
    End Function

    Public Function MultiBoolValueObjects(ByVal values As List(Of Object), mode As Object) As Boolean?
        Try
            Dim iMode As Integer = 0

            If (mode IsNot Nothing) Then
                ' Mode text that does not parse falls back to 0, meaning any.
                If (Not TryParseInteger(mode.ToString(), iMode)) Then
                    iMode = 0
                End If
            End If

            If (values IsNot Nothing AndAlso values.Count > 0) Then
                ' RemoveAll works on the caller's list. Entries that are Nothing, DBNull, or whose
                ' text is not "True" or "False" are removed from it. A boxed 1 is removed because
                ' its text is "1".
                values.RemoveAll(Function(e)
                                     If (e Is Nothing OrElse e Is DBNull.Value) Then Return True

                                     Dim sValue As String = e.ToString()
                                     Dim bValue As Boolean = False

                                     If (Not Boolean.TryParse(sValue, bValue)) Then
                                         Return True
                                     End If

                                     Return False
                                 End Function)

                If (values.Count > 0) Then
                    Dim boolValues As List(Of Boolean) = (From element As Object In values Select Boolean.Parse(element.ToString())).ToList()
                    Return MultiBoolValue(boolValues, iMode)
                End If
            End If
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "MultiBoolValueObjects")
            If (InIDE()) Then Debugger.Break()
        End Try

        ' Nothing means there was no usable value or the mode was unknown.
        Return Nothing
    End Function
    Public Function MultiBoolValue(ByVal values As List(Of Boolean), ByVal mode As Integer) As Boolean?
        Try
            If (values IsNot Nothing AndAlso values.Count > 0) Then
                Select Case mode
                    Case 0 'any
                        Return values.Exists(Function(e) e = True)
                    Case 1 'all
                        Return values.TrueForAll(Function(e) e = True)
                    Case 2 'no
                        Return values.TrueForAll(Function(e) e = False)
                    Case 3 'not all
                        Return values.Exists(Function(e) e = False)
                End Select
            End If
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "MultiBoolValue")
            If (InIDE()) Then Debugger.Break()
        End Try

        ' An empty or Nothing list, or a mode outside 0 to 3, gives Nothing.
        Return Nothing
    End Function

#Region "Database helpers"

    ''' <summary>
    ''' Returns string consisting of the two-digit representation of each byte as a hex number, or "" if conversion failure occurs
    ''' </summary>
    ''' <param name="value">value to convert</param>
    ''' <returns>byte stream as hex represented in string</returns>
    ''' <remarks>If <paramref name="value"/> is not type byte() then the returned value will be ""</remarks>
    Public Function DBBytesToString(value As Object) As String
        Dim hValue As String = ""

        Try
            If (value IsNot DBNull.Value) Then
                Dim byteVal = TryCast(value, Byte())

                If (byteVal IsNot Nothing) Then
                    For Each b As Byte In byteVal
                        ' Uppercase pairs, so {&H0A, &HFF} gives "0AFF". ByteArrayToHexString
                        ' gives lowercase "0aff". Nothing and non-byte values give "".
                        hValue += b.ToString("X2")
                    Next
                End If
            End If
        Catch ex As Exception
            RaiseExceptionVBH(ex, , "DBBytesToString")
            If (InIDE()) Then Debugger.Break()
        End Try

        Return hValue
    End Function

#End Region


    ''' <summary>
    ''' If allRequired is False, this returns True at the first set flag. If it is True, it returns
    ''' False at the first missing flag. An empty flags array returns allRequired itself.
    ''' </summary>
    Public Function HasFlagMulti(value As [Enum], ByVal flags() As [Enum], Optional ByVal allRequired As Boolean = False) As Boolean
        For Each flag In flags
            If (value.HasFlag(flag)) Then
                If (allRequired) Then
                    Continue For
                Else
                    Return True
                End If
            Else
                If (allRequired) Then
                    Return False
                End If
            End If
        Next

        Return allRequired
    End Function

    Public Function IsListEmpty(Of t)(ByRef list As List(Of t), Optional instantiateIfNothing As Boolean = False) As Boolean

        If (list Is Nothing) Then
            ' The caller's variable receives the new list, but the result is still True.
            If (instantiateIfNothing) Then list = New List(Of t)()
            Return True
        Else
            If (list.Count = 0) Then
                Return True
            Else
                Return False
            End If
        End If

    End Function


    Public Function InternalUse() As Boolean
        ' Static locals keep the answer from the first call, so the domain check and the log line
        ' happen once per process.
        Static bInternalUse As Boolean
        Static bInternalUseChecked As Boolean = False

        If Not bInternalUseChecked Then
            bInternalUseChecked = True
            ' Appending "" turns a missing variable into "" before UCase.
            If UCase(Environment.GetEnvironmentVariable("USERDOMAIN") & "") = "EXAMPLEDEV" Then
                bInternalUse = True
            ElseIf UCase(Environment.GetEnvironmentVariable("USERDOMAIN") & "") = "EXAMPLEHQ" Then
                bInternalUse = True
            ElseIf InIDE() Then
                bInternalUse = True
            Else
                bInternalUse = False
            End If
            DLVBH(String.Format("Internal Use = {0}.  Domain = {1}", bInternalUse, UCase(Environment.GetEnvironmentVariable("USERDOMAIN") & "")), DebugLevelType.InfoImportant, "InternalUse")
        End If

        Return bInternalUse
    End Function



#Region "Encoding, Decoding, and Conversions"

    ''' <summary>
    ''' Converts supplied byte array into hex string in order of byte values
    ''' </summary>
    ''' <param name="bytes">byte array</param>
    ''' <returns>String of hexadecimal values</returns>
    Public Function ByteArrayToHexString(ByVal bytes As Byte()) As String
        ' A Nothing array throws here.
        Dim hexString = New StringBuilder(bytes.Length * 2)

        For Each b As Byte In bytes
            hexString.AppendFormat("{0:x2}", b)
        Next

        Return hexString.ToString()
    End Function

    ''' <summary>
    ''' Converts a string of hex values into byte array with one byte per hex value
    ''' </summary>
    ''' <param name="hexString">string of hexadecimal values to convert</param>
    ''' <param name="hexLength">length of each grouping of hex characters to convert to byte (minimum 2)</param>
    ''' <returns>Byte array containing bytes of hex values</returns>
    ''' <remarks>Conversions return single byte for every <paramref name="hexLength"/> number of characters</remarks>
    Public Function HexStringToByteArray(hexString As String, Optional hexLength As Integer = 2) As Byte()
        ' Each group of hexLength characters yields one byte.
        If (hexLength < 2) Then
            Throw New System.ArgumentException("Value must be at least 2.", "hexLength")
        End If

        Dim stringLength = hexString.Length
        ' Fewer than two characters hold no byte.
        If stringLength < 2 Then Return New Byte() {}
        Dim i As Integer = 0
        ' The array is sized generously and trimmed after the loop. For "0AFF" with hexLength 2, 3
        ' slots are made, indices 0 and 1 are written, and ReDim keeps 2 bytes.
        Dim bytes As Byte() = New Byte(CInt(stringLength / hexLength)) {}

        For y = 0 To stringLength - 1 Step hexLength
            ' A trailing group shorter than two characters is skipped: "0AF" gives only &H0A.
            ' Characters that are not hex make Convert.ToByte throw to the caller.
            If (y > stringLength - 2) Then Exit For

            i = CInt(y / hexLength)
            Dim byteHex = hexString.Substring(y, 2)
            bytes(i) = Convert.ToByte(byteHex, 16)
        Next

        If (i < UBound(bytes)) Then
            ReDim Preserve bytes(i)
        End If

        Return bytes
    End Function

#Region "String methods related to byte method encoding/decoding"
    ''' <summary>
    ''' Converts supplied string into byte array using default unicode encoding conversion, 
    ''' then converts the byte array into string of hexadecimal values in order of byte values;
    ''' NOTE: Return value best used in conjunction with EncodedHexStringToString
    ''' </summary>
    ''' <param name="value">string value to convert</param>
    ''' <returns>String of hexadecimal values</returns>
    ''' <remarks>Empty or null input is returned as empty string</remarks>
    Public Function StringToEncodedHexString(ByVal value As String, Optional encoding As System.Text.Encoding = Nothing) As String
        Dim encodedHex As String = ""

        ' Whitespace-only text counts as empty and gives "", so it does not survive a round trip.
        If (value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(value)) Then
            ' The default UnicodeEncoding is UTF-16 little-endian with no byte order mark, so "A"
            ' gives "4100". Decode with the same encoding and hexLength 2.
            encodedHex = ByteArrayToHexString(DecodedStringToByteArray(value, encoding))
        End If

        Return encodedHex
    End Function

    ''' <summary>
    ''' Converts string into byte array using unicode encoding conversion.
    ''' </summary>
    ''' <param name="value">string to convert to bytes</param>
    ''' <param name="encoding">[Optional] Encoding to apply; Default: System.Text.Unicode()</param>
    ''' <returns>byte array produced by converting string to bytes using encoding</returns>
    ''' <remarks>0 length byte array indicates an empty input string</remarks>
    Public Function DecodedStringToByteArray(ByVal value As String, Optional encoding As System.Text.Encoding = Nothing) As Byte()
        Dim bytes As Byte() = New Byte(-1) {}
        ' Passing Nothing selects UTF-16 little-endian.
        If (encoding Is Nothing) Then encoding = New UnicodeEncoding()

        If (value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(value)) Then
            bytes = encoding.GetBytes(value)
        End If

        Return bytes
    End Function

    ''' <summary>
    ''' Converts supplied hex string of at least 2 characters per hex value into string 
    ''' based on unicode encoding converted from byte array made up of every <paramref name="hexLength"/>s
    ''' number of hex characters in the hex string.
    ''' </summary>
    ''' <param name="value">string of hexadecimal numbers to convert</param>
    ''' <param name="encoding">[Optional] Encoding to use during conversion; Default: System.Text.Unicode()</param>
    ''' <param name="hexLength">Minimum number of characters per hex number per grouping; Minimum: 2 </param>
    ''' <returns>string converted from hex string representing bytes of text</returns>
    ''' <remarks>Set <paramref name="hexLength"/> to length of a single original pre-encoded character</remarks>
    Public Function EncodedHexStringToString(ByVal value As String, Optional encoding As System.Text.Encoding = Nothing, Optional hexLength As Integer = 2) As String
        Dim Decoded As String = ""

        If (value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(value)) Then
            Decoded = ByteArrayToDecodedString(HexStringToByteArray(value, hexLength), encoding)
        End If

        Return Decoded
    End Function

    ''' <summary>
    ''' Converts array of bytes into string of text encoded and decoded using System.Text.Unicode()
    ''' </summary>
    ''' <param name="bytes">array of bytes to convert</param>
    ''' <param name="encoding">[Optional] Encoding to use during conversion; Default: System.Text.Unicode()</param>
    ''' <returns>String of converted bytes (empty string for empty input)</returns>
    ''' <remarks></remarks>
    Public Function ByteArrayToDecodedString(ByVal bytes As Byte(), Optional encoding As System.Text.Encoding = Nothing) As String
        Dim value As String = ""
        If (encoding Is Nothing) Then encoding = New UnicodeEncoding()

        If (bytes IsNot Nothing AndAlso bytes.Length > 0) Then
            value = encoding.GetString(bytes)
        End If

        Return value
    End Function

#End Region

#End Region

    <Extension()>
    Public Sub InsertOrAppend(Of t)(ByRef collection As ObservableCollection(Of t), ByVal item As t, index As Integer)
        ' The caller's variable receives the new collection.
        If (collection Is Nothing) Then collection = New ObservableCollection(Of t)()

        ' A negative index adds nothing. An index past the end appends, so index 7 in a 3-item
        ' collection lands at position 3.
        If (index >= 0) Then
            If (index > collection.Count - 1) Then
                collection.Add(item)
            Else
                collection.Insert(index, item)
            End If
        End If
    End Sub

#Region "Custom Math Extension Methods"

    <DebuggerStepThrough()>
    <Extension()>
    Public Function Clamp(ByVal input As Double, ByVal min As Double, ByVal max As Double) As Double
        ' When min is greater than max, max wins: Clamp(5, 10, 0) gives 0.
        Return Math.Min(max, Math.Max(input, min))
    End Function
    <DebuggerStepThrough()>
    <Extension()>
    Public Function Clamp(ByVal input As Integer, ByVal min As Integer, ByVal max As Integer) As Integer
        Return Math.Min(max, Math.Max(input, min))
    End Function
#End Region

#Region "Custom String Extension Methods"

    ''' <summary>
    ''' Splits a string into substrings based on the strings in an array.
    ''' </summary>
    ''' <param name="input">the string to be split</param>
    ''' <param name="delimiter">An array of strings that delimit the substrings in this string. </param>
    ''' <returns>An array whose elements contain the substrings in <paramref name="input"></paramref>
    ''' that are delimited by one or more strings in <paramref name="delimiter"></paramref></returns>
    ''' <remarks>doesn't trim the end and beginning of the string and replaces input string if found</remarks>
    ''' <example>
    ''' <code>Dim elements As String() = "a;b".Split(New String() {";"})</code>
    ''' </example>
    <DebuggerStepThrough()>
    <Extension()>
    Public Function Split(ByVal input As String, ByVal ParamArray delimiter() As String) As String()
        ' This calls the String instance Split and keeps empty entries, so "a;;b" split on ";"
        ' gives "a", "", "b".
        Return input.Split(delimiter, StringSplitOptions.None)
    End Function

    <DebuggerStepThrough()>
    <Extension()>
    Public Function MakeAlphaNumeric(strIn As String, Optional AllowPeriods As Boolean = False, Optional AllowUnderscore As Boolean = False) As String
        If (AllowPeriods AndAlso AllowUnderscore) Then
            ' Only ASCII letters and digits survive, so "Café-1" becomes "Caf1".
            Return Regex.Replace(strIn, "[^a-zA-Z0-9_.]+", "", RegexOptions.Compiled)
        ElseIf (AllowPeriods) Then
            Return Regex.Replace(strIn, "[^a-zA-Z0-9.]+", "", RegexOptions.Compiled)
        ElseIf (AllowUnderscore) Then
            Return Regex.Replace(strIn, "[^a-zA-Z0-9_]+", "", RegexOptions.Compiled)
        Else
            Return Regex.Replace(strIn, "[^a-zA-Z0-9]+", "", RegexOptions.Compiled)
        End If

    End Function
    <DebuggerStepThrough()>
    <Extension()>
    Public Function MakeNumeric(strIn As String, Optional AllowDecimalPoint As Boolean = False) As String
        If (AllowDecimalPoint) Then
            ' Minus signs are stripped and repeated points are kept: "-1.2.3" becomes "1.2.3".
            Return Regex.Replace(strIn, "[^0-9.]+", "", RegexOptions.Compiled)
        Else
            Return Regex.Replace(strIn, "[^0-9]+", "", RegexOptions.Compiled)
        End If
    End Function

    <DebuggerStepThrough()>
    <Extension()>
    Public Function ValidateEmailAddress(ByVal emailAddress As String) As Boolean
        ' The local part and the domain before the last dot each need at least two characters, and
        ' the final part needs at least two letters. A Nothing address makes Regex.Match throw.
        Dim EmailValidator As String = "^[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        Dim match As Match = Regex.Match(emailAddress, EmailValidator)

        If (match.Success) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' truncates a string based on the supplied max length
    ''' </summary>
    ''' <param name="strIn">the string to be truncated</param>
    ''' <param name="maxLength">maximum length </param>
    ''' <returns></returns>
    <DebuggerStepThrough()>
    <Extension()>
    Public Function Truncate(ByVal strIn As String, ByVal maxLength As Integer) As String
        ' Nothing comes back as Nothing. A negative maxLength throws from Substring on non-empty
        ' text.
        If (IsNullOrEmpty(strIn)) Then Return strIn
        If strIn.Length <= maxLength Then
            Return strIn
        End If
        Return strIn.Substring(0, maxLength)
    End Function

    ''' <summary>
    ''' Removes end portion of string if it exists.
    ''' </summary>
    ''' <param name="strIn">Original string</param>
    ''' <param name="StringToRemove">String to remove</param>
    ''' <returns>Original string with <paramref name="StringToRemove"/> trimmed from end only if it exists</returns>
    <DebuggerStepThrough()>
    <Extension()>
    Public Function TrimEndString(ByVal strIn As String, StringToRemove As String) As String
        Dim strReturn As String = strIn

        'Remove StringToRemove from end if exists
        If (strIn IsNot Nothing AndAlso strIn.EndsWith(StringToRemove)) Then
            strReturn = strIn.Substring(0, strIn.Length - StringToRemove.Length)
        End If
        Return strReturn
    End Function

    ''' <summary>
    ''' Removes beginning portion of string if it exists.
    ''' </summary>
    ''' <param name="strIn">Original string</param>
    ''' <param name="StringToRemove">String to remove</param>
    ''' <returns>Original string with <paramref name="StringToRemove"/> trimmed from beginning only if it exists</returns>
    <DebuggerStepThrough()>
    <Extension()>
    Public Function TrimStartString(ByVal strIn As String, StringToRemove As String) As String
        Dim strReturn As String = strIn

        'Remove StringToRemove from beginning if exists
        If (strIn IsNot Nothing AndAlso strIn.StartsWith(StringToRemove)) Then
            strReturn = strIn.Substring(StringToRemove.Length)
        End If
        Return strReturn
    End Function

    ''' <summary>
    ''' Replaces last occurrence of string in string with new value
    ''' </summary>
    ''' <param name="strIn">Original string</param>
    ''' <param name="StringToReplace">String to replace</param>
    ''' <param name="NewString">Replacement string</param>
    ''' <returns>Original string with <paramref name="NewString"/> replacing last occurence of <paramref name="StringToReplace"/></returns>
    <DebuggerStepThrough()>
    <Extension()>
    Public Function ReplaceLast(ByVal strIn As String, StringToReplace As String, NewString As String) As String
        ' If StringToReplace is not found there is one part, the loop does nothing, and the input
        ' comes back unchanged. "a.b.c" with "." and "-" gives "a.b-c".
        Dim parts = Split(strIn, StringToReplace)
        Dim updatedValue = ""
        For i = 0 To parts.Count() - 2
            If (i = parts.Count - 2) Then
                updatedValue += parts(i) + NewString
            Else
                updatedValue += parts(i) + StringToReplace
            End If
        Next
        updatedValue += parts.Last()
        Return updatedValue
    End Function

    <DebuggerStepThrough()>
    <Extension()>
    Public Function IsNullOrEmpty(input As String) As Boolean
        ' VB's = treats Nothing as "", so Nothing returns True on this line.
        If (input = "") Then
            Return True
        Else
            Return IsDBNullNothing(input)
        End If
    End Function

#End Region

    <DebuggerStepThrough()>
    Public Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' One Static generator is shared by all calls, so quick repeated calls do not reuse the
        ' same time-based seed.
        Static Generator As System.Random = New System.Random()
        ' Next excludes its upper bound, so the + 1 makes Max reachable. Max = Integer.MaxValue
        ' overflows here.
        Return Generator.Next(Min, Max + 1)
    End Function


    ''' <summary>
    ''' determines whether a control's point of screen location intersects a rectangle 
    ''' </summary>
    ''' <param name="ctrl">control containing point of screen location</param>
    ''' <param name="rect">rectangle to determine intersection</param>
    ''' <returns>true if point of screen location intersects rectangle else false</returns>
    ''' <remarks> Rectangle is determined based on the control size and relative location</remarks>
    <Extension>
    Public Function IsMouseOver(ByRef ctrl As Control, Optional rect As Rectangle = Nothing) As Boolean
        If (ctrl.IsDisposed) Then Return False

        Dim ptLocAbs As Point = ctrl.PointToScreen(Nothing)

        ' An omitted rect equals Rectangle.Empty, so an explicit all-zero rectangle also means the
        ' whole control.
        If rect = Nothing Then
            rect = New Rectangle(ptLocAbs, ctrl.Size)
        Else
            ' A given rect is taken in the control's client coordinates and moved to screen
            ' coordinates.
            rect = New Rectangle(ctrl.PointToScreen(rect.Location), rect.Size)
        End If

        Return rect.IntersectsWith(New Rectangle(Cursor.Position, New Size(1, 1)))
    End Function
    <Extension>
    Public Function Intersects(ByRef ctrl As Control, ByVal rect As Rectangle) As Boolean
        ' rect must be in screen coordinates. Rectangles that only touch at an edge do not
        ' intersect.
        Dim r As New Rectangle(ctrl.PointToScreen(Nothing), ctrl.Size)
        Return r.IntersectsWith(rect)
    End Function
    ''' <summary>
    ''' determines whether rectangle of ctrl intersects rectangle of ctrlIntersectsWith
    ''' </summary>
    ''' <param name="ctrl">first control</param>
    ''' <param name="ctrlIntersectsWith">second control</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension>
    Public Function Intersects(ByRef ctrl As Control, ByVal ctrlIntersectsWith As Control) As Boolean
        If (ctrl.IsDisposed) OrElse (ctrlIntersectsWith.IsDisposed) Then Return False

        Return ctrl.Intersects(New Rectangle(ctrlIntersectsWith.PointToScreen(Nothing), ctrlIntersectsWith.Size))
    End Function
    <Extension>
    Public Function IsInRectangle(ByRef pt As Point, ByVal rect As Rectangle) As Boolean
        ' Unlike Rectangle.Contains, the right and bottom edges count as inside: (10, 10) is in
        ' (0, 0, 10, 10).
        If (pt.X >= rect.X AndAlso pt.Y >= rect.Y AndAlso pt.X <= rect.X + rect.Width AndAlso pt.Y <= rect.Y + rect.Height) Then Return True
        Return False
    End Function


#Region "Assembly Functions"

    Friend Function GetProgramInfo(Optional ByVal assembly As Assembly = Nothing) As M_VBHelper.AssemblyInfo

        Dim bGetEntry As Boolean = False
        'FIRST TIME
        If (assembly Is Nothing) Then
            If (_entryAssemblyInfo IsNot Nothing) Then
                Return _entryAssemblyInfo
            End If

            bGetEntry = True
            assembly = Assembly.GetEntryAssembly()
            'INVALID / IE TREE VIEW MENU
            If (assembly Is Nothing) Then Return New AssemblyInfo()
        End If

        If Not (_loadedAssemblyInfo.ContainsKey(assembly)) Then

            Dim assemblyInfo As New M_VBHelper.AssemblyInfo()
            If (assembly IsNot Nothing) Then
                Dim assemblyName = assembly.GetName()
                If (assemblyName IsNot Nothing) Then
                    assemblyInfo.Version = assembly.GetName.Version
                    assemblyInfo.Name = assemblyName.Name
                End If

                assemblyInfo.Location = assembly.Location
                Dim dt As Date = Date.Parse("1/1/2000")
                ' The file time of the assembly path stands as the build date. It is kept only
                ' when it is later than the fixed cutoff; otherwise BuildDate stays Date.MinValue.
                dt = GetFileLastWriteTime(assembly.CodeBase.Replace("file:///", ""))

                If (Date.Compare(dt, Date.Parse("1/1/2000")) > 0) Then
                    assemblyInfo.BuildDate = dt
                End If

            End If

            ' Each assembly is read once and cached for the life of the process.
            _loadedAssemblyInfo.Add(assembly, assemblyInfo)

            If (bGetEntry) Then
                _entryAssemblyInfo = assemblyInfo
            End If
        End If

        Return _loadedAssemblyInfo.Item(assembly)
    End Function

    ''' <summary>
    ''' Version and Name stay Nothing when the assembly name cannot be read.
    ''' </summary>
    Public Class AssemblyInfo
        Public Property Version As Version
        Public Property Name As String
        Public Property BuildDate As Date
        Public Property Location As String
    End Class

#End Region
End Module
