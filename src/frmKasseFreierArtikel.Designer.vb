<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKasseFreierArtikel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKasseFreierArtikel))
        Me.cmbArtikel = New System.Windows.Forms.ComboBox
        Me.cmbMwst = New System.Windows.Forms.ComboBox
        Me.cmbDrucker = New System.Windows.Forms.ComboBox
        Me.lblArtikel = New System.Windows.Forms.Label
        Me.lblMwst = New System.Windows.Forms.Label
        Me.lblDrucker = New System.Windows.Forms.Label
        Me.cmdAuslage = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.InputPanel = New Microsoft.WindowsCE.Forms.InputPanel
        Me.SuspendLayout()
        '
        'cmbArtikel
        '
        Me.cmbArtikel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbArtikel, "cmbArtikel")
        Me.cmbArtikel.Name = "cmbArtikel"
        '
        'cmbMwst
        '
        Me.cmbMwst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbMwst, "cmbMwst")
        Me.cmbMwst.Name = "cmbMwst"
        '
        'cmbDrucker
        '
        resources.ApplyResources(Me.cmbDrucker, "cmbDrucker")
        Me.cmbDrucker.Name = "cmbDrucker"
        '
        'lblArtikel
        '
        resources.ApplyResources(Me.lblArtikel, "lblArtikel")
        Me.lblArtikel.Name = "lblArtikel"
        '
        'lblMwst
        '
        resources.ApplyResources(Me.lblMwst, "lblMwst")
        Me.lblMwst.Name = "lblMwst"
        '
        'lblDrucker
        '
        resources.ApplyResources(Me.lblDrucker, "lblDrucker")
        Me.lblDrucker.Name = "lblDrucker"
        '
        'cmdAuslage
        '
        Me.cmdAuslage.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdAuslage.DialogResult = System.Windows.Forms.DialogResult.Yes
        resources.ApplyResources(Me.cmdAuslage, "cmdAuslage")
        Me.cmdAuslage.Name = "cmdAuslage"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.Name = "cmdOK"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'frmKasseFreierArtikel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAuslage)
        Me.Controls.Add(Me.lblDrucker)
        Me.Controls.Add(Me.lblMwst)
        Me.Controls.Add(Me.lblArtikel)
        Me.Controls.Add(Me.cmbDrucker)
        Me.Controls.Add(Me.cmbMwst)
        Me.Controls.Add(Me.cmbArtikel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MinimizeBox = False
        Me.Name = "frmKasseFreierArtikel"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbArtikel As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMwst As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDrucker As System.Windows.Forms.ComboBox
    Friend WithEvents lblArtikel As System.Windows.Forms.Label
    Friend WithEvents lblMwst As System.Windows.Forms.Label
    Friend WithEvents lblDrucker As System.Windows.Forms.Label
    Friend WithEvents cmdAuslage As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents InputPanel As Microsoft.WindowsCE.Forms.InputPanel
End Class
