<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcLog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCalcLog))
        Me.btnClear = New System.Windows.Forms.Button()
        Me.btnDisable = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblError = New System.Windows.Forms.Label()
        Me.dgvMesgs = New System.Windows.Forms.DataGridView()
        CType(Me.dgvMesgs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClear
        '
        Me.btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClear.Location = New System.Drawing.Point(6, 174)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(83, 23)
        Me.btnClear.TabIndex = 2
        Me.btnClear.Text = "Clear"
        Me.ToolTip1.SetToolTip(Me.btnClear, "Erase all text from feedback log.")
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'btnDisable
        '
        Me.btnDisable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDisable.Location = New System.Drawing.Point(203, 174)
        Me.btnDisable.Name = "btnDisable"
        Me.btnDisable.Size = New System.Drawing.Size(83, 23)
        Me.btnDisable.TabIndex = 3
        Me.btnDisable.Text = "Disable"
        Me.ToolTip1.SetToolTip(Me.btnDisable, "Permanently hide log window. Re-instate via menu button.")
        Me.btnDisable.UseVisualStyleBackColor = True
        '
        'lblError
        '
        Me.lblError.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lblError.BackColor = System.Drawing.Color.Red
        Me.lblError.ForeColor = System.Drawing.Color.White
        Me.lblError.Location = New System.Drawing.Point(118, 176)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(59, 18)
        Me.lblError.TabIndex = 4
        Me.lblError.Text = "Error"
        Me.lblError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dgvMesgs
        '
        Me.dgvMesgs.AllowDrop = True
        Me.dgvMesgs.AllowUserToAddRows = False
        Me.dgvMesgs.AllowUserToDeleteRows = False
        Me.dgvMesgs.AllowUserToOrderColumns = True
        Me.dgvMesgs.AllowUserToResizeRows = False
        Me.dgvMesgs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvMesgs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMesgs.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgvMesgs.GridColor = System.Drawing.SystemColors.ControlLight
        Me.dgvMesgs.Location = New System.Drawing.Point(6, 3)
        Me.dgvMesgs.Name = "dgvMesgs"
        Me.dgvMesgs.ReadOnly = True
        Me.dgvMesgs.RowHeadersVisible = False
        Me.dgvMesgs.RowTemplate.Height = 18
        Me.dgvMesgs.Size = New System.Drawing.Size(280, 165)
        Me.dgvMesgs.TabIndex = 1
        '
        'frmCalcLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(291, 202)
        Me.Controls.Add(Me.dgvMesgs)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.btnDisable)
        Me.Controls.Add(Me.btnClear)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalcLog"
        Me.ShowInTaskbar = False
        Me.Text = "Calculation Feedback"
        Me.TopMost = True
        CType(Me.dgvMesgs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnClear As Button
    Friend WithEvents btnDisable As Button
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents lblError As Label
    Friend WithEvents dgvMesgs As DataGridView
End Class
