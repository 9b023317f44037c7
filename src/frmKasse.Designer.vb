Partial Class frmKasse
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
	' Required by the Windows Form Designer
	Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKasse))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.Order = New System.Windows.Forms.TabPage
        Me.pExtraButton = New System.Windows.Forms.Panel
        Me.cmdTotal = New System.Windows.Forms.Button
        Me.cmdZusatz = New System.Windows.Forms.Button
        Me.cmdRabatt = New System.Windows.Forms.Button
        Me.cmdStorno = New System.Windows.Forms.Button
        Me.cmdBeilage = New System.Windows.Forms.Button
        Me.pGangGast = New System.Windows.Forms.Panel
        Me.cmdAll = New System.Windows.Forms.Button
        Me.txtGang = New System.Windows.Forms.TextBox
        Me.txtGuest = New System.Windows.Forms.TextBox
        Me.cmdGang = New System.Windows.Forms.Button
        Me.cmdGuest = New System.Windows.Forms.Button
        Me.CountPanel = New System.Windows.Forms.Panel
        Me.cmdMinus = New System.Windows.Forms.Button
        Me.cmdPlus = New System.Windows.Forms.Button
        Me.cmdMal = New System.Windows.Forms.Button
        Me.cmdKomma = New System.Windows.Forms.Button
        Me.txtAnzahl = New System.Windows.Forms.TextBox
        Me.txtPLU = New System.Windows.Forms.TextBox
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
        Me.pGuest = New System.Windows.Forms.Panel
        Me.cmdSet = New System.Windows.Forms.Button
        Me.cmdOther = New System.Windows.Forms.Button
        Me.lvwOrder = New System.Windows.Forms.ListView
        Me.ImageList = New System.Windows.Forms.ImageList
        Me.ShortCuts = New System.Windows.Forms.TabPage
        Me.cmdPageGroups = New System.Windows.Forms.Panel
        Me.pcmdPage = New System.Windows.Forms.Panel
        Me.pGroups = New System.Windows.Forms.Panel
        Me.pcmdArtikel = New System.Windows.Forms.Panel
        Me.Karte = New System.Windows.Forms.TabPage
        Me.GEGericht = New System.Windows.Forms.DataGrid
        Me.Splitter = New System.Windows.Forms.Splitter
        Me.GEGruppe = New System.Windows.Forms.DataGrid
        Me.TimerKasse = New System.Windows.Forms.Timer
        Me.KassePanel = New System.Windows.Forms.Panel
        Me.pBSynchron = New System.Windows.Forms.PictureBox
        Me.pBServer = New System.Windows.Forms.PictureBox
        Me.pbNetwork = New System.Windows.Forms.PictureBox
        Me.lblTisch = New System.Windows.Forms.Label
        Me.p3 = New System.Windows.Forms.Panel
        Me.pBClose = New System.Windows.Forms.PictureBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.TCP_Storno = New ZenvaVio.clsTCP(Me.components)
        Me.TCP_Gast = New ZenvaVio.clsTCP(Me.components)
        Me.TCP_NextOrder = New ZenvaVio.clsTCP(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.Order.SuspendLayout()
        Me.pExtraButton.SuspendLayout()
        Me.pGangGast.SuspendLayout()
        Me.CountPanel.SuspendLayout()
        Me.pGuest.SuspendLayout()
        Me.ShortCuts.SuspendLayout()
        Me.Karte.SuspendLayout()
        Me.KassePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Order)
        Me.TabControl1.Controls.Add(Me.ShortCuts)
        Me.TabControl1.Controls.Add(Me.Karte)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 30)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 290)
        Me.TabControl1.TabIndex = 19
        Me.TabControl1.Tag = " "
        '
        'Order
        '
        Me.Order.BackColor = System.Drawing.Color.White
        Me.Order.Controls.Add(Me.pExtraButton)
        Me.Order.Controls.Add(Me.pGangGast)
        Me.Order.Controls.Add(Me.CountPanel)
        Me.Order.Controls.Add(Me.lvwOrder)
        Me.Order.Location = New System.Drawing.Point(0, 0)
        Me.Order.Name = "Order"
        Me.Order.Size = New System.Drawing.Size(240, 267)
        Me.Order.Text = "Bestellungen"
        '
        'pExtraButton
        '
        Me.pExtraButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pExtraButton.Controls.Add(Me.cmdTotal)
        Me.pExtraButton.Controls.Add(Me.cmdZusatz)
        Me.pExtraButton.Controls.Add(Me.cmdRabatt)
        Me.pExtraButton.Controls.Add(Me.cmdStorno)
        Me.pExtraButton.Controls.Add(Me.cmdBeilage)
        Me.pExtraButton.Location = New System.Drawing.Point(198, 0)
        Me.pExtraButton.Name = "pExtraButton"
        Me.pExtraButton.Size = New System.Drawing.Size(42, 145)
        '
        'cmdTotal
        '
        Me.cmdTotal.Enabled = False
        Me.cmdTotal.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdTotal.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.cmdTotal.Location = New System.Drawing.Point(1, 102)
        Me.cmdTotal.Name = "cmdTotal"
        Me.cmdTotal.Size = New System.Drawing.Size(40, 40)
        Me.cmdTotal.TabIndex = 26
        Me.cmdTotal.Tag = ""
        Me.cmdTotal.Text = "TOTAL"
        '
        'cmdZusatz
        '
        Me.cmdZusatz.Enabled = False
        Me.cmdZusatz.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdZusatz.Location = New System.Drawing.Point(1, 27)
        Me.cmdZusatz.Name = "cmdZusatz"
        Me.cmdZusatz.Size = New System.Drawing.Size(40, 23)
        Me.cmdZusatz.TabIndex = 29
        Me.cmdZusatz.Text = "Extras"
        '
        'cmdRabatt
        '
        Me.cmdRabatt.Enabled = False
        Me.cmdRabatt.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdRabatt.Location = New System.Drawing.Point(1, 2)
        Me.cmdRabatt.Name = "cmdRabatt"
        Me.cmdRabatt.Size = New System.Drawing.Size(40, 23)
        Me.cmdRabatt.TabIndex = 30
        Me.cmdRabatt.Text = "Rabatt"
        '
        'cmdStorno
        '
        Me.cmdStorno.Enabled = False
        Me.cmdStorno.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdStorno.Location = New System.Drawing.Point(1, 77)
        Me.cmdStorno.Name = "cmdStorno"
        Me.cmdStorno.Size = New System.Drawing.Size(40, 23)
        Me.cmdStorno.TabIndex = 25
        Me.cmdStorno.Tag = ""
        Me.cmdStorno.Text = "Storno"
        '
        'cmdBeilage
        '
        Me.cmdBeilage.Enabled = False
        Me.cmdBeilage.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdBeilage.Location = New System.Drawing.Point(1, 52)
        Me.cmdBeilage.Name = "cmdBeilage"
        Me.cmdBeilage.Size = New System.Drawing.Size(40, 23)
        Me.cmdBeilage.TabIndex = 22
        Me.cmdBeilage.Text = "Beilage"
        '
        'pGangGast
        '
        Me.pGangGast.BackColor = System.Drawing.Color.Transparent
        Me.pGangGast.Controls.Add(Me.cmdAll)
        Me.pGangGast.Controls.Add(Me.txtGang)
        Me.pGangGast.Controls.Add(Me.txtGuest)
        Me.pGangGast.Controls.Add(Me.cmdGang)
        Me.pGangGast.Controls.Add(Me.cmdGuest)
        Me.pGangGast.Location = New System.Drawing.Point(0, 145)
        Me.pGangGast.Name = "pGangGast"
        Me.pGangGast.Size = New System.Drawing.Size(240, 25)
        '
        'cmdAll
        '
        Me.cmdAll.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAll.Location = New System.Drawing.Point(198, 0)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(40, 23)
        Me.cmdAll.TabIndex = 34
        Me.cmdAll.Text = "Alle"
        '
        'txtGang
        '
        Me.txtGang.Location = New System.Drawing.Point(48, 1)
        Me.txtGang.Name = "txtGang"
        Me.txtGang.Size = New System.Drawing.Size(70, 21)
        Me.txtGang.TabIndex = 33
        '
        'txtGuest
        '
        Me.txtGuest.Location = New System.Drawing.Point(166, 1)
        Me.txtGuest.Name = "txtGuest"
        Me.txtGuest.Size = New System.Drawing.Size(25, 21)
        Me.txtGuest.TabIndex = 32
        '
        'cmdGang
        '
        Me.cmdGang.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdGang.Location = New System.Drawing.Point(4, 0)
        Me.cmdGang.Name = "cmdGang"
        Me.cmdGang.Size = New System.Drawing.Size(40, 23)
        Me.cmdGang.TabIndex = 31
        Me.cmdGang.Text = "Gang"
        '
        'cmdGuest
        '
        Me.cmdGuest.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdGuest.Location = New System.Drawing.Point(124, 0)
        Me.cmdGuest.Name = "cmdGuest"
        Me.cmdGuest.Size = New System.Drawing.Size(40, 23)
        Me.cmdGuest.TabIndex = 30
        Me.cmdGuest.Text = "Gast"
        '
        'CountPanel
        '
        Me.CountPanel.Controls.Add(Me.pGuest)
        Me.CountPanel.Controls.Add(Me.cmdMinus)
        Me.CountPanel.Controls.Add(Me.cmdPlus)
        Me.CountPanel.Controls.Add(Me.cmdMal)
        Me.CountPanel.Controls.Add(Me.cmdKomma)
        Me.CountPanel.Controls.Add(Me.txtAnzahl)
        Me.CountPanel.Controls.Add(Me.txtPLU)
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
        Me.CountPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CountPanel.Location = New System.Drawing.Point(0, 167)
        Me.CountPanel.Name = "CountPanel"
        Me.CountPanel.Size = New System.Drawing.Size(240, 100)
        '
        'cmdMinus
        '
        Me.cmdMinus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdMinus.Location = New System.Drawing.Point(160, 75)
        Me.cmdMinus.Name = "cmdMinus"
        Me.cmdMinus.Size = New System.Drawing.Size(37, 23)
        Me.cmdMinus.TabIndex = 16
        Me.cmdMinus.Text = "-"
        '
        'cmdPlus
        '
        Me.cmdPlus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdPlus.Location = New System.Drawing.Point(160, 51)
        Me.cmdPlus.Name = "cmdPlus"
        Me.cmdPlus.Size = New System.Drawing.Size(37, 23)
        Me.cmdPlus.TabIndex = 12
        Me.cmdPlus.Text = "+"
        '
        'cmdMal
        '
        Me.cmdMal.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdMal.Location = New System.Drawing.Point(160, 27)
        Me.cmdMal.Name = "cmdMal"
        Me.cmdMal.Size = New System.Drawing.Size(77, 23)
        Me.cmdMal.TabIndex = 15
        Me.cmdMal.Text = "*"
        '
        'cmdKomma
        '
        Me.cmdKomma.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdKomma.Location = New System.Drawing.Point(55, 75)
        Me.cmdKomma.Name = "cmdKomma"
        Me.cmdKomma.Size = New System.Drawing.Size(50, 23)
        Me.cmdKomma.TabIndex = 14
        Me.cmdKomma.Text = ","
        '
        'txtAnzahl
        '
        Me.txtAnzahl.Location = New System.Drawing.Point(160, 3)
        Me.txtAnzahl.Multiline = True
        Me.txtAnzahl.Name = "txtAnzahl"
        Me.txtAnzahl.Size = New System.Drawing.Size(20, 23)
        Me.txtAnzahl.TabIndex = 13
        Me.txtAnzahl.WordWrap = False
        '
        'txtPLU
        '
        Me.txtPLU.Location = New System.Drawing.Point(182, 3)
        Me.txtPLU.Multiline = True
        Me.txtPLU.Name = "txtPLU"
        Me.txtPLU.Size = New System.Drawing.Size(55, 23)
        Me.txtPLU.TabIndex = 12
        Me.txtPLU.WordWrap = False
        '
        'cmdEnter
        '
        Me.cmdEnter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdEnter.Location = New System.Drawing.Point(200, 51)
        Me.cmdEnter.Name = "cmdEnter"
        Me.cmdEnter.Size = New System.Drawing.Size(37, 47)
        Me.cmdEnter.TabIndex = 11
        Me.cmdEnter.Text = "Ok"
        '
        'cmdClear
        '
        Me.cmdClear.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdClear.Location = New System.Drawing.Point(107, 75)
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(50, 23)
        Me.cmdClear.TabIndex = 10
        Me.cmdClear.Text = "C"
        '
        'cmd0
        '
        Me.cmd0.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd0.Location = New System.Drawing.Point(3, 75)
        Me.cmd0.Name = "cmd0"
        Me.cmd0.Size = New System.Drawing.Size(50, 23)
        Me.cmd0.TabIndex = 9
        Me.cmd0.Text = "0"
        '
        'cmd9
        '
        Me.cmd9.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd9.Location = New System.Drawing.Point(107, 3)
        Me.cmd9.Name = "cmd9"
        Me.cmd9.Size = New System.Drawing.Size(50, 23)
        Me.cmd9.TabIndex = 8
        Me.cmd9.Text = "9"
        '
        'cmd8
        '
        Me.cmd8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd8.Location = New System.Drawing.Point(55, 3)
        Me.cmd8.Name = "cmd8"
        Me.cmd8.Size = New System.Drawing.Size(50, 23)
        Me.cmd8.TabIndex = 7
        Me.cmd8.Text = "8"
        '
        'cmd7
        '
        Me.cmd7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd7.Location = New System.Drawing.Point(3, 3)
        Me.cmd7.Name = "cmd7"
        Me.cmd7.Size = New System.Drawing.Size(50, 23)
        Me.cmd7.TabIndex = 6
        Me.cmd7.Text = "7"
        '
        'cmd6
        '
        Me.cmd6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd6.Location = New System.Drawing.Point(107, 27)
        Me.cmd6.Name = "cmd6"
        Me.cmd6.Size = New System.Drawing.Size(50, 23)
        Me.cmd6.TabIndex = 5
        Me.cmd6.Text = "6"
        '
        'cmd5
        '
        Me.cmd5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd5.Location = New System.Drawing.Point(55, 27)
        Me.cmd5.Name = "cmd5"
        Me.cmd5.Size = New System.Drawing.Size(50, 23)
        Me.cmd5.TabIndex = 4
        Me.cmd5.Text = "5"
        '
        'cmd4
        '
        Me.cmd4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd4.Location = New System.Drawing.Point(3, 27)
        Me.cmd4.Name = "cmd4"
        Me.cmd4.Size = New System.Drawing.Size(50, 23)
        Me.cmd4.TabIndex = 3
        Me.cmd4.Text = "4"
        '
        'cmd3
        '
        Me.cmd3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd3.Location = New System.Drawing.Point(107, 51)
        Me.cmd3.Name = "cmd3"
        Me.cmd3.Size = New System.Drawing.Size(50, 23)
        Me.cmd3.TabIndex = 2
        Me.cmd3.Text = "3"
        '
        'cmd2
        '
        Me.cmd2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd2.Location = New System.Drawing.Point(55, 51)
        Me.cmd2.Name = "cmd2"
        Me.cmd2.Size = New System.Drawing.Size(50, 23)
        Me.cmd2.TabIndex = 1
        Me.cmd2.Text = "2"
        '
        'cmd1
        '
        Me.cmd1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd1.Location = New System.Drawing.Point(3, 51)
        Me.cmd1.Name = "cmd1"
        Me.cmd1.Size = New System.Drawing.Size(50, 23)
        Me.cmd1.TabIndex = 0
        Me.cmd1.Text = "1"
        '
        'pGuest
        '
        Me.pGuest.Controls.Add(Me.cmdSet)
        Me.pGuest.Controls.Add(Me.cmdOther)
        Me.pGuest.Location = New System.Drawing.Point(158, 3)
        Me.pGuest.Name = "pGuest"
        Me.pGuest.Size = New System.Drawing.Size(81, 95)
        Me.pGuest.Visible = False
        '
        'cmdSet
        '
        Me.cmdSet.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdSet.Location = New System.Drawing.Point(2, 48)
        Me.cmdSet.Name = "cmdSet"
        Me.cmdSet.Size = New System.Drawing.Size(77, 47)
        Me.cmdSet.TabIndex = 4
        Me.cmdSet.Text = "Pos. zuweisen"
        '
        'cmdOther
        '
        Me.cmdOther.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOther.Location = New System.Drawing.Point(2, 0)
        Me.cmdOther.Name = "cmdOther"
        Me.cmdOther.Size = New System.Drawing.Size(77, 47)
        Me.cmdOther.TabIndex = 0
        Me.cmdOther.TabStop = False
        Me.cmdOther.Text = "Auswählen"
        '
        'lvwOrder
        '
        Me.lvwOrder.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lvwOrder.BackColor = System.Drawing.Color.White
        Me.lvwOrder.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.lvwOrder.ForeColor = System.Drawing.Color.DarkBlue
        Me.lvwOrder.FullRowSelect = True
        Me.lvwOrder.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwOrder.Location = New System.Drawing.Point(0, 0)
        Me.lvwOrder.Name = "lvwOrder"
        Me.lvwOrder.Size = New System.Drawing.Size(198, 143)
        Me.lvwOrder.SmallImageList = Me.ImageList
        Me.lvwOrder.TabIndex = 6
        Me.lvwOrder.View = System.Windows.Forms.View.Details
        '
        'ImageList
        '
        Me.ImageList.Images.Clear()
        Me.ImageList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Icon))
        Me.ImageList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Icon))
        '
        'ShortCuts
        '
        Me.ShortCuts.BackColor = System.Drawing.Color.Transparent
        Me.ShortCuts.Controls.Add(Me.cmdPageGroups)
        Me.ShortCuts.Controls.Add(Me.pcmdPage)
        Me.ShortCuts.Controls.Add(Me.pGroups)
        Me.ShortCuts.Controls.Add(Me.pcmdArtikel)
        Me.ShortCuts.Location = New System.Drawing.Point(0, 0)
        Me.ShortCuts.Name = "ShortCuts"
        Me.ShortCuts.Size = New System.Drawing.Size(240, 267)
        Me.ShortCuts.Text = "Schnellwahl"
        '
        'cmdPageGroups
        '
        Me.cmdPageGroups.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.cmdPageGroups.Location = New System.Drawing.Point(38, 0)
        Me.cmdPageGroups.Name = "cmdPageGroups"
        Me.cmdPageGroups.Size = New System.Drawing.Size(19, 267)
        '
        'pcmdPage
        '
        Me.pcmdPage.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.pcmdPage.BackColor = System.Drawing.Color.Transparent
        Me.pcmdPage.Location = New System.Drawing.Point(220, 0)
        Me.pcmdPage.Name = "pcmdPage"
        Me.pcmdPage.Size = New System.Drawing.Size(19, 270)
        '
        'pGroups
        '
        Me.pGroups.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.pGroups.BackColor = System.Drawing.Color.Transparent
        Me.pGroups.Location = New System.Drawing.Point(0, 0)
        Me.pGroups.Name = "pGroups"
        Me.pGroups.Size = New System.Drawing.Size(38, 270)
        '
        'pcmdArtikel
        '
        Me.pcmdArtikel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.pcmdArtikel.Location = New System.Drawing.Point(60, 0)
        Me.pcmdArtikel.Name = "pcmdArtikel"
        Me.pcmdArtikel.Size = New System.Drawing.Size(160, 270)
        '
        'Karte
        '
        Me.Karte.Controls.Add(Me.GEGericht)
        Me.Karte.Controls.Add(Me.Splitter)
        Me.Karte.Controls.Add(Me.GEGruppe)
        Me.Karte.Location = New System.Drawing.Point(0, 0)
        Me.Karte.Name = "Karte"
        Me.Karte.Size = New System.Drawing.Size(232, 264)
        Me.Karte.Text = "Speisekarte"
        '
        'GEGericht
        '
        Me.GEGericht.BackgroundColor = System.Drawing.Color.White
        Me.GEGericht.ColumnHeadersVisible = False
        Me.GEGericht.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GEGericht.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.GEGericht.HeaderForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GEGericht.Location = New System.Drawing.Point(112, 0)
        Me.GEGericht.Name = "GEGericht"
        Me.GEGericht.RowHeadersVisible = False
        Me.GEGericht.SelectionForeColor = System.Drawing.Color.White
        Me.GEGericht.Size = New System.Drawing.Size(120, 264)
        Me.GEGericht.TabIndex = 5
        '
        'Splitter
        '
        Me.Splitter.Location = New System.Drawing.Point(110, 0)
        Me.Splitter.Name = "Splitter"
        Me.Splitter.Size = New System.Drawing.Size(2, 264)
        '
        'GEGruppe
        '
        Me.GEGruppe.BackgroundColor = System.Drawing.Color.White
        Me.GEGruppe.ColumnHeadersVisible = False
        Me.GEGruppe.Dock = System.Windows.Forms.DockStyle.Left
        Me.GEGruppe.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Regular)
        Me.GEGruppe.HeaderForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.GEGruppe.Location = New System.Drawing.Point(0, 0)
        Me.GEGruppe.Name = "GEGruppe"
        Me.GEGruppe.RowHeadersVisible = False
        Me.GEGruppe.SelectionForeColor = System.Drawing.Color.White
        Me.GEGruppe.Size = New System.Drawing.Size(110, 264)
        Me.GEGruppe.TabIndex = 3
        '
        'TimerKasse
        '
        Me.TimerKasse.Enabled = True
        Me.TimerKasse.Interval = 3000
        '
        'KassePanel
        '
        Me.KassePanel.Controls.Add(Me.pBSynchron)
        Me.KassePanel.Controls.Add(Me.pBServer)
        Me.KassePanel.Controls.Add(Me.pbNetwork)
        Me.KassePanel.Controls.Add(Me.lblTisch)
        Me.KassePanel.Controls.Add(Me.p3)
        Me.KassePanel.Controls.Add(Me.pBClose)
        Me.KassePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.KassePanel.Location = New System.Drawing.Point(0, 0)
        Me.KassePanel.Name = "KassePanel"
        Me.KassePanel.Size = New System.Drawing.Size(240, 30)
        '
        'pBSynchron
        '
        Me.pBSynchron.Location = New System.Drawing.Point(62, 2)
        Me.pBSynchron.Name = "pBSynchron"
        Me.pBSynchron.Size = New System.Drawing.Size(25, 25)
        Me.pBSynchron.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'pBServer
        '
        Me.pBServer.Location = New System.Drawing.Point(33, 2)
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
        'lblTisch
        '
        Me.lblTisch.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.lblTisch.Location = New System.Drawing.Point(119, 9)
        Me.lblTisch.Name = "lblTisch"
        Me.lblTisch.Size = New System.Drawing.Size(70, 18)
        Me.lblTisch.Text = "Label1"
        '
        'p3
        '
        Me.p3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.p3.Location = New System.Drawing.Point(90, 30)
        Me.p3.Name = "p3"
        Me.p3.Size = New System.Drawing.Size(130, 270)
        '
        'pBClose
        '
        Me.pBClose.Location = New System.Drawing.Point(195, 1)
        Me.pBClose.Name = "pBClose"
        Me.pBClose.Size = New System.Drawing.Size(44, 28)
        Me.pBClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Location = New System.Drawing.Point(39, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(20, 267)
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BackColor = System.Drawing.Color.Transparent
        Me.Panel2.Location = New System.Drawing.Point(220, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(20, 270)
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BackColor = System.Drawing.Color.Transparent
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(38, 270)
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Panel4.Location = New System.Drawing.Point(60, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(160, 270)
        '
        'frmKasse
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 320)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.KassePanel)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MinimizeBox = False
        Me.Name = "frmKasse"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TabControl1.ResumeLayout(False)
        Me.Order.ResumeLayout(False)
        Me.pExtraButton.ResumeLayout(False)
        Me.pGangGast.ResumeLayout(False)
        Me.CountPanel.ResumeLayout(False)
        Me.pGuest.ResumeLayout(False)
        Me.ShortCuts.ResumeLayout(False)
        Me.Karte.ResumeLayout(False)
        Me.KassePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
