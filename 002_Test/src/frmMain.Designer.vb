<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtFullName As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblGAC As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblMC As System.Windows.Forms.Label
    Friend WithEvents lblLocation As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblLicense As System.Windows.Forms.Label
    Friend WithEvents txtMC As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents lblGet As System.Windows.Forms.Label
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    Me.txtFullName = New System.Windows.Forms.TextBox
    Me.lblStatus = New System.Windows.Forms.Label
    Me.TabControl1 = New System.Windows.Forms.TabControl
    Me.TabPage1 = New System.Windows.Forms.TabPage
    Me.Label5 = New System.Windows.Forms.Label
    Me.lblGAC = New System.Windows.Forms.Label
    Me.Label4 = New System.Windows.Forms.Label
    Me.lblMC = New System.Windows.Forms.Label
    Me.lblLocation = New System.Windows.Forms.Label
    Me.Label2 = New System.Windows.Forms.Label
    Me.lblLicense = New System.Windows.Forms.Label
    Me.txtMC = New System.Windows.Forms.TextBox
    Me.lblDesc = New System.Windows.Forms.Label
    Me.lblGet = New System.Windows.Forms.Label
    Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
    Me.TabPage2 = New System.Windows.Forms.TabPage
    Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
    Me.Label1 = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.TabControl1.SuspendLayout()
    Me.TabPage1.SuspendLayout()
    Me.TabPage2.SuspendLayout()
    Me.SuspendLayout()
    '
    'PictureBox1
    '
    Me.PictureBox1.Location = New System.Drawing.Point(0, 160)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(40, 40)
    Me.PictureBox1.TabIndex = 23
    Me.PictureBox1.TabStop = False
    '
    'txtFullName
    '
    Me.txtFullName.Location = New System.Drawing.Point(104, 7)
    Me.txtFullName.Name = "txtFullName"
    Me.txtFullName.Size = New System.Drawing.Size(392, 20)
    Me.txtFullName.TabIndex = 1
    Me.txtFullName.Text = ""
    '
    'lblStatus
    '
    Me.lblStatus.ForeColor = System.Drawing.Color.Red
    Me.lblStatus.Location = New System.Drawing.Point(112, 8)
    Me.lblStatus.Name = "lblStatus"
    Me.lblStatus.Size = New System.Drawing.Size(384, 48)
    Me.lblStatus.TabIndex = 11
    '
    'TabControl1
    '
    Me.TabControl1.Controls.Add(Me.TabPage1)
    Me.TabControl1.Controls.Add(Me.TabPage2)
    Me.TabControl1.Location = New System.Drawing.Point(8, 8)
    Me.TabControl1.Name = "TabControl1"
    Me.TabControl1.SelectedIndex = 0
    Me.TabControl1.Size = New System.Drawing.Size(520, 208)
    Me.TabControl1.TabIndex = 0
    '
    'TabPage1
    '
    Me.TabPage1.Controls.Add(Me.Label5)
    Me.TabPage1.Controls.Add(Me.lblGAC)
    Me.TabPage1.Controls.Add(Me.Label4)
    Me.TabPage1.Controls.Add(Me.lblMC)
    Me.TabPage1.Controls.Add(Me.lblLocation)
    Me.TabPage1.Controls.Add(Me.Label2)
    Me.TabPage1.Controls.Add(Me.lblLicense)
    Me.TabPage1.Controls.Add(Me.txtMC)
    Me.TabPage1.Controls.Add(Me.lblDesc)
    Me.TabPage1.Controls.Add(Me.lblGet)
    Me.TabPage1.Controls.Add(Me.lblStatus)
    Me.TabPage1.Controls.Add(Me.LinkLabel2)
    Me.TabPage1.Location = New System.Drawing.Point(4, 22)
    Me.TabPage1.Name = "TabPage1"
    Me.TabPage1.Size = New System.Drawing.Size(512, 182)
    Me.TabPage1.TabIndex = 0
    Me.TabPage1.Text = "Prerequisites"
    '
    'Label5
    '
    Me.Label5.Location = New System.Drawing.Point(8, 88)
    Me.Label5.Name = "Label5"
    Me.Label5.TabIndex = 21
    Me.Label5.Text = "GAC"
    '
    'lblGAC
    '
    Me.lblGAC.Location = New System.Drawing.Point(112, 88)
    Me.lblGAC.Name = "lblGAC"
    Me.lblGAC.Size = New System.Drawing.Size(384, 16)
    Me.lblGAC.TabIndex = 20
    '
    'Label4
    '
    Me.Label4.Location = New System.Drawing.Point(8, 128)
    Me.Label4.Name = "Label4"
    Me.Label4.TabIndex = 19
    Me.Label4.Text = "Machine Code"
    '
    'lblMC
    '
    Me.lblMC.Location = New System.Drawing.Point(8, 153)
    Me.lblMC.Name = "lblMC"
    Me.lblMC.Size = New System.Drawing.Size(88, 24)
    Me.lblMC.TabIndex = 17
    Me.lblMC.Text = "Machine Code"
    Me.lblMC.Visible = False
    '
    'lblLocation
    '
    Me.lblLocation.Location = New System.Drawing.Point(112, 72)
    Me.lblLocation.Name = "lblLocation"
    Me.lblLocation.Size = New System.Drawing.Size(384, 16)
    Me.lblLocation.TabIndex = 14
    Me.lblLocation.Text = "Label4"
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(8, 72)
    Me.Label2.Name = "Label2"
    Me.Label2.TabIndex = 13
    Me.Label2.Text = "Location"
    '
    'lblLicense
    '
    Me.lblLicense.Location = New System.Drawing.Point(8, 48)
    Me.lblLicense.Name = "lblLicense"
    Me.lblLicense.Size = New System.Drawing.Size(496, 16)
    Me.lblLicense.TabIndex = 12
    '
    'txtMC
    '
    Me.txtMC.Location = New System.Drawing.Point(104, 153)
    Me.txtMC.Name = "txtMC"
    Me.txtMC.Size = New System.Drawing.Size(400, 20)
    Me.txtMC.TabIndex = 18
    Me.txtMC.Visible = False
    '
    'lblDesc
    '
    Me.lblDesc.Location = New System.Drawing.Point(8, 128)
    Me.lblDesc.Name = "lblDesc"
    Me.lblDesc.Size = New System.Drawing.Size(496, 40)
    Me.lblDesc.TabIndex = 15
    '
    'lblGet
    '
    Me.lblGet.Location = New System.Drawing.Point(8, 104)
    Me.lblGet.Name = "lblGet"
    Me.lblGet.TabIndex = 16
    '
    'LinkLabel2
    '
    Me.LinkLabel2.Location = New System.Drawing.Point(400, 107)
    Me.LinkLabel2.Name = "LinkLabel2"
    Me.LinkLabel2.Size = New System.Drawing.Size(104, 16)
    Me.LinkLabel2.TabIndex = 22
    Me.LinkLabel2.TabStop = True
    Me.LinkLabel2.Text = "www.mailvendor.example"
    Me.LinkLabel2.Visible = False
    '
    'TabPage2
    '
    Me.TabPage2.Controls.Add(Me.LinkLabel1)
    Me.TabPage2.Controls.Add(Me.Label1)
    Me.TabPage2.Controls.Add(Me.txtFullName)
    Me.TabPage2.Controls.Add(Me.Label3)
    Me.TabPage2.Location = New System.Drawing.Point(4, 22)
    Me.TabPage2.Name = "TabPage2"
    Me.TabPage2.Size = New System.Drawing.Size(512, 182)
    Me.TabPage2.TabIndex = 1
    Me.TabPage2.Text = "About"
    '
    'LinkLabel1
    '
    Me.LinkLabel1.Location = New System.Drawing.Point(472, 32)
    Me.LinkLabel1.Name = "LinkLabel1"
    Me.LinkLabel1.Size = New System.Drawing.Size(104, 16)
    Me.LinkLabel1.TabIndex = 22
    Me.LinkLabel1.TabStop = True
    Me.LinkLabel1.Text = "www.mailvendor.example"
    '
    'Label1
    '
    Me.Label1.Enabled = False
    Me.Label1.Location = New System.Drawing.Point(64, 32)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(400, 80)
    Me.Label1.TabIndex = 21
    Me.Label1.Text = "devMail.Net. ©2003-2004 Contoso Software, Inc. All Rights Reserved."
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(8, 8)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(88, 16)
    Me.Label3.TabIndex = 0
    Me.Label3.Text = "Full Name"
    '
    'frmMain
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
    Me.ClientSize = New System.Drawing.Size(536, 216)
    Me.Controls.Add(Me.PictureBox1)
    Me.Controls.Add(Me.TabControl1)
    Me.Name = "frmMain"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "Check devMail.Net InstallationFrom"
    Me.TabControl1.ResumeLayout(False)
    Me.TabPage1.ResumeLayout(False)
    Me.TabPage2.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
