' Handles the main form's external work-order launching, a debug toggle on the window's system
' menu, startup, and loading of a comparison into two tree lists. LaunchJobAsync takes a snapshot
' of processes whose window title matches the work-order screens, calls LaunchJob, and polls until
' that set changes size. It then brings each new window forward and types the job and a
' three-digit suffix into it. SetMenuItems adds two system-menu items whose IDs WndProc watches to
' switch uApp.Debug and swap which item is grayed. F_Main_Load runs Initialize on a worker thread
' before filling the pickers, and LoadBOMWOAsync builds a BOM, its table, the trees and a
' formatter in that order.
Imports System.Threading
Imports gssComponents
Imports gssComponents.Forms
Imports BOM_WO_Compare.M_Defs
Imports gssComponents.Popups
Imports BOM_WO_Compare.M_Main

Partial Public Class F_Main
    Inherits gssXtraForm

    ''' <summary>
    ''' Runs on the UI thread, which stays responsive only through DoEvents. Returns False only when
    ''' polling hit its cap, and any windows found are still handled before that check.
    ''' </summary>
    Private Function LaunchJobAsync(ByVal Job As String, ByVal Suffix As Integer) As Boolean
        Dim hwnds As List(Of Process) = GetJobHwnds()
        Dim newHwnds As New List(Of Process)
        Dim counter As Integer = 0

        ' The snapshot is taken before launching, so a new window shows up as a change in the
        ' count.
        LaunchJob(uApp.DefaultCoCode, Job, 0, Suffix, _userAccessJob)

        ' Polls every 50 ms for up to 250 passes, about 12.5 seconds plus scan time. Any change in
        ' count ends the loop, including a matching window closing.
        Do
            newHwnds = GetJobHwnds()

            Thread.Sleep(50)
            Application.DoEvents()

            counter += 1
        Loop Until (newHwnds.Count <> hwnds.Count) OrElse counter >= 250

        ' Keys are sent only when the count grew; if it shrank, the loop ends, nothing is typed
        ' and True is returned.
        If hwnds.Count < newHwnds.Count Then
            For Each proc As Process In newHwnds
                ' Each scan makes new Process objects, so windows are matched by process ID.
                If Not hwnds.Exists(Function(p) p.Id = proc.Id) Then
                    ' The handle is looked up by the process's current main window title instead
                    ' of being read from the Process object.
                    FlashWindow(FindWindow(vbNullString, proc.MainWindowTitle), enuFlashOptions.FLASHW_ALL, 5)
                    SetForegroundWindow(FindWindow(vbNullString, proc.MainWindowTitle))
                    ' The pauses give the window time to take focus, because SendWait types into
                    ' whichever window has focus.
                    Thread.Sleep(100)
                    Application.DoEvents()
                    SendKeys.SendWait(Job)
                    Thread.Sleep(100)
                    Application.DoEvents()
                    ' The suffix is zero-padded to three digits, so 7 is sent as "007".
                    SendKeys.SendWait(Suffix.ToString("000"))
                End If
            Next
        End If

        If counter >= 250 Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Collects processes whose main window title contains the text anywhere, so titles with extra
    ''' prefixes or suffixes still match.
    ''' </summary>
    Private Function GetPurchasingHwnds() As List(Of Process)
        Dim hWnds As New List(Of Process)
        For Each pr As Process In Process.GetProcesses
            If pr.MainWindowTitle.Contains("Purchase Order Header Maintenance") Then
                hWnds.Add(pr)
            End If
        Next
        Return hWnds
    End Function
    ''' <summary>
    ''' Both the entry and the query screens count as job windows for the before-and-after
    ''' comparison in LaunchJobAsync.
    ''' </summary>
    Private Function GetJobHwnds() As List(Of Process)
        Dim hWnds As New List(Of Process)
        For Each pr As Process In Process.GetProcesses
            If pr.MainWindowTitle.Contains("Work Order Entry") OrElse
                pr.MainWindowTitle.Contains("Work Order Query") Then
                hWnds.Add(pr)
            End If
        Next
        Return hWnds
    End Function

    ''' <summary>
    ''' The initial gray state follows uApp.Debug, so only the item that would change the mode can
    ''' be clicked. An exception leaves the menu as far as it got.
    ''' </summary>
    Private Sub SetMenuItems()
        Try
            hSysMenu = GetSystemMenu(Handle, False)
            ' The item IDs in ptrEnable and ptrDisable are the ones tested in WndProc.
            AppendMenu(hSysMenu, MenuCommands.MF_SEPARATOR, 0, String.Empty)
            AppendMenu(hSysMenu, MF_STRING, ptrEnable, "Enable Debug")
            AppendMenu(hSysMenu, MF_STRING, ptrDisable, "Disable Debug")

            If uApp.Debug Then
                EnableMenuItem(hSysMenu, ptrEnable, MenuCommands.MF_GRAYED)
                EnableMenuItem(hSysMenu, ptrDisable, MenuCommands.MF_ENABLED)
            Else
                EnableMenuItem(hSysMenu, ptrEnable, MenuCommands.MF_ENABLED)
                EnableMenuItem(hSysMenu, ptrDisable, MenuCommands.MF_GRAYED)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both branches fall through to the base call, so default system-command handling still runs.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef msg As Message)

        ' Only WM_SYSCOMMAND (&H112) carries the system-menu item IDs.
        If msg.Msg = &H112 AndAlso msg.WParam = ptrEnable Then
            ' The gray states are swapped in the same pattern as SetMenuItems so the menu matches
            ' the new mode.
            uApp.Debug = True

            EnableMenuItem(hSysMenu, ptrEnable, MenuCommands.MF_GRAYED)
            EnableMenuItem(hSysMenu, ptrDisable, MenuCommands.MF_ENABLED)

            Dim popupMessage As New gssPopupMessage("Debug Enabled", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.Unlock_01, True)
            popupMessage.AddMessage("Debug mode has been enabled", False, "", Nothing, gssPopupMessage.TextType.Normal)
            popupController.AddMessage(popupMessage, False)
        ElseIf msg.Msg = &H112 AndAlso msg.WParam = ptrDisable Then
            uApp.Debug = False

            EnableMenuItem(hSysMenu, ptrEnable, MenuCommands.MF_ENABLED)
            EnableMenuItem(hSysMenu, ptrDisable, MenuCommands.MF_GRAYED)

            Dim popupMessage As New gssPopupMessage("Debug Disabled", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.Lock_01, True)
            popupMessage.AddMessage("Debug mode has been disabled", False, "", Nothing, gssPopupMessage.TextType.Normal)
            popupController.AddMessage(popupMessage, False)
        End If

        MyBase.WndProc(msg)
    End Sub

    ''' <summary>
    ''' Read-only snapshot of one DataRow. Any column missing from the table leaves its field at the
    ''' default: Nothing for strings, 0 for quantity and Date.MinValue for the date.
    ''' </summary>
    Private Class BOMItem
        Private _part As String
        Private _description As String
        Private _job As String
        Private _suffix As String
        Private _qty As Double
        Private _date As Date

        Public ReadOnly Property JobSfx As String
            Get
                ' Job "12345" with suffix "2" gives "12345-2". An empty or Nothing suffix gives
                ' "12345", since VB compares Nothing as equal to "".
                Return _job & If(_suffix <> "", "-" & _suffix, "")
            End Get
        End Property
        Public ReadOnly Property Job As String
            Get
                Return _job
            End Get
        End Property
        Public ReadOnly Property Suffix As String
            Get
                Return _suffix
            End Get
        End Property
        Public ReadOnly Property Quantity As Double
            Get
                Return _qty
            End Get
        End Property
        Public ReadOnly Property Part As String
            Get
                Return _part
            End Get
        End Property
        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property
        Public ReadOnly Property DateDue As Date
            Get
                Return _date
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Rows without a job show the part and description, e.g. "ABC: Bracket". Rows with a
            ' job show, e.g., "12345-2 - ABC".
            If _job = "" Then
                Return _part & If(_description <> "", ": " & _description, "")
            Else
                Return _job & If(_suffix <> "", "-" & _suffix, "") & " - " & _part
            End If

        End Function

        Public Sub New(ByVal dr As DataRow)

            If dr.Table.Columns.Contains("PART") Then
                _part = dr.Item("PART").ToString.Trim
            End If
            If dr.Table.Columns.Contains("DESCRIPTION") Then
                _description = dr.Item("DESCRIPTION").ToString.Trim
            End If
            If dr.Table.Columns.Contains("JOB") Then
                _job = dr.Item("JOB").ToString.Trim
            End If
            If dr.Table.Columns.Contains("SUFFIX") Then
                _suffix = dr.Item("SUFFIX").ToString.Trim
            End If
            If dr.Table.Columns.Contains("QTY_ORDER") Then
                _qty = Double.Parse(dr.Item("QTY_ORDER"))
            End If
            If dr.Table.Columns.Contains("DateDue") Then
                _date = dr.Item("DateDue")
            End If

        End Sub
    End Class

    ''' <summary>
    ''' The result of Initialize decides whether the popup controller, tree lists and pickers are
    ''' set up. Settings, theme and system menu are applied either way.
    ''' </summary>
    Private Async Sub F_Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        SetupLoadingPanel()

        FormHelper.SetupSettingsPanel(Me)

        _bIsLoaded = Await Task.Run(Function() Initialize())

        ApplySettings(Nothing)

        If _bIsLoaded Then

            popupController = New gssPopupController

            InitializeTreeLists()

            cboBOM.Properties.Items.Clear()
            cboWO.Properties.Items.Clear()
            ' The BOM picker lists the dictionary's values, not its keys.
            cboBOM.Properties.Items.AddRange(dictBOMParts.Values)
            cboWO.Properties.Items.AddRange(lJobs)

        End If


        Set_Theme()
        SetMenuItems()
    End Sub

    ''' <summary>
    ''' Each initialization step runs on a worker thread. The UI is updated only when both return
    ''' True.
    ''' </summary>
    Private Async Sub LoadBOMWOAsync(ByVal BOMPart As String, ByVal Quantity As Double, ByVal Job As String, ByVal JobSFX As String, ByVal DateDue As Date)
        pnlLoading.Detail = "Loading File..."

        BOM = New BOM
        Try

            If Await Task.Run(Function() BOM.Initialize(BOMPart, Quantity, Job, JobSFX, DateDue)) Then

                If Await Task.Run(Function() BOM.InitializeDataTable) Then

                    SetTitleText()
                    SetDetailText()
                    Application.DoEvents()

                    treeListBOM.LoadTreeList(BOM)
                    treeListWO.LoadTreeList(BOM)

                    TreeFormatter = New TreeListFormatter(treeListBOM, treeListWO, BOM, Me)
                    ' Layout stays suspended, with auto-resume off, while settings are applied and
                    ' differences are expanded. Auto-resume is restored before layout is
                    ' unsuspended.
                    TreeFormatter.LayoutSuspended = True
                    TreeFormatter.LayoutAutoResume = False
                    ApplySettings(Nothing)
                    TreeFormatter.ExpandDifferences()

                    ' The report button becomes usable only after a full successful load.
                    cmdReport.Enabled = True

                    TreeFormatter.LayoutAutoResume = True
                    TreeFormatter.LayoutSuspended = False

                End If
            End If
            ' Hidden whether or not the BOM and its table could be set up.
            HideLoading()

        Catch ex As Exception

            ' A file-lock message offers a retry, which calls this method again with the same
            ' arguments. Declining only hides the loading panel.
            If ex.Message.ToLower.Contains("used by another process") Then

                If MsgBox("File could not be opened. If it's open in anothe application, please close it. Try again?", MsgBoxStyle.YesNo, "File in Use") = MsgBoxResult.Yes Then
                    LoadBOMWOAsync(BOMPart, Quantity, Job, JobSFX, DateDue)
                Else
                    HideLoading()
                End If
            Else
                ' Any other failure clears the UI and queues an error popup.
                ResetUIClear()

                'show error message
                Dim errorMessage = New gssPopupMessage("Open File Error", Colors.Colors.MenuTileBlue, Icons.gssIcons.IconImage.Warning, True)
                errorMessage.AddMessage("Something went wrong! Please send your log to Contoso.", True, "", Nothing, gssPopupMessage.TextType.Normal)
                popupController.AddMessage(errorMessage, True)
            End If

        End Try
    End Sub

    Private Async Sub cmdReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReport.Click

        ' The report menu opens at the current mouse position.
        mnuReport.ShowPopup(Cursor.Position)

    End Sub

End Class
