' Holds one part of a tree that compares two sources, a bill of materials and a work order, each
' kept as a dictionary of field values that is assigned through the PropertiesBOM and PropertiesWO
' setters. LoadDBValues fills fields that either side lacks, using database lookups or defaults.
' Differences, PropertiesPreferred and the per-parent DataRow then read those dictionaries. A node
' can sit under several parents, so row IDs, data rows and membership flags are all cached per
' parent ID. IsInBOM and IsInWO walk up the owning BOM's table through PARENTID links, so rows for
' the node and its ancestors must already exist.
Imports gssComponents.Utils

Public Class BOMNode
    ''' <summary>
    ''' Selects which dictionary a lookup reads; Preferred means the BOM values when they are
    ''' present, otherwise the WO values.
    ''' </summary>
    Public Enum Source
        BOM
        WO
        Preferred
    End Enum
    Private _bom As BOM
    ''' <summary>
    ''' Rows created by DataRow, one for each parent ID this node has been placed under.
    ''' </summary>
    Private _dictDR As New Dictionary(Of Integer, DataRow)
    ''' <summary>
    ''' Cached IsInBOM and IsInWO results per parent ID; a false result caused by the node's own
    ''' empty part cell is not cached.
    ''' </summary>
    Private _dictInBOM As New Dictionary(Of Integer, Boolean)
    Private _dictInWO As New Dictionary(Of Integer, Boolean)
    Private _nodeID As Integer
    ''' <summary>
    ''' Filled once, on the first read of Differences.
    ''' </summary>
    Private _differences As List(Of BOMHelper.FieldCols)
    ''' <summary>
    ''' Set only at the end of LoadDBValues, which does nothing when PropertiesWO is Nothing.
    ''' </summary>
    Private _bLoaded As Boolean = False
    Private _Children As New List(Of BOMNode)
    Private _PropertiesBOM As Dictionary(Of BOMHelper.FieldCols, Object)
    Private _PropertiesWO As Dictionary(Of BOMHelper.FieldCols, Object)
    ''' <summary>
    ''' Maps a parent ID to the row ID allocated for this node under that parent.
    ''' </summary>
    Private _IDList As New Dictionary(Of Integer, Integer)
    Private _IsBOMParent As Boolean

    Public Property Children As List(Of BOMNode)
        Get
            Return _Children
        End Get
        Set(value As List(Of BOMNode))
            _Children = value
        End Set
    End Property
    Public Property PropertiesBOM As Dictionary(Of BOMHelper.FieldCols, Object)
        Get
            Return _PropertiesBOM
        End Get
        Set(value As Dictionary(Of BOMHelper.FieldCols, Object))
            _PropertiesBOM = value
        End Set
    End Property
    Public Property PropertiesWO As Dictionary(Of BOMHelper.FieldCols, Object)
        Get
            Return _PropertiesWO
        End Get
        Set(value As Dictionary(Of BOMHelper.FieldCols, Object))
            _PropertiesWO = value
        End Set
    End Property
    Public Property IDList As Dictionary(Of Integer, Integer)
        Get
            Return _IDList
        End Get
        Set(value As Dictionary(Of Integer, Integer))
            _IDList = value
        End Set
    End Property
    Public Property IsBOMParent As Boolean
        Get
            Return _IsBOMParent
        End Get
        Set(value As Boolean)
            _IsBOMParent = value
        End Set
    End Property
    Public ReadOnly Property Loaded As Boolean
        Get
            Return _bLoaded
        End Get
    End Property
    ''' <summary>
    ''' The first request for a parent allocates an ID from _bom.NextID and stores it. The same
    ''' parent therefore always gets the same ID, and different parents get distinct IDs.
    ''' </summary>
    Default Public ReadOnly Property ID(ParentID As Integer) As Integer
        Get
            If Not IDList.ContainsKey(ParentID) Then IDList.Add(ParentID, _bom.NextID)
            Return IDList(ParentID)
        End Get
    End Property
    Public ReadOnly Property NodeID As Integer
        Get
            Return _nodeID
        End Get
    End Property
    Public ReadOnly Property Differences As List(Of BOMHelper.FieldCols)
        Get
            ' A Static local in an instance member exists once per instance, so the list is built
            ' on the first read. Later edits to either dictionary are not reflected.
            Static bdone As Boolean = False
            If Not bdone Then
                bdone = True
                _differences = New List(Of BOMHelper.FieldCols)

                ' With only one side present, every field on that side counts as a difference.
                If PropertiesBOM Is Nothing AndAlso Not PropertiesWO Is Nothing Then
                    For Each pCol In PropertiesWO.Keys
                        _differences.Add(pCol)
                    Next
                ElseIf PropertiesWO Is Nothing AndAlso Not PropertiesBOM Is Nothing Then
                    For Each pCol In PropertiesBOM.Keys
                        _differences.Add(pCol)
                    Next
                ElseIf PropertiesWO Is Nothing AndAlso PropertiesBOM Is Nothing Then
                    _differences.Clear()
                Else
                    ' With both sides present, a field differs when only one side has it, or when
                    ' both have it and IsEqual reports them unequal. For example, Qty 2 on both
                    ' sides is not listed, while a Location held only by WO is listed. Fields
                    ' absent on both sides are skipped.
                    For Each bField In BOMFields.Fields.Values
                        If (PropertiesWO.ContainsKey(bField.FieldCode) AndAlso Not PropertiesBOM.ContainsKey(bField.FieldCode)) OrElse
                           (PropertiesBOM.ContainsKey(bField.FieldCode) AndAlso Not PropertiesWO.ContainsKey(bField.FieldCode)) Then
                            _differences.Add(bField.FieldCode)
                        ElseIf PropertiesWO.ContainsKey(bField.FieldCode) AndAlso PropertiesBOM.ContainsKey(bField.FieldCode) Then
                            If Not M_Main.IsEqual(PropertiesWO(bField.FieldCode), PropertiesBOM(bField.FieldCode), False) Then
                                _differences.Add(bField.FieldCode)
                            End If
                        End If
                    Next
                End If
            End If
            Return _differences
        End Get
    End Property
    Public ReadOnly Property HasDifferences As Boolean
        Get
            Return Differences.Count > 0
        End Get
    End Property
    Public ReadOnly Property HasCompareDifferences As Boolean
        Get
            ' Stops at the first differing field whose definition is marked UsedInCompare; the
            ' result is whether such a field was found.
            Dim ctr As Integer = 0
            For Each MyDiff In Differences
                If BOMFields.Fields(MyDiff).UsedInCompare Then
                    ctr += 1
                    Exit For
                End If
            Next
            Return ctr > 0
        End Get
    End Property
    ''' <summary>
    ''' An empty dictionary is treated like a missing one. Returns Nothing when both are empty or
    ''' missing.
    ''' </summary>
    Public ReadOnly Property PropertiesPreferred As Dictionary(Of BOMHelper.FieldCols, Object)
        Get
            'Returns properties from BOM (in order) if it exists.  Otherwise, work order properties.
            If Not PropertiesBOM Is Nothing AndAlso PropertiesBOM.Count > 0 Then
                Return PropertiesBOM
            ElseIf Not PropertiesWO Is Nothing AndAlso PropertiesWO.Count > 0 Then
                Return PropertiesWO
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property DataRow(parentID As Integer) As DataRow
        Get
            'Get Data Row for PartID, Create if needed.
            If Not _dictDR.ContainsKey(parentID) Then
                ' The new row is only cached in _dictDR here, not added to the table. It expects
                ' PropertiesPreferred to hold a PartNo entry.
                Dim dr As DataRow = _bom.Table.NewRow

                dr("ID") = ID(parentID)
                dr("NodeID") = NodeID
                dr("PARENTID") = parentID
                dr("PartNum") = PropertiesPreferred(BOMHelper.FieldCols.PartNo)

                ' For each field the table has Lbl, BOM, WO and INV columns named after the field
                ' code. A BOM or WO cell keeps its default when that side lacks the value, and INV
                ' always starts False.
                For Each bField In BOMFields.Fields.Values
                    dr(bField.FieldCode.ToString & "Lbl") = bField.Caption

                    If Not PropertiesBOM Is Nothing AndAlso PropertiesBOM.ContainsKey(bField.FieldCode) Then
                        dr(bField.FieldCode.ToString & "BOM") = PropertiesBOM(bField.FieldCode)
                    End If
                    If Not PropertiesWO Is Nothing AndAlso PropertiesWO.ContainsKey(bField.FieldCode) Then
                        dr(bField.FieldCode.ToString & "WO") = PropertiesWO(bField.FieldCode)
                    End If
                    dr(bField.FieldCode.ToString & "INV") = False
                Next

                _dictDR.Add(parentID, dr)
            End If
            Return _dictDR(parentID)
        End Get
    End Property
    Public ReadOnly Property DataRows As Dictionary(Of Integer, DataRow)
        Get
            Return _dictDR
        End Get
    End Property
    Public ReadOnly Property IsInBOM(ParentID As Integer) As Boolean
        Get
            If Not _dictInBOM.ContainsKey(ParentID) Then
                ' Reads the cached row, so DataRow(ParentID) must have been called first. An empty
                ' BOM part number on the node itself gives False.
                If gssTools.IsNullOrNothing(_dictDR(ParentID)(BOMHelper.FieldCols.PartNo.ToString & Source.BOM.ToString)) Then Return False

                Dim isOrphanParent As Boolean
                Dim iParentID As Integer = ParentID
                ' Walks up from the parent row by primary key until PARENTID is -1. If any
                ' ancestor lacks a BOM part number, the node counts as orphaned. For example, a
                ' chain 5 → 2 → -1 with both rows filled gives True.
                Do While Not iParentID = -1
                    If gssTools.IsNullOrNothing(_bom.Table.Rows.Find(iParentID)(BOMHelper.FieldCols.PartNo.ToString & Source.BOM.ToString)) Then
                        isOrphanParent = True
                        Exit Do
                    End If
                    iParentID = _bom.Table.Rows.Find(iParentID)("PARENTID")
                Loop

                _dictInBOM.Add(ParentID, Not isOrphanParent)
            End If
            Return _dictInBOM(ParentID)
        End Get
    End Property
    Public ReadOnly Property IsInWO(ParentID As Integer) As Boolean
        Get
            If Not _dictInWO.ContainsKey(ParentID) Then

                ' Same walk as IsInBOM, but it checks the WO part number columns.
                If gssTools.IsNullOrNothing(_dictDR(ParentID)(BOMHelper.FieldCols.PartNo.ToString & Source.WO.ToString)) Then Return False

                Dim isOrphanParent As Boolean
                Dim iParentID As Integer = ParentID
                Do While Not iParentID = -1
                    If gssTools.IsNullOrNothing(_bom.Table.Rows.Find(iParentID)(BOMHelper.FieldCols.PartNo.ToString & Source.WO.ToString)) Then
                        isOrphanParent = True
                        Exit Do
                    End If
                    iParentID = _bom.Table.Rows.Find(iParentID)("PARENTID")
                Loop

                _dictInWO.Add(ParentID, Not isOrphanParent)
            End If
            Return _dictInWO(ParentID)
        End Get
    End Property
    Public ReadOnly Property IsIn(src As Source, ParentID As Integer) As Boolean
        Get
            Select Case src
                Case Source.BOM
                    Return IsInBOM(ParentID)
                Case Source.WO
                    Return IsInWO(ParentID)
                Case Else
                    ' Preferred is true when the node is in either source; WO is checked first.
                    Return IsInWO(ParentID) OrElse IsInBOM(ParentID)
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the PartNo value from the chosen side, or "" when that key is absent.
    ''' </summary>
    Public ReadOnly Property PartRev(Optional ByVal src As Source = Source.Preferred) As String
        Get
            Select Case src
                Case Source.WO
                    Return If(PropertiesWO.ContainsKey(BOMHelper.FieldCols.PartNo), PropertiesWO(BOMHelper.FieldCols.PartNo), "")
                Case Source.BOM
                    Return If(PropertiesBOM.ContainsKey(BOMHelper.FieldCols.PartNo), PropertiesBOM(BOMHelper.FieldCols.PartNo), "")
                Case Else
                    Return If(PropertiesPreferred.ContainsKey(BOMHelper.FieldCols.PartNo), PropertiesPreferred(BOMHelper.FieldCols.PartNo), "")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the Location value from the chosen side, or "" when that key is absent.
    ''' </summary>
    Public ReadOnly Property Location(Optional ByVal src As Source = Source.Preferred) As String
        Get
            Select Case src
                Case Source.WO
                    Return If(PropertiesWO.ContainsKey(BOMHelper.FieldCols.Location), PropertiesWO(BOMHelper.FieldCols.Location), "")
                Case Source.BOM
                    Return If(PropertiesBOM.ContainsKey(BOMHelper.FieldCols.Location), PropertiesBOM(BOMHelper.FieldCols.Location), "")
                Case Else
                    Return If(PropertiesPreferred.ContainsKey(BOMHelper.FieldCols.Location), PropertiesPreferred(BOMHelper.FieldCols.Location), "")
            End Select
        End Get
    End Property
    ''' <summary>
    ''' The node ID comes from the owner's counter at construction. The owner reference is kept for
    ''' NextID and Table.
    ''' </summary>
    Public Sub New(ByRef BOM As BOM)
        _nodeID = BOM.NextNodeID
        _bom = BOM
    End Sub
    Public Sub ValidateRowBOM()
        ' Throws on the first required field missing from PropertiesBOM, so PropertiesBOM must not
        ' be Nothing.
        For Each reqField In BOMFields.Fields
            If Not PropertiesBOM.ContainsKey(reqField.Key) Then
                If reqField.Value.Required Then
                    Throw New Exception("File must contain a value for " & reqField.Value.FieldCode.ToString)
                End If
            End If
        Next
    End Sub
    Public Sub LoadDBValues()
        If Not PropertiesWO Is Nothing Then
            Try
                Dim bSuccess As Boolean = daCon.ExecuteScalar(String.Format("Select Count(1) from INVENTORY_MSTR where PART='{0}' and LOCATION='{1}'", Convert.ToString(PropertiesWO(BOMHelper.FieldCols.PartNo)).Replace("'", "''"), Convert.ToString(PropertiesWO(BOMHelper.FieldCols.Location)).Replace("'", "''")))

            Catch ex As Exception
            End Try

            ' dictGet groups requested columns by IsCommon, then table, then where clause, so each
            ' distinct lookup becomes one SELECT. dictGot holds the returned rows in the same
            ' shape.
            Dim dictGet As New Dictionary(Of Boolean, Dictionary(Of String, Dictionary(Of String, List(Of String))))
            Dim dictGot As New Dictionary(Of Boolean, Dictionary(Of String, Dictionary(Of String, List(Of DataRow))))

            For Each bField As BOMField In BOMFields.Fields.Values
                If Not bField.DatabaseField Is Nothing Then
                    ' Only fields missing from at least one side are queried.
                    If Not PropertiesWO.ContainsKey(bField.FieldCode) OrElse
                       Not PropertiesBOM.ContainsKey(bField.FieldCode) Then 'No need to pull from database if values in inventory and BOM.

                        ' The where clause is built from the WO values.
                        Dim whereString As String = GetWhereString(bField.DatabaseField, PropertiesWO)

                        If Not dictGet.ContainsKey(bField.DatabaseField.IsCommon) Then dictGet.Add(bField.DatabaseField.IsCommon, New Dictionary(Of String, Dictionary(Of String, List(Of String))))
                        If Not dictGet(bField.DatabaseField.IsCommon).ContainsKey(bField.DatabaseField.TableName) Then dictGet(bField.DatabaseField.IsCommon).Add(bField.DatabaseField.TableName, New Dictionary(Of String, List(Of String)))
                        If Not dictGet(bField.DatabaseField.IsCommon)(bField.DatabaseField.TableName).ContainsKey(whereString) Then dictGet(bField.DatabaseField.IsCommon)(bField.DatabaseField.TableName).Add(whereString, New List(Of String))

                        'Create SELECT statement...
                        Dim tmpField As String = bField.DatabaseField.FieldName

                        'Do we have a Select Using Named Fields list?
                        If bField.DatabaseField.IsCustomSelect Then
                            ' A custom select embeds {{{FieldName}}} placeholders in the column
                            ' expression, which are replaced with preferred values. A value is
                            ' formatted as a Double when StringFormat is set, so "3" with "0.00"
                            ' becomes "3.00"; otherwise it is quote-doubled text.
                            For Each s In bField.DatabaseField.SelectUsingFields
                                If Not s.StringFormat Is Nothing Then
                                    tmpField = tmpField.Replace("{{{" & s.FieldName & "}}}", Double.Parse(PropertiesPreferred(s.AssociatedColumn)).ToString(s.StringFormat))
                                Else
                                    tmpField = tmpField.Replace("{{{" & s.FieldName & "}}}", Replace(PropertiesPreferred(s.AssociatedColumn).ToString, "'", "''"))
                                End If
                            Next
                        End If
                        ' Each column expression is added only once per group.
                        If Not dictGet(bField.DatabaseField.IsCommon)(bField.DatabaseField.TableName)(whereString).Contains(tmpField) Then dictGet(bField.DatabaseField.IsCommon)(bField.DatabaseField.TableName)(whereString).Add(tmpField)
                    End If
                End If
            Next

            For Each kvDB In dictGet
                ' IsCommon True queries daConC; False queries daCon.
                Dim da As gsDataAccess = If(kvDB.Key, daConC, daCon)
                For Each kvDBTables In kvDB.Value
                    For Each kvFields In kvDBTables.Value
                        Dim sFields As String = ""
                        For Each s In kvFields.Value
                            sFields &= s & ", "
                        Next
                        ' Joins the columns and drops the trailing separator, for example "A, B".
                        sFields = TrimEndString(sFields, ", ")
                        Dim sSelect As String = String.Format("Select {0} from {1} where {2};", sFields, kvDBTables.Key, kvFields.Key)
                        If Not dictGot.ContainsKey(kvDB.Key) Then dictGot.Add(kvDB.Key, New Dictionary(Of String, Dictionary(Of String, List(Of DataRow))))
                        If Not dictGot(kvDB.Key).ContainsKey(kvDBTables.Key) Then dictGot(kvDB.Key).Add(kvDBTables.Key, New Dictionary(Of String, List(Of DataRow)))
                        If Not dictGot(kvDB.Key)(kvDBTables.Key).ContainsKey(kvFields.Key) Then dictGot(kvDB.Key)(kvDBTables.Key).Add(kvFields.Key, New List(Of DataRow))
                        ' All returned rows are stored, but only the first is read below.
                        For Each row As DataRow In da.GetData(sSelect).Rows
                            dictGot(kvDB.Key)(kvDBTables.Key)(kvFields.Key).Add(row)
                        Next
                    Next
                Next
            Next

            ' The second pass repeats the same field filter and where clause, so each field finds
            ' its own group in dictGot.
            For Each bField As BOMField In BOMFields.Fields.Values
                If Not bField.DatabaseField Is Nothing Then
                    If Not PropertiesWO.ContainsKey(bField.FieldCode) OrElse
                       Not PropertiesBOM.ContainsKey(bField.FieldCode) Then 'No need to pull from database if values in inventory and BOM.
                        Dim whereString As String = GetWhereString(bField.DatabaseField, PropertiesWO)
                        Dim oValue As Object = DBNull.Value
                        Try
                            ' Reads the FieldNameOnly column of the first row. No rows or a
                            ' missing group leaves the value as DBNull.
                            oValue = dictGot(bField.DatabaseField.IsCommon)(bField.DatabaseField.TableName)(whereString)(0)(bField.DatabaseField.FieldNameOnly)
                        Catch ex As Exception
                        End Try

                        If Not oValue Is DBNull.Value Then
                            ' Strings are trimmed, and part numbers go through BOM.GetPart before
                            ' they are stored.
                            If oValue.GetType Is GetType(String) Then oValue = oValue.ToString.Trim
                            If bField.FieldCode = BOMHelper.FieldCols.PartNo Then
                                Dim PartNo As String = BOM.GetPart(oValue, True)

                                ' Only fills gaps; values already present on either side are kept.
                                If Not PropertiesWO.ContainsKey(bField.FieldCode) Then PropertiesWO.Add(bField.FieldCode, PartNo)
                                If Not PropertiesBOM.ContainsKey(bField.FieldCode) Then PropertiesBOM.Add(bField.FieldCode, PartNo)

                            Else
                                If Not PropertiesWO.ContainsKey(bField.FieldCode) Then PropertiesWO.Add(bField.FieldCode, oValue)
                                If Not PropertiesBOM.ContainsKey(bField.FieldCode) Then PropertiesBOM.Add(bField.FieldCode, oValue)

                            End If
                        Else
                            ' When nothing was found, the field's DefaultValue fills the gaps.
                            If Not PropertiesWO.ContainsKey(bField.FieldCode) Then PropertiesWO.Add(bField.FieldCode, bField.DefaultValue)
                            If Not PropertiesBOM.ContainsKey(bField.FieldCode) Then PropertiesBOM.Add(bField.FieldCode, bField.DefaultValue)

                        End If
                    End If
                End If
            Next

            ' For a parent node, the WO unit of measure is always set to "EA", replacing any
            ' existing value.
            If Me.IsBOMParent Then
                If Not PropertiesWO.ContainsKey(BOMHelper.FieldCols.UM) Then
                    PropertiesWO.Add(BOMHelper.FieldCols.UM, "EA")
                Else
                    PropertiesWO(BOMHelper.FieldCols.UM) = "EA"
                End If
            End If
            ' Empty dictionaries become Nothing, so Differences and PropertiesPreferred treat that
            ' side as absent.
            If Not PropertiesWO Is Nothing AndAlso PropertiesWO.Count = 0 Then PropertiesWO = Nothing
            If Not PropertiesBOM Is Nothing AndAlso PropertiesBOM.Count = 0 Then PropertiesBOM = Nothing

            _bLoaded = True
        End If
    End Sub
    ''' <summary>
    ''' Builds "col = value and col = value" from SelectUsingFields, taking each value from the
    ''' given dictionary by AssociatedColumn.
    ''' </summary>
    Private Function GetWhereString(ByVal field As DatabaseField, ByVal properties As Dictionary(Of BOMHelper.FieldCols, Object)) As String
        Dim whereString As String = ""

        For Each sp As DatabaseSelectPair In field.SelectUsingFields
            whereString &= sp.FieldName & " = "
            ' A String or Char value, or any value with a format, is quoted; anything else uses
            ' its ToString unquoted. For example, PART "AB'1" and an Integer 10 for LINE give
            ' "PART = 'AB''1' and LINE = 10".
            If properties(sp.AssociatedColumn).GetType().FullName = GetType(System.String).FullName OrElse
               properties(sp.AssociatedColumn).GetType().FullName = GetType(System.Char).FullName OrElse
               Not sp.StringFormat Is Nothing Then
                Dim vValue As String

                ' A column named PART always takes the PartNo value, whatever its associated
                ' column is.
                If sp.FieldName = "PART" Then
                    vValue = properties(BOMHelper.FieldCols.PartNo)
                Else
                    vValue = properties(sp.AssociatedColumn).ToString()
                    ' Numeric text with a format is reformatted, for example "7" with "000"
                    ' becomes "007".
                    If IsNumeric(vValue) AndAlso Not sp.StringFormat Is Nothing Then
                        vValue = Double.Parse(vValue).ToString(sp.StringFormat)
                    End If
                End If
                whereString &= "'" & Replace(vValue, "'", "''") & "' and "
            Else
                whereString &= properties(sp.AssociatedColumn).ToString() & " and "
            End If
        Next
        whereString = TrimEndString(whereString, " and ")
        ' For a parent node querying BOM_MSTR, the PART predicate becomes PART = ''. The
        ' replacement only applies when the text matches the quoting built above exactly.
        If IsBOMParent AndAlso field.TableName = "BOM_MSTR" Then
            whereString = whereString.Replace("PART = '" & Replace(Convert.ToString(properties(BOMHelper.FieldCols.PartNo)), "'", "''") & "'", "PART = ''")
        End If

        Return whereString
    End Function


End Class
