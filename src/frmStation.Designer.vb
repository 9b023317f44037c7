<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStation
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pTische = New System.Windows.Forms.Panel()
        Me.Tisch = New ZenvaVio.Tisch()
        Me.StationPanel = New System.Windows.Forms.Panel()
        Me.pBSynchron = New System.Windows.Forms.PictureBox()
        Me.pBServer = New System.Windows.Forms.PictureBox()
        Me.pbNetwork = New System.Windows.Forms.PictureBox()
        Me.pBClose = New System.Windows.Forms.PictureBox()
        Me.pStation = New System.Windows.Forms.Panel()
        Me.OldOrderTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TimerSynchron = New System.Windows.Forms.Timer(Me.components)
        Me.TCP_TischStatus = New ZenvaVio.clsTCP(Me.components)
        Me.clsSB = New ZenvaVio.clsSendOrder(Me.components)
        Me.Tcp_StatusReset = New ZenvaVio.clsTCP(Me.components)
        Me.pTische.SuspendLayout()
        Me.StationPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'pTische
        '
        Me.pTische.AutoScroll = True
        Me.pTische.BackColor = System.Drawing.Color.White
        Me.pTische.Controls.Add(Me.Tisch)
        Me.pTische.Location = New System.Drawing.Point(0, 29)
        Me.pTische.Name = "pTische"
        Me.pTische.Size = New System.Drawing.Size(240, 220)
        '
        'Tisch
        '
        Me.Tisch.BackColor = System.Drawing.Color.DarkOrange
        Me.Tisch.Location = New System.Drawing.Point(13, 6)
        Me.Tisch.Name = "Tisch"
        Me.Tisch.Size = New System.Drawing.Size(51, 63)
        Me.Tisch.TabIndex = 3
        Me.Tisch.Text = "Tisch1"
        Me.Tisch.Visible = False
        '
        'StationPanel
        '
        Me.StationPanel.Controls.Add(Me.pBSynchron)
        Me.StationPanel.Controls.Add(Me.pBServer)
        Me.StationPanel.Controls.Add(Me.pbNetwork)
        Me.StationPanel.Controls.Add(Me.pBClose)
        Me.StationPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.StationPanel.Location = New System.Drawing.Point(0, 0)
        Me.StationPanel.Name = "StationPanel"
        Me.StationPanel.Size = New System.Drawing.Size(240, 29)
        '
        'pBSynchron
        '
        Me.pBSynchron.Location = New System.Drawing.Point(62, 2)
        Me.pBSynchron.Name = "pBSynchron"
        Me.pBSynchron.Size = New System.Drawing.Size(25, 25)
        Me.pBSynchron.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBServer
        '
        Me.pBServer.Location = New System.Drawing.Point(33, 2)
        Me.pBServer.Name = "pBServer"
        Me.pBServer.Size = New System.Drawing.Size(25, 25)
        Me.pBServer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pbNetwork
        '
        Me.pbNetwork.Location = New System.Drawing.Point(4, 2)
        Me.pbNetwork.Name = "pbNetwork"
        Me.pbNetwork.Size = New System.Drawing.Size(25, 25)
        Me.pbNetwork.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBClose
        '
        Me.pBClose.Location = New System.Drawing.Point(159, 1)
        Me.pBClose.Name = "pBClose"
        Me.pBClose.Size = New System.Drawing.Size(80, 28)
        Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pStation
        '
        Me.pStation.AutoScroll = True
        Me.pStation.BackColor = System.Drawing.Color.Transparent
        Me.pStation.Location = New System.Drawing.Point(0, 250)
        Me.pStation.Name = "pStation"
        Me.pStation.Size = New System.Drawing.Size(240, 70)
        '
        'OldOrderTimer
        '
        Me.OldOrderTimer.Enabled = True
        Me.OldOrderTimer.Interval = 10000
        '
        'TimerSynchron
        '
        Me.TimerSynchron.Enabled = True
        Me.TimerSynchron.Interval = 3000
        '
        'frmStation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.Controls.Add(Me.StationPanel)
        Me.Controls.Add(Me.pTische)
        Me.Controls.Add(Me.pStation)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmStation"
        Me.Text = "Stationen & Tische"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pTische.ResumeLayout(False)
        Me.StationPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pTische As System.Windows.Forms.Panel
    Friend WithEvents StationPanel As System.Windows.Forms.Panel
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents pStation As System.Windows.Forms.Panel
    Friend WithEvents Tisch As Tisch                                ' Tische vor Ort
    Public WithEvents OldOrderTimer As System.Windows.Forms.Timer
    Friend WithEvents TCP_TischStatus As ZenvaVio.clsTCP
    Public WithEvents clsSB As ZenvaVio.clsSendOrder
    Friend WithEvents Tcp_StatusReset As ZenvaVio.clsTCP
    Friend WithEvents TimerSynchron As System.Windows.Forms.Timer
    Friend WithEvents pBSynchron As System.Windows.Forms.PictureBox
    Friend WithEvents pBServer As System.Windows.Forms.PictureBox
    Friend WithEvents pbNetwork As System.Windows.Forms.PictureBox
End Class
