<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKasseTotal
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
        Me.components = New System.ComponentModel.Container()
        Me.tbAbrechnung = New System.Windows.Forms.TabControl()
        Me.PgBestellung = New System.Windows.Forms.TabPage()
        Me.cmdSplit = New System.Windows.Forms.Button()
        Me.lblBSumme = New System.Windows.Forms.Label()
        Me.cmdAllR = New System.Windows.Forms.Button()
        Me.lvwBestellung = New System.Windows.Forms.ListView()
        Me.PgRechnung = New System.Windows.Forms.TabPage()
        Me.cmdTotal = New System.Windows.Forms.Button()
        Me.lblRSumme = New System.Windows.Forms.Label()
        Me.cmdAllB = New System.Windows.Forms.Button()
        Me.lvwAbrechnung = New System.Windows.Forms.ListView()
        Me.PgZahlArt = New System.Windows.Forms.TabPage()
        Me.cmdP2 = New System.Windows.Forms.Button()
        Me.cmdP1 = New System.Windows.Forms.Button()
        Me.cmdP0 = New System.Windows.Forms.Button()
        Me.lblSumme2 = New System.Windows.Forms.Label()
        Me.lblSumme1 = New System.Windows.Forms.Label()
        Me.cmdWithOutBon = New System.Windows.Forms.Button()
        Me.cmdRechnung = New System.Windows.Forms.Button()
        Me.cmdBon = New System.Windows.Forms.Button()
        Me.optZAKarte = New System.Windows.Forms.RadioButton()
        Me.optZADeb = New System.Windows.Forms.RadioButton()
        Me.optZABar = New System.Windows.Forms.RadioButton()
        Me.KassePanel = New System.Windows.Forms.Panel()
        Me.pBSynchron = New System.Windows.Forms.PictureBox()
        Me.pBServer = New System.Windows.Forms.PictureBox()
        Me.pbNetwork = New System.Windows.Forms.PictureBox()
        Me.pBSending = New System.Windows.Forms.PictureBox()
        Me.pBClose = New System.Windows.Forms.PictureBox()
        Me.TimerSymbole = New System.Windows.Forms.Timer()
        Me.cNUm = New ctlNum()
        Me.TCP_Split = New clsTCP(Me.components)
        Me.tbAbrechnung.SuspendLayout()
        Me.PgBestellung.SuspendLayout()
        Me.PgRechnung.SuspendLayout()
        Me.PgZahlArt.SuspendLayout()
        Me.KassePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbAbrechnung
        '
        Me.tbAbrechnung.Controls.Add(Me.PgBestellung)
        Me.tbAbrechnung.Controls.Add(Me.PgRechnung)
        Me.tbAbrechnung.Controls.Add(Me.PgZahlArt)
        Me.tbAbrechnung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbAbrechnung.Location = New System.Drawing.Point(0, 30)
        Me.tbAbrechnung.Name = "tbAbrechnung"
        Me.tbAbrechnung.SelectedIndex = 0
        Me.tbAbrechnung.Size = New System.Drawing.Size(240, 290)
        Me.tbAbrechnung.TabIndex = 0
        '
        'PgBestellung
        '
        Me.PgBestellung.Controls.Add(Me.cmdSplit)
        Me.PgBestellung.Controls.Add(Me.lblBSumme)
        Me.PgBestellung.Controls.Add(Me.cmdAllR)
        Me.PgBestellung.Controls.Add(Me.lvwBestellung)
        Me.PgBestellung.Location = New System.Drawing.Point(0, 0)
        Me.PgBestellung.Name = "PgBestellung"
        Me.PgBestellung.Size = New System.Drawing.Size(240, 267)
        Me.PgBestellung.Text = "Bestellungen ..."
        '
        'cmdSplit
        '
        Me.cmdSplit.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmdSplit.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdSplit.Location = New System.Drawing.Point(4, 237)
        Me.cmdSplit.Name = "cmdSplit"
        Me.cmdSplit.Size = New System.Drawing.Size(70, 27)
        Me.cmdSplit.TabIndex = 5
        Me.cmdSplit.Text = "Splitten"
        '
        'lblBSumme
        '
        Me.lblBSumme.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblBSumme.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblBSumme.Location = New System.Drawing.Point(163, 237)
        Me.lblBSumme.Name = "lblBSumme"
        Me.lblBSumme.Size = New System.Drawing.Size(75, 25)
        Me.lblBSumme.Text = "0,00 €"
        Me.lblBSumme.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdAllR
        '
        Me.cmdAllR.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAllR.Location = New System.Drawing.Point(79, 237)
        Me.cmdAllR.Name = "cmdAllR"
        Me.cmdAllR.Size = New System.Drawing.Size(84, 27)
        Me.cmdAllR.TabIndex = 3
        Me.cmdAllR.Text = "Übernehmen"
        '
        'lvwBestellung
        '
        Me.lvwBestellung.CheckBoxes = True
        Me.lvwBestellung.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lvwBestellung.FullRowSelect = True
        Me.lvwBestellung.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwBestellung.Location = New System.Drawing.Point(2, 0)
        Me.lvwBestellung.Name = "lvwBestellung"
        Me.lvwBestellung.Size = New System.Drawing.Size(240, 234)
        Me.lvwBestellung.TabIndex = 0
        Me.lvwBestellung.View = System.Windows.Forms.View.Details
        '
        'PgRechnung
        '
        Me.PgRechnung.Controls.Add(Me.cmdTotal)
        Me.PgRechnung.Controls.Add(Me.lblRSumme)
        Me.PgRechnung.Controls.Add(Me.cmdAllB)
        Me.PgRechnung.Controls.Add(Me.lvwAbrechnung)
        Me.PgRechnung.Location = New System.Drawing.Point(0, 0)
        Me.PgRechnung.Name = "PgRechnung"
        Me.PgRechnung.Size = New System.Drawing.Size(240, 267)
        Me.PgRechnung.Text = "Abrechnung ..."
        '
        'cmdTotal
        '
        Me.cmdTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdTotal.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdTotal.Location = New System.Drawing.Point(80, 237)
        Me.cmdTotal.Name = "cmdTotal"
        Me.cmdTotal.Size = New System.Drawing.Size(71, 27)
        Me.cmdTotal.TabIndex = 8
        Me.cmdTotal.Text = "TOTAL"
        '
        'lblRSumme
        '
        Me.lblRSumme.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRSumme.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblRSumme.Location = New System.Drawing.Point(150, 241)
        Me.lblRSumme.Name = "lblRSumme"
        Me.lblRSumme.Size = New System.Drawing.Size(83, 25)
        Me.lblRSumme.Text = "0,00 €"
        Me.lblRSumme.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdAllB
        '
        Me.cmdAllB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAllB.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAllB.Location = New System.Drawing.Point(7, 237)
        Me.cmdAllB.Name = "cmdAllB"
        Me.cmdAllB.Size = New System.Drawing.Size(70, 27)
        Me.cmdAllB.TabIndex = 7
        Me.cmdAllB.Text = "<< Zurück"
        '
        'lvwAbrechnung
        '
        Me.lvwAbrechnung.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lvwAbrechnung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwAbrechnung.CheckBoxes = True
        Me.lvwAbrechnung.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular)
        Me.lvwAbrechnung.FullRowSelect = True
        Me.lvwAbrechnung.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwAbrechnung.Location = New System.Drawing.Point(2, 0)
        Me.lvwAbrechnung.Name = "lvwAbrechnung"
        Me.lvwAbrechnung.Size = New System.Drawing.Size(240, 235)
        Me.lvwAbrechnung.TabIndex = 0
        Me.lvwAbrechnung.View = System.Windows.Forms.View.Details
        '
        'PgZahlArt
        '
        Me.PgZahlArt.Controls.Add(Me.cNUm)
        Me.PgZahlArt.Controls.Add(Me.cmdP2)
        Me.PgZahlArt.Controls.Add(Me.cmdP1)
        Me.PgZahlArt.Controls.Add(Me.cmdP0)
        Me.PgZahlArt.Controls.Add(Me.lblSumme2)
        Me.PgZahlArt.Controls.Add(Me.lblSumme1)
        Me.PgZahlArt.Controls.Add(Me.cmdWithOutBon)
        Me.PgZahlArt.Controls.Add(Me.cmdRechnung)
        Me.PgZahlArt.Controls.Add(Me.cmdBon)
        Me.PgZahlArt.Controls.Add(Me.optZAKarte)
        Me.PgZahlArt.Controls.Add(Me.optZADeb)
        Me.PgZahlArt.Controls.Add(Me.optZABar)
        Me.PgZahlArt.Location = New System.Drawing.Point(0, 0)
        Me.PgZahlArt.Name = "PgZahlArt"
        Me.PgZahlArt.Size = New System.Drawing.Size(232, 264)
        Me.PgZahlArt.Text = "Zahlart ..."
        '
        'cmdP2
        '
        Me.cmdP2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdP2.ForeColor = System.Drawing.Color.Red
        Me.cmdP2.Location = New System.Drawing.Point(160, 217)
        Me.cmdP2.Name = "cmdP2"
        Me.cmdP2.Size = New System.Drawing.Size(70, 23)
        Me.cmdP2.TabIndex = 20
        Me.cmdP2.Text = "A4-Drucker"
        '
        'cmdP1
        '
        Me.cmdP1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdP1.ForeColor = System.Drawing.Color.Red
        Me.cmdP1.Location = New System.Drawing.Point(84, 217)
        Me.cmdP1.Name = "cmdP1"
        Me.cmdP1.Size = New System.Drawing.Size(70, 23)
        Me.cmdP1.TabIndex = 19
        Me.cmdP1.Text = "A5-Drucker"
        '
        'cmdP0
        '
        Me.cmdP0.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdP0.ForeColor = System.Drawing.Color.Red
        Me.cmdP0.Location = New System.Drawing.Point(8, 217)
        Me.cmdP0.Name = "cmdP0"
        Me.cmdP0.Size = New System.Drawing.Size(70, 23)
        Me.cmdP0.TabIndex = 18
        Me.cmdP0.Text = "Bon-Drucker"
        '
        'lblSumme2
        '
        Me.lblSumme2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblSumme2.Location = New System.Drawing.Point(126, 61)
        Me.lblSumme2.Name = "lblSumme2"
        Me.lblSumme2.Size = New System.Drawing.Size(95, 21)
        Me.lblSumme2.Text = "0,00 €"
        Me.lblSumme2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSumme1
        '
        Me.lblSumme1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblSumme1.Location = New System.Drawing.Point(25, 61)
        Me.lblSumme1.Name = "lblSumme1"
        Me.lblSumme1.Size = New System.Drawing.Size(114, 21)
        Me.lblSumme1.Text = "Gesamtbetrag :"
        '
        'cmdWithOutBon
        '
        Me.cmdWithOutBon.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdWithOutBon.Location = New System.Drawing.Point(126, 165)
        Me.cmdWithOutBon.Name = "cmdWithOutBon"
        Me.cmdWithOutBon.Size = New System.Drawing.Size(95, 27)
        Me.cmdWithOutBon.TabIndex = 14
        Me.cmdWithOutBon.Text = "Ohne Bon"
        '
        'cmdRechnung
        '
        Me.cmdRechnung.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdRechnung.Location = New System.Drawing.Point(126, 132)
        Me.cmdRechnung.Name = "cmdRechnung"
        Me.cmdRechnung.Size = New System.Drawing.Size(95, 27)
        Me.cmdRechnung.TabIndex = 13
        Me.cmdRechnung.Text = "Rechnung"
        '
        'cmdBon
        '
        Me.cmdBon.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdBon.Location = New System.Drawing.Point(126, 99)
        Me.cmdBon.Name = "cmdBon"
        Me.cmdBon.Size = New System.Drawing.Size(95, 27)
        Me.cmdBon.TabIndex = 12
        Me.cmdBon.Text = "Kassenbon"
        '
        'optZAKarte
        '
        Me.optZAKarte.Location = New System.Drawing.Point(25, 140)
        Me.optZAKarte.Name = "optZAKarte"
        Me.optZAKarte.Size = New System.Drawing.Size(95, 19)
        Me.optZAKarte.TabIndex = 11
        Me.optZAKarte.TabStop = False
        Me.optZAKarte.Text = "  Kreditkarte"
        '
        'optZADeb
        '
        Me.optZADeb.Location = New System.Drawing.Point(25, 173)
        Me.optZADeb.Name = "optZADeb"
        Me.optZADeb.Size = New System.Drawing.Size(88, 19)
        Me.optZADeb.TabIndex = 10
        Me.optZADeb.TabStop = False
        Me.optZADeb.Text = "  Debitor"
        '
        'optZABar
        '
        Me.optZABar.Location = New System.Drawing.Point(25, 107)
        Me.optZABar.Name = "optZABar"
        Me.optZABar.Size = New System.Drawing.Size(88, 19)
        Me.optZABar.TabIndex = 9
        Me.optZABar.TabStop = False
        Me.optZABar.Text = "  Bar"
        '
        'KassePanel
        '
        Me.KassePanel.Controls.Add(Me.pBSynchron)
        Me.KassePanel.Controls.Add(Me.pBServer)
        Me.KassePanel.Controls.Add(Me.pbNetwork)
        Me.KassePanel.Controls.Add(Me.pBSending)
        Me.KassePanel.Controls.Add(Me.pBClose)
        Me.KassePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.KassePanel.Location = New System.Drawing.Point(0, 0)
        Me.KassePanel.Name = "KassePanel"
        Me.KassePanel.Size = New System.Drawing.Size(240, 30)
        '
        'pBSynchron
        '
        Me.pBSynchron.Location = New System.Drawing.Point(60, 2)
        Me.pBSynchron.Name = "pBSynchron"
        Me.pBSynchron.Size = New System.Drawing.Size(25, 25)
        Me.pBSynchron.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBServer
        '
        Me.pBServer.Location = New System.Drawing.Point(32, 2)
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
        'pBSending
        '
        Me.pBSending.Location = New System.Drawing.Point(87, 2)
        Me.pBSending.Name = "pBSending"
        Me.pBSending.Size = New System.Drawing.Size(25, 25)
        Me.pBSending.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBClose
        '
        Me.pBClose.Location = New System.Drawing.Point(159, 1)
        Me.pBClose.Name = "pBClose"
        Me.pBClose.Size = New System.Drawing.Size(80, 28)
        Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'TimerSymbole
        '
        Me.TimerSymbole.Enabled = True
        Me.TimerSymbole.Interval = 3000
        '
        'cNUm
        '
        Me.cNUm.Location = New System.Drawing.Point(0, 98)
        Me.cNUm.Name = "cNUm"
        Me.cNUm.Size = New System.Drawing.Size(240, 140)
        Me.cNUm.TabIndex = 23
        Me.cNUm.Visible = False
        '
        'frmKasseTotal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.Controls.Add(Me.tbAbrechnung)
        Me.Controls.Add(Me.KassePanel)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmKasseTotal"
        Me.Text = "Abrechnung"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.tbAbrechnung.ResumeLayout(False)
        Me.PgBestellung.ResumeLayout(False)
        Me.PgRechnung.ResumeLayout(False)
        Me.PgZahlArt.ResumeLayout(False)
        Me.KassePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbAbrechnung As System.Windows.Forms.TabControl
    Friend WithEvents PgBestellung As System.Windows.Forms.TabPage
    Friend WithEvents PgRechnung As System.Windows.Forms.TabPage

    Friend WithEvents cmdAllR As System.Windows.Forms.Button
    Friend WithEvents lvwAbrechnung As System.Windows.Forms.ListView
    Friend WithEvents cmdAllB As System.Windows.Forms.Button
    Friend WithEvents PgZahlArt As System.Windows.Forms.TabPage
    Friend WithEvents optZAKarte As System.Windows.Forms.RadioButton
    Friend WithEvents optZADeb As System.Windows.Forms.RadioButton
    Friend WithEvents optZABar As System.Windows.Forms.RadioButton
    Friend WithEvents cmdWithOutBon As System.Windows.Forms.Button
    Friend WithEvents cmdRechnung As System.Windows.Forms.Button
    Friend WithEvents cmdBon As System.Windows.Forms.Button
    Friend WithEvents lblSumme2 As System.Windows.Forms.Label
    Friend WithEvents lblSumme1 As System.Windows.Forms.Label
    Friend WithEvents lblBSumme As System.Windows.Forms.Label
    Friend WithEvents lblRSumme As System.Windows.Forms.Label
    Friend WithEvents cmdTotal As System.Windows.Forms.Button
    Friend WithEvents KassePanel As System.Windows.Forms.Panel
    Friend WithEvents pBSending As System.Windows.Forms.PictureBox
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents cmdP2 As System.Windows.Forms.Button
    Friend WithEvents cmdP1 As System.Windows.Forms.Button
    Friend WithEvents cmdP0 As System.Windows.Forms.Button
    Friend WithEvents cmdSplit As System.Windows.Forms.Button
    Friend WithEvents lvwBestellung As System.Windows.Forms.ListView
    Friend WithEvents TCP_Split As clsTCP
    Friend WithEvents cNUm As ctlNum
    Friend WithEvents pBSynchron As System.Windows.Forms.PictureBox
    Friend WithEvents pBServer As System.Windows.Forms.PictureBox
    Friend WithEvents pbNetwork As System.Windows.Forms.PictureBox
    Friend WithEvents TimerSymbole As System.Windows.Forms.Timer

End Class
