<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.cmdWebAccess = New System.Windows.Forms.Button()
        Me.cmdWeb = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.imgLogo = New System.Windows.Forms.PictureBox()
        Me.lblLicenseType = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblLic_TYPE = New System.Windows.Forms.Label()
        Me.imgMollier = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.imgLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgMollier, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdWebAccess
        '
        Me.cmdWebAccess.BackColor = System.Drawing.Color.Blue
        Me.cmdWebAccess.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdWebAccess.ForeColor = System.Drawing.Color.Blue
        Me.cmdWebAccess.Location = New System.Drawing.Point(126, 89)
        Me.cmdWebAccess.Name = "cmdWebAccess"
        Me.cmdWebAccess.Size = New System.Drawing.Size(672, 2)
        Me.cmdWebAccess.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cmdWebAccess, "Click to access our website...")
        Me.cmdWebAccess.UseVisualStyleBackColor = False
        Me.cmdWebAccess.Visible = False
        '
        'cmdWeb
        '
        Me.cmdWeb.Location = New System.Drawing.Point(140, 289)
        Me.cmdWeb.Name = "cmdWeb"
        Me.cmdWeb.Size = New System.Drawing.Size(53, 23)
        Me.cmdWeb.TabIndex = 7
        Me.cmdWeb.Text = "Web..."
        Me.ToolTip1.SetToolTip(Me.cmdWeb, "Close About window.")
        Me.cmdWeb.UseVisualStyleBackColor = True
        Me.cmdWeb.Visible = False
        '
        'imgLogo
        '
        Me.imgLogo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.imgLogo.Enabled = False
        Me.imgLogo.Image = CType(resources.GetObject("imgLogo.Image"), System.Drawing.Image)
        Me.imgLogo.Location = New System.Drawing.Point(0, -1)
        Me.imgLogo.Name = "imgLogo"
        Me.imgLogo.Size = New System.Drawing.Size(818, 324)
        Me.imgLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgLogo.TabIndex = 0
        Me.imgLogo.TabStop = False
        Me.ToolTip1.SetToolTip(Me.imgLogo, "Click to access www.vendor.example")
        '
        'lblLicenseType
        '
        Me.lblLicenseType.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblLicenseType.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLicenseType.ForeColor = System.Drawing.Color.Navy
        Me.lblLicenseType.Location = New System.Drawing.Point(329, 269)
        Me.lblLicenseType.Name = "lblLicenseType"
        Me.lblLicenseType.Size = New System.Drawing.Size(109, 20)
        Me.lblLicenseType.TabIndex = 9
        Me.lblLicenseType.Text = "License type:"
        Me.lblLicenseType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.Navy
        Me.lblVersion.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblVersion.Location = New System.Drawing.Point(207, 174)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(410, 45)
        Me.lblVersion.TabIndex = 10
        Me.lblVersion.Text = "BradaLio ToolKit vX.X"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLic_TYPE
        '
        Me.lblLic_TYPE.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lblLic_TYPE.Enabled = False
        Me.lblLic_TYPE.Font = New System.Drawing.Font("Arial Black", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLic_TYPE.ForeColor = System.Drawing.Color.Navy
        Me.lblLic_TYPE.Location = New System.Drawing.Point(432, 265)
        Me.lblLic_TYPE.Name = "lblLic_TYPE"
        Me.lblLic_TYPE.Size = New System.Drawing.Size(165, 27)
        Me.lblLic_TYPE.TabIndex = 11
        Me.lblLic_TYPE.Text = "TRIAL"
        Me.lblLic_TYPE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'imgMollier
        '
        Me.imgMollier.Image = CType(resources.GetObject("imgMollier.Image"), System.Drawing.Image)
        Me.imgMollier.Location = New System.Drawing.Point(632, 154)
        Me.imgMollier.Name = "imgMollier"
        Me.imgMollier.Size = New System.Drawing.Size(166, 159)
        Me.imgMollier.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.imgMollier.TabIndex = 1
        Me.imgMollier.TabStop = False
        '
        'Label3
        '
        Me.Label3.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Label3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.DimGray
        Me.Label3.Location = New System.Drawing.Point(207, 233)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(410, 18)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "modelling and analysis of utility system performance"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(206, 154)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(412, 159)
        Me.Label1.TabIndex = 12
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(818, 325)
        Me.Controls.Add(Me.lblLic_TYPE)
        Me.Controls.Add(Me.lblLicenseType)
        Me.Controls.Add(Me.cmdWeb)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdWebAccess)
        Me.Controls.Add(Me.imgMollier)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.imgLogo)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        CType(Me.imgLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgMollier, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents imgLogo As System.Windows.Forms.PictureBox
    Friend WithEvents cmdWebAccess As System.Windows.Forms.Button
    Friend WithEvents cmdWeb As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblLicenseType As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblLic_TYPE As System.Windows.Forms.Label
    Friend WithEvents imgMollier As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As Label
End Class
