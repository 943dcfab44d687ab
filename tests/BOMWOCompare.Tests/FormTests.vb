Imports DevExpress.XtraTreeList.Nodes

' The main window's jobs, driven through its own controls as a user drives them.
<Collection("App")>
Public Class FormTests
    Private ReadOnly App As AppFixture

    Public Sub New(app As AppFixture)
        Me.App = app
    End Sub

    <Fact>
    Public Sub Load_FillsBothPickersFromTheCompanyDatabase_WithoutError()
        Dim boms = App.Ui(Function() App.Form.cboBOM.Properties.Items.Cast(Of Object).Select(Function(i) CStr(i.ToString)).ToList)
        Dim jobs = App.Ui(Function() App.Form.cboWO.Properties.Items.Cast(Of Object).Select(Function(i) CStr(i.ToString)).ToList)
        Assert.Contains("ASSY-100: Pump assembly", boms)
        Assert.Contains("000200-000 - ASSY-100", jobs)
        ' Closed (000099) and completed (000098) jobs are not offered.
        Assert.DoesNotContain(jobs, Function(j) j.StartsWith("000099") OrElse j.StartsWith("000098"))
        Assert.Empty(App.Errors)
    End Sub
End Class
