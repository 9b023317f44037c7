<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKasseRabatt
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Das vom Windows Form-Designer benötigte Formular
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKasseRabatt))
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.CountPanel = New System.Windows.Forms.Panel
        Me.cmdProz5 = New System.Windows.Forms.Button
        Me.cmdProz4 = New System.Windows.Forms.Button
        Me.cmdProz3 = New System.Windows.Forms.Button
        Me.cmdProz2 = New System.Windows.Forms.Button
        Me.cmdProz1 = New System.Windows.Forms.Button
        Me.cmdKomma = New System.Windows.Forms.Button
        Me.txtPreis = New System.Windows.Forms.TextBox
        Me.cmdEnter = New System.Windows.Forms.Button
        Me.cmdClear = New System.Windows.Forms.Button
        Me.cmd0 = New System.Windows.Forms.Button
        Me.cmd9 = New System.Windows.Forms.Button
        Me.cmd8 = New System.Windows.Forms.Button
        Me.cmd7 = New System.Windows.Forms.Button
        Me.cmd6 = New System.Windows.Forms.Button
        Me.cmd5 = New System.Windows.Forms.Button
        Me.cmd4 = New System.Windows.Forms.Button
        Me.cmd3 = New System.Windows.Forms.Button
        Me.cmd2 = New System.Windows.Forms.Button
        Me.cmd1 = New System.Windows.Forms.Button
        Me.txtGericht = New System.Windows.Forms.Label
        Me.KassePanel = New System.Windows.Forms.Panel
        Me.pBClose = New System.Windows.Forms.PictureBox
        Me.CountPanel.SuspendLayout()
        Me.KassePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CountPanel
        '
        Me.CountPanel.Controls.Add(Me.cmdProz5)
        Me.CountPanel.Controls.Add(Me.cmdProz4)
        Me.CountPanel.Controls.Add(Me.cmdProz3)
        Me.CountPanel.Controls.Add(Me.cmdProz2)
        Me.CountPanel.Controls.Add(Me.cmdProz1)
        Me.CountPanel.Controls.Add(Me.cmdKomma)
        Me.CountPanel.Controls.Add(Me.txtPreis)
        Me.CountPanel.Controls.Add(Me.cmdEnter)
        Me.CountPanel.Controls.Add(Me.cmdClear)
        Me.CountPanel.Controls.Add(Me.cmd0)
        Me.CountPanel.Controls.Add(Me.cmd9)
        Me.CountPanel.Controls.Add(Me.cmd8)
        Me.CountPanel.Controls.Add(Me.cmd7)
        Me.CountPanel.Controls.Add(Me.cmd6)
        Me.CountPanel.Controls.Add(Me.cmd5)
        Me.CountPanel.Controls.Add(Me.cmd4)
        Me.CountPanel.Controls.Add(Me.cmd3)
        Me.CountPanel.Controls.Add(Me.cmd2)
        Me.CountPanel.Controls.Add(Me.cmd1)
        resources.ApplyResources(Me.CountPanel, "CountPanel")
        Me.CountPanel.Name = "CountPanel"
        '
        'cmdProz5
        '
        Me.cmdProz5.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        resources.ApplyResources(Me.cmdProz5, "cmdProz5")
        Me.cmdProz5.Name = "cmdProz5"
        Me.cmdProz5.Tag = "50"
        '
        'cmdProz4
        '
        Me.cmdProz4.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        resources.ApplyResources(Me.cmdProz4, "cmdProz4")
        Me.cmdProz4.Name = "cmdProz4"
        Me.cmdProz4.Tag = "40"
        '
        'cmdProz3
        '
        Me.cmdProz3.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        resources.ApplyResources(Me.cmdProz3, "cmdProz3")
        Me.cmdProz3.Name = "cmdProz3"
        Me.cmdProz3.Tag = "30"
        '
        'cmdProz2
        '
        Me.cmdProz2.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        resources.ApplyResources(Me.cmdProz2, "cmdProz2")
        Me.cmdProz2.Name = "cmdProz2"
        Me.cmdProz2.Tag = "20"
        '
        'cmdProz1
        '
        Me.cmdProz1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        resources.ApplyResources(Me.cmdProz1, "cmdProz1")
        Me.cmdProz1.Name = "cmdProz1"
        Me.cmdProz1.Tag = "10"
        '
        'cmdKomma
        '
        resources.ApplyResources(Me.cmdKomma, "cmdKomma")
        Me.cmdKomma.Name = "cmdKomma"
        '
        'txtPreis
        '
        resources.ApplyResources(Me.txtPreis, "txtPreis")
        Me.txtPreis.Name = "txtPreis"
        '
        'cmdEnter
        '
        resources.ApplyResources(Me.cmdEnter, "cmdEnter")
        Me.cmdEnter.Name = "cmdEnter"
        '
        'cmdClear
        '
        resources.ApplyResources(Me.cmdClear, "cmdClear")
        Me.cmdClear.Name = "cmdClear"
        '
        'cmd0
        '
        resources.ApplyResources(Me.cmd0, "cmd0")
        Me.cmd0.Name = "cmd0"
        '
        'cmd9
        '
        resources.ApplyResources(Me.cmd9, "cmd9")
        Me.cmd9.Name = "cmd9"
        '
        'cmd8
        '
        resources.ApplyResources(Me.cmd8, "cmd8")
        Me.cmd8.Name = "cmd8"
        '
        'cmd7
        '
        resources.ApplyResources(Me.cmd7, "cmd7")
        Me.cmd7.Name = "cmd7"
        '
        'cmd6
        '
        resources.ApplyResources(Me.cmd6, "cmd6")
        Me.cmd6.Name = "cmd6"
        '
        'cmd5
        '
        resources.ApplyResources(Me.cmd5, "cmd5")
        Me.cmd5.Name = "cmd5"
        '
        'cmd4
        '
        resources.ApplyResources(Me.cmd4, "cmd4")
        Me.cmd4.Name = "cmd4"
        '
        'cmd3
        '
        resources.ApplyResources(Me.cmd3, "cmd3")
        Me.cmd3.Name = "cmd3"
        '
        'cmd2
        '
        resources.ApplyResources(Me.cmd2, "cmd2")
        Me.cmd2.Name = "cmd2"
        '
        'cmd1
        '
        resources.ApplyResources(Me.cmd1, "cmd1")
        Me.cmd1.Name = "cmd1"
        '
        'txtGericht
        '
        resources.ApplyResources(Me.txtGericht, "txtGericht")
        Me.txtGericht.ForeColor = System.Drawing.Color.Black
        Me.txtGericht.Name = "txtGericht"
        '
        'KassePanel
        '
        Me.KassePanel.Controls.Add(Me.pBClose)
        resources.ApplyResources(Me.KassePanel, "KassePanel")
        Me.KassePanel.Name = "KassePanel"
        '
        'pBClose
        '
        resources.ApplyResources(Me.pBClose, "pBClose")
        Me.pBClose.Name = "pBClose"
        '
        'frmKasseRabatt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.ControlBox = False
        Me.Controls.Add(Me.KassePanel)
        Me.Controls.Add(Me.txtGericht)
        Me.Controls.Add(Me.CountPanel)
        Me.MinimizeBox = False
        Me.Name = "frmKasseRabatt"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.CountPanel.ResumeLayout(False)
        Me.KassePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents CountPanel As System.Windows.Forms.Panel
    Friend WithEvents cmdKomma As System.Windows.Forms.Button
    Friend WithEvents txtPreis As System.Windows.Forms.TextBox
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
    Friend WithEvents cmdProz5 As System.Windows.Forms.Button
    Friend WithEvents cmdProz4 As System.Windows.Forms.Button
    Friend WithEvents cmdProz3 As System.Windows.Forms.Button
    Friend WithEvents cmdProz2 As System.Windows.Forms.Button
    Friend WithEvents cmdProz1 As System.Windows.Forms.Button
    Friend WithEvents txtGericht As System.Windows.Forms.Label
    Friend WithEvents KassePanel As System.Windows.Forms.Panel
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
End Class
