' The report menu: the compare's lines go into Y_BOM_WO_COMPARE and the report runner prints them.
<Collection("App")>
Public Class ReportTests
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    Private Function RunReport(item As DevExpress.XtraBars.BarButtonItem) As String()
        Dim before = Directory.GetFiles(AppFixture.TempDir, "GABBICALL_*.txt")
        App.Ui(Sub() item.PerformClick())
        Dim report As String = Nothing
        App.WaitUntil(Function()
                          report = Directory.GetFiles(AppFixture.TempDir, "GABBICALL_*.txt").Except(before).FirstOrDefault
                          Return report IsNot Nothing AndAlso File.ReadAllText(report).Contains(" line(s)")
                      End Function, 60)
        Return File.ReadAllLines(report)
    End Function

    <Fact>
    Public Sub Reports_FullListsEveryLine_ChangesOnlyListsTheChangedLines()
        App.Compare("ASSY-100", "000200-000")
        Dim full = RunReport(App.Form.cmdFullReport)
        Dim changes = RunReport(App.Form.cmdChangesReport)

        Assert.Contains(full, Function(l) l.Contains("Motor 1/2 HP"))
        Assert.Contains(full, Function(l) l.Contains("Bolt M6x20"))
        Assert.DoesNotContain(changes, Function(l) l.Contains("Motor 1/2 HP"))
        Assert.Contains(changes, Function(l) l.Contains("Bolt M6x20"))
    End Sub
End Class
