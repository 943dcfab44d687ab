' Declares the fields, child controls and Win32 imports for the main form's partial class. These
' include the tree scroll panels, labels, report buttons and popup menu, plus a BOM object and
' tree formatter whose events the class can handle. It also holds two WinForms timers and the
' tooltip and tree-tracking state. The native imports look up a known folder, find and focus a
' window by class or title, and read and edit a window's system menu. Dispose releases the
' designer's component container and then hands off to the base form.
Imports System.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Nodes
Imports System.ComponentModel
Imports gssComponents
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors.Repository

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class F_Main
    Inherits gssComponents.Forms.gssXtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container can be Nothing, and disposing is False on the finalizer path,
        ' where managed objects must not be touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form's cleanup runs whether disposing is True or False.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlTreeLeftScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents pnlTreeRightScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents cmdSettingsBtn As gssComponents.Settings.gssSettingsButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents pnlRightContainer As System.Windows.Forms.Panel
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents lblQty As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmdFullReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents cmdChangesReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents mnuReport As DevExpress.XtraBars.PopupMenu

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to events from these objects, and assigning a new
    ''' instance moves those handlers to it.
    ''' </summary>
    Friend WithEvents BOM As BOM
    Friend WithEvents TreeFormatter As TreeListFormatter
    Private _qtySelectedWO As Double

#Region "Load Stuff"
    ''' <summary>
    ''' pszPath is marshaled as a wide-character string, and the Integer result is an HRESULT where
    ''' zero means success.
    ''' </summary>
    <DllImport("shell32.dll")> _
    Private Shared Function SHGetKnownFolderPath(<MarshalAs(UnmanagedType.LPStruct)> ByVal rfid As Guid, _
         ByVal dwFlags As UInteger, ByVal hToken As IntPtr, _
         <MarshalAs(UnmanagedType.LPWStr)> ByRef pszPath As System.Text.StringBuilder) As Integer
    End Function

    ''' <summary>
    ''' FindWindow returns IntPtr.Zero when no top-level window matches, and SetLastError lets
    ''' Marshal.GetLastWin32Error report why.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    <DllImport("USER32.DLL", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function
#End Region
#Region "Control Sizing"
    ''' <summary>
    ''' A WinForms Timer raises Tick on the UI thread, so its handler can touch controls directly.
    ''' </summary>
    Private WithEvents _timerResize As System.Windows.Forms.Timer
#End Region
#Region "Tooltip Stuff"
    Private WithEvents _timerToolTip As System.Windows.Forms.Timer

    Dim _lNode As TreeListNode
    Dim _tooltip As BOMTooltipContainer
#End Region
#Region "Init after load/on call"

#End Region
#Region "BOM Tree"
    Private _bChangingCbo As Boolean

    Private _nodeCurrent As TreeListNode
    Private _lastMousePoint As Point

#End Region
#Region "Keyboard Shortcuts"
    ''' <summary>
    ''' MF_STRING and MF_BYCOMMAND are both zero, so combining them with Or leaves the flags at
    ''' zero. Under MF_BYCOMMAND, item identifiers are command IDs rather than positions.
    ''' </summary>
    Private Const MF_STRING As Integer = &H0
    Private Const MF_BYCOMMAND As Integer = &H0

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function AppendMenu(ByVal hMenu As IntPtr, ByVal uFlags As Integer, ByVal uIDNewItem As IntPtr, ByVal lpNewItem As String) As Boolean
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function RemoveMenu(ByVal hMenu As IntPtr, ByVal uIDNewItem As IntPtr, ByVal uFlags As IntPtr) As Boolean
    End Function


    ''' <summary>
    ''' With bRevert False, GetSystemMenu returns a handle to the window's modifiable system menu.
    ''' With True, it resets the menu to the default.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function EnableMenuItem(ByVal hMenu As IntPtr, ByVal uIDEnable As Integer, ByVal uEnable As Integer) As IntPtr
    End Function
#End Region
#Region "Searching"
    ''' <summary>
    ''' IntPtr sized to hold a native menu handle of the kind GetSystemMenu returns.
    ''' </summary>
    Private hSysMenu As IntPtr

#End Region

End Class
