''' <summary>
''' Names a database column for a field. It is either a table and field checked against the company
''' connection (daCon) or the common connection (daConC), or a custom select expression stored
''' without checks. Setters validate as they go, so order matters: IsCommon picks the connection,
''' and TableName must be set before FieldName. Switching IsCommon later blanks any table or field
''' name that the other connection lacks. The constructor follows that order, and SelectUsingFields
''' holds the DatabaseSelectPair entries tied to the field text.
''' </summary>
Public Class DatabaseField

    Private _tableName As String
    Private _fieldName As String
    Private _isCommon As Boolean = False
    Private _isCustomSelect As Boolean = False
    Private _SelectUsingFields As List(Of DatabaseSelectPair)

    Property TableName As String
        Get
            Return Me._tableName
        End Get
        Set(value As String)
            If Me._isCommon Then
                ' Names are trimmed both for the check and for the stored value. The connection is
                ' chosen by _isCommon at the moment of setting, so IsCommon must be set first.
                If daConC.TableExists(value.Trim) Then
                    Me._tableName = value.Trim
                Else
                    Throw New Exception("Table " + value.Trim + " does not exist on common.")
                End If
            Else
                If daCon.TableExists(value.Trim) Then
                    Me._tableName = value.Trim
                Else
                    Throw New Exception("Table " + value.Trim + " does not exist on company DB.")
                End If
            End If
        End Set
    End Property

    ReadOnly Property FieldNameOnly As String
        Get
            ' Takes the text after the alias separator; for example, "SUM(qty) As Total" gives
            ' "Total". The four casings are tried in order and the first one found is used. With
            ' no match, the whole FieldName is returned.
            If IsCustomSelect Then
                Dim sep = New List(Of String)
                sep.AddRange({" As ", " as ", " AS ", " aS "})
                For Each item In sep
                    If Me.FieldName.Contains(item) Then Return Split(Me.FieldName, {item}).Last
                Next
            End If
            Return Me.FieldName
        End Get
    End Property

    Property FieldName As String
        Get
            Dim SelectUsing As String = _fieldName
            For Each selectField In SelectUsingFields
                SelectUsing = SelectUsing.Replace("{{{" + selectField.FieldName + "}}}", mainForm.BOM.TotalNumberOfParts)
            Next
            Return _fieldName
        End Get
        Set(value As String)
            ' Custom select text is stored untrimmed and unchecked, because it is an expression
            ' rather than a column name.
            If IsCustomSelect Then
                _fieldName = value
                Exit Property
            End If
            ' An empty or Nothing table name throws here, because both equal "" in a VB string
            ' comparison. TableName must therefore be set first.
            If Not Me.TableName = "" Then
                If Me._isCommon Then
                    If daConC.FieldExists(Me.TableName, value.Trim) Then
                        Me._fieldName = value.Trim
                    Else
                        Throw New Exception("Field " + value.Trim + " does not exist in table " + Me.TableName + " on common DB.")
                    End If
                Else
                    If daCon.FieldExists(Me.TableName, value.Trim) Then
                        Me._fieldName = value.Trim
                    Else
                        Throw New Exception("Field " + value.Trim + " does not exist in table " + Me.TableName + " on company DB.")
                    End If
                End If
            Else
                Throw New Exception("Table name must be set before setting field name to " + value.Trim)
            End If
        End Set
    End Property

    Property IsCommon As Boolean
        Get
            Return _isCommon
        End Get
        Set(value As Boolean)
            ' Setting the same value does nothing. On a change, names are checked against the
            ' connection being switched to, using value rather than _isCommon, which is only
            ' updated at the end.
            If Not value = _isCommon Then
                If Not Me.TableName = "" Then
                    If value Then
                        If Not daConC.TableExists(Me.TableName) Then
                            Me._tableName = ""
                            Me._fieldName = ""
                        End If
                    Else
                        If Not daCon.TableExists(Me.TableName) Then
                            Me._tableName = ""
                            Me._fieldName = ""
                        End If
                    End If
                End If
                ' Runs only if the table survived the check above. For example, switching to
                ' common where the table exists but the field does not keeps the table and blanks
                ' the field.
                If Not Me.TableName = "" Then
                    If value Then
                        If Not daConC.FieldExists(Me.TableName, Me.FieldName) Then
                            Me._fieldName = ""
                        End If
                    Else
                        If Not daCon.FieldExists(Me.TableName, Me.FieldName) Then
                            Me._fieldName = ""
                        End If
                    End If
                End If
                Me._isCommon = value
            End If
        End Set
    End Property

    Public Property IsCustomSelect As Boolean
        Get
            Return Me._isCustomSelect
        End Get
        Set(value As Boolean)
            Me._isCustomSelect = value
        End Set
    End Property

    Public Property SelectUsingFields As List(Of DatabaseSelectPair)
        Get
            Return Me._SelectUsingFields
        End Get
        Set(value As List(Of DatabaseSelectPair))
            Me._SelectUsingFields = value
        End Set
    End Property

    Public Sub New(tableName As String, fieldName As String, selectUsing As List(Of DatabaseSelectPair), Optional isCommon As Boolean = False, Optional isCustomSelect As Boolean = False)
        ' The setters require this order: IsCustomSelect and IsCommon first, then TableName, then
        ' FieldName. SelectUsingFields is assigned last.
        Me.IsCustomSelect = isCustomSelect
        Me.IsCommon = isCommon
        Me.TableName = tableName
        Me.FieldName = fieldName
        Me.SelectUsingFields = selectUsing
    End Sub
End Class
