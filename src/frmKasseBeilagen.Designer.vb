Option Explicit On 
Option Strict On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKasseBeilagen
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
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StationPanel = New System.Windows.Forms.Panel
        Me.LblHeadTitel = New System.Windows.Forms.Label
        Me.pBClose = New System.Windows.Forms.PictureBox
        Me.pButton = New System.Windows.Forms.Panel
        Me.cmdClear = New System.Windows.Forms.Button
        Me.cmd9 = New System.Windows.Forms.Button
        Me.cmd8 = New System.Windows.Forms.Button
        Me.cmd7 = New System.Windows.Forms.Button
        Me.cmd6 = New System.Windows.Forms.Button
        Me.cmd5 = New System.Windows.Forms.Button
        Me.cmd4 = New System.Windows.Forms.Button
        Me.cmd3 = New System.Windows.Forms.Button
        Me.cmd2 = New System.Windows.Forms.Button
        Me.cmd1 = New System.Windows.Forms.Button
        Me.pWG = New System.Windows.Forms.Panel
        Me.cmdWG6 = New System.Windows.Forms.Button
        Me.cmdWG5 = New System.Windows.Forms.Button
        Me.cmdWG0 = New System.Windows.Forms.Button
        Me.cmdWG3 = New System.Windows.Forms.Button
        Me.cmdWG2 = New System.Windows.Forms.Button
        Me.cmdWG4 = New System.Windows.Forms.Button
        Me.cmdWG1 = New System.Windows.Forms.Button
        Me.GEBeilagen = New System.Windows.Forms.DataGrid
        Me.GEAuswahl = New System.Windows.Forms.DataGrid
        Me.StationPanel.SuspendLayout()
        Me.pButton.SuspendLayout()
        Me.pWG.SuspendLayout()
        Me.SuspendLayout()
        '
        'StationPanel
        '
        Me.StationPanel.Controls.Add(Me.LblHeadTitel)
        Me.StationPanel.Controls.Add(Me.pBClose)
        Me.StationPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.StationPanel.Location = New System.Drawing.Point(0, 0)
        Me.StationPanel.Name = "StationPanel"
        Me.StationPanel.Size = New System.Drawing.Size(240, 29)
        '
        'LblHeadTitel
        '
        Me.LblHeadTitel.ForeColor = System.Drawing.Color.White
        Me.LblHeadTitel.Location = New System.Drawing.Point(2, 7)
        Me.LblHeadTitel.Name = "LblHeadTitel"
        Me.LblHeadTitel.Size = New System.Drawing.Size(114, 18)
        Me.LblHeadTitel.Text = "Beilagen wählen ..."
        '
        'pBClose
        '
        Me.pBClose.Location = New System.Drawing.Point(120, 0)
        Me.pBClose.Name = "pBClose"
        Me.pBClose.Size = New System.Drawing.Size(120, 28)
        Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pButton
        '
        Me.pButton.Controls.Add(Me.cmdClear)
        Me.pButton.Controls.Add(Me.cmd9)
        Me.pButton.Controls.Add(Me.cmd8)
        Me.pButton.Controls.Add(Me.cmd7)
        Me.pButton.Controls.Add(Me.cmd6)
        Me.pButton.Controls.Add(Me.cmd5)
        Me.pButton.Controls.Add(Me.cmd4)
        Me.pButton.Controls.Add(Me.cmd3)
        Me.pButton.Controls.Add(Me.cmd2)
        Me.pButton.Controls.Add(Me.cmd1)
        Me.pButton.Location = New System.Drawing.Point(0, 28)
        Me.pButton.Name = "pButton"
        Me.pButton.Size = New System.Drawing.Size(237, 26)
        '
        'cmdClear
        '
        Me.cmdClear.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdClear.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.cmdClear.ForeColor = System.Drawing.Color.Red
        Me.cmdClear.Location = New System.Drawing.Point(202, 4)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(32, 18)
        Me.cmdClear.TabIndex = 34
        Me.cmdClear.Text = "X"
        '
        'cmd9
        '
        Me.cmd9.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd9.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd9.Location = New System.Drawing.Point(178, 4)
        Me.cmd9.Name = "cmd9"
        Me.cmd9.Size = New System.Drawing.Size(20, 18)
        Me.cmd9.TabIndex = 32
        Me.cmd9.Text = "9"
        '
        'cmd8
        '
        Me.cmd8.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd8.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd8.Location = New System.Drawing.Point(156, 4)
        Me.cmd8.Name = "cmd8"
        Me.cmd8.Size = New System.Drawing.Size(20, 18)
        Me.cmd8.TabIndex = 31
        Me.cmd8.Text = "8"
        '
        'cmd7
        '
        Me.cmd7.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd7.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd7.Location = New System.Drawing.Point(134, 4)
        Me.cmd7.Name = "cmd7"
        Me.cmd7.Size = New System.Drawing.Size(20, 18)
        Me.cmd7.TabIndex = 30
        Me.cmd7.Text = "7"
        '
        'cmd6
        '
        Me.cmd6.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd6.Location = New System.Drawing.Point(112, 4)
        Me.cmd6.Name = "cmd6"
        Me.cmd6.Size = New System.Drawing.Size(20, 18)
        Me.cmd6.TabIndex = 29
        Me.cmd6.Text = "6"
        '
        'cmd5
        '
        Me.cmd5.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd5.Location = New System.Drawing.Point(90, 4)
        Me.cmd5.Name = "cmd5"
        Me.cmd5.Size = New System.Drawing.Size(20, 18)
        Me.cmd5.TabIndex = 28
        Me.cmd5.Text = "5"
        '
        'cmd4
        '
        Me.cmd4.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd4.Location = New System.Drawing.Point(68, 4)
        Me.cmd4.Name = "cmd4"
        Me.cmd4.Size = New System.Drawing.Size(20, 18)
        Me.cmd4.TabIndex = 27
        Me.cmd4.Text = "4"
        '
        'cmd3
        '
        Me.cmd3.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd3.Location = New System.Drawing.Point(46, 4)
        Me.cmd3.Name = "cmd3"
        Me.cmd3.Size = New System.Drawing.Size(20, 18)
        Me.cmd3.TabIndex = 26
        Me.cmd3.Text = "3"
        '
        'cmd2
        '
        Me.cmd2.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd2.Location = New System.Drawing.Point(24, 4)
        Me.cmd2.Name = "cmd2"
        Me.cmd2.Size = New System.Drawing.Size(20, 18)
        Me.cmd2.TabIndex = 25
        Me.cmd2.Text = "2"
        '
        'cmd1
        '
        Me.cmd1.BackColor = System.Drawing.Color.Gainsboro
        Me.cmd1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmd1.Location = New System.Drawing.Point(2, 4)
        Me.cmd1.Name = "cmd1"
        Me.cmd1.Size = New System.Drawing.Size(20, 18)
        Me.cmd1.TabIndex = 24
        Me.cmd1.Text = "1"
        '
        'pWG
        '
        Me.pWG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pWG.Controls.Add(Me.cmdWG6)
        Me.pWG.Controls.Add(Me.cmdWG5)
        Me.pWG.Controls.Add(Me.cmdWG0)
        Me.pWG.Controls.Add(Me.cmdWG3)
        Me.pWG.Controls.Add(Me.cmdWG2)
        Me.pWG.Controls.Add(Me.cmdWG4)
        Me.pWG.Controls.Add(Me.cmdWG1)
        Me.pWG.Location = New System.Drawing.Point(1, 280)
        Me.pWG.Name = "pWG"
        Me.pWG.Size = New System.Drawing.Size(237, 40)
        '
        'cmdWG6
        '
        Me.cmdWG6.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG6.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG6.Location = New System.Drawing.Point(138, 20)
        Me.cmdWG6.Name = "cmdWG6"
        Me.cmdWG6.Size = New System.Drawing.Size(65, 18)
        Me.cmdWG6.TabIndex = 7
        Me.cmdWG6.Text = "1"
        Me.cmdWG6.Visible = False
        '
        'cmdWG5
        '
        Me.cmdWG5.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG5.Location = New System.Drawing.Point(70, 20)
        Me.cmdWG5.Name = "cmdWG5"
        Me.cmdWG5.Size = New System.Drawing.Size(65, 18)
        Me.cmdWG5.TabIndex = 6
        Me.cmdWG5.Text = "1"
        Me.cmdWG5.Visible = False
        '
        'cmdWG0
        '
        Me.cmdWG0.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG0.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG0.Location = New System.Drawing.Point(205, 1)
        Me.cmdWG0.Name = "cmdWG0"
        Me.cmdWG0.Size = New System.Drawing.Size(30, 37)
        Me.cmdWG0.TabIndex = 5
        Me.cmdWG0.Text = "Alle"
        '
        'cmdWG3
        '
        Me.cmdWG3.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG3.Location = New System.Drawing.Point(138, 1)
        Me.cmdWG3.Name = "cmdWG3"
        Me.cmdWG3.Size = New System.Drawing.Size(65, 18)
        Me.cmdWG3.TabIndex = 4
        Me.cmdWG3.Text = "1"
        Me.cmdWG3.Visible = False
        '
        'cmdWG2
        '
        Me.cmdWG2.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG2.Location = New System.Drawing.Point(70, 1)
        Me.cmdWG2.Name = "cmdWG2"
        Me.cmdWG2.Size = New System.Drawing.Size(65, 18)
        Me.cmdWG2.TabIndex = 3
        Me.cmdWG2.Text = "1"
        Me.cmdWG2.Visible = False
        '
        'cmdWG4
        '
        Me.cmdWG4.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG4.Location = New System.Drawing.Point(2, 20)
        Me.cmdWG4.Name = "cmdWG4"
        Me.cmdWG4.Size = New System.Drawing.Size(65, 18)
        Me.cmdWG4.TabIndex = 2
        Me.cmdWG4.Text = "1"
        Me.cmdWG4.Visible = False
        '
        'cmdWG1
        '
        Me.cmdWG1.BackColor = System.Drawing.Color.Gainsboro
        Me.cmdWG1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWG1.Location = New System.Drawing.Point(2, 1)
        Me.cmdWG1.Name = "cmdWG1"
        Me.cmdWG1.Size = New System.Drawing.Size(65, 18)
        Me.cmdWG1.TabIndex = 1
        Me.cmdWG1.Text = "1"
        Me.cmdWG1.Visible = False
        '
        'GEBeilagen
        '
        Me.GEBeilagen.BackColor = System.Drawing.Color.White
        Me.GEBeilagen.BackgroundColor = System.Drawing.Color.White
        Me.GEBeilagen.ColumnHeadersVisible = False
        Me.GEBeilagen.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.GEBeilagen.HeaderForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GEBeilagen.Location = New System.Drawing.Point(0, 60)
        Me.GEBeilagen.Name = "GEBeilagen"
        Me.GEBeilagen.RowHeadersVisible = False
        Me.GEBeilagen.SelectionForeColor = System.Drawing.Color.White
        Me.GEBeilagen.Size = New System.Drawing.Size(116, 218)
        Me.GEBeilagen.TabIndex = 8
        '
        'GEAuswahl
        '
        Me.GEAuswahl.BackgroundColor = System.Drawing.Color.White
        Me.GEAuswahl.ColumnHeadersVisible = False
        Me.GEAuswahl.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.GEAuswahl.HeaderForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GEAuswahl.Location = New System.Drawing.Point(125, 60)
        Me.GEAuswahl.Name = "GEAuswahl"
        Me.GEAuswahl.RowHeadersVisible = False
        Me.GEAuswahl.SelectionForeColor = System.Drawing.Color.White
        Me.GEAuswahl.Size = New System.Drawing.Size(115, 218)
        Me.GEAuswahl.TabIndex = 9
        '
        'frmKasseBeilagen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Controls.Add(Me.GEAuswahl)
        Me.Controls.Add(Me.GEBeilagen)
        Me.Controls.Add(Me.pWG)
        Me.Controls.Add(Me.pButton)
        Me.Controls.Add(Me.StationPanel)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmKasseBeilagen"
        Me.Text = "Optionen zum Artikel"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StationPanel.ResumeLayout(False)
        Me.pButton.ResumeLayout(False)
        Me.pWG.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents StationPanel As System.Windows.Forms.Panel
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents LblHeadTitel As System.Windows.Forms.Label
    Friend WithEvents pButton As System.Windows.Forms.Panel
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmd9 As System.Windows.Forms.Button
    Friend WithEvents cmd8 As System.Windows.Forms.Button
    Friend WithEvents cmd7 As System.Windows.Forms.Button
    Friend WithEvents cmd6 As System.Windows.Forms.Button
    Friend WithEvents cmd5 As System.Windows.Forms.Button
    Friend WithEvents cmd4 As System.Windows.Forms.Button
    Friend WithEvents cmd3 As System.Windows.Forms.Button
    Friend WithEvents cmd2 As System.Windows.Forms.Button
    Friend WithEvents cmd1 As System.Windows.Forms.Button
    Friend WithEvents pWG As System.Windows.Forms.Panel
    Friend WithEvents cmdWG6 As System.Windows.Forms.Button
    Friend WithEvents cmdWG5 As System.Windows.Forms.Button
    Friend WithEvents cmdWG0 As System.Windows.Forms.Button
    Friend WithEvents cmdWG3 As System.Windows.Forms.Button
    Friend WithEvents cmdWG2 As System.Windows.Forms.Button
    Friend WithEvents cmdWG4 As System.Windows.Forms.Button
    Friend WithEvents cmdWG1 As System.Windows.Forms.Button
    Friend WithEvents GEBeilagen As System.Windows.Forms.DataGrid
    Friend WithEvents GEAuswahl As System.Windows.Forms.DataGrid
End Class
