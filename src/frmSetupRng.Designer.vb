Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetupRng
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()> _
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
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetupRng))
        Me.chkShowHelp = New System.Windows.Forms.CheckBox()
        Me.optButton1 = New System.Windows.Forms.RadioButton()
        Me.optButton2 = New System.Windows.Forms.RadioButton()
        Me.chkCondFormat = New System.Windows.Forms.CheckBox()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.lblCols = New System.Windows.Forms.Label()
        Me.lblRows = New System.Windows.Forms.Label()
        Me.cmdSetUp = New System.Windows.Forms.Button()
        Me.btnGetRng = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblLine = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'chkShowHelp
        '
        Me.chkShowHelp.AutoSize = True
        Me.chkShowHelp.Location = New System.Drawing.Point(37, 32)
        Me.chkShowHelp.Name = "chkShowHelp"
        Me.chkShowHelp.Size = New System.Drawing.Size(96, 17)
        Me.chkShowHelp.TabIndex = 2
        Me.chkShowHelp.Text = "Show help text"
        Me.ToolTip1.SetToolTip(Me.chkShowHelp, "Add column with extended help text.")
        Me.chkShowHelp.UseVisualStyleBackColor = True
        '
        'optButton1
        '
        Me.optButton1.AutoSize = True
        Me.optButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optButton1.Location = New System.Drawing.Point(19, 9)
        Me.optButton1.Name = "optButton1"
        Me.optButton1.Size = New System.Drawing.Size(110, 17)
        Me.optButton1.TabIndex = 1
        Me.optButton1.TabStop = True
        Me.optButton1.Text = "Vertical lay-out"
        Me.optButton1.UseVisualStyleBackColor = True
        '
        'optButton2
        '
        Me.optButton2.AutoSize = True
        Me.optButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optButton2.Location = New System.Drawing.Point(18, 60)
        Me.optButton2.Name = "optButton2"
        Me.optButton2.Size = New System.Drawing.Size(124, 17)
        Me.optButton2.TabIndex = 3
        Me.optButton2.TabStop = True
        Me.optButton2.Text = "Horizontal lay-out"
        Me.optButton2.UseVisualStyleBackColor = True
        '
        'chkCondFormat
        '
        Me.chkCondFormat.AutoSize = True
        Me.chkCondFormat.Location = New System.Drawing.Point(19, 102)
        Me.chkCondFormat.Name = "chkCondFormat"
        Me.chkCondFormat.Size = New System.Drawing.Size(148, 17)
        Me.chkCondFormat.TabIndex = 5
        Me.chkCondFormat.Text = "Add conditional formatting"
        Me.ToolTip1.SetToolTip(Me.chkCondFormat, "Show manual entries in blue font")
        Me.chkCondFormat.UseVisualStyleBackColor = True
        '
        'lblSize
        '
        Me.lblSize.AutoSize = True
        Me.lblSize.Location = New System.Drawing.Point(15, 133)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(75, 13)
        Me.lblSize.TabIndex = 8
        Me.lblSize.Text = "Size needed ="
        '
        'lblCols
        '
        Me.lblCols.AutoSize = True
        Me.lblCols.Location = New System.Drawing.Point(91, 133)
        Me.lblCols.Name = "lblCols"
        Me.lblCols.Size = New System.Drawing.Size(53, 13)
        Me.lblCols.TabIndex = 9
        Me.lblCols.Text = "Columns: "
        '
        'lblRows
        '
        Me.lblRows.AutoSize = True
        Me.lblRows.Location = New System.Drawing.Point(91, 150)
        Me.lblRows.Name = "lblRows"
        Me.lblRows.Size = New System.Drawing.Size(40, 13)
        Me.lblRows.TabIndex = 10
        Me.lblRows.Text = "Rows: "
        '
        'cmdSetUp
        '
        Me.cmdSetUp.Location = New System.Drawing.Point(12, 198)
        Me.cmdSetUp.Name = "cmdSetUp"
        Me.cmdSetUp.Size = New System.Drawing.Size(78, 23)
        Me.cmdSetUp.TabIndex = 6
        Me.cmdSetUp.Text = "Set up"
        Me.ToolTip1.SetToolTip(Me.cmdSetUp, "Create model")
        Me.cmdSetUp.UseVisualStyleBackColor = True
        '
        'btnGetRng
        '
        Me.btnGetRng.Location = New System.Drawing.Point(19, 171)
        Me.btnGetRng.Name = "btnGetRng"
        Me.btnGetRng.Size = New System.Drawing.Size(26, 21)
        Me.btnGetRng.TabIndex = 0
        Me.btnGetRng.Text = "..."
        Me.ToolTip1.SetToolTip(Me.btnGetRng, "Press to select top-left of range.")
        Me.btnGetRng.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(51, 175)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(121, 17)
        Me.lblMsg.TabIndex = 11
        Me.lblMsg.Text = "Label2"
        '
        'lblLine
        '
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLine.Location = New System.Drawing.Point(12, 89)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(160, 1)
        Me.lblLine.TabIndex = 11
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(96, 198)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(77, 23)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'frmSetupRng
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(185, 230)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.btnGetRng)
        Me.Controls.Add(Me.cmdSetUp)
        Me.Controls.Add(Me.lblRows)
        Me.Controls.Add(Me.lblCols)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.chkCondFormat)
        Me.Controls.Add(Me.optButton2)
        Me.Controls.Add(Me.optButton1)
        Me.Controls.Add(Me.chkShowHelp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetupRng"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSetupRng"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkShowHelp As CheckBox
    Friend WithEvents optButton1 As RadioButton
    Friend WithEvents optButton2 As RadioButton
    Friend WithEvents chkCondFormat As CheckBox
    Friend WithEvents lblSize As Label
    Friend WithEvents lblCols As Label
    Friend WithEvents lblRows As Label
    Friend WithEvents cmdSetUp As Button
    Friend WithEvents btnGetRng As Button
    Friend WithEvents lblMsg As Label
    Friend WithEvents lblLine As Label
    Friend WithEvents cmdCancel As Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
