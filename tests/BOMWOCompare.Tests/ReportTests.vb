' The report menu: the compare's lines go into Y_BOM_WO_COMPARE and the report runner prints them.
<Collection("App")>
Public Class ReportTests
    ''' <summary>
    ''' The shared fixture owns the main form used to run the reports.
    ''' </summary>
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    ''' <summary>
    ''' Report files that existed before the click are noted, so only the new one counts. The wait
    ''' ends once its text holds " line(s)", within a limit of 60, and its lines are returned.
    ''' </summary>
    Private Function RunReport(item As DevExpress.XtraBars.BarButtonItem, Optional tempDir As String = Nothing) As String()
        tempDir = If(tempDir, AppFixture.TempDir)
        Dim before = Directory.GetFiles(tempDir, "GABBICALL_*.txt")
        App.Ui(Sub() item.PerformClick())
        Dim report As String = Nothing
        App.WaitUntil(Function()
                          report = Directory.GetFiles(tempDir, "GABBICALL_*.txt").Except(before).FirstOrDefault
                          Return report IsNot Nothing AndAlso File.ReadAllText(report).Contains(" line(s)")
                      End Function, 60)
        Return File.ReadAllLines(report)
    End Function

    <Fact>
    Public Sub Reports_FullListsEveryLine_ChangesOnlyListsTheChangedLines()
        App.Compare("ASSY-100", "000200-000")
        Dim full = RunReport(App.Form.cmdFullReport)
        ' The report runner and its launch file also work from folders whose paths have a space.
        Dim spacedPlugins = Path.Combine(AppFixture.ErpRoot, "PLUG INS")
        Dim spacedTemp = Path.Combine(AppFixture.ErpRoot, "temp 2")
        Directory.CreateDirectory(spacedPlugins)
        Directory.CreateDirectory(spacedTemp)
        For Each f In Directory.GetFiles(Path.Combine(AppFixture.ErpRoot, "PLUGINS"))
            File.Copy(f, Path.Combine(spacedPlugins, Path.GetFileName(f)), True)
        Next
        ' The plugins folder is saved and, in Finally, restored along with GSSTEMP, so later tests
        ' use the fixture's folders.
        Dim plugins = uApp.PluginsDir
        uApp.PluginsDir = spacedPlugins
        Environment.SetEnvironmentVariable("GSSTEMP", spacedTemp)
        Dim changes As String()
        Try
            ' The spaced temp folder is passed in because the report file is written there.
            changes = RunReport(App.Form.cmdChangesReport, spacedTemp)
        Finally
            uApp.PluginsDir = plugins
            Environment.SetEnvironmentVariable("GSSTEMP", AppFixture.TempDir)
        End Try

        Assert.Contains(full, Function(l) l.Contains("Motor 1/2 HP"))
        Assert.Contains(full, Function(l) l.Contains("Bolt M6x20"))
        ' The unchanged motor line appears only in the full report.
        Assert.DoesNotContain(changes, Function(l) l.Contains("Motor 1/2 HP"))
        Assert.Contains(changes, Function(l) l.Contains("Bolt M6x20"))
    End Sub

    <Fact>
    Public Sub ReportLog_AFailedInsertOtherThanATakenID_EndsTheLaunch()
        Dim getLoggingID = GetType(F_Main).Assembly.GetType("BOM_WO_Compare.M_BIR").GetMethod("GetLoggingID", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The check LOG_ID < 0 makes every new log insert fail as a check violation rather than a
        ' taken ID. "not valid" leaves existing rows unchecked.
        daConC.ExecuteNonQuery("alter table BIR_PROC_LOG add constraint no_new_log check (LOG_ID < 0) not valid")
        Try
            Dim reserve = Task.Run(Function() getLoggingID.Invoke(Nothing, Nothing))
            ' Wait rethrows the task's failure inside an AggregateException. If the call kept
            ' retrying, Wait would instead time out, return False and fail Throws.
            Assert.Throws(Of AggregateException)(Sub() reserve.Wait(TimeSpan.FromSeconds(30)))
        Finally
            ' The constraint is dropped in Finally so later report runs can write their log rows.
            daConC.ExecuteNonQuery("alter table BIR_PROC_LOG drop constraint no_new_log")
        End Try
    End Sub
End Class
