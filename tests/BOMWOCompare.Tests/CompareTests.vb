Imports System.Data.Common

' The rules of the compare: which lines differ and how, the job lines' PO status, and when the
' BOM cache file from BMJ501 is made again.
<Collection("App")>
Public Class CompareTests
    ''' <summary>
    ''' One running program shared by every test in the "App" collection, so each Compare replaces
    ''' what the previous test left on the main form.
    ''' </summary>
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    ''' <summary>
    ''' First throws when no node has this part, and it returns the earlier node when a part appears
    ''' twice.
    ''' </summary>
    Private Function Node(part As String) As BOMNode
        Return App.Form.BOM.Nodes.First(Function(n) n.PartRev() = part)
    End Function

    <Fact>
    Public Sub Compare_FindsChangedQuantitiesAndUnits_AndLinesOnOneSideOnly()
        App.Compare("ASSY-100", "000200-000")
        ' Only fields marked UsedInCompare count, so other fields that differ do not show here.
        Assert.Equal("Quantity", String.Join(",", Node("BOLT-M6").Differences.Where(Function(f) BOMFields.Fields(f).UsedInCompare)))
        Assert.Equal("UM", String.Join(",", Node("GASKET-22").Differences.Where(Function(f) BOMFields.Fields(f).UsedInCompare)))
        Assert.Equal(40.0, CDbl(Node("BOLT-M6").PropertiesBOM(FieldCols.Quantity)))
        Assert.Equal(32.0, CDbl(Node("BOLT-M6").PropertiesWO(FieldCols.Quantity)))
        Assert.False(Node("MOTOR-10").HasCompareDifferences)
        ' A node with no BOM properties is a job-only line; one with no job properties (next line)
        ' is BOM-only.
        Assert.Null(Node("WASHER-M6").PropertiesBOM)
        Assert.Null(Node("WC-MACH").PropertiesWO)
        ' The final-inspection line at sequence 995000 is left out of the job.
        Assert.DoesNotContain(App.Form.BOM.Nodes, Function(n) n.PartRev() = "WC-INSP")
    End Sub

    <Fact>
    Public Sub Compare_ASecondJobLineOfAPartTheBomHasOnce_ShowsAsAJobOnlyLine()
        App.Compare("ASSY-200", "000300-000")
        Dim seals = App.Form.BOM.Nodes.Where(Function(n) n.PartRev() = "SEAL-KIT").ToList
        ' The BOM's one SEAL-KIT line pairs with the job line of quantity 3, and the second job
        ' line (quantity 1) has no BOM side.
        Assert.Equal(2, seals.Count)
        Assert.Equal(3.0, CDbl(seals.Single(Function(n) n.PropertiesBOM IsNot Nothing).PropertiesWO(FieldCols.Quantity)))
        Assert.Equal(1.0, CDbl(seals.Single(Function(n) n.PropertiesBOM Is Nothing).PropertiesWO(FieldCols.Quantity)))
    End Sub

    <Fact>
    Public Sub CompareRules_RoundBothQuantities_AndReadAJobColumnNamedWO()
        ' Equal quantities with more than four decimals are equal; different ones are not.
        Assert.True(IsEqual(1.23456, 1.23456))
        ' If both sides are rounded to four decimals, 1.23456 becomes 1.2346, which still differs
        ' from 1.2347.
        Assert.False(IsEqual(1.23456, 1.2347))
        Assert.Equal(FieldCols.Job, BOMFields.GetFieldCode("WO"))
    End Sub

    <Fact>
    Public Sub JobLines_GetTheirPurchaseOrderStatus()
        App.Compare("ASSY-100", "000200-000")
        ' Reading Status from PropertiesWO fails on a BOM-only line, so only parts the job has are
        ' checked.
        Dim status = Function(part As String) CInt(Node(part).PropertiesWO(FieldCols.Status))
        Assert.Equal(3, status("MOTOR-10"))   ' PO received in full
        Assert.Equal(2, status("OS-PAINT"))   ' PO shipped, partly received
        Assert.Equal(3, status("WC-ASSY"))    ' no PO, job in process
        Assert.Equal(0, status("BOLT-M6"))    ' nothing made
        Assert.Equal("P000200", CStr(Node("OS-PAINT").PropertiesWO(FieldCols.PO)).Trim)
    End Sub

    <Fact>
    Public Sub BomCache_IsReusedUntilTheBomChanges()
        App.Compare("ASSY-200", "000300-000")
        ' Single fails unless exactly one cache file for this parent exists in the Files folder.
        Dim cache = Directory.GetFiles(AppFixture.FilesDir, "ASSY-200*.TMP").Single
        Dim made = File.GetLastWriteTimeUtc(cache)

        App.Compare("ASSY-200", "000300-000")
        ' An unchanged write time shows the second compare reused the file rather than writing it
        ' again.
        Assert.Equal(made, File.GetLastWriteTimeUtc(cache))

        ' A change date a day ahead makes the BOM newer than the cache, so the next compare must
        ' rebuild it; Finally puts the seeded date back for later tests.
        SetBomChangeDate("ASSY-200", Now.AddDays(1).ToString("yyyyMMdd"))
        Try
            App.Compare("ASSY-200", "000300-000")
            Assert.True(File.GetLastWriteTimeUtc(cache) > made)
        Finally
            SetBomChangeDate("ASSY-200", "20250420")
        End Try
    End Sub

    Private Shared Sub SetBomChangeDate(parent As String, changed As String)
        Dim factory = DbProviderFactories.GetFactory("Pervasive.Data.SqlClient")
        Using con = factory.CreateConnection()
            ' It uses the program's own connection string, so the update reaches the same database
            ' the compare reads.
            con.ConnectionString = daCon.ConnectionString
            con.Open()
            Using cmd = con.CreateCommand()
                cmd.CommandText = "update BOM_MSTR set DATE_LAST_CHG = @changed where PARENT = @parent"
                For Each p In {New KeyValuePair(Of String, String)("changed", changed), New KeyValuePair(Of String, String)("parent", parent)}
                    Dim prm = cmd.CreateParameter()
                    prm.ParameterName = p.Key
                    prm.Value = p.Value
                    cmd.Parameters.Add(prm)
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
