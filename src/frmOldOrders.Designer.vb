<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOldOrders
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
        Me.pBInfo = New System.Windows.Forms.PictureBox()
        Me.StationPanel = New System.Windows.Forms.Panel()
        Me.lblHead = New System.Windows.Forms.Label()
        Me.pBClose = New System.Windows.Forms.PictureBox()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblHinweis = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.StationPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'pBInfo
        '
        Me.pBInfo.Location = New System.Drawing.Point(16, 45)
        Me.pBInfo.Name = "pBInfo"
        Me.pBInfo.Size = New System.Drawing.Size(48, 48)
        Me.pBInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'StationPanel
        '
        Me.StationPanel.Controls.Add(Me.lblHead)
        Me.StationPanel.Controls.Add(Me.pBClose)
        Me.StationPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.StationPanel.Location = New System.Drawing.Point(0, 0)
        Me.StationPanel.Name = "StationPanel"
        Me.StationPanel.Size = New System.Drawing.Size(240, 29)
        '
        'lblHead
        '
        Me.lblHead.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblHead.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.lblHead.Location = New System.Drawing.Point(6, 9)
        Me.lblHead.Name = "lblHead"
        Me.lblHead.Size = New System.Drawing.Size(147, 18)
        '
        'pBClose
        '
        Me.pBClose.Location = New System.Drawing.Point(159, 1)
        Me.pBClose.Name = "pBClose"
        Me.pBClose.Size = New System.Drawing.Size(80, 28)
        Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblMsg.Location = New System.Drawing.Point(70, 45)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(156, 55)
        Me.lblMsg.Text = "..."
        '
        'lblHinweis
        '
        Me.lblHinweis.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblHinweis.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblHinweis.Location = New System.Drawing.Point(16, 132)
        Me.lblHinweis.Name = "lblHinweis"
        Me.lblHinweis.Size = New System.Drawing.Size(210, 134)
        Me.lblHinweis.Text = "..."
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Underline)
        Me.LinkLabel1.ForeColor = System.Drawing.Color.Black
        Me.LinkLabel1.Location = New System.Drawing.Point(16, 110)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(212, 15)
        Me.LinkLabel1.TabIndex = 4
        Me.LinkLabel1.Text = ">> Details der überfälligen Bestellungen"
        '
        'cmdDelete
        '
        Me.cmdDelete.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdDelete.Location = New System.Drawing.Point(25, 282)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(190, 24)
        Me.cmdDelete.TabIndex = 8
        Me.cmdDelete.Text = "Überfällige Bestellungen löschen"
        '
        'frmOldOrders
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lblHinweis)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.StationPanel)
        Me.Controls.Add(Me.pBInfo)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimizeBox = False
        Me.Name = "frmOldOrders"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StationPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pBInfo As System.Windows.Forms.PictureBox
    Friend WithEvents StationPanel As System.Windows.Forms.Panel
    Friend WithEvents lblHead As System.Windows.Forms.Label
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblHinweis As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
End Class
