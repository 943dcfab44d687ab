Imports System.Data.SqlClient
Imports System.ComponentModel


Public Module BOMFields

    Friend Property Fields As New Dictionary(Of BOMHelper.FieldCols, BOMField)
    'A version of fields that is ordered the way we want it to be
    Friend ReadOnly Property SortedFieldList As List(Of BOMField)
        Get
            ' Values.ToList builds a new list, so sorting it never reorders Fields itself, and
            ' each call sorts afresh.
            Dim lst = Fields.Values.ToList
            lst.Sort(New FieldComparer)
            Return lst
        End Get
    End Property

    ''' <summary>
    ''' INitialized the BOM and WO fields for use in all comparison tools
    ''' </summary>
    Friend Sub LoadFields()
        ' Fields.Count is read just before each Add, so the value it supplies runs 0 for PartNo, 1
        ' for Location, 2 for Parent and so on up to 14 for LineType. Moving an Add changes that
        ' value for it and for every field after it.
        Try
            'Part No, displayed because if fields die we need to know what part we are dealing with
            Fields.Add(BOMHelper.FieldCols.PartNo, New BOMField(BOMHelper.FieldCols.PartNo, "Part No.", GetType(String), "[No Name]", True, Fields.Count, BOMField.VisibilityOption.Both, False, False, True, New DatabaseField("JOB_OPERATIONS", "PART", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)}), 20))
            'Where the part is said to be
            Fields.Add(BOMHelper.FieldCols.Location, New BOMField(BOMHelper.FieldCols.Location, "Loc", GetType(String), "", False, Fields.Count, BOMField.VisibilityOption.Neither, False, False, False, New DatabaseField("JOB_HEADER", "LOCATION", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("PART", BOMHelper.FieldCols.PartNo), _
                                        New DatabaseSelectPair("LOCATION", BOMHelper.FieldCols.Location)}), 2))
            'Parent part number, used to establish the relationship heirarchy
            Fields.Add(BOMHelper.FieldCols.Parent, New BOMField(BOMHelper.FieldCols.Parent, "Parent", GetType(String), "", True, Fields.Count, BOMField.VisibilityOption.Neither, False, False, False, New DatabaseField("JOB_HEADER", "PART", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000")}), 20))
            'Job#
            Fields.Add(BOMHelper.FieldCols.Job, New BOMField(BOMHelper.FieldCols.Job, "Job", GetType(String), "", True, Fields.Count, BOMField.VisibilityOption.WO, False, False, False, New DatabaseField("JOB_OPERATIONS", "JOB", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)}), 6))
            'Parent part job suffix
            Fields.Add(BOMHelper.FieldCols.Suffix, New BOMField(BOMHelper.FieldCols.Suffix, "Sfx", GetType(Integer), 0, True, Fields.Count, BOMField.VisibilityOption.WO, False, False, False, New DatabaseField("JOB_OPERATIONS", "SUFFIX", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)}), , DevExpress.Utils.FormatType.Numeric, "000"))
            'Operations sequence number
            Fields.Add(BOMHelper.FieldCols.Sequence, New BOMField(BOMHelper.FieldCols.Sequence, "Seq", GetType(Integer), 0, True, Fields.Count, BOMField.VisibilityOption.WO, True, False, False, New DatabaseField("JOB_OPERATIONS", "SEQ", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)}), , DevExpress.Utils.FormatType.Numeric, "000000"))
            'The sequence description
            Fields.Add(BOMHelper.FieldCols.Description, New BOMField(BOMHelper.FieldCols.Description, "Description", GetType(String), "", False, Fields.Count, BOMField.VisibilityOption.Both, True, False, True, New DatabaseField("JOB_OPERATIONS", "DESCRIPTION", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)}), 30, , , True))
            'LMO, looking for the 'M' to do a purchase order
            Fields.Add(BOMHelper.FieldCols.LMO, New BOMField(BOMHelper.FieldCols.LMO, "LMO", GetType(String), "", True, Fields.Count, BOMField.VisibilityOption.Both, True, False, True, New DatabaseField("JOB_OPERATIONS", "LMO", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)}), 1, DevExpress.Utils.FormatType.Custom, "LMO"))
            'The line quantity
            Fields.Add(BOMHelper.FieldCols.Quantity, New BOMField(BOMHelper.FieldCols.Quantity, "Qty", GetType(Double), 0.0, True, Fields.Count, BOMField.VisibilityOption.Both, True, False, True, New DatabaseField("JOB_OPERATIONS", "HOURS_ESTIMATED", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("SEQ", BOMHelper.FieldCols.Sequence)})))
            'Unit of measure
            Fields.Add(BOMHelper.FieldCols.UM, New BOMField(BOMHelper.FieldCols.UM, "UM", GetType(String), "", True, Fields.Count, BOMField.VisibilityOption.Both, True, False, True, New DatabaseField("JOB_OPERATIONS", "UM", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("JOB", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("SUFFIX", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("PART", BOMHelper.FieldCols.PartNo), _
                                        New DatabaseSelectPair("LOCATION", BOMHelper.FieldCols.Location)}), 2))
            'Source, used to set the purchase order lines
            Fields.Add(BOMHelper.FieldCols.Source, New BOMField(BOMHelper.FieldCols.Source, "Src", GetType(String), "", False, Fields.Count, BOMField.VisibilityOption.Both, True, False, True, New DatabaseField("INVENTORY_MST2", "Code_Source", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("PART", BOMHelper.FieldCols.PartNo), _
                                        New DatabaseSelectPair("LOCATION", BOMHelper.FieldCols.Location)}), 1, DevExpress.Utils.FormatType.Custom, "SOURCE"))
            'Due date, for linking BOM headers to wo headers
            Fields.Add(BOMHelper.FieldCols.DateDue, New BOMField(BOMHelper.FieldCols.DateDue, "Due", GetType(DateTime), New DateTime, False, Fields.Count, BOMField.VisibilityOption.Neither, True, False, False, Nothing))
            'Status, calculated field
            '   0 -> Nothing made
            '   1 -> Some or all purchase order lines exist
            '   2 -> Some purchase order lines received
            '   3 -> All purchase order lines received
            Fields.Add(BOMHelper.FieldCols.Status, New BOMField(BOMHelper.FieldCols.Status, "", GetType(Integer), 0, False, Fields.Count, BOMField.VisibilityOption.WO, False, False, False, New DatabaseField("Job_Operations", "case when (select count(*) as expr from PO_Lines where Job='{{{Job}}}' and Suffix='{{{Suffix}}}' and Sequence='{{{Seq}}}') = 0 then" & vbTab & "case when (select count(1) from JOBS_IN_PROCESS_G where Job='{{{Job}}}' and Suffix='{{{Suffix}}}' and Seq='{{{Seq}}}') > 0 then 3 else 0 end else (select case when Cast(SHIP_DATE_L as Integer) = 0 then 1 else case when QTY_RECEIVED >= QTY_ORDER or FLAG_RECV_CLOSE='Y' then 3 else 2 end end as tmp from PO_Lines where Job='{{{Job}}}' and Suffix='{{{Suffix}}}' and Sequence='{{{Seq}}}') end as Status", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("Job", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("Suffix", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("Seq", BOMHelper.FieldCols.Sequence, "000000")}, False, True), 6))
            'PO, purchase order number the line is ordered on
            Fields.Add(BOMHelper.FieldCols.PO, New BOMField(BOMHelper.FieldCols.PO, "PO", GetType(String), "", False, Fields.Count, BOMField.VisibilityOption.WO, False, False, False, New DatabaseField("PO_LINES", "PURCHASE_ORDER", New List(Of DatabaseSelectPair) From {New DatabaseSelectPair("Job", BOMHelper.FieldCols.Job), _
                                        New DatabaseSelectPair("Suffix", BOMHelper.FieldCols.Suffix, "000"), _
                                        New DatabaseSelectPair("Sequence", BOMHelper.FieldCols.Sequence, "000000")}), 6))
            'LineType, representing that this is the header. Serves no viewable purpose
            Fields.Add(BOMHelper.FieldCols.LineType, New BOMField(BOMHelper.FieldCols.LineType, "HO", GetType(String), "H", False, Fields.Count, BOMField.VisibilityOption.Neither, False, False, False, Nothing, 1))
        Catch ex As Exception
            'Something really went wrong
        End Try


    End Sub

    ''' <summary>
    ''' Returns a field from a given name
    ''' </summary>
    ''' <param name="name">Name of the field to find</param>
    ''' <returns>The field that matches on name, nothing if there is no matching names</returns>
    Friend Function GetFieldByString(name As String) As BOMField
        Dim fieldcode As BOMHelper.FieldCols = GetFieldCode(name)
        ' -1 is the not-found value returned by GetFieldCode.
        If fieldcode = -1 Then
            Return Nothing
        Else
            ' LoadFields must have run first. A recognized name whose field is not in Fields makes
            ' the indexer throw KeyNotFoundException instead of returning Nothing.
            Return Fields(fieldcode)
        End If
    End Function

    ''' <summary>
    ''' Converts a string into its corresponding field column enum
    ''' </summary>
    ''' <param name="name">Strng to convert into a FieldCols value</param>
    ''' <returns>-1 if the field name does not exist as a FieldCols, or the corresponding enum</returns>
    Friend Function GetFieldCode(name As String) As BOMHelper.FieldCols
        ' EndsWith here is case-sensitive, and a null name throws. WO is stripped before BOM, so
        ' "QtyBOMWO" becomes "Qty", but "QtyWOBOM" only loses "BOM" and stays "QtyWO", which
        ' matches no case below. A name that is just "WO" is kept whole.
        If name.EndsWith("WO") AndAlso name <> "WO" Then
            name = name.Substring(0, name.Length - 2)
        End If
        If name.EndsWith("BOM") Then
            name = name.Substring(0, name.Length - 3)
        End If
        ' Case labels must be lowercase, since the cleaned name is lowercased before matching.
        Select Case M_Main.MakeAlphaNumeric(name).ToLower
            Case "partno", "partnum", "partnumber", "partrev"
                Return BOMHelper.FieldCols.PartNo
            Case "sequence", "seq"
                Return BOMHelper.FieldCols.Sequence
            Case "description", "desc"
                Return BOMHelper.FieldCols.Description
            Case "source", "src"
                Return BOMHelper.FieldCols.Source
            Case "unitofmeasure", "um", "unit", "unitofmeas"
                Return BOMHelper.FieldCols.UM
            Case "quantity", "qty", "count"
                Return BOMHelper.FieldCols.Quantity
            Case "parent", "parentpart"
                Return BOMHelper.FieldCols.Parent
            Case "location", "loc"
                Return BOMHelper.FieldCols.Location
            Case "job", "wo", "workorder"
                Return BOMHelper.FieldCols.Job
            Case "lmo"
                Return BOMHelper.FieldCols.LMO
            Case "suffix", "sfx", "wosfx", "jobsfx", "wosuffix", "jobsuffix"
                Return BOMHelper.FieldCols.Suffix
            ' "date" alone maps to DateDue, so any column named just Date is taken as the due
            ' date.
            Case "duedate", "datedue", "due", "itempromisedate", "itempromisedt", "date"
                Return BOMHelper.FieldCols.DateDue
            Case "po", "order", "purchase", "purchaseorder"
                Return BOMHelper.FieldCols.PO
            Case "status"
                Return BOMHelper.FieldCols.Status
            ' "ho" matches the LineType caption, so the caption maps back to its own field.
            Case "type", "linetype", "ho"
                Return BOMHelper.FieldCols.LineType
            Case Else
                ' GetFieldByString turns this -1 into Nothing.
                Return -1
        End Select
    End Function
End Module
