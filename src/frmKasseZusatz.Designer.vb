<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKasseZusatz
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
        Me.txtZusatz = New System.Windows.Forms.TextBox
        Me.lblZusatz = New System.Windows.Forms.Label
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.KonfigPanel = New System.Windows.Forms.Panel
        Me.pBDelete = New System.Windows.Forms.PictureBox
        Me.pBSIP = New System.Windows.Forms.PictureBox
        Me.pBClose = New System.Windows.Forms.PictureBox
        Me.pScroll = New System.Windows.Forms.Panel
        Me.cmdNoPrint = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.txtOption = New System.Windows.Forms.TextBox
        Me.pOption = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.KonfigPanel.SuspendLayout()
        Me.pOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtZusatz
        '
        Me.txtZusatz.AcceptsReturn = True
        Me.txtZusatz.Location = New System.Drawing.Point(12, 122)
        Me.txtZusatz.MaxLength = 255
        Me.txtZusatz.Multiline = True
        Me.txtZusatz.Name = "txtZusatz"
        Me.txtZusatz.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtZusatz.Size = New System.Drawing.Size(222, 48)
        Me.txtZusatz.TabIndex = 0
        Me.txtZusatz.Text = "x" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "x" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "x" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "x" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'lblZusatz
        '
        Me.lblZusatz.Location = New System.Drawing.Point(14, 88)
        Me.lblZusatz.Name = "lblZusatz"
        Me.lblZusatz.Size = New System.Drawing.Size(220, 29)
        Me.lblZusatz.Text = "Erfassung von zusätzlichen Bemerkungen zum bestellten Artikel"
        '
        'KonfigPanel
        '
        Me.KonfigPanel.Controls.Add(Me.pBDelete)
        Me.KonfigPanel.Controls.Add(Me.pBSIP)
        Me.KonfigPanel.Controls.Add(Me.pBClose)
        Me.KonfigPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.KonfigPanel.Location = New System.Drawing.Point(0, 0)
        Me.KonfigPanel.Name = "KonfigPanel"
        Me.KonfigPanel.Size = New System.Drawing.Size(240, 29)
        '
        'pBDelete
        '
        Me.pBDelete.Location = New System.Drawing.Point(131, 3)
        Me.pBDelete.Name = "pBDelete"
        Me.pBDelete.Size = New System.Drawing.Size(23, 23)
        Me.pBDelete.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBSIP
        '
        Me.pBSIP.Location = New System.Drawing.Point(100, 9)
        Me.pBSIP.Name = "pBSIP"
        Me.pBSIP.Size = New System.Drawing.Size(25, 17)
        Me.pBSIP.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBClose
        '
        Me.pBClose.Location = New System.Drawing.Point(160, 0)
        Me.pBClose.Name = "pBClose"
        Me.pBClose.Size = New System.Drawing.Size(80, 28)
        Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pScroll
        '
        Me.pScroll.Location = New System.Drawing.Point(209, 178)
        Me.pScroll.Name = "pScroll"
        Me.pScroll.Size = New System.Drawing.Size(30, 112)
        '
        'cmdNoPrint
        '
        Me.cmdNoPrint.BackColor = System.Drawing.Color.OldLace
        Me.cmdNoPrint.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdNoPrint.Location = New System.Drawing.Point(14, 291)
        Me.cmdNoPrint.Name = "cmdNoPrint"
        Me.cmdNoPrint.Size = New System.Drawing.Size(91, 26)
        Me.cmdNoPrint.TabIndex = 4
        Me.cmdNoPrint.Text = "Ohne Bondruck"
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.Color.OldLace
        Me.cmdNext.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdNext.Location = New System.Drawing.Point(111, 291)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(89, 26)
        Me.cmdNext.TabIndex = 5
        Me.cmdNext.Text = "Nächster Gang"
        '
        'txtOption
        '
        Me.txtOption.AcceptsReturn = True
        Me.txtOption.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.txtOption.Location = New System.Drawing.Point(56, 10)
        Me.txtOption.MaxLength = 255
        Me.txtOption.Name = "txtOption"
        Me.txtOption.ReadOnly = True
        Me.txtOption.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOption.Size = New System.Drawing.Size(156, 23)
        Me.txtOption.TabIndex = 9
        Me.txtOption.TabStop = False
        '
        'pOption
        '
        Me.pOption.BackColor = System.Drawing.SystemColors.Control
        Me.pOption.Controls.Add(Me.Label1)
        Me.pOption.Controls.Add(Me.txtOption)
        Me.pOption.Location = New System.Drawing.Point(12, 35)
        Me.pOption.Name = "pOption"
        Me.pOption.Size = New System.Drawing.Size(221, 44)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(5, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 19)
        Me.Label1.Text = "Option:"
        '
        'frmKasseZusatz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.Controls.Add(Me.pOption)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdNoPrint)
        Me.Controls.Add(Me.pScroll)
        Me.Controls.Add(Me.KonfigPanel)
        Me.Controls.Add(Me.lblZusatz)
        Me.Controls.Add(Me.txtZusatz)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmKasseZusatz"
        Me.Text = "frmKasseZusatz"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.KonfigPanel.ResumeLayout(False)
        Me.pOption.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtZusatz As System.Windows.Forms.TextBox
    Friend WithEvents lblZusatz As System.Windows.Forms.Label
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents KonfigPanel As System.Windows.Forms.Panel
    Friend WithEvents pBDelete As System.Windows.Forms.PictureBox
    Friend WithEvents pBSIP As System.Windows.Forms.PictureBox
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents pScroll As System.Windows.Forms.Panel
    Friend WithEvents cmdNoPrint As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents txtOption As System.Windows.Forms.TextBox
    Friend WithEvents pOption As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
