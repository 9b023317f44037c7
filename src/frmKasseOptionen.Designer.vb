<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKasseOptionen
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
        Me.lvwOption = New System.Windows.Forms.ListView
        Me.StationPanel = New System.Windows.Forms.Panel
        Me.LblHeadTitel = New System.Windows.Forms.Label
        Me.pBClose = New System.Windows.Forms.PictureBox
        Me.StationPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwOption
        '
        Me.lvwOption.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.lvwOption.FullRowSelect = True
        Me.lvwOption.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwOption.Location = New System.Drawing.Point(0, 29)
        Me.lvwOption.Name = "lvwOption"
        Me.lvwOption.Size = New System.Drawing.Size(240, 290)
        Me.lvwOption.TabIndex = 3
        Me.lvwOption.View = System.Windows.Forms.View.Details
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
        'frmKasseOptionen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Controls.Add(Me.StationPanel)
        Me.Controls.Add(Me.lvwOption)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmKasseOptionen"
        Me.Text = "Optionen zum Artikel"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StationPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwOption As System.Windows.Forms.ListView
    Friend WithEvents StationPanel As System.Windows.Forms.Panel
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents LblHeadTitel As System.Windows.Forms.Label
End Class
