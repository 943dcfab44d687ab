' Stand-in for the ERP's job-stream runner <ERP>\Bin\GSSTASK.exe, which Sys100.RunCOBOLProgramSYS100
' starts as `GSSTASK.exe "<jobstream>"`. PROGRAM001::BMJ501 (the BOM uploader) is served for real: it
' explodes the assembly's multi-level BOM from the company database into the BOM cache file
' FILESDIR\<part><qty><yyyyMMdd>.TMP that BOM.LoadBOM reads (H and O lines, BOM.vb:914-994).
' PUR064GH (purchase order screen) and JB0010GI (work order screen) cannot be had here: the request
' is written to standard output and to GSSTEMP\GSSTASK.log.
Module Program

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Function Main(ByVal args As String()) As Integer
        Dim jobstream As String = String.Join(" ", args).Trim.Trim(""""c)
        LoadLibrariesBesideExe()
        Try
            Dim js = ReadKeyFile(jobstream)
            Dim prog As String = GetKey(js, "PROGRAM001").Trim.ToUpperInvariant
            LogLine("GSSTASK", "jobstream " & jobstream & " program " & prog)
            Select Case prog
                Case "BMJ501"
                    Dim file As String = RunBMJ501(js)
                    Console.WriteLine("BMJ501: wrote " & file)
                    LogLine("GSSTASK", "BMJ501 wrote " & file)
                Case "PUR064GH"
                    Say("PUR064GH: open purchase order " & GetKey(js, "PO").Trim & " in mode " &
                        ModeText(GetKey(js, "MODE")) & " for company " & GetKey(js, "CMPNY").Trim)
                Case "JB0010GI"
                    Say("JB0010GI: open work order " & GetKey(js, "WORK-ORDER").Trim & "-" & GetKey(js, "WO-SUFFIX").Trim &
                        " in mode " & ModeText(GetKey(js, "SWITCH")) & " for company " & GetKey(js, "CMPNY").Trim &
                        ", order line " & GetKey(js, "ORDER-LINE").Trim)
                Case Else
                    Say("GSSTASK: program '" & prog & "' is not available here")
                    Return 2
            End Select
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("GSSTASK: " & ex.Message)
            LogLine("GSSTASK", "error on " & jobstream & ": " & ex.ToString)
            Return 1
        End Try
    End Function

    Private Sub Say(ByVal text As String)
        Console.WriteLine(text)
        LogLine("GSSTASK", text)
    End Sub

    Private Function ModeText(ByVal mode As String) As String
        Select Case mode.Trim.ToUpperInvariant
            Case "O" : Return "O (change)"
            Case "V" : Return "V (view only)"
            Case Else : Return mode.Trim
        End Select
    End Function

    ''' <summary>
    ''' BMJ501: PASS-WORKORDER, PASS-QUANTITY (00000000.000000), PASS2-DUE-DATE (MMddyy) and
    ''' PASS2-PARTNO (20 characters) select the BOM and name the cache file. Returns the file written.
    ''' </summary>
    Private Function RunBMJ501(ByVal js As List(Of String())) As String
        Dim job As String = GetKey(js, "PASS-WORKORDER").Trim
        Dim qty As Double = Double.Parse(GetKey(js, "PASS-QUANTITY").Trim, Inv)
        Dim due As String = GetKey(js, "PASS2-DUE-DATE").Trim
        Dim part As String = GetKey(js, "PASS2-PARTNO").Trim
        ' Two-digit years below 78 are 20xx, as the program's own DATE_DUE conversion (BOM.vb:1007).
        Dim yy As Integer = CInt(due.Substring(4, 2))
        Dim dueDate As New Date(If(yy < 78, 2000, 1900) + yy, CInt(due.Substring(0, 2)), CInt(due.Substring(2, 2)))

        ' Same name as BOM.LoadBOM (BOM.vb:282).
        Dim dir As String = LocalPath(GetKey(js, "FILESDIR").Trim)
        Directory.CreateDirectory(dir)
        Dim fileName As String = Path.Combine(dir, part.PadRight(20).Replace(" ", "_") &
                                              qty.ToString("00000000.000000", Inv) & dueDate.ToString("yyyyMMdd", Inv) & ".TMP")

        Dim lines As New List(Of String)
        Using con = OpenCompanyDb(GetKey(js, "COMPANYCODE").Trim)
            ' The job's location, else any location the part is stocked at.
            Dim loc As String = ""
            Dim dt = Query(con, "select LOCATION from JOB_HEADER where (JOB=@p0 or JOB=lpad(@p0,6,'0')) and SUFFIX='000'", job)
            If dt.Rows.Count = 0 Then dt = Query(con, "select LOCATION from INVENTORY_MSTR where PART=@p0 order by LOCATION", part)
            If dt.Rows.Count > 0 Then loc = dt.Rows(0)(0).ToString.Trim

            Dim um = Query(con, "select UM_INVENTORY from INVENTORY_MSTR where PART=@p0 and LOCATION=@p1", part, loc)
            lines.Add(HLine(job, 0, part, Describe(con, part, loc), qty,
                            If(um.Rows.Count > 0, um.Rows(0)(0).ToString, ""), ""))
            Dim nextSuffix As Integer = 1
            Explode(con, loc, job, part, 0, qty, New List(Of String) From {part}, nextSuffix, lines)
        End Using

        Dim tmp As String = fileName & ".part"
        File.WriteAllText(tmp, String.Join(vbCrLf, lines) & vbCrLf)
        If File.Exists(fileName) Then File.Delete(fileName)
        File.Move(tmp, fileName)
        Return fileName
    End Function

    ''' <summary>
    ''' Writes the lines of one BOM level, in SEQUENCE_BOM order, with total quantities
    ''' (QTY_PER times the parent's quantity). A line whose part has a BOM of its own becomes a
    ''' sub-assembly: the next suffix, an H line, and its own lines under that suffix.
    ''' </summary>
    Private Sub Explode(ByVal con As NpgsqlConnection, ByVal loc As String, ByVal job As String, ByVal parent As String,
                        ByVal suffix As Integer, ByVal parentQty As Double, ByVal ancestors As List(Of String),
                        ByRef nextSuffix As Integer, ByVal lines As List(Of String))
        Dim rows = Query(con, "select b.SEQUENCE_BOM, b.PART, b.QTY_PER, b.UM, b.LMO, " &
                         "(select count(*) from BOM_MSTR s where s.PARENT=b.PART and s.SEQUENCE_BOM='0000') as HAS_BOM, " &
                         "(select CODE_SOURCE from INVENTORY_MST2 i where i.PART=b.PART and i.LOCATION=@p1) as SOURCE " &
                         "from BOM_MSTR b where b.PARENT=@p0 and b.SEQUENCE_BOM<>'0000' and trim(b.PART)<>'' " &
                         "order by b.SEQUENCE_BOM", parent, loc)
        For Each r As DataRow In rows.Rows
            Dim part As String = r("PART").ToString.Trim
            Dim qty As Double = Convert.ToDouble(r("QTY_PER")) * parentQty
            Dim um As String = r("UM").ToString.Trim
            If CLng(r("HAS_BOM")) > 0 AndAlso Not ancestors.Contains(part) Then
                Dim sfx As Integer = nextSuffix
                nextSuffix += 1
                lines.Add(HLine(job, sfx, part, Describe(con, part, loc), qty, um, parent))
                Explode(con, loc, job, part, sfx, qty, New List(Of String)(ancestors) From {part}, nextSuffix, lines)
            Else
                ' LMO and Source land in Char columns (BOM.vb:953-954), which refuse an empty string: a
                ' blank one-character field is written as a space, as a fixed-width record has it.
                lines.Add(String.Join("*!*", "O", job, suffix.ToString(Inv), CInt(r("SEQUENCE_BOM")).ToString(Inv), part,
                                      Describe(con, part, loc), r("LMO").ToString.Trim.PadRight(1),
                                      r("SOURCE").ToString.Trim.PadRight(1), Num(qty), um, parent))
            End If
        Next
    End Sub

    ''' <summary>H*!*job*!*suffix*!*part*!*description*!*qty*!*UM*!*(unused)*!*parent (BOM.vb:914-935).</summary>
    Private Function HLine(ByVal job As String, ByVal sfx As Integer, ByVal part As String, ByVal descr As String,
                           ByVal qty As Double, ByVal um As String, ByVal parent As String) As String
        Return String.Join("*!*", "H", job, sfx.ToString(Inv), part, descr, Num(qty), um.Trim, "", parent)
    End Function

    Private Function Num(ByVal d As Double) As String
        Return Math.Round(d, 6).ToString("0.######", Inv)
    End Function

    ''' <summary>INVENTORY_MSTR description at the location, else BOM_ENG's, else "".</summary>
    Private Function Describe(ByVal con As NpgsqlConnection, ByVal part As String, ByVal loc As String) As String
        Dim dt = Query(con, "select coalesce((select DESCRIPTION from INVENTORY_MSTR where PART=@p0 and LOCATION=@p1), " &
                       "(select DESCRIPTION from BOM_ENG where PART=@p0), '')", part, loc)
        ' The separator cannot appear inside a field.
        Return dt.Rows(0)(0).ToString.Trim.Replace("*!*", " ")
    End Function

End Module
