
Partial Public Module M_Logging
    ''' <summary>
    ''' Represents a single log line for this logging module.
    ''' </summary>
    Partial Public Class LogLine
        Implements IDictionary(Of LogLineParameter, Object)

        ''' <summary>
        ''' _Status starts at None. Every mutator checks IsCommitted, which treats any status other
        ''' than None as committed, so this field alone decides whether the line can still change.
        ''' </summary>
        Private _Status As LoggingElementStatus = LoggingElementStatus.None
        ''' <summary>
        ''' DateCommitted keeps this default until Commit prints the line, so ToString on an
        ''' unprinted line shows this date.
        ''' </summary>
        Private _DateCommitted As Date = #1/1/1980#
        Private _loadingFromString As Boolean = False

        Public Property LineNumber As Integer = -1

        ''' <summary>
        ''' This default of 200 matches the default in AddRange and the value Clear restores. It
        ''' only records the line's level; Commit filters on its own argument, not on this property.
        ''' </summary>
        Public Property DebugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant

        Public Property DateCommitted As Date
            Get
                Return _DateCommitted
            End Get
            Protected Set(value As Date)
                _DateCommitted = value
            End Set
        End Property

        Public Property Status As LoggingElementStatus
            Get
                Return _Status
            End Get
            Set(value As LoggingElementStatus)
                Try
                    ' Setting the status it already has does nothing and raises no error.
                    If value <> _Status Then
                        ' The only change this setter allows is Print to Committed. Commit moves
                        ' None to Print through the field, and any other request, including a
                        ' return to None, goes to RaiseLoggingError with the status unchanged.
                        If Not (_Status = LoggingElementStatus.Print) Or Not (value = LoggingElementStatus.Committed) Then
                            Throw New ArgumentException("You may only change the status of a logging element if it is from Print to Committed.")
                        End If
                        _Status = value
                    End If
                Catch ex As Exception
                    RaiseLoggingError(ex, "")
                End Try
            End Set
        End Property

        Public Sub New(ByVal log As Log)
            Init(log)
        End Sub

        Protected Sub Init(ByVal log As Log)

            Try
                If log Is Nothing Then
                    Throw New InvalidOperationException("Log object is required when initializing a LogLine.")
                End If
                If Not log.StatusContains(LoggingStatus.Started) Then _
                 Throw New InvalidOperationException("No log lines may be created for this object until Logging has been started.")

                ' If the log is missing or not started, the error goes to RaiseLoggingError before
                ' Log and items are assigned, so such a line has no items dictionary.
                Me.Log = log
                ' Items dictionary sized by number of parameters specified in the log header.
                Me.items = New Dictionary(Of LogLineParameter, Object)(log.Parameters.Count)
                ' For each log parameter specified in the log header, add it as a key parameter
                ' in the items dictionary.  The values will be added later as they are set by 
                ' the user.
                For i = 0 To (Me.Log.Parameters.Count - 1)
                    ' Every header parameter gets a key up front with a Nothing value, and no key
                    ' is ever removed, so index lookups and ToString take the dictionary order as
                    ' header order. A parameter listed twice makes Dictionary.Add throw; that goes
                    ' to RaiseLoggingError with only the keys added so far.
                    Me.items.Add(Me.Log.Parameters(i), Nothing)
                Next
            Catch ex As Exception
                RaiseLoggingError(ex, "")
            End Try

        End Sub


        ''' <summary>
        ''' Adds a range of values to the line using a delimitted string and
        ''' a delimitter.  Each element of values will correspond to the matching
        ''' element of values, where values is any number of parameter values
        ''' passed in as a string separated by a delimitter.
        ''' </summary>
        ''' <param name="values">
        ''' Values should be a string containing any number of values separated 
        ''' by a predictable delimitter.  The values are mappped to the parameters 
        ''' from Log.Parameters according to the order in which they appear.
        ''' </param>
        ''' <param name="clear">
        ''' Boolean signifying whether or not to clear all set values before 
        ''' adding the defined range.
        ''' </param>
        ''' <param name="commit">
        ''' Boolean signifying whether or not to commit the log line after 
        ''' adding the defined range of values.
        ''' </param>
        ''' <param name="debugLevel">
        ''' Integer used to hold the debug level for the lien.  This will
        ''' be used when committing the log line as long as commit = TRUE.
        ''' </param>
        ''' <param name="delimitter">
        ''' Delimitter used to separate values of the parametes string.  This
        ''' should be string.  The default value is the string "*!*".
        ''' </param>
        Public Function AddRange(ByVal values As String,
                              Optional ByVal clear As Boolean = False,
                              Optional ByVal commit As Boolean = False,
                              Optional ByVal debugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant,
                              Optional ByVal delimitter As String = "*!*") As Boolean
            'This property allows you to add any number of parameter values split 
            'with a single specified delimitter.  The values are mappped to the 
            'parameters from Log.Parameters according to the order in which they 
            'appear.

            Return Me.AddRange(Split(values, delimitter), clear, commit, debugLevel)

        End Function

        ''' <summary>
        ''' Adds a range of values to the line using a delimitted string and
        ''' a delimitter.  Each element of values will correspond to the matching
        ''' element of values, where values is any number of parameter values
        ''' passed in as a string separated by a delimitter.
        ''' </summary>
        ''' <param name="parameters">
        ''' Parameters should be a string containing any number of known 
        ''' parameters.  The parameters in this string are separated by 
        ''' a known delimitter.
        ''' </param>
        ''' <param name="values">
        ''' Values should be a string containing any number of values separated 
        ''' by a predictable delimitter.  The values are mappped to the parameters 
        ''' from Log.Parameters according to the order in which they appear.
        ''' </param>
        ''' <param name="clear">
        ''' Boolean signifying whether or not to clear all set values before 
        ''' adding the defined range.
        ''' </param>
        ''' <param name="commit">
        ''' Boolean signifying whether or not to commit the log line after 
        ''' adding the defined range of values.
        ''' </param>
        ''' <param name="debugLevel">
        ''' Integer used to hold the debug level for the lien.  This will
        ''' be used when committing the log line as long as commit = TRUE.
        ''' </param>
        ''' <param name="delimitter">
        ''' Delimitter used to separate values of the parametes string.  This
        ''' should be string.  The default value is the string "*!*".
        ''' </param>
        Public Function AddRange(ByVal parameters As String,
                              ByVal values As String,
                              Optional ByVal clear As Boolean = False,
                              Optional ByVal commit As Boolean = False,
                              Optional ByVal debugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant,
                              Optional ByVal delimitter As String = "*!*") As Boolean
            'This property allows you to add any number of parameter values split 
            'with a single specified delimitter.  The values are mappped to the 
            'parameters from Log.Parameters according to the order in which they 
            'appear.
            Return Me.AddRange(Split(parameters, delimitter), Split(values, delimitter), clear, commit, debugLevel)
        End Function

        ''' <summary>
        ''' Accepts an array of values representing values to assign to the items in 
        ''' the logline according to their index position.
        ''' </summary>
        ''' <param name="values">
        ''' Values should be an array of values contining objects that will be 
        ''' mapped to the parameters from Log.Parameters according to the order 
        ''' in which they appear.
        ''' </param>
        ''' <param name="clear">
        ''' Boolean signifying whether or not to clear all set values before 
        ''' adding the defined range.
        ''' </param>
        ''' <param name="commit">
        ''' Boolean signifying whether or not to commit the log line after 
        ''' adding the defined range of values.
        ''' </param>
        ''' <param name="debugLevel">
        ''' Integer used to hold the debug level for the lien.  This will
        ''' be used when committing the log line as long as commit = TRUE.
        ''' </param>
        Public Function AddRange(ByVal values() As Object,
                              Optional ByVal clear As Boolean = False,
                              Optional ByVal commit As Boolean = False,
                              Optional ByVal debugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant) As Boolean
            'This property accepts an array of values representing values to assign
            'to the items in the logline according to their index position.

            'The values array is not required to be in any numerical or other order
            'being that it is mappped to the parameters from Log.Parameters 
            'according to the order in which they appear.

            Dim entries(0 To values.Length - 1) As DictionaryEntry
            ' Each value is keyed by its Integer position, so values(0) goes to the first header
            ' parameter, values(1) to the second, and so on. A value beyond the parameter count
            ' fails the index lookup and stops the range there.
            For j = 0 To values.Length - 1
                entries(j) = New DictionaryEntry(j, values(j))
            Next

            Return AddRange(entries, clear, commit, debugLevel)

        End Function

        ''' <summary>
        ''' Adds a range of values to the line as defined by the two arrays
        ''' of parameters and values.  Each element of values will correspond
        ''' to the matching element of values.
        ''' </summary>
        ''' <param name="parameters">
        ''' Parameters should be an array of values containing mixed values
        ''' from the Log.Parameters collection containing either the parameter
        ''' index or Name.
        ''' </param>
        ''' <param name="values">
        ''' Values should be an array of values contining objects that will be 
        ''' mapped to the parameters from Log.Parameters according to the order 
        ''' in which they appear.
        ''' </param>
        ''' <param name="clear">
        ''' Boolean signifying whether or not to clear all set values before 
        ''' adding the defined range.
        ''' </param>
        ''' <param name="commit">
        ''' Boolean signifying whether or not to commit the log line after 
        ''' adding the defined range of values.
        ''' </param>
        ''' <param name="debugLevel">
        ''' Integer used to hold the debug level for the lien.  This will
        ''' be used when committing the log line as long as commit = TRUE.
        ''' </param>
        Public Function AddRange(ByVal parameters() As Object,
                              ByVal values() As Object,
                              Optional ByVal clear As Boolean = False,
                              Optional ByVal commit As Boolean = False,
                              Optional ByVal debugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant) As Boolean
            'This property accepts an array of values representing values to assign
            'to the items in the logline according to their index position.

            'The values array is not required to be in any numerical or other order
            'being that it is mappped to the parameters from Log.Parameters 
            'according to the order in which they appear.

            Dim success As Boolean = False
            Try
                ' Only ArgumentException is caught, so a Nothing array makes Length throw a
                ' NullReferenceException that reaches the caller. When the lengths differ the
                ' error is reported and False is returned without touching the line.
                If parameters.Length <> values.Length Then
                    Throw New ArgumentException("Unable to add LogLine values.  Array lengths must match.", "Keys and Values")
                End If

                Dim entries(0 To values.Length - 1) As DictionaryEntry
                For j = 0 To values.Length - 1
                    ' Each parameter may be a boxed Integer index, a name, or a numeric string,
                    ' which the lookup also treats as an index.
                    entries(j) = New DictionaryEntry(parameters(j), values(j))
                Next

                success = AddRange(entries, clear, commit, debugLevel)

            Catch ex As ArgumentException
                RaiseLoggingError(ex, "")
            End Try

            Return success

        End Function

        ''' <summary>
        ''' Adds a range of values to the line as defined by a two 
        ''' dimensional collection of values where the inner bounds of the 
        ''' array must be of length = 2 (a parameter and a value).
        ''' </summary>
        Public Function AddRange(ByVal logLineValues(,) As Object,
                              Optional ByVal clear As Boolean = False,
                              Optional ByVal commit As Boolean = False,
                              Optional ByVal debugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant) As Boolean
            'Adds a range of values to the line as defined by a two 
            'dimensional collection of values where the inner bounds of the 
            'array must be of length = 2 (a parameter and a value).

            Dim success As Boolean = False

            Try
                Dim list As New List(Of Object())
                Dim count As Integer = -1
                ' count must come back as 2, because each row is then read with position 0 as the
                ' parameter and position 1 as the value.
                If Not Convert2DArrayToList(logLineValues, list, count) OrElse count <> 2 Then
                    Throw New ArgumentException("Unable to add log line values.  Each value must be an array with two positions.", "logLineValues")
                End If

                success = Me.AddRange((From values In list
                                      Select New DictionaryEntry(values(0), values(1))).ToArray, clear, commit, debugLevel)

            Catch ex As ArgumentException
                RaiseLoggingError(ex, "")
            End Try

            Return success
        End Function
        ''' <summary>
        ''' This is the shared worker for the public AddRange overloads. Entries are applied in
        ''' order, and the first one that fails to resolve or convert stops the loop with False.
        ''' Entries already applied stay set and the line is not committed.
        ''' </summary>
        Protected Function AddRange(ByVal logLineValues() As DictionaryEntry,
                              Optional ByVal clear As Boolean = False,
                              Optional ByVal commit As Boolean = False,
                              Optional ByVal debugLevel As Integer = M_LoggingHelper.DebugLevelType.InfoImportant) As Boolean

            Dim success As Boolean = False

            Try

                ' On a committed line nothing changes and False is returned; IsCommitted also
                ' reports the attempt through RaiseLoggingError.
                If Not IsCommitted() Then
                    If clear Then
                        ' Clearing runs before any entry is applied. With clear = True, parameters
                        ' missing from the range end as Nothing and DebugLevel goes back to 200.
                        Me.Clear()
                    End If
                    For i = 0 To logLineValues.Length - 1
                        If Not TrySetValue(logLineValues(i).Key, logLineValues(i).Value) Then
                            Return success
                        End If
                    Next

                    If commit Then
                        ' Commit's result is not checked, so success is True even when the line is
                        ' dropped because the log is suspended or the level is too high.
                        Me.Commit(debugLevel)
                    End If

                    success = True
                End If

            Catch ex As ArgumentException
                RaiseLoggingError(ex, "")
                ' Stop breaks into the debugger only when InIDE reports a run from the IDE.
                If InIDE() Then Stop
            End Try

            Return success
        End Function
        ''' <summary>
        ''' Commits the LogLine to the log file.  This method checks the log line
        ''' to assure that it hasn't been previously committed and that it has a
        ''' value set.  If it meets these conditions, and if the log is suspended or 
        ''' this line's debug level is greater than the debug level of the current log,
        ''' then the line is cleared, else the line is printed.
        ''' </summary>
        ''' <param name="debugLevel">Integer used to hold the debug level for the line.</param>
        Public Function Commit(ByVal debugLevel As Integer) As Boolean

            Dim success As Boolean = False

            Try
                ' A line whose values are all Nothing is never printed and returns False; an empty
                ' string counts as a set value. A second Commit on a printed line fails
                ' IsCommitted and is reported.
                If Not Me.IsCommitted AndAlso Me.HasSetValue Then
                    ' Both discard branches call Clear, which leaves the status at None, so the
                    ' line can be filled and committed again. Only a strictly greater level is
                    ' dropped: a line at 300 against a log at 200 is cleared, while one at 200 is
                    ' printed.
                    If Log.StatusContains(LoggingStatus.Suspended) Then
                        ' discard the line if the log is suspended (suppress output)
                        Me.Clear()
                    ElseIf debugLevel > Log.DebugLevel Then
                        ' discard the line if the debug level of the line exceeds 
                        ' that of the log
                        Me.Clear()
                    Else
                        ' set the log line to print state and print the line
                        Me._Status = LoggingElementStatus.Print
                        ' The status is set through the field because the Status setter refuses
                        ' None to Print. Status, date and level are all set before OpenLogFile and
                        ' PrintLines, so they are in place and the line is read-only when the log
                        ' prints.
                        Me.DateCommitted = Now
                        Me.DebugLevel = debugLevel

                        Log.OpenLogFile()
                        Log.PrintLines()

                        success = True
                    End If
                End If
            Catch ex As Exception
                RaiseLoggingError(ex, "")
            End Try

            Return success
        End Function

        ''' <summary>
        ''' Empty strings and zeros count as set; only Nothing does not.
        ''' </summary>
        Protected Friend Function HasSetValue() As Boolean
            ' Iterate all key-value pairs in the items dictionary, testing whether 
            ' there is any set (non-null) value.  Return TRUE if any such value exists,
            ' else FALSE
            Return (From p In items.ToList
                    Where p.Value IsNot Nothing).Count > 0
        End Function

        ''' <summary>
        ''' Only a boxed Integer is used directly as an index. Any other object, including a Long or
        ''' a LogLineParameter, is turned into text and resolved by TryGetKeyString, where numeric
        ''' text again becomes an index. For Nothing the error is raised only when throwError is
        ''' True.
        ''' </summary>
        Protected Function TryGetKey(ByVal parameter As Object,
                                   ByRef key As LogLineParameter,
                                   Optional ByVal throwError As Boolean = True) As Boolean

            Dim success As Boolean = False

            If parameter Is Nothing Then
                key = Nothing
                If throwError Then
                    If throwError Then
                        ThrowParameterIsMissing("")
                    End If
                End If
            ElseIf TypeOf parameter Is Integer Then
                ' parameter = INTEGER
                success = TryGetKeyInt(CInt(parameter), key, throwError)
            Else
                success = TryGetKeyString(parameter.ToString, key, throwError)
            End If

            Return success
        End Function

        Protected Function TryGetKeyString(ByVal parameterName As String,
                                         ByRef key As LogLineParameter,
                                         Optional ByVal throwError As Boolean = True) As Boolean

            Dim success As Boolean = False

            Try
                ' set nothing as the default
                key = Nothing

                ' A blank or whitespace-only name matches nothing and is reported as missing in
                ' the Finally block.
                If Trim(parameterName) <> "" Then
                    ' if the value is not empty and numeric, test for keyint
                    If IsNumeric(parameterName.Trim) Then
                        Dim parameterInt As Integer = 0
                        If TryParseInteger(parameterName, parameterInt) Then
                            success = TryGetKeyInt(parameterInt, key, True)
                            Return success
                        End If
                    Else
                        ' Both sides are trimmed and upper-cased, so " qty " and "QTY" find the
                        ' same parameter. If two names are equal under that rule, the first in
                        ' header order wins.
                        key = (From k In Me.items.Keys
                               Where k.Name.Trim.ToUpper = parameterName.Trim.ToUpper).FirstOrDefault
                        success = key IsNot Nothing
                    End If
                End If
            Finally
                ' Finally runs on every exit, so an unresolved parameter reaches
                ' ThrowParameterIsMissing whenever throwError is True.
                If Not success Then
                    If throwError Then
                        ThrowParameterIsMissing(parameterName)
                    End If
                End If
            End Try

            Return success
        End Function

        Protected Function TryGetKeyInt(ByVal parameterIndex As Integer,
                                      ByRef key As LogLineParameter,
                                      Optional ByVal throwError As Boolean = True) As Boolean

            Dim success As Boolean = False

            ' Indexes are 0-based in header order. With three parameters, 0 to 2 resolve, while 3
            ' and -1 do not.
            If parameterIndex >= 0 AndAlso parameterIndex < Me.items.Count Then
                ' ToList copies the dictionary on every lookup and takes the entry at that
                ' position. This is the header position because Init added keys in header order
                ' and none are removed.
                key = Me.items.ToList()(parameterIndex).Key
                success = True
            Else
                key = Nothing
                If throwError Then
                    ThrowParameterIsMissing(parameterIndex)
                End If
                success = False
            End If

            Return success
        End Function

        Protected Sub ThrowParameterIsMissing(ByVal parameter As Object)
            ' Only a message is passed; the handler receives Nothing as the exception.
            RaiseLoggingError(Nothing, String.Format("Parameter ({0}) is not present.", parameter.ToString))
        End Sub


        ''' <summary>
        ''' Returns False only for status None. Any other status raises a logging error before
        ''' returning True, which is how every mutator reports a write to a committed line.
        ''' </summary>
        Protected Function IsCommitted() As Boolean
            Try
                If Me.Status <> LoggingElementStatus.None Then
                    Throw New InvalidOperationException("This LogLine has already been committed for this log object.")
                Else
                    Return False
                End If
            Catch ex As InvalidOperationException
                RaiseLoggingError(ex, "")
                Return True
            End Try

        End Function
        ''' <summary>
        ''' Represents the line as a string in a predictible pattern which can be 
        ''' read and loaded as a LogLine and represents the contents of a LogLine object
        ''' based on the below pattern:
        ''' 30\\\{MM/dd/yyyy hh:mm:ss}\\\{DebugLevel}\\\{item}{&amp;}{item}{&amp;}...
        ''' </summary>
        Public Overrides Function ToString() As String
            ' 30\\\{MM/dd/yyyy hh:mm:ss}\\\{DebugLevel}\\\{item}{&}{item}{&}...

            Dim valueTexts() As String = (From kvp In Me.items
                                     Select If(kvp.Value Is Nothing,
                                            "||", kvp.Value.ToString)).ToArray
            ' Fields are separated by \\\ and values by {&}, in header order, with a Nothing value
            ' written as ||. "General Date" follows the current culture, so the date text is not
            ' fixed to the pattern in the summary.
            Return String.Format("30\\\{0}\\\{1}\\\{2}", Format(Me.DateCommitted, "General Date"), Me.DebugLevel, Strings.Join(valueTexts, "{&}"))
        End Function
        Protected Sub Add(ByVal item As KeyValuePair(Of LogLineParameter, Object)) Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).Add
            'Adds an item to the System.Collections.Generic.ICollection(Of T).
            If Not IsCommitted() Then
                ' Unlike Dictionary.Add, this overwrites an existing key instead of throwing, and
                ' every header parameter already has a key from Init. The key is used as given,
                ' with no name or index lookup, and the conversion result is discarded.
                TrySetKeyValue(item.Key, item.Value)
            End If
        End Sub
        Protected Sub AddKeyValue(ByVal key As LogLineParameter, ByVal value As Object) Implements IDictionary(Of LogLineParameter, Object).Add
            'Adds an element with the provided key and value to the System.Collections.Generic.IDictionary(Of TKey,TValue).
            If Not IsCommitted() Then
                ' As with the KeyValuePair overload, IDictionary.Add acts as a set on a key Init
                ' already created.
                TrySetKeyValue(key, value)
            End If
        End Sub

        ''' <summary>
        ''' Adds a LogLine value to the collection for the named parameter.
        ''' </summary>
        Public Function Add(ByVal parameterName As String, ByVal value As Object) As Boolean

            ' Goes through name lookup, where numeric text is treated as an index, and through the
            ' parameter's type conversion.
            Return TrySetValue(parameterName, value)

        End Function

        ''' <summary>
        ''' Adds a LogLine value to the collection for the positional parameter.
        ''' </summary>
        Public Function Add(ByVal parameterIndex As Integer, ByVal value As Object) As Boolean

            ' The index is the 0-based position in the log header.
            Return TrySetValue(parameterIndex, value)

        End Function
        ''' <summary>
        ''' Clear sets values to Nothing and DebugLevel to 200 but keeps every key, so Count does
        ''' not change.
        ''' </summary>
        Public Overridable Sub Clear() Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).Clear
            'Removes all values from the LogLine.
            'Only able to clear if not committed (readonly).
            If Not Me.IsCommitted Then

                'Reset debug level to default value.
                Me.DebugLevel = M_LoggingHelper.DebugLevelType.InfoImportant

                ' The keys are copied first, because writing a value while enumerating Keys would
                ' invalidate the enumerator.
                Dim params() As LogLineParameter = Me.items.Keys.ToArray
                For i = 0 To params.Length - 1
                    ' Setting Nothing skips type conversion and always succeeds.
                    Me.TrySetKeyValue(params(i), Nothing)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Both key and value are compared, so a key holding a different value counts as absent.
        ''' </summary>
        Protected Function Contains(ByVal item As KeyValuePair(Of LogLineParameter, Object)) As Boolean Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).Contains
            'Determines whether the System.Collections.Generic.ICollection(Of T) contains a specific value.
            Return Me.items.Contains(item)
        End Function
        Protected Sub CopyTo(ByVal array() As KeyValuePair(Of LogLineParameter, Object), ByVal arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).CopyTo
            'Copies the elements of the System.Collections.Generic.ICollection(Of T) to an System.Array, starting at a particular System.Array index.
            CType(Me.items, ICollection(Of KeyValuePair(Of LogLineParameter, Object))).CopyTo(array, arrayIndex)
        End Sub
        ''' <summary>
        ''' Always the number of header parameters, whether or not their values are set.
        ''' </summary>
        Protected Friend ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).Count
            Get
                Return items.Count
            End Get
        End Property

        ''' <summary>
        ''' True from the moment Commit moves the line to Print.
        ''' </summary>
        Protected Friend ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).IsReadOnly
            Get
                'LogLine is always considered read only after committed.
                Return Me.Status <> LoggingElementStatus.None
            End Get
        End Property
        ''' <summary>
        ''' Removing clears the value but keeps the key.
        ''' </summary>
        Protected Function Remove(ByVal item As KeyValuePair(Of LogLineParameter, Object)) As Boolean Implements ICollection(Of KeyValuePair(Of LogLineParameter, Object)).Remove
            'Removes the first occurrence of a specific object from the System.Collections.Generic.ICollection(Of T).
            Return Me.RemoveKeyValue(item.Key)
        End Function

        Protected Function ClearParameter(ByVal parameter As Object) As Boolean

            If Not Me.IsCommitted Then
                ' Clearing goes through TrySetValue. It returns True even when the value was
                ' already Nothing, and False when the parameter cannot be resolved or the line is
                ' committed.
                Return TrySetValue(parameter, Nothing)
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Removes the value of the assigned parameter.  Returns TRUE on 
        ''' successful removal of the item.  Returns False if the value was 
        ''' already null or the value can not be removed (not allowed to modify).
        ''' </summary>
        Public Function Remove(ByVal parameterName As String) As Boolean
            Return ClearParameter(parameterName)
        End Function

        ''' <summary>
        ''' Removes the value of the assigned parameter.  Returns TRUE on 
        ''' successful removal of the item.  Returns False if the value was 
        ''' already null or the value can not be removed (not allowed to modify).
        ''' </summary>
        Public Function Remove(ByVal parameterIndex As Integer) As Boolean
            Return ClearParameter(parameterIndex)
        End Function

        Protected Function ContainsKey(ByVal key As LogLineParameter) As Boolean Implements IDictionary(Of LogLineParameter, Object).ContainsKey
            'Determines whether the System.Collections.Generic.IDictionary(Of TKey,TValue) contains an element with the specified key.
            Return Me.items.ContainsKey(key)
        End Function

        ''' <summary>
        ''' Determines whether a LogLine value is set for this parameter object in 
        ''' the collection.
        ''' </summary>
        Protected Function ParameterObjectIsSet(ByVal parameter As Object) As Boolean
            ' Goes through the Object indexer, so an unknown name or index is also reported as
            ' missing.
            Return Item(parameter) IsNot Nothing
        End Function

        ''' <summary>
        ''' Determines whether a LogLine value is set for this parameter name in 
        ''' the collection.
        ''' </summary>
        Protected Function ParameterIsSet(ByVal parameterName As String) As Boolean
            Return ParameterObjectIsSet(parameterName)
        End Function

        ''' <summary>
        ''' Determines whether a LogLine value is set for this parameter index in 
        ''' the collection.
        ''' </summary>
        Protected Function ParameterIsSet(ByVal parameterIndex As Integer) As Boolean
            Return ParameterObjectIsSet(parameterIndex)
        End Function

        Default Protected Property Item(ByVal key As LogLineParameter) As Object Implements IDictionary(Of LogLineParameter, Object).Item
            Get
                ' A key not in the dictionary makes this throw KeyNotFoundException instead of
                ' going through the logging error path.
                Return items(key)
            End Get
            Set(value As Object)
                If Not IsCommitted() Then
                    ' Writes go through TrySetValue, so the LogLineParameter is looked up from its
                    ' ToString text, not used directly.
                    TrySetValue(key, value)
                End If
            End Set
        End Property
        Default Public Property Item(ByVal parameter As Object) As Object
            ' Returns the value of the LogLine with the specified key.
            Get
                ' A LogLineParameter reads straight from the dictionary. Names and indexes go
                ' through lookup and raise an error when they do not resolve.
                If TypeOf parameter Is LogLineParameter Then
                    Return Me(CType(parameter, LogLineParameter))
                Else
                    Return GetValue(parameter, True)
                End If
            End Get
            ' Sets the value of the LogLine with the specified key.
            Set(value As Object)
                ' Every write goes through TrySetValue, including one keyed by a LogLineParameter,
                ' which is then looked up from its ToString text.
                TrySetValue(parameter, value)
            End Set
        End Property

        Protected Function GetValue(ByVal parameter As Object, Optional throwError As Boolean = True) As Object
            Dim key As LogLineParameter = Nothing
            If TryGetKey(parameter, key, throwError) Then
                ' Nothing is returned both for an unset value and for an unresolved parameter.
                ' TryGetParameterValue tells the two apart.
                Return Me.items(key)
            Else
                Return Nothing
            End If
        End Function

        Protected Function TryGetValue(ByVal key As LogLineParameter, ByRef value As Object) As Boolean Implements IDictionary(Of LogLineParameter, Object).TryGetValue
            'Gets the value associated with the specified key.
            Return Me.items.TryGetValue(key, value)
        End Function

        Protected Function TryGetParameterValue(ByVal parameter As Object, ByRef value As Object) As Boolean

            Dim key As LogLineParameter = Nothing

            ' if a key is there, set the value and return TRUE
            ' else set the value to null and return FALSE
            If TryGetKey(parameter, key, False) Then
                value = Me.items(key)
                Return True
            Else
                value = Nothing
                Return False
            End If

        End Function
        ''' <summary>
        ''' Gets the value associated with the supplied named parameter.
        ''' </summary>
        ''' <param name="parameterName">Represents the parameter name</param>
        ''' <param name="value">Represents the value</param>
        Protected Function TryGetValue(ByVal parameterName As String, ByRef value As Object) As Boolean
            ' Gets the value associated with the supplied named parameter.
            Return TryGetParameterValue(parameterName, value)
        End Function
        ''' <summary>
        ''' Gets the value associated with the supplied positional parameter.
        ''' </summary>
        ''' <param name="parameterIndex">Represents the parameter index</param>
        ''' <param name="value">Represents the value</param>
        Protected Function TryGetValue(ByVal parameterIndex As Integer, ByRef value As Object) As Boolean
            ' Gets the value associated with the supplied indexed parameter.
            Return TryGetParameterValue(parameterIndex, value)
        End Function

        ''' <summary>
        ''' Returns False for a committed line, an unresolved parameter, or a value the parameter
        ''' cannot convert. Only the last is raised here; the other two are reported by IsCommitted
        ''' and the lookup.
        ''' </summary>
        Protected Overridable Function TrySetValue(ByVal parameter As Object, ByVal value As Object) As Boolean

            Dim success As Boolean = False
            Try
                If Not IsCommitted() Then

                    Dim key As LogLineParameter = Nothing
                    If TryGetKey(parameter, key, True) Then
                        If Not TrySetKeyValue(key, value) Then
                            ' value cannot be Nothing at this point, because TrySetKeyValue always
                            ' accepts Nothing. The message drops "Value" from the DataType name.
                            Throw New ArgumentException(String.Format("Invalid value type for Parameter ({0}).  Must be of value type {1}: {2}", key.Name, Replace(key.DataType.ToString, "Value", ""), value.ToString), "Value")
                        End If
                        success = True
                    End If
                End If
            Catch ex As ArgumentException
                RaiseLoggingError(ex, "")
            End Try

            Return success
        End Function

        ''' <summary>
        ''' This does not check IsCommitted itself; each shown caller checks it first.
        ''' </summary>
        Protected Overridable Function TrySetKeyValue(ByVal key As LogLineParameter, ByVal value As Object) As Boolean

            Dim success As Boolean = True

            Dim convertedValue As Object = Nothing

            If value Is Nothing Then
                Me.items(key) = value
            ElseIf key.TrySetValue(value, convertedValue) Then
                ' Stores the converted value produced by the parameter, not the object passed in.
                Me.items(key) = convertedValue
            Else
                success = False
            End If

            Return success
        End Function

        Protected ReadOnly Property Keys As ICollection(Of LogLineParameter) Implements IDictionary(Of LogLineParameter, Object).Keys
            Get
                'Gets an System.Collections.Generic.ICollection(Of T) containing the keys of the System.Collections.Generic.IDictionary(Of TKey,TValue).
                Return Me.items.Keys
            End Get
        End Property
        Protected Function RemoveKeyValue(ByVal key As LogLineParameter) As Boolean Implements IDictionary(Of LogLineParameter, Object).Remove
            'Removes the value of the given key.
            If Not Me.IsCommitted AndAlso Me.items.ContainsKey(key) Then
                Return TrySetKeyValue(key, Nothing)
            End If
            Return False
        End Function
        ''' <summary>
        ''' A live view in header order that shows Nothing for unset parameters. Dictionary's value
        ''' collection rejects changes made through it.
        ''' </summary>
        Public ReadOnly Property Values As ICollection(Of Object) Implements IDictionary(Of LogLineParameter, Object).Values
            Get
                ' Gets an System.Collections.Generic.ICollection(Of T) containing the values
                ' of the System.Collections.Generic.IDictionary(Of TKey,TValue).
                Return Me.items.Values
            End Get
        End Property


        ''' <summary>
        ''' Enumerates in the order Init added the header parameters.
        ''' </summary>
        Protected Friend Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of LogLineParameter, Object)) Implements IEnumerable(Of KeyValuePair(Of LogLineParameter, Object)).GetEnumerator
            'Returns an enumerator that iterates through the collection.
            Return items.GetEnumerator
        End Function
        Protected Friend Function GetNonGenericEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            'Returns an enumerator that iterates through the collection.
            Return items.GetEnumerator
        End Function

    End Class

End Module
