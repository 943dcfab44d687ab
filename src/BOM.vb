' Builds a side-by-side comparison of a bill of materials and a work order's job lines. Initialize
' drives the load in a fixed order. LoadBOM reads a cached delimited file, regenerating it when it
' is missing or older than the latest BOM_MSTR change, and LoadNodesFromTables turns its lines
' into BOMNode objects indexed by part, parent, sequence and suffix. AttachChildren then links
' those nodes into a tree under the top node, and LoadWOData and AssociateWO pair work-order lines
' with the nodes, adding work-order-only nodes where no BOM line matches. The node index, top
' node, NodeID map and raw tables are shared by all steps. Afterwards InitializeDataTable flattens
' the tree into the grid table, and PrepareReportTable writes one Y_BOM_WO_COMPARE row per node.
Imports BOM_WO_Compare.BOMHelper
Imports System.Globalization
Imports gssComponents.Controls.gssProgressBar
Imports gssComponents.Utils.gssTools
Imports BOM_WO_Compare.DataAccessExtensions

''' <summary>
''' Holds one loaded comparison; BOMName, BOMDescription, Table and the tree-based methods read
''' _parentNode or _bIsLoaded, so they give useful results only after Initialize has completed.
''' </summary>
Public Class BOM
    Implements IDisposable

    ''' <summary>
    ''' Raised at each loading stage with a heading and a status text; AttachChildren raises it once
    ''' per node it visits, so a handler sees many repeats while the tree is built.
    ''' </summary>
    Public Event Update(ByVal sender As Object, ByVal e As BOMUpdateEventArgs)


#Region "Private and Public members"

    ''' <summary>
    ''' Set only at the end of a successful Initialize; Table and TableView use it to decide whether
    ''' an empty grid table may be created.
    ''' </summary>
    Private _bIsLoaded As Boolean = False
    Private _sFileNameAndPath As String
    ''' <summary>
    ''' Four-level index of every node: part number, then parent part, then sequence, then suffix,
    ''' then the node. AddRow replaces an entry whose four keys already exist, and Nodes and
    ''' TotalNumberOfParts walk this structure, so it is the full node list including
    ''' work-order-only nodes.
    ''' </summary>
    Private _dictBOMNodes As Dictionary(Of String, Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of Integer, BOMNode))))
    ''' <summary>
    ''' Top node built from the suffix-0 header line; it roots both the tree and the grid and
    ''' carries the BOM and WO properties of the job itself.
    ''' </summary>
    Private _parentNode As BOMNode
    ''' <summary>
    ''' Location copied into every BOM-backed node and given to WO lines that have none.
    ''' </summary>
    Private _sLocation As String = ""
    ''' <summary>
    ''' Deepest ancestor chain seen plus one, updated by both tree walks; the top node alone gives
    ''' 2.
    ''' </summary>
    Private _maxLevel As Integer = 0
    ''' <summary>
    ''' Starts at -1 so the first value handed out by NextID or NextNodeID is 0.
    ''' </summary>
    Private _iNextID As Integer = -1
    Private _lockID As New Object
    ''' <summary>
    ''' Grid table for the UI, built by InitializeDataTable or created empty on first access after
    ''' loading.
    ''' </summary>
    Private _dtDataTable As DataTable
    ''' <summary>
    ''' NodeID-to-node map filled as AttachChildren and AssociateWO visit nodes; backs the default
    ''' Node property.
    ''' </summary>
    Private _nodes As New Dictionary(Of Integer, BOMNode)

    ''' <summary>
    ''' Job number and suffix as stored by Initialize, left-padded with zeros to 6 and 3 characters.
    ''' </summary>
    Private _sJob As String
    Private _sSfx As String
    Private _dqty As Double
    Private _dDateDue As Date

    ''' <summary>
    ''' Header (H) and operation (O) lines read from the cached BOM file; LoadWOData also searches
    ''' the header table to find parent parts for job headers.
    ''' </summary>
    Private _dtHLinesBOM As DataTable
    Private _dtOLinesBOM As DataTable
    ''' <summary>
    ''' Work-order operation lines plus the job header rows appended as H lines; AssociateWO filters
    ''' its DefaultView once per parent node.
    ''' </summary>
    Private _dtOLinesWO As DataTable

#End Region

#Region "Properties: Public and Private Getters"

    ReadOnly Property FileNameAndPath As String
        Get
            Return _sFileNameAndPath
        End Get
    End Property

    'Used by the UI to populate the grid control
    ReadOnly Property Table As DataTable
        Get
            ' Returns Nothing before loading; after loading, an empty grid table is created here
            ' if InitializeDataTable has not run yet.
            If _dtDataTable Is Nothing AndAlso _bIsLoaded Then
                _dtDataTable = GetEmptyDataTable()
            End If
            Return _dtDataTable
        End Get
    End Property

    ReadOnly Property TableView As DataView
        Get
            ' Same lazy creation as Table; before loading there is no table to take a view of, so
            ' this needs a completed Initialize or InitializeDataTable.
            If _dtDataTable Is Nothing AndAlso _bIsLoaded Then
                _dtDataTable = GetEmptyDataTable()
            End If
            Return _dtDataTable.DefaultView
        End Get
    End Property

    Default ReadOnly Property Node(ByVal NodeID As Integer) As BOMNode
        Get
            ' Returns Nothing for IDs that no tree walk has registered, rather than throwing.
            If _nodes.ContainsKey(NodeID) Then
                Return _nodes(NodeID)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ReadOnly Property Nodes As List(Of BOMNode)
        Get
            Dim listNodes As New List(Of BOMNode)
            ' Flattens the four-level index into one list in dictionary order, not tree order; a
            ' node attached under several parents in the tree still appears once.
            For Each dictParents As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of Integer, BOMNode))) In _dictBOMNodes.Values
                For Each dictSequences As Dictionary(Of Integer, Dictionary(Of Integer, BOMNode)) In dictParents.Values
                    For Each dictSuffixes As Dictionary(Of Integer, BOMNode) In dictSequences.Values
                        listNodes.AddRange(dictSuffixes.Values)
                    Next
                Next
            Next
            Return listNodes
        End Get
    End Property

    ReadOnly Property IsLoaded As Boolean
        Get
            Return _bIsLoaded
        End Get
    End Property

    ReadOnly Property BOMName As String
        Get
            ' Reads _parentNode, so it is usable only after LoadBOM has built the top node.
            Return _parentNode.PropertiesPreferred(FieldCols.PartNo)
        End Get
    End Property

    ReadOnly Property BOMDescription As String
        Get
            Return _parentNode.PropertiesPreferred(FieldCols.Description)
        End Get
    End Property

    ReadOnly Property BOMLocation As String
        Get
            Return _sLocation
        End Get
    End Property

    ReadOnly Property MaxLevel As Integer
        Get
            Return _maxLevel
        End Get
    End Property

    ReadOnly Property TotalNumberOfParts As Integer
        Get
            ' Counts the same entries Nodes returns without building the list.
            Dim iCount = 0
            For Each dictParents As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of Integer, BOMNode))) In _dictBOMNodes.Values
                For Each dictSequences As Dictionary(Of Integer, Dictionary(Of Integer, BOMNode)) In dictParents.Values
                    For Each dictSuffixes As Dictionary(Of Integer, BOMNode) In dictSequences.Values
                        For Each thisNode As BOMNode In dictSuffixes.Values
                            iCount += 1
                        Next
                    Next
                Next
            Next
            Return iCount
        End Get
    End Property

    ReadOnly Property NextID As Integer
        Get
            ' Increments under a lock so concurrent callers never receive the same number; NextID
            ' and NextNodeID share this counter, so their values form one sequence.
            SyncLock (_lockID)
                _iNextID += 1
                Return _iNextID
            End SyncLock
        End Get
    End Property

    ReadOnly Property NextNodeID As Integer
        Get
            SyncLock (_lockID)
                _iNextID += 1
                Return _iNextID
            End SyncLock
        End Get
    End Property

    ReadOnly Property Job As String
        Get
            Return _sJob
        End Get
    End Property

    ReadOnly Property SuffixString As String
        Get
            ' Example: suffix "001" gives "-001"; an empty suffix gives "" with no dash.
            If _sSfx = "" Then Return ""
            Return "-" & _sSfx
        End Get
    End Property

    ReadOnly Property Suffix As String
        Get
            Return _sSfx
        End Get
    End Property

    ReadOnly Property JobQuantity As Double
        Get
            Return _dqty
        End Get
    End Property

    ReadOnly Property DateDue As Date
        Get
            Return _dDateDue
        End Get
    End Property

#End Region

#Region "Init Methods"
    ''' <summary>
    ''' The steps must run in this order: LoadBOM builds _parentNode and _dictBOMNodes, and
    ''' AttachChildren needs both to build the tree. LoadWOData reads _dtHLinesBOM from LoadBOM and
    ''' fills the top node's WO properties, and AssociateWO needs the tree and the WO lines. Any
    ''' failure is rethrown, so True is the only value returned.
    ''' </summary>
    Public Function Initialize(ByVal BOMPartRev As String, ByVal Quantity As Double, ByVal WO As String, ByVal WOSfx As String, ByVal DateDue As Date) As Boolean

        Try
            ' Example: WO "1234" and suffix "1" become "001234" and "001"; LoadBOM and LoadWOData
            ' below receive the unpadded WO and suffix.
            _sJob = Truncate(WO, 6).PadLeft(6, "0")
            _sSfx = Truncate(WOSfx, 3).PadLeft(3, "0")
            _dqty = Quantity
            _dDateDue = DateDue

            LoadBOM(BOMPartRev, Quantity, WO, DateDue)
            AttachChildren(_parentNode, -1)
            LoadWOData(WO, WOSfx)

            RaiseEvent Update(Me, New BOMUpdateEventArgs("Loading " & BOMName, "Associating WO lines to BOM..."))
            ' Starts at the top node; AssociateWO recurses through every child that ends up with
            ' WO properties.
            AssociateWO(_parentNode, -1)
            'Make sure the WO quantities are the same as the BOM quantities at the top level node
            If _parentNode.PropertiesWO IsNot Nothing AndAlso _parentNode.PropertiesBOM IsNot Nothing AndAlso _
                _parentNode.PropertiesWO.ContainsKey(BOMHelper.FieldCols.Quantity) AndAlso _
                _parentNode.PropertiesBOM.ContainsKey(BOMHelper.FieldCols.Quantity) AndAlso _
                _parentNode.PropertiesWO.Item(BOMHelper.FieldCols.Quantity) = 0 Then
                _parentNode.PropertiesWO.Item(BOMHelper.FieldCols.Quantity) = _parentNode.PropertiesBOM.Item(BOMHelper.FieldCols.Quantity)
            End If

            ' Set only after every step succeeded.
            _bIsLoaded = True
        Catch ex As Exception
            Throw ex
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Splits a fixed-width part/rev string: the input is padded to 20 and the part comes from its
    ''' first 17 characters. Example: "WIDGET" gives "WIDGET", and with trim False the trailing
    ''' padding is kept.
    ''' </summary>
    Friend Shared Function GetPart(ByVal PartRevString As String, Optional ByVal trim As Boolean = True) As String
        Dim sPartNo As String = PartRevString.PadRight(20)
        sPartNo = Truncate(sPartNo, 17)
        If trim Then sPartNo = sPartNo.Trim
        Return sPartNo
    End Function

    ''' <summary>
    ''' The rev is everything from the 18th character of the padded string. For input of 20
    ''' characters or fewer that is the last 3; e.g. "WIDGET" padded to 17 followed by "B" gives
    ''' "B", and a short input with no rev gives "".
    ''' </summary>
    Friend Shared Function GetRev(ByVal PartRevString As String, Optional ByVal trim As Boolean = True) As String
        Dim sPartNo As String = PartRevString.PadRight(20)
        sPartNo = sPartNo.Substring(17)
        If trim Then sPartNo = sPartNo.Trim
        Return sPartNo
    End Function

    Private Sub LoadBOM(ByVal BOMPartRev As String, ByVal Quantity As Double, ByVal Job As String, ByVal DateDue As Date)
        ' The cache name encodes part, quantity and due date. The part is trimmed, padded to 20
        ' and its spaces become underscores; quantity 12.5 becomes "00000012.500000"; the date is
        ' eight digits yyyyMMdd. A change to any of the three selects a different file.
        Dim sFileName As String = uApp.FileDir & "\" & BOMPartRev.Trim.PadRight(20).Replace(" ", "_") & Quantity.ToString("00000000.000000") & DateDue.ToString("yyyyMMdd") & ".TMP"

        Dim bGenerateUploadData As Boolean = False
        ' An existing cache is reused unless some part in the BOM structure changed after the file
        ' was last written.
        If FileExists(sFileName, Nothing) Then
            Dim dCreate As Date = IO.File.GetLastWriteTime(sFileName)
            bGenerateUploadData = GetNeedsCoreUpdate(dCreate, BOMPartRev)
        Else
            bGenerateUploadData = True
        End If

        If bGenerateUploadData Then
            RaiseEvent Update(Me, New BOMUpdateEventArgs("Loading " & BOMPartRev.Trim, "Cached data was not found or is out of date. Reloading..."))
            ' FillTablesFromFile is called with the path in either case; building nodes below is
            ' guarded by a second existence check after regeneration.
            GenerateUploadData(BOMPartRev, Quantity, Job, DateDue)
        End If

        FillTablesFromFile(sFileName)

        If FileExists(sFileName, Nothing) Then

            Try
                RaiseEvent Update(Me, New BOMUpdateEventArgs("Loading " & BOMPartRev.Trim, "Loading comparison data..."))
                ' True sends values into PropertiesBOM and builds _parentNode from the suffix-0
                ' header line.
                LoadNodesFromTables(_dtHLinesBOM, _dtOLinesBOM, True)
                ' Taken from the top-level node before every node is given it; empty when it has
                ' no location.
                _sLocation = If(_parentNode.PropertiesBOM.ContainsKey(FieldCols.Location), _parentNode.PropertiesBOM(FieldCols.Location), "")
                ' Every node with BOM properties gets the top node's location, overwriting any it
                ' had; nodes without BOM properties are skipped.
                For Each thisNode As BOMNode In Nodes
                    If thisNode.PropertiesBOM IsNot Nothing Then
                        If thisNode.PropertiesBOM.ContainsKey(FieldCols.Location) Then
                            thisNode.PropertiesBOM(FieldCols.Location) = BOMLocation
                        Else
                            thisNode.PropertiesBOM.Add(FieldCols.Location, BOMLocation)
                        End If
                    End If
                Next
                ' Recorded only when nodes were built, so FileNameAndPath stays Nothing if the
                ' cache file never appeared.
                _sFileNameAndPath = sFileName
            Catch ex As Exception
                Throw ex
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Walks BOM_MSTR breadth-first from the given part through every child part and tracks the
    ''' latest change timestamp on any component row. Returns True when that timestamp is later than
    ''' the cache file's write time. lParts holds visited parts and qParts pending ones, so each
    ''' part is queried once and a self-referencing structure still ends.
    ''' </summary>
    Private Function GetNeedsCoreUpdate(ByVal dCreate As Date, ByVal BOMPartRev As String) As Boolean

        Dim dMostRecentChange As New Date
        Dim lParts As New List(Of String)
        Dim qParts As New Queue(Of String)
        qParts.Enqueue(BOMPartRev)
        Do
            Dim partRev As String = qParts.Dequeue
            lParts.Add(partRev)
            ' One query per distinct part; the part is embedded as a literal with single quotes
            ' doubled.
            Dim dt As DataTable =
                daCon.GetData(
                    $"select PART, DATE_LAST_CHG, TIME_LAST_CHG from BOM_MSTR where PARENT='{partRev.Replace("'", "''")}';")

            For Each row As DataRow In dt.Rows
                Dim dRowLastChange As Date
                ' The date and time columns are concatenated and parsed as yyyyMMddHHmmssff. A
                ' value that fails to parse leaves dRowLastChange at Date.MinValue, which never
                ' beats the running maximum, so such rows never trigger a reload.
                Date.TryParseExact(row("DATE_LAST_CHG") + row("TIME_LAST_CHG"), "yyyyMMddHHmmssff", Nothing,
                                   DateTimeStyles.None, dRowLastChange)
                If dRowLastChange > dMostRecentChange Then
                    dMostRecentChange = dRowLastChange
                End If
                ' Blank child parts are never queued.
                If Not qParts.Contains(row("PART")) AndAlso Not lParts.Contains(row("PART")) AndAlso _
                    row("PART").ToString.Trim <> "" Then
                    qParts.Enqueue(row("PART"))
                End If
            Next
        Loop Until qParts.Count = 0

        ' With no component rows the maximum stays Date.MinValue and the result is False, so a
        ' leaf part's cache is always reused.
        Return dMostRecentChange > dCreate

    End Function

    ''' <summary>
    ''' Turns the header and operation tables into BOMNodes and indexes them through AddRow; with
    ''' IsBOM True, values go into PropertiesBOM and the top node is built. Operation lines are
    ''' added before non-zero-suffix header lines, so when both share the same four keys the header
    ''' line is the one kept.
    ''' </summary>
    Private Sub LoadNodesFromTables(ByVal HLineTable As DataTable, ByVal OLineTable As DataTable, ByVal IsBOM As Boolean)

        'nodes is dictionary of only one node per part/rev (unique BOM as key, BOMNodeTree as value)
        'However, it is important to note that many nodes could relate to the same part/rev.

        _dictBOMNodes = New Dictionary(Of String, Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of Integer, BOMNode))))
        ' Keeps the first quantity seen for each suffix.
        Dim suffixQtyDictionary As New Dictionary(Of Integer, Double)

        Dim parentRow As DataRow
        For Each row As DataRow In HLineTable.Rows
            ' The suffix-0 header row is the job itself, and if several exist the last one wins;
            ' with IsBOM False the location also comes from it.
            If Integer.Parse(row("Suffix")) = 0 Then
                parentRow = row
                If Not IsBOM Then
                    _sLocation = row("Location")
                End If
            End If
            If Not suffixQtyDictionary.ContainsKey(Integer.Parse(row("Suffix"))) Then
                suffixQtyDictionary.Add(Integer.Parse(row("Suffix")), Double.Parse(row("Quantity")))
            End If
        Next

        If IsBOM Then
            ' The top node receives every column of the suffix-0 header row, so that row must have
            ' been found above.
            _parentNode = New BOMNode(Me) With {.PropertiesBOM = New Dictionary(Of FieldCols, Object)}
            For Each field As DataColumn In parentRow.Table.Columns
                FillFieldValue(_parentNode, BOMFields.GetFieldByString(field.ColumnName), parentRow(field).ToString, IsBOM)
            Next
            'Add the top level fields to the relationship table so the tree will load properly (level 0 with parent "" and sequence 0)
            FillFieldValue(_parentNode, BOMFields.Fields(FieldCols.Sequence), "0", IsBOM)
            FillFieldValue(_parentNode, BOMFields.Fields(FieldCols.Parent), "", IsBOM)
            FillFieldValue(_parentNode, BOMFields.Fields(FieldCols.LMO), "M", IsBOM)
            _parentNode.ValidateRowBOM()
            AddRow(_parentNode)
            _parentNode.IsBOMParent = True
        End If

        For Each row As DataRow In OLineTable.Rows

            ' Sequences of 995000 and above are left out, matching the SEQ < '995000' filter on
            ' the work-order query in LoadWOData.
            If Integer.Parse(row("Sequence")) < 995000 Then
                Dim thisRow As New BOMNode(Me) With {.PropertiesBOM = New Dictionary(Of FieldCols, Object)}
                For Each field As DataColumn In row.Table.Columns
                    FillFieldValue(thisRow, BOMFields.GetFieldByString(field.ColumnName), row(field).ToString, IsBOM)
                Next
                thisRow.ValidateRowBOM()

                AddRow(thisRow)

            End If

        Next

        For Each row As DataRow In HLineTable.Rows

            ' The suffix-0 header already became _parentNode, so only sub-job headers become child
            ' nodes here.
            If Integer.Parse(row("Sequence")) < 995000 AndAlso Integer.Parse(row("Suffix")) <> 0 Then
                Dim thisRow As New BOMNode(Me) With {.PropertiesBOM = New Dictionary(Of FieldCols, Object)}
                For Each field As DataColumn In row.Table.Columns
                    FillFieldValue(thisRow, BOMFields.GetFieldByString(field.ColumnName), row(field).ToString, IsBOM)
                Next
                thisRow.ValidateRowBOM()

                AddRow(thisRow)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Converts one raw text value to the field's declared type and stores it under the field code
    ''' in PropertiesBOM (IsBOM) or PropertiesWO, creating that dictionary if needed. Empty input
    ''' falls back to the field's DefaultValue, as does non-numeric text for numbers and non-date
    ''' text for dates. E.g. "12a" for an Integer field stores DefaultValue, and "3.5" for a Double
    ''' stores 3.5.
    ''' </summary>
    Private Sub FillFieldValue(ByVal ThisRow As BOMNode, ByVal ThisField As BOMField, ByVal sPairVal As String, ByVal IsBOM As Boolean)

        Dim fromLine As Dictionary(Of FieldCols, Object)

        If IsBOM Then
            If ThisRow.PropertiesBOM Is Nothing Then
                ThisRow.PropertiesBOM = New Dictionary(Of FieldCols, Object)
            End If
            fromLine = ThisRow.PropertiesBOM
        Else
            If ThisRow.PropertiesWO Is Nothing Then
                ThisRow.PropertiesWO = New Dictionary(Of FieldCols, Object)
            End If
            fromLine = ThisRow.PropertiesWO
        End If

        If Not fromLine.ContainsKey(ThisField.FieldCode) Then
            fromLine.Add(ThisField.FieldCode, Nothing)
        End If

        Select Case ThisField.Type
            Case GetType(String)
                fromLine.Item(ThisField.FieldCode) =
                    If(IsNullOrNothing(sPairVal), ThisField.DefaultValue, Truncate(sPairVal, ThisField.MaxLength))
                ' The string is cut to the field's MaxLength before trimming, so spaces left
                ' inside the limit are removed after the cut.
                fromLine.Item(ThisField.FieldCode) = fromLine.Item(ThisField.FieldCode).Trim
            Case GetType(Char)
                fromLine.Item(ThisField.FieldCode) =
                    If(IsNullOrNothing(sPairVal), ThisField.DefaultValue, sPairVal.Chars(0))
            Case GetType(Integer)
                fromLine.Item(ThisField.FieldCode) =
                    If(IsNullOrNothing(sPairVal) OrElse Not IsNumeric(sPairVal), ThisField.DefaultValue, Integer.Parse(sPairVal))
            Case GetType(Double)
                fromLine.Item(ThisField.FieldCode) =
                    If(IsNullOrNothing(sPairVal) OrElse Not IsNumeric(sPairVal), ThisField.DefaultValue, Double.Parse(sPairVal))
            Case GetType(Date), GetType(DateTime)
                fromLine.Item(ThisField.FieldCode) =
                    If(IsNullOrNothing(sPairVal) OrElse Not IsDate(sPairVal), ThisField.DefaultValue, Date.Parse(sPairVal))
            ' Types without a case keep the raw text.
            Case Else
                fromLine.Item(ThisField.FieldCode) = sPairVal
        End Select

    End Sub

    ''' <summary>
    ''' Keys come from the node's preferred properties, so a WO-only node is indexed by its WO
    ''' values. Missing levels are created on demand. A node with the same part, parent, sequence
    ''' and suffix as an existing entry replaces it; e.g. two operation lines for part X under
    ''' parent P at sequence 10, suffix 0 leave only the later one.
    ''' </summary>
    Private Sub AddRow(ByVal ThisRow As BOMNode)

        Dim rowDict = ThisRow.PropertiesPreferred

        If Not _dictBOMNodes.ContainsKey(rowDict(FieldCols.PartNo)) Then
            _dictBOMNodes.Add(rowDict(FieldCols.PartNo),
                              New Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of Integer, BOMNode))))
        End If
        If Not _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).ContainsKey(rowDict(FieldCols.Parent)) Then
            _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).Add(rowDict(FieldCols.Parent),
                                                              New Dictionary(Of Integer, Dictionary(Of Integer, BOMNode)
                                                                  ))
        End If
        If Not _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).Item(rowDict(FieldCols.Parent)).ContainsKey(
            rowDict(FieldCols.Sequence)) Then
            _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).Item(rowDict(FieldCols.Parent)).Add(
                rowDict(FieldCols.Sequence), New Dictionary(Of Integer, BOMNode))
        End If
        If Not _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).Item(rowDict(FieldCols.Parent)).Item(
            rowDict(FieldCols.Sequence)).ContainsKey(rowDict(FieldCols.Suffix)) Then
            _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).Item(rowDict(FieldCols.Parent)).Item(
                rowDict(FieldCols.Sequence)).Add(rowDict(FieldCols.Suffix), ThisRow)
        Else
            _dictBOMNodes.Item(rowDict(FieldCols.PartNo)).Item(rowDict(FieldCols.Parent)).Item(
                rowDict(FieldCols.Sequence)).Item(rowDict(FieldCols.Suffix)) = ThisRow
        End If


    End Sub

    ''' <summary>
    ''' Builds the tree recursively by scanning the whole index for nodes whose parent part equals
    ''' this node's part. A candidate qualifies when it is a header line of any suffix or shares the
    ''' parent's suffix, so sub-job headers attach across suffixes while operation lines stay within
    ''' theirs. lRefParts is a fresh copy of the ancestor chain per call, so only a part that is its
    ''' own ancestor is rejected. When a parent part occurs at several places, the same node object
    ''' is added under each.
    ''' </summary>
    Private Sub AttachChildren(ByVal parentNode As BOMNode, ByVal parentID As Integer,
                               Optional ByVal lHeritage As List(Of String) = Nothing)

        RaiseEvent Update(Me, New BOMUpdateEventArgs("Loading " & BOMName, "Building Tree..."))

        Dim lRefParts As New List(Of String) 'To watch for recursive definitions.....
        If lHeritage IsNot Nothing Then
            lRefParts.AddRange(lHeritage)
        End If

        Dim parentDictionary = parentNode.PropertiesPreferred

        ' Registers the node for the default Node property; a node reached more than once is
        ' registered once.
        If Not _nodes.ContainsKey(parentNode.NodeID) Then
            _nodes.Add(parentNode.NodeID, parentNode)
        End If

        lRefParts.Add(parentDictionary(FieldCols.PartNo))

        ' Example: the top node gives a chain length of 1 and a level of 2; each generation below
        ' adds one.
        If lRefParts.Count + 1 > Me._maxLevel Then
            Me._maxLevel = lRefParts.Count + 1
        End If

        ' Each call scans every indexed node, so the work grows with the node count times the
        ' number of tree positions.
        For iCounter As Integer = 0 To _dictBOMNodes.Count - 1

            Dim dictParents As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of Integer, BOMNode))) = _dictBOMNodes.Values(iCounter)

            For Each dictSequences As Dictionary(Of Integer, Dictionary(Of Integer, BOMNode)) In dictParents.Values
                For Each dictSuffixes As Dictionary(Of Integer, BOMNode) In dictSequences.Values
                    For Each descendantNode As BOMNode In dictSuffixes.Values

                        If descendantNode Is parentNode Then
                            Continue For
                        End If

                        Dim candidateChildDictionary As Dictionary(Of BOMHelper.FieldCols, Object) =
                                descendantNode.PropertiesPreferred
                        If candidateChildDictionary(FieldCols.Parent) <> "" AndAlso
                            candidateChildDictionary(FieldCols.Parent) = parentDictionary(FieldCols.PartNo) AndAlso
                            (candidateChildDictionary(FieldCols.LineType) = "H" OrElse
                             candidateChildDictionary(FieldCols.Suffix) = parentDictionary(FieldCols.Suffix)) Then
                            ' Throws instead of recursing without end when a part appears among
                            ' its own ancestors.
                            If lRefParts.Contains(candidateChildDictionary(FieldCols.PartNo)) Then
                                Throw _
                                    New _
                                    Exception(
                                        "The part " & candidateChildDictionary(FieldCols.PartNo) &
                                        " is a descendent of itself. The file will not load.")
                            End If
                            parentNode.Children.Add(descendantNode)
                            AttachChildren(descendantNode, descendantNode(parentID), lRefParts)
                        End If

                    Next
                Next
            Next


        Next

        ' Children are ordered by BomLineComparer once all of them are attached.
        parentNode.Children.Sort(New BomLineComparer)

    End Sub

    ''' <summary>
    ''' Pairs work-order lines with the tree. For each node that has WO properties, it takes the WO
    ''' rows whose ParentPart is this node's part and that are header lines or share its suffix. It
    ''' matches them to BOM children of the same part, and leftover rows become WO-only child nodes.
    ''' It descends only below nodes with WO properties, so BOM branches without a matching job line
    ''' are not visited.
    ''' </summary>
    Private Sub AssociateWO(ByVal parentNode As BOMNode, ByVal parentID As Integer,
                            Optional ByVal lHeritage As List(Of String) = Nothing)

        ' The top node's WO properties were filled from the job header in LoadWOData; its part,
        ' location, sequence 0 and LMO are set to the BOM values so both sides match at the root.
        If parentNode.IsBOMParent Then
            If Not parentNode.PropertiesWO.ContainsKey(FieldCols.PartNo) Then
                parentNode.PropertiesWO.Add(FieldCols.PartNo, parentNode.PropertiesBOM(FieldCols.PartNo))
            Else
                parentNode.PropertiesWO(FieldCols.PartNo) = parentNode.PropertiesBOM(FieldCols.PartNo)
            End If
            If Not parentNode.PropertiesWO.ContainsKey(FieldCols.Location) Then
                parentNode.PropertiesWO.Add(FieldCols.Location, BOMLocation)
            Else
                parentNode.PropertiesWO(FieldCols.Location) = BOMLocation
            End If
            If Not parentNode.PropertiesWO.ContainsKey(FieldCols.Sequence) Then
                parentNode.PropertiesWO.Add(FieldCols.Sequence, 0)
            Else
                parentNode.PropertiesWO(FieldCols.Sequence) = 0
            End If
            If Not parentNode.PropertiesWO.ContainsKey(FieldCols.LMO) Then
                parentNode.PropertiesWO.Add(FieldCols.LMO, parentNode.PropertiesBOM(FieldCols.LMO))
            Else
                parentNode.PropertiesWO(FieldCols.LMO) = parentNode.PropertiesBOM(FieldCols.LMO)
            End If
            parentNode.LoadDBValues()
        End If

        If parentNode.PropertiesWO Is Nothing Then Exit Sub

        Dim lRefParts As New List(Of String) 'To watch for recursive definitions.....
        If lHeritage IsNot Nothing Then
            lRefParts.AddRange(lHeritage)
        End If

        Dim parentDictionary As Dictionary(Of BOMHelper.FieldCols, Object) = parentNode.PropertiesPreferred

        If Not _nodes.ContainsKey(parentNode.NodeID) Then
            _nodes.Add(parentNode.NodeID, parentNode)
        End If

        lRefParts.Add(parentDictionary(FieldCols.PartNo))

        If lRefParts.Count + 1 > _maxLevel Then
            _maxLevel = lRefParts.Count + 1
        End If

        ' Each recursive call overwrites this RowFilter on the shared DefaultView, which is why
        ' every row is consumed by the loop below and recursion happens only after it.
        _dtOLinesWO.DefaultView.RowFilter =
            "ParentPart='" & parentNode.PartRev(BOMNode.Source.Preferred) & "' and (LineType='H' or Suffix=" &
            parentNode.PropertiesWO(FieldCols.Suffix).ToString() & ")"

        Dim listExtraRows As New List(Of DataRow)
        ' Per suffix, the WO sequences already given to a child or recorded as extra; a WO suffix
        ' and sequence pair is assigned at most once.
        Dim dictUsedSeqs As New Dictionary(Of Integer, List(Of Integer))
        For Each row As DataRowView In _dtOLinesWO.DefaultView

            Dim bAdded As Boolean = False
            Dim bSeqCanGoElsewhere As Boolean = False

            ' Example: two BOM children of part X and WO rows for X at sequences 10, 30 and 40
            ' (suffix 0). Sequence 10 goes to the first child. Sequence 30 passes the taken first
            ' child, setting bSeqCanGoElsewhere, and goes to the second. Sequence 40 finds both
            ' taken and becomes a WO-only node.
            For Each child As BOMNode In parentNode.Children

                'We found the part, need to make sure it hasn't already been assigned
                If child.PropertiesBOM(FieldCols.PartNo) = row.Row.Item("PartRev").ToString.Trim Then
                    Dim iSeqWO As Integer =
                            If(IsDBNull(row.Row.Item("Sequence")), 0, Integer.Parse(row.Row.Item("Sequence")))
                    Dim iSfxWO As Integer =
                            If(IsDBNull(row.Row.Item("Suffix")), 0, Integer.Parse(row.Row.Item("Suffix")))

                    If Not dictUsedSeqs.ContainsKey(iSfxWO) Then
                        dictUsedSeqs.Add(iSfxWO, New List(Of Integer))
                    End If

                    ' A child takes a row only while it has no WO data, so once paired it is never
                    ' re-paired by a later row.
                    If child.PropertiesWO Is Nothing AndAlso Not dictUsedSeqs.Item(iSfxWO).Contains(iSeqWO) Then
                        child.PropertiesWO = New Dictionary(Of FieldCols, Object)

                        For Each wocase As DataColumn In row.Row.Table.Columns
                            Dim wofield As BOMField = BOMFields.GetFieldByString(wocase.ColumnName)
                            If wofield IsNot Nothing Then
                                FillFieldValue(child, wofield, row.Row(wocase).ToString, False)
                            End If
                        Next

                        ' WO lines without a location get the BOM's.
                        If Not child.PropertiesWO.ContainsKey(FieldCols.Location) Then
                            child.PropertiesWO.Add(FieldCols.Location, BOMLocation)
                        End If
                        child.LoadDBValues()

                        dictUsedSeqs.Item(iSfxWO).Add(iSeqWO)

                        bAdded = True
                        Exit For
                    ElseIf Not dictUsedSeqs.Item(iSfxWO).Contains(iSeqWO) Then
                        bSeqCanGoElsewhere = True
                    End If

                End If

            Next

            ' Reached when no child has this part, or when every child with it was taken. Such
            ' rows become WO-only nodes below.
            If Not bAdded Then
                If Not bSeqCanGoElsewhere Then
                    listExtraRows.Add(row.Row)
                Else
                    'This part exists more than once in the WO file, more often than in the BOM.
                    If Not dictUsedSeqs.ContainsKey(Integer.Parse(row.Row.Item("Suffix"))) Then
                        dictUsedSeqs.Add(Integer.Parse(row.Row.Item("Suffix")), New List(Of Integer))
                    End If
                    ' Recording its sequence keeps any later row with the same suffix and sequence
                    ' from being assigned; the row itself shows as a WO-only line.
                    dictUsedSeqs.Item(Integer.Parse(row.Row.Item("Suffix"))).Add(Integer.Parse(row.Row.Item("Sequence")))
                    listExtraRows.Add(row.Row)
                End If

            End If
        Next

        For Each thisWOExtra As DataRow In listExtraRows

            Dim newDesc As New BOMNode(Me) With {.PropertiesWO = New Dictionary(Of FieldCols, Object)}

            For Each wocase As DataColumn In thisWOExtra.Table.Columns
                Dim wofield As BOMField = BOMFields.GetFieldByString(wocase.ColumnName)
                If wofield IsNot Nothing Then
                    FillFieldValue(newDesc, wofield, thisWOExtra.Item(wocase).ToString, False)
                End If
            Next

            ' Same ancestor check as AttachChildren, applied to the WO-only node's part.
            If lRefParts.Contains(newDesc.PropertiesWO(FieldCols.PartNo)) Then
                Throw _
                    New _
                    Exception(
                        "The part " & newDesc.PropertiesWO(FieldCols.PartNo) &
                        " is a descendent of itself. The file will not load.")
            End If

            ' Added to the index as well, so Nodes, TotalNumberOfParts and the report include
            ' WO-only lines.
            AddRow(newDesc)
            parentNode.Children.Add(newDesc)

        Next

        parentNode.Children.Sort(New BomLineComparer)

        ' The recursion also covers the new WO-only children, so their own sub-lines are paired.
        For Each child As BOMNode In parentNode.Children
            AssociateWO(child, child(parentID), lRefParts)
        Next

    End Sub

#End Region

#Region "Datatable Methods"

    ''' <summary>
    ''' Rebuilds the grid table from the tree on each call; needs the top node built by Initialize.
    ''' </summary>
    Friend Function InitializeDataTable() As Boolean

        Try
            RaiseEvent Update(Me, New BOMUpdateEventArgs("Loading " & BOMName, "Preparing the UI..."))
            _dtDataTable = GetEmptyDataTable()
            FillDataTable(_dtDataTable)
        Catch ex As Exception
            Throw ex
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Four fixed columns plus four per BOM field: label, BOM value, WO value and a Boolean flag.
    ''' E.g. Quantity gives QuantityLbl, QuantityBOM, QuantityWO and QuantityINV. ID is the primary
    ''' key, so the rows added must carry distinct IDs.
    ''' </summary>
    Private Function GetEmptyDataTable() As DataTable

        Dim dt As New DataTable
        dt.Columns.Add(dtColumns.ID, GetType(Integer))
        dt.Columns.Add(dtColumns.ParentID, GetType(Integer))
        dt.Columns.Add(dtColumns.NodeID, GetType(Integer))
        dt.Columns.Add(dtColumns.PartNo, GetType(String))

        For Each bField As BOMField In BOMFields.Fields.Values
            dt.Columns.Add(bField.FieldCode.ToString & "Lbl", GetType(String))
            dt.Columns.Add(bField.FieldCode.ToString & "BOM", bField.Type)
            dt.Columns.Add(bField.FieldCode.ToString & "WO", bField.Type)
            dt.Columns.Add(bField.FieldCode.ToString & "INV", GetType(Boolean))
        Next

        dt.PrimaryKey = New DataColumn() {dt.Columns.Item(dtColumns.ID)}

        Return dt

    End Function

    Private Sub FillDataTable(ByRef dt As DataTable)

        dt.Rows.Clear()
        AddRowToTable(dt, _parentNode, -1)
        ' The sort names SuffixBOM, SequenceBOM, SuffixWO and SequenceWO, so the Suffix and
        ' Sequence fields must exist in BOMFields for the view to accept it.
        dt.DefaultView.Sort = "SuffixBOM asc, SequenceBOM asc, SuffixWO asc, SequenceWO asc"

    End Sub

    ''' <summary>
    ''' Pre-order walk: a node's row precedes its children's, and each child receives
    ''' nodeToAdd(parentID) as its parent ID; a node attached under several parents is added once
    ''' per place.
    ''' </summary>
    Private Sub AddRowToTable(ByRef dt As DataTable, ByVal nodeToAdd As BOMNode, ByVal parentID As Integer)

        dt.Rows.Add(nodeToAdd.DataRow(parentID))

        For Each child As BOMNode In nodeToAdd.Children
            AddRowToTable(dt, child, nodeToAdd(parentID))
        Next

    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards against disposing twice.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)


        ' Releases the four DataTables on an explicit Dispose; nodes and dictionaries are left to
        ' the garbage collector.
        If Not disposedValue Then
            If disposing Then
                If _dtDataTable IsNot Nothing Then
                    _dtDataTable.Dispose()
                End If
                _dtDataTable = Nothing

                If _dtHLinesBOM IsNot Nothing Then
                    _dtHLinesBOM.Dispose()
                End If
                _dtHLinesBOM = Nothing

                If _dtOLinesBOM IsNot Nothing Then
                    _dtOLinesBOM.Dispose()
                End If
                _dtOLinesBOM = Nothing

                If _dtOLinesWO IsNot Nothing Then
                    _dtOLinesWO.Dispose()
                End If
                _dtOLinesWO = Nothing
            End If

        End If

        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Data Extraction"

    ''' <summary>
    ''' Every column name here must resolve through BOMFields.GetFieldByString, because
    ''' LoadNodesFromTables passes each column to FillFieldValue, which reads the field's FieldCode.
    ''' </summary>
    Private Function GetHLineTable() As DataTable

        Dim tbl As DataTable = New DataTable
        tbl.Columns.Add("Job", GetType(String))
        tbl.Columns.Add("Suffix", GetType(Integer))
        tbl.Columns.Add("Sequence", GetType(Integer))
        tbl.Columns.Add("PartRev", GetType(String))
        tbl.Columns.Add("Description", GetType(String))
        tbl.Columns.Add("LMO", GetType(Char))
        tbl.Columns.Add("Source", GetType(Char))
        tbl.Columns.Add("Quantity", GetType(Double))
        tbl.Columns.Add("UM", GetType(String))
        tbl.Columns.Add("ParentPart", GetType(String))
        tbl.Columns.Add("LineType", GetType(String))

        Return tbl

    End Function

    ''' <summary>
    ''' Same columns as the header table, so LoadNodesFromTables reads both with the same per-column
    ''' loop.
    ''' </summary>
    Private Function GetOLineTable() As DataTable

        Dim tbl As DataTable = New DataTable
        tbl.Columns.Add("Job", GetType(String))
        tbl.Columns.Add("Suffix", GetType(Integer))
        tbl.Columns.Add("Sequence", GetType(Integer))
        tbl.Columns.Add("PartRev", GetType(String))
        tbl.Columns.Add("Description", GetType(String))
        tbl.Columns.Add("LMO", GetType(Char))
        tbl.Columns.Add("Source", GetType(Char))
        tbl.Columns.Add("Quantity", GetType(Double))
        tbl.Columns.Add("UM", GetType(String))
        tbl.Columns.Add("ParentPart", GetType(String))
        tbl.Columns.Add("LineType", GetType(String))

        Return tbl

    End Function

    ''' <summary>
    ''' After splitting on "*!*", token 0 is the line type, 1 the job, 2 the suffix, 3 the part/rev
    ''' and 4 the description. Token 5 is the quantity, 6 the unit and 8 the parent part; token 7 is
    ''' not read. At least 9 tokens are required. Sequence is fixed at 0 and Source is left empty.
    ''' </summary>
    Private Function GetHLine(ByVal sLine As String) As DataRow

        Dim sElements() As String = Split(sLine, "*!*")
        If sElements.Length < 9 Then
            Throw New Exception("H type line '" & sLine & "' does not contain enough tokens.")
        End If

        Dim thisRW As DataRow = _dtHLinesBOM.NewRow
        thisRW.Item("LineType") = sElements(0).Trim
        thisRW.Item("Job") = sElements(1).Trim
        thisRW.Item("Suffix") = Integer.Parse(sElements(2))
        thisRW.Item("Sequence") = 0
        thisRW.Item("PartRev") = Truncate(sElements(3), 20).Trim
        thisRW.Item("Description") = Truncate(sElements(4), 30).Trim
        thisRW.Item("LMO") = "M" 'Always first, so that the update procedures will associate the parent part.
        thisRW.Item("Quantity") = Double.Parse(sElements(5))
        thisRW.Item("UM") = Truncate(sElements(6), 2).Trim
        thisRW.Item("ParentPart") = Truncate(sElements(8), 20).Trim

        Return thisRW

    End Function

    ''' <summary>
    ''' Exactly 11 tokens: 0 type, 1 job, 2 suffix, 3 sequence, 4 part/rev, 5 description, 6 LMO, 7
    ''' source, 8 quantity, 9 unit, 10 parent part. Suffix, sequence and quantity must parse, or
    ''' Integer.Parse and Double.Parse throw.
    ''' </summary>
    Private Function GetOLine(ByVal sLine As String) As DataRow

        Dim sElements() As String = Split(sLine, "*!*")
        If sElements.Length <> 11 Then
            Throw New Exception("O type line '" & sLine & "' does not contain 11 tokens.")
        End If

        Dim thisRW As DataRow = _dtOLinesBOM.NewRow
        thisRW.Item("LineType") = sElements(0).Trim
        thisRW.Item("Job") = sElements(1).Trim
        thisRW.Item("Suffix") = Integer.Parse(sElements(2))
        thisRW.Item("Sequence") = Integer.Parse(sElements(3))
        thisRW.Item("PartRev") = Truncate(sElements(4), 20).Trim
        thisRW.Item("Description") = Truncate(sElements(5), 30).Trim
        ' LMO and Source keep only their first character.
        thisRW.Item("LMO") = Truncate(sElements(6), 1)
        thisRW.Item("Source") = Truncate(sElements(7), 1)
        thisRW.Item("Quantity") = Double.Parse(sElements(8))
        thisRW.Item("UM") = Truncate(sElements(9), 2).Trim
        thisRW.Item("ParentPart") = Truncate(sElements(10), 20).Trim

        Return thisRW

    End Function

    ''' <summary>
    ''' Regeneration goes through Sys100.CallUploader; LoadBOM checks afterwards whether the cache
    ''' file exists.
    ''' </summary>
    Private Sub GenerateUploadData(ByVal BOMPartRev As String, ByVal Quantity As Double, ByVal Job As String,
                                   ByVal DateDue As Date)

        Sys100.CallUploader(uApp.DefaultCoCode, Job, Quantity, DateDue, BOMPartRev)

    End Sub

    ''' <summary>
    ''' Replaces both BOM tables, then classifies each line by its first character: H as a header, O
    ''' as an operation, anything else ignored. Only lines whose LMO is L, M or O are kept; header
    ''' lines always pass because GetHLine sets LMO to M.
    ''' </summary>
    Private Sub FillTablesFromFile(ByVal filePath As String)

        _dtHLinesBOM = GetHLineTable()
        _dtOLinesBOM = GetOLineTable()

        Dim fromData As String = File2String(filePath)
        ' Lines are split on Environment.NewLine, so a file with other line endings arrives as a
        ' single line.
        Dim aLines As String() = Split(fromData, Environment.NewLine)

        For Each sLine As String In aLines
            If sLine.StartsWith("H") Then
                Dim row As DataRow = GetHLine(sLine)
                If row("LMO") = "L" OrElse row("LMO") = "M" OrElse row("LMO") = "O" Then
                    _dtHLinesBOM.Rows.Add(row)
                End If
            ElseIf sLine.StartsWith("O") Then
                Dim row As DataRow = GetOLine(sLine)
                If row("LMO") = "L" OrElse row("LMO") = "M" OrElse row("LMO") = "O" Then
                    _dtOLinesBOM.Rows.Add(row)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads the job headers from the requested suffix upward and the job's operation lines. Each
    ''' header gets a parent part by matching a BOM header line, and the header whose suffix equals
    ''' the requested one fills the top node's WO properties. All headers are then appended to
    ''' _dtOLinesWO as H lines, so AssociateWO can pair them with BOM sub-job nodes.
    ''' </summary>
    Private Sub LoadWOData(ByVal WO As String, ByVal Suffix As String)

        RaiseEvent Update(Me, New BOMUpdateEventArgs("Loading " & BOMName, "Loading Work Order Data..."))
        ' SUFFIX is compared as text. DateDue is rebuilt from DATE_DUE: characters 5 and 6 form
        ' the year, prefixed with 20 when below '78' and with 19 otherwise, followed by characters
        ' 1 to 2 and 3 to 4.
        Dim hHead As DataTable = daCon.GetDataSet(
            "Select JOB_HEADER.Job, Suffix, 0 as Sequence, JOB_HEADER.PART as PartRev, JOB_HEADER.Description, " &
            "'M' as LMO, null as Source,  JOB_HEADER.QTY_ORDER as Quantity, Inventory_Mstr.UM_INVENTORY as UM, '' as Parentpart, " &
            "'H' as LineType, Convert(Case when substring(DATE_DUE,5,2) < '78' Then '20' + substring(DATE_DUE,5,2) Else " &
            "'19' + substring(DATE_DUE,5,2) end + '-' + substring(DATE_DUE,1,2) + '-' + substring(DATE_DUE,3,2), " &
            "SQL_DATE) as DateDue " &
            "from JOB_HEADER left join Inventory_Mstr on Inventory_Mstr.Part=JOB_HEADER.Part and " &
            "Inventory_Mstr.Location=JOB_HEADER.Location where JOB='" & WO?.Replace("'", "''") & "' and SUFFIX >= '" & Suffix?.Replace("'", "''") &
            "' ;").Table

        Dim filteredSuffixes As New List(Of Integer)
        Dim listNoHMatch As New List(Of DataRow)
        ' First pass: a header that matches a BOM header by both part and suffix takes that line's
        ' parent part and claims the suffix.
        For Each row As DataRow In hHead.Rows
            _dtHLinesBOM.DefaultView.RowFilter = "PartRev = '" & row("PartRev") & "' and Suffix = " & row("Suffix").ToString
            If _dtHLinesBOM.DefaultView.Count > 0 Then
                filteredSuffixes.Add(row("Suffix"))
                row("ParentPart") = _dtHLinesBOM.DefaultView(0).Row("ParentPart")
            Else
                listNoHMatch.Add(row)
            End If
        Next
        ' Second pass: a header without an exact match takes the parent part of the first BOM
        ' header of the same part whose suffix is still unclaimed; if none is free, its ParentPart
        ' stays the empty string from the query.
        For Each row As DataRow In listNoHMatch
            _dtHLinesBOM.DefaultView.RowFilter = "PartRev = '" & row("PartRev") & "'"
            For Each hmRow As DataRowView In _dtHLinesBOM.DefaultView
                If Not filteredSuffixes.Contains(hmRow.Row.Item("Suffix")) Then
                    filteredSuffixes.Add(hmRow.Row.Item("Suffix"))
                    row("ParentPart") = hmRow.Row.Item("ParentPart")
                    Exit For
                End If
            Next
        Next

        Dim hrow As DataRow
        ' The requested suffix is compared numerically, so "1" matches "001"; that header must be
        ' among the rows returned, since it fills _parentNode.
        For Each row As DataRow In hHead.Rows
            If Integer.Parse(row.Item("Suffix")) = Integer.Parse(Suffix) Then
                hrow = row
                Exit For
            End If
        Next

        For Each field As DataColumn In hrow.Table.Columns
            FillFieldValue(_parentNode, BOMFields.GetFieldByString(field.ColumnName), hrow(field).ToString, False)
        Next

        ' Operation lines carry the header's part as ParentPart and keep only L, M and O lines
        ' below sequence 995000, the same limits applied to the BOM file.
        _dtOLinesWO = daCon.GetDataSet(
                "Select JOB_OPERATIONS.Job, JOB_OPERATIONS.Suffix, JOB_OPERATIONS.SEQ as Sequence, " &
                "JOB_OPERATIONS.PART as PartRev, JOB_OPERATIONS.Description, JOB_OPERATIONS.LMO, " &
                "(Select Code_Source from Inventory_Mst2 where Part=JOB_OPERATIONS.PART and " &
                "Location=JOB_HEADER.Location) " &
                "as Source, JOB_OPERATIONS.HOURS_ESTIMATED as Quantity, JOB_OPERATIONS.UM, " &
                "JOB_HEADER.Part as ParentPart, " &
                "Cast(0 as bit) as Used, 'O' as LineType " &
                "from JOB_OPERATIONS join JOB_HEADER on JOB_OPERATIONS.Job=JOB_HEADER.Job and " &
                "JOB_HEADER.Suffix=JOB_OPERATIONS.Suffix " &
                "where JOB_OPERATIONS.Job='" & WO?.Replace("'", "''") & "' and (JOB_OPERATIONS.LMO='L' or JOB_OPERATIONS.LMO='M' or JOB_OPERATIONS.LMO='O') and " &
                "JOB_OPERATIONS.SEQ < '995000';").Table

        ' Header rows are copied column by column where _dtOLinesWO has a column of the same name,
        ' so DateDue is dropped and Used is left empty.
        For Each drO As DataRow In hHead.Rows

            Dim row As DataRow = _dtOLinesWO.NewRow
            For Each col As DataColumn In hHead.Columns
                If _dtOLinesWO.Columns.Contains(col.ColumnName) Then
                    row(col.ColumnName) = drO(col)
                End If
            Next
            _dtOLinesWO.Rows.Add(row)

        Next

    End Sub

#End Region

#Region "Reporting"

    ''' <summary>
    ''' Writes one Y_BOM_WO_COMPARE row per node under iRunID and returns the saved set, sorted with
    ''' changed lines first. A placeholder row with LineID -1 is inserted before the rows are built
    ''' and removed afterwards, together with any other LineID -1 rows. Each node costs one
    ''' INVENTORY_MSTR query for on-hand quantity and bin.
    ''' </summary>
    Friend Function PrepareReportTable(iRunID As Integer) As DataSet

        daCon.ExecuteNonQuery(
            "Insert into Y_BOM_WO_COMPARE (RunID, LineID, HasChanges) values(" & iRunID.ToString() & ",-1,0)")
        Dim adapter As Data.Common.DbDataAdapter = Nothing
        Dim ds As DataSet = daCon.GetDataSet("Select top 0 * from Y_BOM_WO_COMPARE order by RunID Desc", adapter)
        Dim iLineID As Integer = 0
        ' LineID numbers the nodes from 0 in the order Nodes returns them.
        For Each thisNode As BOMNode In Me.Nodes

            'We're going to create a row for each node.

            Dim row As DataRow = ds.Table.NewRow
            row("RunID") = iRunID
            row("LineID") = iLineID
            row("HasChanges") = thisNode.HasCompareDifferences
            row("LMO") = thisNode.PropertiesPreferred(FieldCols.LMO)
            ' BOM-only values fall back to 0 or "" for WO-only nodes.
            row("RequiredQty") = If(thisNode.PropertiesBOM IsNot Nothing, thisNode.PropertiesBOM(FieldCols.Quantity), 0)
            row("UM") = thisNode.PropertiesPreferred(FieldCols.UM)
            row("Source") = thisNode.PropertiesPreferred(FieldCols.Source)
            row("Description") = If(thisNode.PropertiesBOM IsNot Nothing, thisNode.PropertiesBOM(FieldCols.Description), "")

            Dim dsInventory As DataSet = daCon.GetDataSet(
                "select QTY_ONHAND, BIN from INVENTORY_MSTR where PART='" & thisNode.PartRev(BOMNode.Source.Preferred)?.Replace("'", "''") &
                "' and LOCATION='" & thisNode.Location(BOMNode.Source.Preferred)?.Replace("'", "''") & "'")
            If dsInventory.Table.Rows.Count > 0 Then
                row("OnHand") = dsInventory.Table.Rows(0)("QTY_ONHAND")
                row("Bin") = dsInventory.Table.Rows(0)("BIN")
            End If

            If thisNode.PropertiesWO IsNot Nothing Then
                row("WOQty") = thisNode.PropertiesWO(FieldCols.Quantity)
                row("WOSfx") = thisNode.PropertiesWO(FieldCols.Suffix)
                row("PO") = If( thisNode.PropertiesWO.ContainsKey(FieldCols.PO),
                    thisNode.PropertiesWO(FieldCols.PO), "")
                row("Sequence") = thisNode.PropertiesWO(FieldCols.Sequence)
                If thisNode.PropertiesWO.ContainsKey(FieldCols.Status) Then
                    ' Status 0 to 3 maps to a PO wording when PO is non-empty and to a job wording
                    ' otherwise, e.g. status 2 with a PO gives "PO In Progress" and without one
                    ' gives "Started"; other values leave Status unset.
                    Select Case thisNode.PropertiesWO(FieldCols.Status)
                        Case 0
                            If row("PO") <> "" Then
                                row("Status") = "No PO"
                            Else
                                row("Status") = "Not Started"
                            End If
                        Case 1
                            If row("PO") <> "" Then
                                row("Status") = "PO Created"
                            Else
                                row("Status") = "Started"
                            End If
                        Case 2
                            If row("PO") <> "" Then
                                row("Status") = "PO In Progress"
                            Else
                                row("Status") = "Started"
                            End If
                        Case 3
                            If row("PO") <> "" Then
                                row("Status") = "PO Received"
                            Else
                                row("Status") = "Started"
                            End If
                    End Select
                End If
            Else
                ' Nodes without WO data show quantity 0 and an empty status.
                row("WOQty") = 0
                row("Status") = ""
            End If

            ds.Table.Rows.Add(row)
            iLineID += 1

        Next
        daCon.ExecuteNonQuery("Delete from Y_BOM_WO_COMPARE where LineID = -1")

        ds.Table.DefaultView.Sort = "HasChanges Desc, LineID Asc"
        ' RunID and LineID form the key from which the update and delete commands are built.
        ds.Table.PrimaryKey = New DataColumn() {ds.Table.Columns("RunID"), ds.Table.Columns("LineID")}
        ds.Table.TableName = "Y_BOM_WO_COMPARE"
        adapter.SetUpdateDeleteCommand(ds, ds.Table.PrimaryKey)
        ds.Update(daCon, adapter)
        ' The extra column is added after the save, so it is not part of the database update.
        ds.Table.Columns.Add("")

        Return ds

    End Function

#End Region

    ''' <summary>
    ''' Names of the fixed grid columns created by GetEmptyDataTable; PartNo maps to the column
    ''' "PartNum".
    ''' </summary>
    Structure dtColumns
        Const ID As String = "ID"
        Const NodeID As String = "NodeID"
        Const PartNo As String = "PartNum"
        Const ParentID As String = "PARENTID"
        Const Blank As String = "colBlank"
    End Structure

End Class
