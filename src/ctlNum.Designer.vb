<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlNum
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.CountPanel = New System.Windows.Forms.Panel
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtNum = New System.Windows.Forms.TextBox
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.CountPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CountPanel
        '
        Me.CountPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CountPanel.Controls.Add(Me.cmdCancel)
        Me.CountPanel.Controls.Add(Me.txtNum)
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
        Me.CountPanel.Location = New System.Drawing.Point(-1, 24)
        Me.CountPanel.Name = "CountPanel"
        Me.CountPanel.Size = New System.Drawing.Size(240, 100)
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdCancel.Location = New System.Drawing.Point(161, 27)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(74, 23)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Abbrechen"
        '
        'txtNum
        '
        Me.txtNum.Location = New System.Drawing.Point(161, 3)
        Me.txtNum.Multiline = True
        Me.txtNum.Name = "txtNum"
        Me.txtNum.Size = New System.Drawing.Size(74, 21)
        Me.txtNum.TabIndex = 12
        Me.txtNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNum.WordWrap = False
        '
        'cmdEnter
        '
        Me.cmdEnter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdEnter.Location = New System.Drawing.Point(161, 51)
        Me.cmdEnter.Name = "cmdEnter"
        Me.cmdEnter.Size = New System.Drawing.Size(74, 47)
        Me.cmdEnter.TabIndex = 11
        Me.cmdEnter.Text = "Ok"
        '
        'cmdClear
        '
        Me.cmdClear.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdClear.Location = New System.Drawing.Point(57, 75)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(102, 23)
        Me.cmdClear.TabIndex = 10
        Me.cmdClear.Text = "C"
        '
        'cmd0
        '
        Me.cmd0.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd0.Location = New System.Drawing.Point(5, 75)
        Me.cmd0.Name = "cmd0"
        Me.cmd0.Size = New System.Drawing.Size(50, 23)
        Me.cmd0.TabIndex = 9
        Me.cmd0.Text = "0"
        '
        'cmd9
        '
        Me.cmd9.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd9.Location = New System.Drawing.Point(109, 51)
        Me.cmd9.Name = "cmd9"
        Me.cmd9.Size = New System.Drawing.Size(50, 23)
        Me.cmd9.TabIndex = 8
        Me.cmd9.Text = "9"
        '
        'cmd8
        '
        Me.cmd8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd8.Location = New System.Drawing.Point(57, 51)
        Me.cmd8.Name = "cmd8"
        Me.cmd8.Size = New System.Drawing.Size(50, 23)
        Me.cmd8.TabIndex = 7
        Me.cmd8.Text = "8"
        '
        'cmd7
        '
        Me.cmd7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd7.Location = New System.Drawing.Point(5, 51)
        Me.cmd7.Name = "cmd7"
        Me.cmd7.Size = New System.Drawing.Size(50, 23)
        Me.cmd7.TabIndex = 6
        Me.cmd7.Text = "7"
        '
        'cmd6
        '
        Me.cmd6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd6.Location = New System.Drawing.Point(109, 27)
        Me.cmd6.Name = "cmd6"
        Me.cmd6.Size = New System.Drawing.Size(50, 23)
        Me.cmd6.TabIndex = 5
        Me.cmd6.Text = "6"
        '
        'cmd5
        '
        Me.cmd5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd5.Location = New System.Drawing.Point(57, 27)
        Me.cmd5.Name = "cmd5"
        Me.cmd5.Size = New System.Drawing.Size(50, 23)
        Me.cmd5.TabIndex = 4
        Me.cmd5.Text = "5"
        '
        'cmd4
        '
        Me.cmd4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd4.Location = New System.Drawing.Point(5, 27)
        Me.cmd4.Name = "cmd4"
        Me.cmd4.Size = New System.Drawing.Size(50, 23)
        Me.cmd4.TabIndex = 3
        Me.cmd4.Text = "4"
        '
        'cmd3
        '
        Me.cmd3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd3.Location = New System.Drawing.Point(109, 3)
        Me.cmd3.Name = "cmd3"
        Me.cmd3.Size = New System.Drawing.Size(50, 23)
        Me.cmd3.TabIndex = 2
        Me.cmd3.Text = "3"
        '
        'cmd2
        '
        Me.cmd2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd2.Location = New System.Drawing.Point(57, 3)
        Me.cmd2.Name = "cmd2"
        Me.cmd2.Size = New System.Drawing.Size(50, 23)
        Me.cmd2.TabIndex = 1
        Me.cmd2.Text = "2"
        '
        'cmd1
        '
        Me.cmd1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd1.Location = New System.Drawing.Point(5, 3)
        Me.cmd1.Name = "cmd1"
        Me.cmd1.Size = New System.Drawing.Size(50, 23)
        Me.cmd1.TabIndex = 0
        Me.cmd1.Text = "1"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(31, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(187, 19)
        Me.Label1.Text = "Anzahl der bedienten Gäste"
        '
        'ctlNum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CountPanel)
        Me.Name = "ctlNum"
        Me.Size = New System.Drawing.Size(238, 138)
        Me.CountPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CountPanel As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents txtNum As System.Windows.Forms.TextBox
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
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
