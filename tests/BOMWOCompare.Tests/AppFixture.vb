Imports System.Threading

' The program as the ERP menu starts it: an ERP folder with the GSSTASK and GSSRL stand-ins, a
' launch file, the menu's environment, the program's own start steps (logging, launch file,
' database connections) and the main form running on a UI thread of its own.

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestEntryPoint
    Sub Main()
    End Sub
End Module

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class

Public Class AppFixture
    Implements IDisposable

    Public Shared ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Public Shared ReadOnly ErpRoot As String = Path.Combine(Path.GetTempPath, "bomwo-tests")
    Public Shared ReadOnly TempDir As String = Path.Combine(ErpRoot, "temp")
    Public Shared ReadOnly FilesDir As String = Path.Combine(ErpRoot, "Files")
    Public Shared ReadOnly LaunchFile As String = Path.Combine(TempDir, "bomwo.launch")

    Public ReadOnly Errors As New List(Of Exception)
    Public ReadOnly LoadErrors As List(Of Exception)
    Private ReadOnly _uiThread As Thread

    Public Sub New()
        ' The program names its log and finds its files by the entry assembly, which a test
        ' domain lacks: running this assembly's empty Main makes it the entry assembly.
        If Reflection.Assembly.GetEntryAssembly() Is Nothing Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(AppFixture).Assembly.Location)
        PrepareErp()

        ' Sub Main's steps, without the restart from the temp copy, all on the one UI thread
        ' (Mono posts every await's continuation to the first thread that made a control).
        Dim shown As New ManualResetEventSlim()
        _uiThread = New Thread(Sub()
                                   AddHandler Application.ThreadException, Sub(s, e) Errors.Add(e.Exception)
                                   SetupLogging(GetLaunchfileString())
                                   uApp.MenuTheme = New gsMenuTheme()
                                   LoadAppData()
                                   SetupDatabaseConnections()
                                   mainForm = New F_Main()
                                   AddHandler mainForm.Shown, Sub() shown.Set()
                                   Application.Run(mainForm)
                               End Sub)
        _uiThread.SetApartmentState(ApartmentState.STA)
        _uiThread.IsBackground = True
        _uiThread.Start()
        shown.Wait(120000)
        WaitUntil(Function() Form.cboBOM.Properties.Items.Count > 0)
        LoadErrors = Errors.ToList
    End Sub

    ''' <summary>Lays out the ERP folder and the environment that stubs/erp/start.sh sets.</summary>
    Public Shared Sub PrepareErp()
        If Directory.Exists(ErpRoot) Then Directory.Delete(ErpRoot, True)
        For Each d In {"Bin", "PLUGINS", "Files", "temp", "ETC", "PRGMS"}
            Directory.CreateDirectory(Path.Combine(ErpRoot, d))
        Next
        CopyDir(Path.Combine(RepoRoot, "stubs/erp/GSSTASK/bin/Debug/net48"), Path.Combine(ErpRoot, "Bin"))
        CopyDir(Path.Combine(RepoRoot, "stubs/erp/GSSRL/bin/Debug/net48"), Path.Combine(ErpRoot, "PLUGINS"))
        For Each kv In {"GSSTEMP=" & TempDir, "GLOBALPATH=" & ErpRoot, "CDBSERVER=127.0.0.1", "COMMONDB=GlobalCommon",
                        "GSCMPNYDB=GLOBALABC", "GSSMC=H1", "GSSACTU=1", "GSSUSERID=1", "GSSJOBSTID=0", "LAUNCHFILE=" & LaunchFile}
            Environment.SetEnvironmentVariable(kv.Split("="c)(0), kv.Substring(kv.IndexOf("="c) + 1))
        Next
        File.WriteAllText(LaunchFile, String.Join("", From l In {"COMPANYCODE::ABC", "TERMINAL::001", "USER::TESTUSER", "USERID::1",
            "PROGRAMSDIR::" & ErpRoot & "\PRGMS", "FILESDIR::" & ErpRoot & "\Files", "ETCDIR::" & ErpRoot & "\ETC", "MENUIPM::0",
            "LC1::001", "LC2::001", "GSSVER::2019", "PID::0", "DEBUG::1", "SKINNAME::Office 2013"} Select l & vbCrLf))
    End Sub

    Private Shared Sub CopyDir(from As String, target As String)
        For Each f In Directory.GetFiles(from)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
        Next
    End Sub

    Public ReadOnly Property Form As F_Main
        Get
            Return mainForm
        End Get
    End Property

    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return CType(Form.Invoke(f), T)
    End Function

    Public Sub Ui(a As Action)
        Form.Invoke(a)
    End Sub

    Public Sub WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 90)
        Dim sw = Stopwatch.StartNew
        Do Until Ui(condition)
            If sw.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException($"Condition not met in {seconds} s; title: {Ui(Function() Form.lblTitle.Text)}; errors: {String.Join(" | ", Errors)}")
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>Picks a BOM and a job in the pickers and presses Go, as a user does.</summary>
    Public Sub Compare(part As String, job As String)
        WaitUntil(Function() Not Form.pnlLoading.Visible)
        Ui(Sub()
               Form.cboBOM.SelectedItem = Form.cboBOM.Properties.Items.Cast(Of Object).First(Function(i) i.Part = part)
               Form.cboWO.SelectedItem = Form.cboWO.Properties.Items.Cast(Of Object).First(Function(i) i.Job & "-" & i.Suffix = job)
               Form.cmdGo.PerformClick()
           End Sub)
        WaitUntilCompared()
    End Sub

    Public Sub WaitUntilCompared()
        WaitUntil(Function() Form.cmdReport.Enabled AndAlso Form.TreeFormatter IsNot Nothing AndAlso Not Form.pnlLoading.Visible)
    End Sub

    ''' <summary>A private member of the main form, for tests that begin behind a check or a timer.</summary>
    Public Function Member(name As String) As Reflection.MemberInfo
        Return GetType(F_Main).GetMember(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).First
    End Function

    Public Function Field(name As String) As Object
        Return CType(Member(name), Reflection.FieldInfo).GetValue(Form)
    End Function

    Public Function Invoke(name As String, ParamArray args() As Object) As Object
        Return CType(Member(name), Reflection.MethodInfo).Invoke(Form, args)
    End Function

    ''' <summary>The node of a tree whose part number is the given one.</summary>
    Public Shared Function NodeOf(tree As DevExpress.XtraTreeList.TreeList, part As String) As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim all As New List(Of DevExpress.XtraTreeList.Nodes.TreeListNode)
        Dim walk As Action(Of DevExpress.XtraTreeList.Nodes.TreeListNodes) = Sub(nodes)
                                                                                  For Each n As DevExpress.XtraTreeList.Nodes.TreeListNode In nodes
                                                                                      all.Add(n)
                                                                                      walk(n.Nodes)
                                                                                  Next
                                                                              End Sub
        walk(tree.Nodes)
        Return all.First(Function(n) CStr(n.GetValue("PartNum")).Trim = part)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ui(Sub() Form.Close())
        _uiThread.Join(10000)
    End Sub
End Class
