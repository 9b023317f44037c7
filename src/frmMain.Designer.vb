<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ButtonPanel = New System.Windows.Forms.Panel()
        Me.txtPIN = New System.Windows.Forms.TextBox()
        Me.cmdEnter = New System.Windows.Forms.Button()
        Me.cmdClear = New System.Windows.Forms.Button()
        Me.cmd0 = New System.Windows.Forms.Button()
        Me.cmd9 = New System.Windows.Forms.Button()
        Me.cmd8 = New System.Windows.Forms.Button()
        Me.cmd7 = New System.Windows.Forms.Button()
        Me.cmd6 = New System.Windows.Forms.Button()
        Me.cmd5 = New System.Windows.Forms.Button()
        Me.cmd4 = New System.Windows.Forms.Button()
        Me.cmd3 = New System.Windows.Forms.Button()
        Me.cmd2 = New System.Windows.Forms.Button()
        Me.cmd1 = New System.Windows.Forms.Button()
        Me.pBExit = New System.Windows.Forms.PictureBox()
        Me.pBSynchron = New System.Windows.Forms.PictureBox()
        Me.HGLogin = New System.Windows.Forms.PictureBox()
        Me.pBSending = New System.Windows.Forms.PictureBox()
        Me.pBMenue = New System.Windows.Forms.PictureBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.pBNetwork = New System.Windows.Forms.PictureBox()
        Me.pBServer = New System.Windows.Forms.PictureBox()
        Me.pButton = New System.Windows.Forms.Panel()
        Me.TimerSymbole = New System.Windows.Forms.Timer()
        Me.ButtonPanel.SuspendLayout()
        Me.pButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonPanel
        '
        Me.ButtonPanel.BackColor = System.Drawing.Color.Transparent
        Me.ButtonPanel.Controls.Add(Me.txtPIN)
        Me.ButtonPanel.Controls.Add(Me.cmdEnter)
        Me.ButtonPanel.Controls.Add(Me.cmdClear)
        Me.ButtonPanel.Controls.Add(Me.cmd0)
        Me.ButtonPanel.Controls.Add(Me.cmd9)
        Me.ButtonPanel.Controls.Add(Me.cmd8)
        Me.ButtonPanel.Controls.Add(Me.cmd7)
        Me.ButtonPanel.Controls.Add(Me.cmd6)
        Me.ButtonPanel.Controls.Add(Me.cmd5)
        Me.ButtonPanel.Controls.Add(Me.cmd4)
        Me.ButtonPanel.Controls.Add(Me.cmd3)
        Me.ButtonPanel.Controls.Add(Me.cmd2)
        Me.ButtonPanel.Controls.Add(Me.cmd1)
        Me.ButtonPanel.Location = New System.Drawing.Point(28, 74)
        Me.ButtonPanel.Name = "ButtonPanel"
        Me.ButtonPanel.Size = New System.Drawing.Size(177, 194)
        '
        'txtPIN
        '
        Me.txtPIN.Location = New System.Drawing.Point(12, 11)
        Me.txtPIN.Name = "txtPIN"
        Me.txtPIN.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPIN.Size = New System.Drawing.Size(156, 21)
        Me.txtPIN.TabIndex = 12
        '
        'cmdEnter
        '
        Me.cmdEnter.Location = New System.Drawing.Point(123, 38)
        Me.cmdEnter.Name = "cmdEnter"
        Me.cmdEnter.Size = New System.Drawing.Size(45, 146)
        Me.cmdEnter.TabIndex = 11
        Me.cmdEnter.Text = "Okay"
        '
        'cmdClear
        '
        Me.cmdClear.Location = New System.Drawing.Point(49, 149)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(72, 35)
        Me.cmdClear.TabIndex = 10
        Me.cmdClear.Text = "C"
        '
        'cmd0
        '
        Me.cmd0.Location = New System.Drawing.Point(12, 149)
        Me.cmd0.Name = "cmd0"
        Me.cmd0.Size = New System.Drawing.Size(35, 35)
        Me.cmd0.TabIndex = 9
        Me.cmd0.Text = "0"
        '
        'cmd9
        '
        Me.cmd9.Location = New System.Drawing.Point(86, 38)
        Me.cmd9.Name = "cmd9"
        Me.cmd9.Size = New System.Drawing.Size(35, 35)
        Me.cmd9.TabIndex = 8
        Me.cmd9.Text = "9"
        '
        'cmd8
        '
        Me.cmd8.Location = New System.Drawing.Point(49, 38)
        Me.cmd8.Name = "cmd8"
        Me.cmd8.Size = New System.Drawing.Size(35, 35)
        Me.cmd8.TabIndex = 7
        Me.cmd8.Text = "8"
        '
        'cmd7
        '
        Me.cmd7.Location = New System.Drawing.Point(12, 38)
        Me.cmd7.Name = "cmd7"
        Me.cmd7.Size = New System.Drawing.Size(35, 35)
        Me.cmd7.TabIndex = 6
        Me.cmd7.Text = "7"
        '
        'cmd6
        '
        Me.cmd6.Location = New System.Drawing.Point(86, 75)
        Me.cmd6.Name = "cmd6"
        Me.cmd6.Size = New System.Drawing.Size(35, 35)
        Me.cmd6.TabIndex = 5
        Me.cmd6.Text = "6"
        '
        'cmd5
        '
        Me.cmd5.Location = New System.Drawing.Point(49, 75)
        Me.cmd5.Name = "cmd5"
        Me.cmd5.Size = New System.Drawing.Size(35, 35)
        Me.cmd5.TabIndex = 4
        Me.cmd5.Text = "5"
        '
        'cmd4
        '
        Me.cmd4.Location = New System.Drawing.Point(12, 75)
        Me.cmd4.Name = "cmd4"
        Me.cmd4.Size = New System.Drawing.Size(35, 35)
        Me.cmd4.TabIndex = 3
        Me.cmd4.Text = "4"
        '
        'cmd3
        '
        Me.cmd3.Location = New System.Drawing.Point(86, 112)
        Me.cmd3.Name = "cmd3"
        Me.cmd3.Size = New System.Drawing.Size(35, 35)
        Me.cmd3.TabIndex = 2
        Me.cmd3.Text = "3"
        '
        'cmd2
        '
        Me.cmd2.Location = New System.Drawing.Point(49, 112)
        Me.cmd2.Name = "cmd2"
        Me.cmd2.Size = New System.Drawing.Size(35, 35)
        Me.cmd2.TabIndex = 1
        Me.cmd2.Text = "2"
        '
        'cmd1
        '
        Me.cmd1.Location = New System.Drawing.Point(12, 112)
        Me.cmd1.Name = "cmd1"
        Me.cmd1.Size = New System.Drawing.Size(35, 35)
        Me.cmd1.TabIndex = 0
        Me.cmd1.Text = "1"
        '
        'pBExit
        '
        Me.pBExit.Location = New System.Drawing.Point(151, 20)
        Me.pBExit.Name = "pBExit"
        Me.pBExit.Size = New System.Drawing.Size(63, 39)
        Me.pBExit.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBSynchron
        '
        Me.pBSynchron.Location = New System.Drawing.Point(95, 0)
        Me.pBSynchron.Name = "pBSynchron"
        Me.pBSynchron.Size = New System.Drawing.Size(40, 23)
        Me.pBSynchron.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'HGLogin
        '
        Me.HGLogin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HGLogin.Image = CType(resources.GetObject("HGLogin.Image"), System.Drawing.Image)
        Me.HGLogin.Location = New System.Drawing.Point(0, 0)
        Me.HGLogin.Name = "HGLogin"
        Me.HGLogin.Size = New System.Drawing.Size(240, 320)
        Me.HGLogin.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBSending
        '
        Me.pBSending.Location = New System.Drawing.Point(165, 0)
        Me.pBSending.Name = "pBSending"
        Me.pBSending.Size = New System.Drawing.Size(16, 16)
        Me.pBSending.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBMenue
        '
        Me.pBMenue.BackColor = System.Drawing.Color.Transparent
        Me.pBMenue.Location = New System.Drawing.Point(141, 0)
        Me.pBMenue.Name = "pBMenue"
        Me.pBMenue.Size = New System.Drawing.Size(40, 23)
        Me.pBMenue.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblVersion.Location = New System.Drawing.Point(40, 68)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(119, 13)
        Me.lblVersion.Text = "Version "
        '
        'pBNetwork
        '
        Me.pBNetwork.Location = New System.Drawing.Point(25, 0)
        Me.pBNetwork.Name = "pBNetwork"
        Me.pBNetwork.Size = New System.Drawing.Size(24, 24)
        Me.pBNetwork.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBServer
        '
        Me.pBServer.Location = New System.Drawing.Point(50, 0)
        Me.pBServer.Name = "pBServer"
        Me.pBServer.Size = New System.Drawing.Size(24, 24)
        Me.pBServer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pButton
        '
        Me.pButton.BackColor = System.Drawing.Color.Silver
        Me.pButton.Controls.Add(Me.pBMenue)
        Me.pButton.Controls.Add(Me.pBServer)
        Me.pButton.Controls.Add(Me.pBSending)
        Me.pButton.Controls.Add(Me.pBSynchron)
        Me.pButton.Controls.Add(Me.pBNetwork)
        Me.pButton.Location = New System.Drawing.Point(14, 274)
        Me.pButton.Name = "pButton"
        Me.pButton.Size = New System.Drawing.Size(200, 24)
        '
        'TimerSymbole
        '
        Me.TimerSymbole.Enabled = True
        Me.TimerSymbole.Interval = 1500
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.Controls.Add(Me.pButton)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.pBExit)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.HGLogin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "frmMain"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ButtonPanel.ResumeLayout(False)
        Me.pButton.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonPanel As System.Windows.Forms.Panel
    Friend WithEvents txtPIN As System.Windows.Forms.TextBox
    Friend WithEvents cmdEnter As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmd0 As System.Windows.Forms.Button
    Friend WithEvents cmd9 As System.Windows.Forms.Button
    Friend WithEvents cmd8 As System.Windows.Forms.Button
    Friend WithEvents cmd7 As System.Windows.Forms.Button
    Friend WithEvents cmd6 As System.Windows.Forms.Button
    Friend WithEvents cmd5 As System.Windows.Forms.Button
    Friend WithEvents cmd4 As System.Windows.Forms.Button
    Friend WithEvents cmd3 As System.Windows.Forms.Button
    Friend WithEvents cmd2 As System.Windows.Forms.Button
    Friend WithEvents cmd1 As System.Windows.Forms.Button
    Friend WithEvents HGLogin As System.Windows.Forms.PictureBox
    Friend WithEvents pBSynchron As System.Windows.Forms.PictureBox
    Friend WithEvents pBExit As System.Windows.Forms.PictureBox
    Friend WithEvents pBSending As System.Windows.Forms.PictureBox
    Friend WithEvents pBMenue As System.Windows.Forms.PictureBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents pBNetwork As System.Windows.Forms.PictureBox
    Friend WithEvents pBServer As System.Windows.Forms.PictureBox
    Friend WithEvents pButton As System.Windows.Forms.Panel
    Friend WithEvents TimerSymbole As System.Windows.Forms.Timer
End Class
