<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConvertUoM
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
        Me.optButton1 = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.optButton2 = New System.Windows.Forms.RadioButton()
        Me.btnSetSrce = New System.Windows.Forms.Button()
        Me.btnSetTrgt = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstCategory = New System.Windows.Forms.ComboBox()
        Me.lblSrceVal = New System.Windows.Forms.Label()
        Me.lblOutcome = New System.Windows.Forms.Label()
        Me.txtOriginal = New System.Windows.Forms.TextBox()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.lstUoM = New System.Windows.Forms.ComboBox()
        Me.lblKnownUoM = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'optButton1
        '
        Me.optButton1.AutoSize = True
        Me.optButton1.Location = New System.Drawing.Point(76, 40)
        Me.optButton1.Name = "optButton1"
        Me.optButton1.Size = New System.Drawing.Size(116, 17)
        Me.optButton1.TabIndex = 0
        Me.optButton1.TabStop = True
        Me.optButton1.Text = "TO workbook UoM"
        Me.ToolTip1.SetToolTip(Me.optButton1, "Convert TO the selected units for this workbook")
        Me.optButton1.UseVisualStyleBackColor = True
        '
        'optButton2
        '
        Me.optButton2.AutoSize = True
        Me.optButton2.Location = New System.Drawing.Point(76, 63)
        Me.optButton2.Name = "optButton2"
        Me.optButton2.Size = New System.Drawing.Size(132, 17)
        Me.optButton2.TabIndex = 1
        Me.optButton2.TabStop = True
        Me.optButton2.Text = "FROM workbook UoM"
        Me.ToolTip1.SetToolTip(Me.optButton2, "Convert to an alternative UoM")
        Me.optButton2.UseVisualStyleBackColor = True
        '
        'btnSetSrce
        '
        Me.btnSetSrce.Location = New System.Drawing.Point(68, 90)
        Me.btnSetSrce.Name = "btnSetSrce"
        Me.btnSetSrce.Size = New System.Drawing.Size(35, 24)
        Me.btnSetSrce.TabIndex = 6
        Me.btnSetSrce.Text = "Set"
        Me.ToolTip1.SetToolTip(Me.btnSetSrce, "Select the source value")
        Me.btnSetSrce.UseVisualStyleBackColor = True
        '
        'btnSetTrgt
        '
        Me.btnSetTrgt.Location = New System.Drawing.Point(23, 151)
        Me.btnSetTrgt.Name = "btnSetTrgt"
        Me.btnSetTrgt.Size = New System.Drawing.Size(278, 20)
        Me.btnSetTrgt.TabIndex = 11
        Me.btnSetTrgt.Text = "Paste conversion into workbook"
        Me.ToolTip1.SetToolTip(Me.btnSetTrgt, "Create the conversion formula")
        Me.btnSetTrgt.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Measure"
        '
        'lstCategory
        '
        Me.lstCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstCategory.FormattingEnabled = True
        Me.lstCategory.Location = New System.Drawing.Point(75, 11)
        Me.lstCategory.Name = "lstCategory"
        Me.lstCategory.Size = New System.Drawing.Size(133, 21)
        Me.lstCategory.TabIndex = 3
        '
        'lblSrceVal
        '
        Me.lblSrceVal.AutoSize = True
        Me.lblSrceVal.Location = New System.Drawing.Point(20, 96)
        Me.lblSrceVal.Name = "lblSrceVal"
        Me.lblSrceVal.Size = New System.Drawing.Size(42, 13)
        Me.lblSrceVal.TabIndex = 4
        Me.lblSrceVal.Text = "Original"
        '
        'lblOutcome
        '
        Me.lblOutcome.AutoSize = True
        Me.lblOutcome.Location = New System.Drawing.Point(20, 127)
        Me.lblOutcome.Name = "lblOutcome"
        Me.lblOutcome.Size = New System.Drawing.Size(37, 13)
        Me.lblOutcome.TabIndex = 5
        Me.lblOutcome.Text = "Result"
        '
        'txtOriginal
        '
        Me.txtOriginal.Location = New System.Drawing.Point(109, 93)
        Me.txtOriginal.Name = "txtOriginal"
        Me.txtOriginal.Size = New System.Drawing.Size(98, 20)
        Me.txtOriginal.TabIndex = 7
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(109, 124)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Size = New System.Drawing.Size(98, 20)
        Me.txtResult.TabIndex = 8
        '
        'lstUoM
        '
        Me.lstUoM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstUoM.FormattingEnabled = True
        Me.lstUoM.Location = New System.Drawing.Point(213, 93)
        Me.lstUoM.Name = "lstUoM"
        Me.lstUoM.Size = New System.Drawing.Size(89, 21)
        Me.lstUoM.TabIndex = 9
        '
        'lblKnownUoM
        '
        Me.lblKnownUoM.Location = New System.Drawing.Point(214, 127)
        Me.lblKnownUoM.Name = "lblKnownUoM"
        Me.lblKnownUoM.Size = New System.Drawing.Size(84, 16)
        Me.lblKnownUoM.TabIndex = 10
        Me.lblKnownUoM.Text = "?"
        '
        'frmConvertUoM
        '
        Me.AcceptButton = Me.btnSetTrgt
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(325, 179)
        Me.Controls.Add(Me.btnSetTrgt)
        Me.Controls.Add(Me.lblKnownUoM)
        Me.Controls.Add(Me.lstUoM)
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.txtOriginal)
        Me.Controls.Add(Me.btnSetSrce)
        Me.Controls.Add(Me.lblOutcome)
        Me.Controls.Add(Me.lblSrceVal)
        Me.Controls.Add(Me.lstCategory)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.optButton2)
        Me.Controls.Add(Me.optButton1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConvertUoM"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Convert UoM"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents optButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstCategory As System.Windows.Forms.ComboBox
    Friend WithEvents lblSrceVal As System.Windows.Forms.Label
    Friend WithEvents lblOutcome As System.Windows.Forms.Label
    Friend WithEvents btnSetSrce As System.Windows.Forms.Button
    Friend WithEvents txtOriginal As System.Windows.Forms.TextBox
    Friend WithEvents txtResult As System.Windows.Forms.TextBox
    Friend WithEvents lstUoM As System.Windows.Forms.ComboBox
    Friend WithEvents lblKnownUoM As System.Windows.Forms.Label
    Friend WithEvents btnSetTrgt As System.Windows.Forms.Button
End Class
