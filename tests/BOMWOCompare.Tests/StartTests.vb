Imports System.Threading

' The start as the ERP menu runs it: the program from its build folder with a launch file, which
' copies itself to the temp folder, restarts from there and opens the main window.
Public Class StartTests

    <Fact>
    Public Sub Start_WithALaunchFile_RestartsFromTheTempCopy_AndOpensTheMainWindow()
        AppFixture.PrepareErp()
        Dim exe = Path.Combine(AppFixture.RepoRoot, "src/bin/Debug/net48/BOM_WO_Compare.exe")
        Dim start As New ProcessStartInfo("mono", """" & exe & """ " & AppFixture.LaunchFile) With {.UseShellExecute = False}
        start.EnvironmentVariables("MONO_PATH") = Path.GetDirectoryName(exe)
        Dim first = Process.Start(start)
        Try
            Assert.True(first.WaitForExit(60000))
            Dim copy = Path.Combine(AppFixture.TempDir, "BOM_WO_Compare.exe")
            Assert.True(File.Exists(copy))
            ' The restarted copy generates the tree layouts when its main window loads.
            Dim sw = Stopwatch.StartNew
            Do Until File.Exists(Path.Combine(AppFixture.TempDir, "DualDetailWOBOM2WO.xml")) OrElse sw.Elapsed.TotalSeconds > 120
                Thread.Sleep(500)
            Loop
            Assert.True(File.Exists(Path.Combine(AppFixture.TempDir, "DualDetailBOMBOM2WO.xml")))
            Dim logs = String.Join("", Directory.GetFiles(AppFixture.TempDir, "*.glog").Select(Function(f) File.ReadAllText(f)))
            Assert.Contains("Restarting from Temp", logs)
            Assert.Contains("Application running from temp.", logs)
        Finally
            For Each p In Process.GetProcesses.Where(Function(x) SafeCommandLine(x).Contains("BOM_WO_Compare.exe"))
                p.Kill()
            Next
        End Try
    End Sub

    Private Shared Function SafeCommandLine(p As Process) As String
        Try
            Return File.ReadAllText("/proc/" & p.Id & "/cmdline")
        Catch
            Return ""
        End Try
    End Function
End Class
