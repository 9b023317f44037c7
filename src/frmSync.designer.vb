<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSync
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
		Me.components = New System.ComponentModel.Container
		Me.lblStatSync1 = New System.Windows.Forms.Label
		Me.cmdConnect = New System.Windows.Forms.Button
		Me.HeadPanel = New System.Windows.Forms.Panel
		Me.pBServer = New System.Windows.Forms.PictureBox
		Me.pBNetwork = New System.Windows.Forms.PictureBox
		Me.pBClose = New System.Windows.Forms.PictureBox
		Me.pBOK = New System.Windows.Forms.PictureBox
		Me.lStatus = New System.Windows.Forms.Label
		Me.lblStatSync2 = New System.Windows.Forms.Label
		Me.lblStatSync3 = New System.Windows.Forms.Label
		Me.cmdOK = New System.Windows.Forms.Button
		Me.TimerSymbole = New System.Windows.Forms.Timer
		Me.ProgressBar = New System.Windows.Forms.ProgressBar
		Me._TCP = New ZenvaVio.clsTCP(Me.components)
		Me.HeadPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'lblStatSync1
		'
		Me.lblStatSync1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
		Me.lblStatSync1.ForeColor = System.Drawing.Color.WhiteSmoke
		Me.lblStatSync1.Location = New System.Drawing.Point(6, 45)
		Me.lblStatSync1.Name = "lblStatSync1"
		Me.lblStatSync1.Size = New System.Drawing.Size(225, 18)
		Me.lblStatSync1.Text = "111"
		'
		'cmdConnect
		'
		Me.cmdConnect.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
		Me.cmdConnect.Location = New System.Drawing.Point(30, 155)
		Me.cmdConnect.Name = "cmdConnect"
		Me.cmdConnect.Size = New System.Drawing.Size(180, 24)
		Me.cmdConnect.TabIndex = 7
		Me.cmdConnect.Text = "Synchronisation starten"
		'
		'HeadPanel
		'
		Me.HeadPanel.Controls.Add(Me.pBServer)
		Me.HeadPanel.Controls.Add(Me.pBNetwork)
		Me.HeadPanel.Controls.Add(Me.pBClose)
		Me.HeadPanel.Dock = System.Windows.Forms.DockStyle.Top
		Me.HeadPanel.Location = New System.Drawing.Point(0, 0)
		Me.HeadPanel.Name = "HeadPanel"
		Me.HeadPanel.Size = New System.Drawing.Size(240, 30)
		'
		'pBServer
		'
		Me.pBServer.Location = New System.Drawing.Point(32, 2)
		Me.pBServer.Name = "pBServer"
		Me.pBServer.Size = New System.Drawing.Size(25, 25)
		Me.pBServer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		'
		'pBNetwork
		'
		Me.pBNetwork.Location = New System.Drawing.Point(4, 2)
		Me.pBNetwork.Name = "pBNetwork"
		Me.pBNetwork.Size = New System.Drawing.Size(25, 25)
		Me.pBNetwork.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		'
		'pBClose
		'
		Me.pBClose.Location = New System.Drawing.Point(159, 1)
		Me.pBClose.Name = "pBClose"
		Me.pBClose.Size = New System.Drawing.Size(80, 28)
		Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		'
		'pBOK
		'
		Me.pBOK.Location = New System.Drawing.Point(30, 280)
		Me.pBOK.Name = "pBOK"
		Me.pBOK.Size = New System.Drawing.Size(24, 24)
		Me.pBOK.Visible = False
		'
		'lStatus
		'
		Me.lStatus.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
		Me.lStatus.ForeColor = System.Drawing.Color.WhiteSmoke
		Me.lStatus.Location = New System.Drawing.Point(6, 105)
		Me.lStatus.Name = "lStatus"
		Me.lStatus.Size = New System.Drawing.Size(225, 38)
		'
		'lblStatSync2
		'
		Me.lblStatSync2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
		Me.lblStatSync2.ForeColor = System.Drawing.Color.WhiteSmoke
		Me.lblStatSync2.Location = New System.Drawing.Point(6, 65)
		Me.lblStatSync2.Name = "lblStatSync2"
		Me.lblStatSync2.Size = New System.Drawing.Size(225, 18)
		Me.lblStatSync2.Text = "222"
		'
		'lblStatSync3
		'
		Me.lblStatSync3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
		Me.lblStatSync3.ForeColor = System.Drawing.Color.WhiteSmoke
		Me.lblStatSync3.Location = New System.Drawing.Point(6, 85)
		Me.lblStatSync3.Name = "lblStatSync3"
		Me.lblStatSync3.Size = New System.Drawing.Size(225, 18)
		Me.lblStatSync3.Text = "333"
		'
		'cmdOK
		'
		Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
		Me.cmdOK.Location = New System.Drawing.Point(86, 280)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(67, 24)
		Me.cmdOK.TabIndex = 9
		Me.cmdOK.Text = "Weiter >>"
		Me.cmdOK.Visible = False
		'
		'TimerSymbole
		'
		Me.TimerSymbole.Enabled = True
		Me.TimerSymbole.Interval = 1000
		'
		'ProgressBar
		'
		Me.ProgressBar.Location = New System.Drawing.Point(30, 280)
		Me.ProgressBar.Name = "ProgressBar"
		Me.ProgressBar.Size = New System.Drawing.Size(180, 24)
		Me.ProgressBar.Visible = False
		'
		'frmSync
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoScroll = True
		Me.ClientSize = New System.Drawing.Size(240, 320)
		Me.Controls.Add(Me.ProgressBar)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblStatSync3)
		Me.Controls.Add(Me.lblStatSync2)
		Me.Controls.Add(Me.lStatus)
		Me.Controls.Add(Me.pBOK)
		Me.Controls.Add(Me.HeadPanel)
		Me.Controls.Add(Me.cmdConnect)
		Me.Controls.Add(Me.lblStatSync1)
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(0, 0)
		Me.Name = "frmSync"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.HeadPanel.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents lblStatSync1 As System.Windows.Forms.Label
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Friend WithEvents HeadPanel As System.Windows.Forms.Panel
    Friend WithEvents pBNetwork As System.Windows.Forms.PictureBox
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents pBOK As System.Windows.Forms.PictureBox
    Friend WithEvents _TCP As ZenvaVio.clsTCP
    Friend WithEvents lStatus As System.Windows.Forms.Label
    Friend WithEvents pBServer As System.Windows.Forms.PictureBox
    Friend WithEvents lblStatSync2 As System.Windows.Forms.Label
    Friend WithEvents lblStatSync3 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents TimerSymbole As System.Windows.Forms.Timer
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
End Class
