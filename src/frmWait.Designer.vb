<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWait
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
        Me.pBar = New System.Windows.Forms.ProgressBar()
        Me.lblTitel = New System.Windows.Forms.Label()
        Me.lStart = New System.Windows.Forms.Label()
        Me.picB = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(28, 265)
        Me.pBar.Name = "pBar"
        Me.pBar.Size = New System.Drawing.Size(183, 21)
        '
        'lblTitel
        '
        Me.lblTitel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lblTitel.Location = New System.Drawing.Point(32, 32)
        Me.lblTitel.Name = "lblTitel"
        Me.lblTitel.Size = New System.Drawing.Size(179, 21)
        '
        'lStart
        '
        Me.lStart.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.lStart.Location = New System.Drawing.Point(33, 206)
        Me.lStart.Name = "lStart"
        Me.lStart.Size = New System.Drawing.Size(179, 46)
        Me.lStart.Text = "Der Programmstart ist erfolgt, bitte gedulden Sie sich einen Moment ..."
        '
        'picB
        '
        Me.picB.Location = New System.Drawing.Point(59, 62)
        Me.picB.Name = "picB"
        Me.picB.Size = New System.Drawing.Size(128, 128)
        Me.picB.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'frmWait
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.MenuText
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.Controls.Add(Me.picB)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.lblTitel)
        Me.Controls.Add(Me.lStart)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmWait"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblTitel As System.Windows.Forms.Label
    Friend WithEvents lStart As System.Windows.Forms.Label
    Friend WithEvents picB As System.Windows.Forms.PictureBox
End Class
