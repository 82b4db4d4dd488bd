<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalcOptions))
        Me.tabOptions = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.chkCalcBeforeSave = New System.Windows.Forms.CheckBox()
        Me.chkManualCalc = New System.Windows.Forms.CheckBox()
        Me.chkVBAalert = New System.Windows.Forms.CheckBox()
        Me.chkAllowIter = New System.Windows.Forms.CheckBox()
        Me.chkClearLog = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.lblPRO = New System.Windows.Forms.Label()
        Me.btnStripWB = New System.Windows.Forms.Button()
        Me.btnFindLinks = New System.Windows.Forms.Button()
        Me.btnHD_serial = New System.Windows.Forms.Button()
        Me.btnProtect = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnLic_Trial = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnLic_Verify = New System.Windows.Forms.Button()
        Me.lblStatusMsg = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnLic_Purch = New System.Windows.Forms.Button()
        Me.btnLic_Deact = New System.Windows.Forms.Button()
        Me.btnLic_Act = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabOptions.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabOptions
        '
        Me.tabOptions.Controls.Add(Me.TabPage1)
        Me.tabOptions.Controls.Add(Me.TabPage2)
        Me.tabOptions.Controls.Add(Me.TabPage3)
        Me.tabOptions.Location = New System.Drawing.Point(6, 4)
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedIndex = 0
        Me.tabOptions.Size = New System.Drawing.Size(251, 218)
        Me.tabOptions.TabIndex = 10
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPage1.Controls.Add(Me.chkCalcBeforeSave)
        Me.TabPage1.Controls.Add(Me.chkManualCalc)
        Me.TabPage1.Controls.Add(Me.chkVBAalert)
        Me.TabPage1.Controls.Add(Me.chkAllowIter)
        Me.TabPage1.Controls.Add(Me.chkClearLog)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(243, 192)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Calc Settings"
        '
        'chkCalcBeforeSave
        '
        Me.chkCalcBeforeSave.AutoSize = True
        Me.chkCalcBeforeSave.Location = New System.Drawing.Point(33, 38)
        Me.chkCalcBeforeSave.Name = "chkCalcBeforeSave"
        Me.chkCalcBeforeSave.Size = New System.Drawing.Size(129, 17)
        Me.chkCalcBeforeSave.TabIndex = 15
        Me.chkCalcBeforeSave.Text = "Calculate before save"
        Me.chkCalcBeforeSave.UseVisualStyleBackColor = True
        '
        'chkManualCalc
        '
        Me.chkManualCalc.AutoSize = True
        Me.chkManualCalc.BackColor = System.Drawing.Color.Transparent
        Me.chkManualCalc.Location = New System.Drawing.Point(12, 15)
        Me.chkManualCalc.Name = "chkManualCalc"
        Me.chkManualCalc.Size = New System.Drawing.Size(205, 17)
        Me.chkManualCalc.TabIndex = 11
        Me.chkManualCalc.Text = "Workbook calculation: MANUAL  [F9]"
        Me.chkManualCalc.UseVisualStyleBackColor = False
        '
        'chkVBAalert
        '
        Me.chkVBAalert.AutoSize = True
        Me.chkVBAalert.Checked = True
        Me.chkVBAalert.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVBAalert.Location = New System.Drawing.Point(12, 130)
        Me.chkVBAalert.Name = "chkVBAalert"
        Me.chkVBAalert.Size = New System.Drawing.Size(218, 17)
        Me.chkVBAalert.TabIndex = 14
        Me.chkVBAalert.Text = "Warn on Save when VBA is unprotected"
        Me.chkVBAalert.UseVisualStyleBackColor = True
        '
        'chkAllowIter
        '
        Me.chkAllowIter.AutoSize = True
        Me.chkAllowIter.Location = New System.Drawing.Point(12, 72)
        Me.chkAllowIter.Name = "chkAllowIter"
        Me.chkAllowIter.Size = New System.Drawing.Size(150, 17)
        Me.chkAllowIter.TabIndex = 12
        Me.chkAllowIter.Text = "Allow iterative calculations"
        Me.chkAllowIter.UseVisualStyleBackColor = True
        '
        'chkClearLog
        '
        Me.chkClearLog.AutoSize = True
        Me.chkClearLog.Location = New System.Drawing.Point(12, 101)
        Me.chkClearLog.Name = "chkClearLog"
        Me.chkClearLog.Size = New System.Drawing.Size(125, 17)
        Me.chkClearLog.TabIndex = 10
        Me.chkClearLog.Text = "Clear calc logs on F9"
        Me.chkClearLog.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPage2.Controls.Add(Me.lblPRO)
        Me.TabPage2.Controls.Add(Me.btnStripWB)
        Me.TabPage2.Controls.Add(Me.btnFindLinks)
        Me.TabPage2.Controls.Add(Me.btnHD_serial)
        Me.TabPage2.Controls.Add(Me.btnProtect)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(243, 192)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Tools"
        '
        'lblPRO
        '
        Me.lblPRO.AutoSize = True
        Me.lblPRO.Location = New System.Drawing.Point(16, 98)
        Me.lblPRO.Name = "lblPRO"
        Me.lblPRO.Size = New System.Drawing.Size(83, 13)
        Me.lblPRO.TabIndex = 13
        Me.lblPRO.Text = "PRO users only:"
        '
        'btnStripWB
        '
        Me.btnStripWB.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnStripWB.Location = New System.Drawing.Point(16, 49)
        Me.btnStripWB.Name = "btnStripWB"
        Me.btnStripWB.Size = New System.Drawing.Size(213, 25)
        Me.btnStripWB.TabIndex = 12
        Me.btnStripWB.Text = "Strip macros from workbook"
        Me.ToolTip1.SetToolTip(Me.btnStripWB, "Saves file as XLSX type")
        Me.btnStripWB.UseVisualStyleBackColor = False
        '
        'btnFindLinks
        '
        Me.btnFindLinks.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnFindLinks.Location = New System.Drawing.Point(16, 14)
        Me.btnFindLinks.Name = "btnFindLinks"
        Me.btnFindLinks.Size = New System.Drawing.Size(213, 25)
        Me.btnFindLinks.TabIndex = 11
        Me.btnFindLinks.Text = "Find external links"
        Me.ToolTip1.SetToolTip(Me.btnFindLinks, "Helps to find certain hidden links")
        Me.btnFindLinks.UseVisualStyleBackColor = False
        '
        'btnHD_serial
        '
        Me.btnHD_serial.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnHD_serial.Location = New System.Drawing.Point(37, 117)
        Me.btnHD_serial.Name = "btnHD_serial"
        Me.btnHD_serial.Size = New System.Drawing.Size(168, 25)
        Me.btnHD_serial.TabIndex = 10
        Me.btnHD_serial.Text = "Get HardDrive Serial Nr."
        Me.ToolTip1.SetToolTip(Me.btnHD_serial, "To enable ""master"" access via fnx_Settings sheet")
        Me.btnHD_serial.UseVisualStyleBackColor = False
        '
        'btnProtect
        '
        Me.btnProtect.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnProtect.Location = New System.Drawing.Point(38, 147)
        Me.btnProtect.Name = "btnProtect"
        Me.btnProtect.Size = New System.Drawing.Size(168, 25)
        Me.btnProtect.TabIndex = 9
        Me.btnProtect.Text = "Unlock sheets..."
        Me.ToolTip1.SetToolTip(Me.btnProtect, "Unhide and unprotect sheets")
        Me.btnProtect.UseVisualStyleBackColor = False
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPage3.Controls.Add(Me.btnLic_Trial)
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.btnLic_Verify)
        Me.TabPage3.Controls.Add(Me.lblStatusMsg)
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.Label2)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Controls.Add(Me.btnLic_Purch)
        Me.TabPage3.Controls.Add(Me.btnLic_Deact)
        Me.TabPage3.Controls.Add(Me.btnLic_Act)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(243, 192)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Licensing"
        '
        'btnLic_Trial
        '
        Me.btnLic_Trial.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnLic_Trial.Location = New System.Drawing.Point(148, 28)
        Me.btnLic_Trial.Name = "btnLic_Trial"
        Me.btnLic_Trial.Size = New System.Drawing.Size(79, 25)
        Me.btnLic_Trial.TabIndex = 9
        Me.btnLic_Trial.Text = "Extend Trial"
        Me.ToolTip1.SetToolTip(Me.btnLic_Trial, "Request a trial extension")
        Me.btnLic_Trial.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(95, 161)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "licence validity"
        '
        'btnLic_Verify
        '
        Me.btnLic_Verify.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnLic_Verify.Location = New System.Drawing.Point(12, 155)
        Me.btnLic_Verify.Name = "btnLic_Verify"
        Me.btnLic_Verify.Size = New System.Drawing.Size(79, 25)
        Me.btnLic_Verify.TabIndex = 7
        Me.btnLic_Verify.Text = "Verify"
        Me.btnLic_Verify.UseVisualStyleBackColor = False
        '
        'lblStatusMsg
        '
        Me.lblStatusMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatusMsg.AutoSize = True
        Me.lblStatusMsg.Location = New System.Drawing.Point(14, 14)
        Me.lblStatusMsg.Name = "lblStatusMsg"
        Me.lblStatusMsg.Size = New System.Drawing.Size(95, 13)
        Me.lblStatusMsg.TabIndex = 6
        Me.lblStatusMsg.Text = "Your trial expires in"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(95, 130)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "e.g., to activate elsewhere"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(95, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(130, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "a purchased licence code"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(95, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "via website"
        '
        'btnLic_Purch
        '
        Me.btnLic_Purch.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnLic_Purch.Location = New System.Drawing.Point(12, 62)
        Me.btnLic_Purch.Name = "btnLic_Purch"
        Me.btnLic_Purch.Size = New System.Drawing.Size(79, 25)
        Me.btnLic_Purch.TabIndex = 0
        Me.btnLic_Purch.Text = "Purchase"
        Me.btnLic_Purch.UseVisualStyleBackColor = False
        '
        'btnLic_Deact
        '
        Me.btnLic_Deact.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnLic_Deact.Location = New System.Drawing.Point(12, 124)
        Me.btnLic_Deact.Name = "btnLic_Deact"
        Me.btnLic_Deact.Size = New System.Drawing.Size(79, 25)
        Me.btnLic_Deact.TabIndex = 1
        Me.btnLic_Deact.Text = "De-activate"
        Me.btnLic_Deact.UseVisualStyleBackColor = False
        '
        'btnLic_Act
        '
        Me.btnLic_Act.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnLic_Act.Location = New System.Drawing.Point(12, 93)
        Me.btnLic_Act.Name = "btnLic_Act"
        Me.btnLic_Act.Size = New System.Drawing.Size(79, 25)
        Me.btnLic_Act.TabIndex = 2
        Me.btnLic_Act.Text = "Activate"
        Me.btnLic_Act.UseVisualStyleBackColor = False
        '
        'frmCalcOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(261, 223)
        Me.Controls.Add(Me.tabOptions)
        Me.Enabled = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalcOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Options, Tools & LIcensing"
        Me.tabOptions.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tabOptions As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents chkManualCalc As CheckBox
    Friend WithEvents chkVBAalert As CheckBox
    Friend WithEvents chkAllowIter As CheckBox
    Friend WithEvents chkClearLog As CheckBox
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents btnStripWB As Button
    Friend WithEvents btnFindLinks As Button
    Friend WithEvents btnHD_serial As Button
    Friend WithEvents btnProtect As Button
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents btnLic_Purch As Button
    Friend WithEvents btnLic_Deact As Button
    Friend WithEvents btnLic_Act As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Private WithEvents lblStatusMsg As Label
    Friend WithEvents btnLic_Verify As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents btnLic_Trial As Button
    Friend WithEvents chkCalcBeforeSave As CheckBox
    Friend WithEvents lblPRO As Label
    Friend WithEvents ToolTip1 As ToolTip
End Class
