<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKonfig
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lblWLAN = New System.Windows.Forms.Label()
        Me.txtWLAN = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(8, 12)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(224, 18)
        Me.lblServer.Text = "Server (IP-Adresse)"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(8, 32)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(224, 21)
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(8, 62)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(224, 18)
        Me.lblPort.Text = "Port"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(8, 82)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(224, 21)
        '
        'lblWLAN
        '
        Me.lblWLAN.Location = New System.Drawing.Point(8, 112)
        Me.lblWLAN.Name = "lblWLAN"
        Me.lblWLAN.Size = New System.Drawing.Size(224, 18)
        Me.lblWLAN.Text = "WLAN-Netz"
        '
        'txtWLAN
        '
        Me.txtWLAN.Location = New System.Drawing.Point(8, 132)
        Me.txtWLAN.Name = "txtWLAN"
        Me.txtWLAN.Size = New System.Drawing.Size(224, 21)
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(8, 240)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(108, 40)
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(124, 240)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(108, 40)
        Me.cmdCancel.Text = "Abbrechen"
        '
        'frmKonfig
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblWLAN)
        Me.Controls.Add(Me.txtWLAN)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.MinimizeBox = False
        Me.Name = "frmKonfig"
        Me.Text = "Konfiguration"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblWLAN As System.Windows.Forms.Label
    Friend WithEvents txtWLAN As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
