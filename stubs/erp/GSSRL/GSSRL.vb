' Stand-in for the ERP's report runner <ERP>\PLUGINS\GSSRL.exe, which M_BIR.RunReportlauncherPreProc
' starts as `Shell("""GSSRL.exe"" ""<GABBICALL launch file>""")` (M_BIR.vb:96-218). The real runner renders a
' BIR report (here BOMWOCOMPARE_4849.rpt); this one reads the launch file (COMPANYCODE, REPORTID,
' PARAM::RUNID, PARAM::ONLYCHANGES) and writes the Y_BOM_WO_COMPARE rows of that run - only the
' changed lines (HasChanges <> 0) when ONLYCHANGES is 1 - as a plain text report <launch file>.txt.
Module Program

    Function Main(ByVal args As String()) As Integer
        ' The launch file is the one argument.
        Dim launchFile As String = LocalPath(args(0))
        LoadLibrariesBesideExe()
        Try
            Dim lf = ReadKeyFile(launchFile)
            ' PARAM lines are "PARAM::<name>*!*<value>" (M_BIR.vb:168-183).
            Dim params As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each e As String() In lf
                Dim i As Integer = e(1).IndexOf("*!*")
                If e(0) = "PARAM" AndAlso i > 0 AndAlso Not params.ContainsKey(e(1).Substring(0, i)) Then
                    params.Add(e(1).Substring(0, i), e(1).Substring(i + 3).Trim)
                End If
            Next
            Dim runID As Integer = CInt(params("RUNID"))
            Dim onlyChanges As Boolean = params.ContainsKey("ONLYCHANGES") AndAlso params("ONLYCHANGES") = "1"
            Dim coCode As String = GetKey(lf, "COMPANYCODE").Trim

            Dim rows As DataTable = ReadRun(coCode, runID, onlyChanges)

            Dim sb As New Text.StringBuilder
            sb.AppendLine("BOM to Work Order compare - report " & GetKey(lf, "REPORTID").Trim &
                          ", BI run " & GetKey(lf, "BIRUNID").Trim.TrimStart("0"c))
            sb.AppendLine("Company " & coCode & ", run " & runID & ", " &
                          If(onlyChanges, "changed lines only", "all lines") & ", printed " &
                          Now.ToString("yyyy-MM-dd HH:mm:ss") & " for " & GetKey(lf, "USER").Trim)
            sb.AppendLine()
            AppendTable(sb, rows)
            sb.AppendLine()
            sb.AppendLine(rows.Rows.Count & " line(s)")

            Dim report As String = launchFile & ".txt"
            File.WriteAllText(report, sb.ToString)
            Console.WriteLine("GSSRL: wrote " & report)
            LogLine("GSSRL", "launch file " & launchFile & " -> " & report & " (" & rows.Rows.Count & " lines)")
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("GSSRL: " & ex.Message)
            LogLine("GSSRL", "error on " & launchFile & ": " & ex.ToString)
            Return 1
        End Try
    End Function

    ''' <summary>The run's rows in LINEID order (kept out of Main: see LoadLibrariesBesideExe).</summary>
    Private Function ReadRun(ByVal coCode As String, ByVal runID As Integer, ByVal onlyChanges As Boolean) As DataTable
        Using con = OpenCompanyDb(coCode)
            Return Query(con, "select * from Y_BOM_WO_COMPARE where RUNID=@p0 and LINEID>=0" &
                         If(onlyChanges, " and HASCHANGES<>0", "") & " order by LINEID", runID)
        End Using
    End Function

    ''' <summary>Every column but RUNID, left-aligned in columns as wide as their widest value.</summary>
    Private Sub AppendTable(ByVal sb As Text.StringBuilder, ByVal rows As DataTable)
        Dim cols = rows.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName.ToUpperInvariant <> "RUNID").ToList
        Dim cells As New List(Of String())
        cells.Add(cols.Select(Function(c) c.ColumnName.ToUpperInvariant).ToArray)
        For Each r As DataRow In rows.Rows
            cells.Add(cols.Select(Function(c) Cell(r(c))).ToArray)
        Next
        Dim widths = cols.Select(Function(c, i) cells.Max(Function(line) line(i).Length)).ToArray
        For n As Integer = 0 To cells.Count - 1
            sb.AppendLine(String.Join("  ", cells(n).Select(Function(v, i) v.PadRight(widths(i)))).TrimEnd)
            If n = 0 Then sb.AppendLine(String.Join("  ", widths.Select(Function(w) New String("-"c, w))))
        Next
    End Sub

    Private Function Cell(ByVal v As Object) As String
        If IsDBNull(v) Then Return ""
        If TypeOf v Is Decimal OrElse TypeOf v Is Double Then
            Return Convert.ToDouble(v).ToString("0.####", CultureInfo.InvariantCulture)
        End If
        Return v.ToString.Trim
    End Function

End Module
