' Stand-in for the ERP runtime's shared plumbing, used by the GSSTASK and GSSRL stand-ins: reading a
' KEY::value jobstream/launch file, mapping the ERP's backslash paths, and opening the company database
' the same way the program's gsDataAccess does (env CDBSERVER; GSCMPNYDB, GSSDBNAME<co> or GLOBAL<co>;
' the fallback login of gsDataAccess.vb:337-338 / 425-426).
Module ErpCommon

    ''' <summary>
    ''' Reads a file of KEY::value lines (CR LF or LF). Lines without "::" (ELEMENTLIST) are skipped.
    ''' Each entry is {KEY in upper case, value}; the value runs to the end of the line, CR removed.
    ''' </summary>
    Function ReadKeyFile(ByVal path As String) As List(Of String())
        Dim entries As New List(Of String())
        For Each line As String In File.ReadAllText(LocalPath(path)).Split(ChrW(10))
            line = line.Replace(vbCr, "")
            Dim i As Integer = line.IndexOf("::")
            If i > 0 Then entries.Add({line.Substring(0, i).Trim.ToUpperInvariant, line.Substring(i + 2)})
        Next
        Return entries
    End Function

    ''' <summary>First value of the key (case-insensitive), or "" when absent.</summary>
    Function GetKey(ByVal entries As List(Of String()), ByVal key As String) As String
        For Each e As String() In entries
            If e(0) = key.ToUpperInvariant Then Return e(1)
        Next
        Return ""
    End Function

    ''' <summary>The ERP writes Windows paths ("/tmp/erp\Files"); on Linux the backslashes become "/".</summary>
    Function LocalPath(ByVal p As String) As String
        If Path.DirectorySeparatorChar = "/"c Then Return p.Replace("\", "/")
        Return p
    End Function

    ''' <summary>
    ''' Sys100 starts GSSTASK by a backslash path ("/erp\Bin\GSSTASK.exe"); MONO_IOMAP finds the exe,
    ''' but Mono then looks for Npgsql and its libraries in the folder before the last "/". This
    ''' loads them from the exe's real folder. Call it before any method that uses Npgsql runs.
    ''' </summary>
    Sub LoadLibrariesBesideExe()
        Dim dir As String = Path.GetDirectoryName(LocalPath(Reflection.Assembly.GetEntryAssembly.Location))
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
                Dim dll As String = Path.Combine(dir, New Reflection.AssemblyName(e.Name).Name & ".dll")
                Return If(File.Exists(dll), Reflection.Assembly.LoadFrom(dll), Nothing)
            End Function
    End Sub

    ''' <summary>Appends a time-stamped line to GSSTEMP\&lt;name&gt;.log (nothing when GSSTEMP is unset).</summary>
    Sub LogLine(ByVal name As String, ByVal text As String)
        Dim dir As String = Environment.GetEnvironmentVariable("GSSTEMP")
        If String.IsNullOrEmpty(dir) Then Return
        Try
            File.AppendAllText(Path.Combine(LocalPath(dir), name & ".log"),
                               Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the company database: server env CDBSERVER (host or host:port), database env GSCMPNYDB, else env
    ''' GSSDBNAME&lt;co&gt;, else GLOBAL&lt;co&gt; (as gsDataAccess.vb:403-434), login Master with the
    ''' fallback password. A database name PostgreSQL does not know is tried once more in lower case.
    ''' </summary>
    Function OpenCompanyDb(ByVal coCode As String) As NpgsqlConnection
        Dim server As String = Environment.GetEnvironmentVariable("CDBSERVER")
        If String.IsNullOrEmpty(server) Then server = "127.0.0.1"
        Dim db As String = Environment.GetEnvironmentVariable("GSCMPNYDB")
        If String.IsNullOrEmpty(db) Then db = Environment.GetEnvironmentVariable("GSSDBNAME" & coCode)
        If String.IsNullOrEmpty(db) Then db = "GLOBAL" & coCode
        Try
            Return Open(server, db)
        Catch ex As PostgresException When ex.SqlState = "3D000" AndAlso db <> db.ToLowerInvariant
            Return Open(server, db.ToLowerInvariant)
        End Try
    End Function

    Private Function Open(ByVal server As String, ByVal db As String) As NpgsqlConnection
        Dim csb As New NpgsqlConnectionStringBuilder With {
            .Host = server, .Database = db, .Username = "Master", .Password = "YOUR_PASSWORD"}
        Dim con As New NpgsqlConnection(csb.ConnectionString)
        con.Open()
        Return con
    End Function

    ''' <summary>Runs a query with @p0, @p1, … parameters and returns the rows.</summary>
    Function Query(ByVal con As NpgsqlConnection, ByVal sql As String, ParamArray values As Object()) As DataTable
        Using cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Dim dt As New DataTable
            Using rdr = cmd.ExecuteReader()
                dt.Load(rdr)
            End Using
            Return dt
        End Using
    End Function

End Module
