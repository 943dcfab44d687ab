<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BOMTooltip
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FlowLeft = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowRight = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PanelControl1 = New gssComponents.Controls.gssPanel()
        Me.GssShadowPanel1 = New gssComponents.Controls.gssShadowPanel()
        Me.lblPartNo = New System.Windows.Forms.Label()
        Me.FlowLeft.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.FlowRight.SuspendLayout()
        Me.PanelControl1.SuspendLayout()
        Me.GssShadowPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FlowLeft
        '
        Me.FlowLeft.AutoSize = True
        Me.FlowLeft.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLeft.Controls.Add(Me.Label2)
        Me.FlowLeft.Controls.Add(Me.Label3)
        Me.FlowLeft.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLeft.Location = New System.Drawing.Point(3, 3)
        Me.FlowLeft.Name = "FlowLeft"
        Me.FlowLeft.Size = New System.Drawing.Size(133, 26)
        Me.FlowLeft.TabIndex = 1
        Me.FlowLeft.WrapContents = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Example 1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(3, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Another larger example"
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.AutoSize = True
        Me.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel2.Controls.Add(Me.FlowLeft)
        Me.FlowLayoutPanel2.Controls.Add(Me.FlowRight)
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(5, 38)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(229, 32)
        Me.FlowLayoutPanel2.TabIndex = 2
        Me.FlowLayoutPanel2.WrapContents = False
        '
        'FlowRight
        '
        Me.FlowRight.AutoSize = True
        Me.FlowRight.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowRight.Controls.Add(Me.Label4)
        Me.FlowRight.Controls.Add(Me.Label5)
        Me.FlowRight.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowRight.Location = New System.Drawing.Point(142, 3)
        Me.FlowRight.Name = "FlowRight"
        Me.FlowRight.Size = New System.Drawing.Size(84, 26)
        Me.FlowRight.TabIndex = 2
        Me.FlowRight.WrapContents = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Third Example"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(3, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Sample"
        '
        'PanelControl1
        '
        Me.PanelControl1.AutoSize = True
        Me.PanelControl1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelControl1.BackColor = System.Drawing.Color.White
        Me.PanelControl1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(82, Byte), Integer), CType(CType(146, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.PanelControl1.BorderSize = New System.Windows.Forms.Padding(1)
        Me.PanelControl1.BorderVisible = True
        Me.PanelControl1.Controls.Add(Me.GssShadowPanel1)
        Me.PanelControl1.Controls.Add(Me.FlowLayoutPanel2)
        Me.PanelControl1.GSSColor = gssComponents.Colors.Colors.ColorCodes.Tan
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Padding = New System.Windows.Forms.Padding(0)
        Me.PanelControl1.Size = New System.Drawing.Size(238, 74)
        Me.PanelControl1.TabIndex = 4
        '
        'GssShadowPanel1
        '
        Me.GssShadowPanel1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(117, Byte), Integer), CType(CType(162, Byte), Integer), CType(CType(142, Byte), Integer))
        Me.GssShadowPanel1.BorderSize = New System.Windows.Forms.Padding(1)
        Me.GssShadowPanel1.BorderVisible = False
        Me.GssShadowPanel1.ContentBackColor = System.Drawing.Color.FromArgb(CType(CType(82, Byte), Integer), CType(CType(145, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.GssShadowPanel1.ContentGSSColor = gssComponents.Colors.Colors.ColorCodes.Tan
        Me.GssShadowPanel1.ContentOffset = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.GssShadowPanel1.Controls.Add(Me.lblPartNo)
        Me.GssShadowPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GssShadowPanel1.Location = New System.Drawing.Point(1, 1)
        Me.GssShadowPanel1.Name = "GssShadowPanel1"
        Me.GssShadowPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.GssShadowPanel1.ShadowColor = System.Drawing.Color.Black
        Me.GssShadowPanel1.ShadowOffset = New System.Windows.Forms.Padding(0)
        Me.GssShadowPanel1.ShadowOpacity = 0.15R
        Me.GssShadowPanel1.ShadowSize = 5
        Me.GssShadowPanel1.Size = New System.Drawing.Size(236, 32)
        Me.GssShadowPanel1.TabIndex = 4
        '
        'lblPartNo
        '
        Me.lblPartNo.AutoSize = True
        Me.lblPartNo.BackColor = System.Drawing.Color.Transparent
        Me.lblPartNo.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblPartNo.Font = New System.Drawing.Font("Segoe UI Semibold", 9.25!)
        Me.lblPartNo.ForeColor = System.Drawing.Color.White
        Me.lblPartNo.Location = New System.Drawing.Point(5, 5)
        Me.lblPartNo.Name = "lblPartNo"
        Me.lblPartNo.Size = New System.Drawing.Size(168, 17)
        Me.lblPartNo.TabIndex = 0
        Me.lblPartNo.Text = "Part Number and Revision"
        '
        'BOMTooltip
        '
        Me.Controls.Add(Me.PanelControl1)
        Me.Name = "BOMTooltip"
        Me.Size = New System.Drawing.Size(279, 238)
        Me.FlowLeft.ResumeLayout(False)
        Me.FlowLeft.PerformLayout()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.FlowRight.ResumeLayout(False)
        Me.FlowRight.PerformLayout()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        Me.GssShadowPanel1.ResumeLayout(False)
        Me.GssShadowPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FlowLeft As FlowLayoutPanel
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents FlowLayoutPanel2 As FlowLayoutPanel
    Friend WithEvents FlowRight As FlowLayoutPanel
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents PanelControl1 As gssComponents.Controls.gssPanel
    Friend WithEvents GssShadowPanel1 As gssComponents.Controls.gssShadowPanel
    Friend WithEvents lblPartNo As Label
End Class
