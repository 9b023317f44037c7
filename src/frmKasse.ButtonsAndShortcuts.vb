' Runs the register screen's buttons, timer and shortcut grids. A timer refreshes the network
' images and turns the Total, Storno, Set and sync controls on or off from the WLAN state. The
' Total, note and discount buttons work on the selected order in SelOrder and the list lvwOrder:
' each opens a modal dialog and writes the result to the bestellung tables through DB. Group and
' article shortcut buttons are filled from the shortcutgroup and ShortCut tables, with article
' flags taken from dtGerichte. ArtikelClick either books an article at once through PDABestellung
' or gathers repeated clicks in cShortCutOrders, keyed by PLU.
Imports System.Threading
Imports System.Data
Imports System.Data.SqlServerCe

Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form


#Region "-------------  Timer  ------------"

    ''' <summary>
    ''' Runs on every timer tick and recomputes which buttons may be used, so a change in the
    ''' connection shows on the screen within one interval.
    ''' </summary>
    Private Sub TimerKasse_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerKasse.Tick
        Try
            'momentanen Zustand der Netzwerkverbindung anzeigen
            Call ImagesWlanControl(pbNetwork, pBServer)
            ' CInt(True) is -1 in VB, so Abs gives index 1 when the whole path is okay and index 0
            ' otherwise.
            pBSynchron.Image = GlobaleVars.aSynchronImages(System.Math.Abs(CInt(WLAN.PDAServer_KomplettOkay)))
            Try
                Dim bShowTotal As Boolean = False
                ' Total, Storno, Set and the sync image are all enabled only when a WLAN object
                ' exists and reports the complete PDA-to-server path as okay.
                If Not WLAN Is Nothing AndAlso WLAN.PDAServer_KomplettOkay Then
                    bShowTotal = True
                End If
                ' While nWithOutServerID is above zero, Total stays off even with a good
                ' connection.
                If (nWithOutServerID > 0) Then 'Geht überhaupt nicht, wenn noch nicht synchro was
                    cmdTotal.Enabled = False
                Else
                    cmdTotal.Enabled = bShowTotal
                End If
                ' Demo mode overrides both rules above and always allows Total.
                If (g_App.Demo) Then cmdTotal.Enabled = True
                cmdStorno.Enabled = bShowTotal
                cmdSet.Enabled = bShowTotal
                ' Offline, Set is still allowed when the selected order has ServerID 0.
                If Not bShowTotal AndAlso Not SelOrder Is Nothing AndAlso SelOrder.ServerID = 0 Then cmdSet.Enabled = True
                pBSynchron.Enabled = bShowTotal
            Catch ex As Exception
                Call Protokoll("KASSE.TimerKasse.Tick " & ex.Message, True, 0)
            End Try
            ' DoEvents lets pending paint and input messages run before the handler returns.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Call Protokoll("KASSE.TimerKasse.Tick " & ex.Message, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Synchronizes with bNotSend True, so the table is not sent free first and only the station
    ''' loader is started.
    ''' </summary>
    Private Sub pBSynchron_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBSynchron.Click
        Call TischSynchronisieren(True)
    End Sub

    Private Sub pbNetwork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbNetwork.Click
        WLAN.ShowMessage(False) 'connectionstatus
    End Sub

    Private Sub pBServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBServer.Click
        WLAN.ShowMessage(True)
    End Sub
#End Region


    ''' <summary>
    ''' Bills the table in frmKasseTotal. It needs a non-empty list, a server ID on every order
    ''' (except in demo mode) and the P_RK right.
    ''' </summary>
    Private Sub cmdTotal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTotal.Click
        Try
            If lvwOrder.Items.Count = 0 Then Exit Sub
            For Each Listeneintrag As ListViewItem In lvwOrder.Items
                ' Each item's Tag must hold a clsOrder. One order with ServerID 0 ends the click
                ' without a message.
                If Not g_App.Demo AndAlso CType(Listeneintrag.Tag, clsOrder).ServerID = 0 Then Exit Sub
            Next
            If Not g_Kasse.P_RK Then
                Call MsgBox(" S i e  dürfen keine Gäste abrechnen.", MBoxInfo, "  Fehlende Rechte ...  ")
                Exit Sub
            End If

            ' Finally also runs on the Exit Sub returns above, so every path leaves the button
            ' enabled until the next timer tick recomputes it.
            cmdTotal.Enabled = False
            If bShowAllMemoryTests = True Then Call MemoryTest(True, "cmdTotal.Click vorm TOTAL ")
            ' The dialog is created only when frmT is Nothing and is released after use, so each
            ' billing gets a new form.
            If frmT Is Nothing Then frmT = New frmKasseTotal
            'Der folgende Aufruf macht eine Rückgabe nicht nötig ...
            Call frmT.ShowDialog()
            Call Protokoll(frmT.VorhandeneBestellungen & "  Bestellungen wurden im TOTAL nicht abgerechnet ", False, 4)
            With lvwOrder
                ' When the number of orders left unbilled differs from the list, the list is
                ' cleared and tinted. For example, 5 items with 2 left unbilled gives 2 <> 5, so
                ' the list is emptied and FillPDAOrders below refills it.
                If frmT.VorhandeneBestellungen <> .Items.Count Then
                    .Items.Clear()
                    .BackColor = colorWait
                End If
            End With

            frmT = Nothing
            System.Windows.Forms.Application.DoEvents()

            If bShowAllMemoryTests = True Then Call MemoryTest(True, "cmdTotal.Click nach dem TOTAL ")
            Call FillPDAOrders("nach cmdTotal.Click")
        Catch ex As Exception
            Call Protokoll("KASSE.cmdTotal.Click " & ex.Message & vbNewLine & ex.ToString, True, 0)
        Finally
            cmdTotal.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' bNotSend False first sends the current station and table free, then starts fStation.clslb
    ''' with this form.
    ''' </summary>
    Private Sub TischSynchronisieren(Optional ByVal bNotSend As Boolean = False)
        Try
            If bShowAllMemoryTests = True Then Call MemoryTest(True, "cmdTotal.Click vorm TischSynchronisieren ")

            ' The wait cursor is reset in Finally, so an exception in the send or start does not
            ' leave it showing.
            Cursor.Current = Cursors.WaitCursor
            If Not bNotSend Then Call TischSendenFrei(g_Kasse.StationID, g_Kasse.Tisch)
            System.Windows.Forms.Application.DoEvents()
            fStation.clslb.Start(Me)
        Catch ex As Exception
            Call Protokoll("KASSE.TischSynchronisieren " & ex.Message, True, 0)
        Finally
            Cursor.Current = Cursors.Default
            If bShowAllMemoryTests = True Then Call MemoryTest(True, "cmdTotal.Click nach dem TischSynchronisieren ")
        End Try
    End Sub

#Region "----------- Zusatz bei Bestellung ---------------------"
    ''' <summary>
    ''' Edits the note on the selected order. It reads the note, print state and options of the row
    ''' whose ID is SelOrder.PDAID, shows them in frmKasseZusatz, and writes back only what changed.
    ''' </summary>
    Private Sub cmdZusatz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZusatz.Click
        Dim bOrderOnPrint As Boolean = False
        Dim bWlanConnected As Boolean = False
        Dim frmZ As frmKasseZusatz
        Dim sZText As String = ""
        Dim sOptions As String = ""
        Dim dtOrder As New DataTable
        Dim OrderDaten As DataRow = Nothing
        Try
            With Me.lvwOrder
                If .Items.Count = 0 Then Exit Sub
                ' Both checks must pass before SelOrder.PDAID is used in the query below.
                If .SelectedIndices.Count = 0 Then Exit Sub
            End With

            dtOrder = DB.ExecSQL("SELECT ZusatzBemerkung, SorderID, ArtikelOption FROM bestellung WHERE ID = " & SelOrder.PDAID & ";", "KASSE.CmdZusatz.Click ")
            If dtOrder.Rows.Count > 0 Then
                OrderDaten = dtOrder.Rows(0)
                If Not IsDBNull(OrderDaten.Item(0)) Then sZText = OrderDaten.Item(0).ToString
                ' The SorderID value is read as a Boolean: any non-zero value counts as already
                ' sent to print and is passed on as PrintStatus.
                bOrderOnPrint = CBool(OrderDaten.Item(1)) ' Nein, Gericht ist noch nicht abgerollt
                If Not IsDBNull(OrderDaten.Item(2)) Then sOptions = OrderDaten.Item(2).ToString
            End If
            frmZ = New frmKasseZusatz
            With frmZ
                .ZText = sZText
                .ArtikelOption = sOptions
                If Not WLAN Is Nothing Then bWlanConnected = WLAN.PDAServer_KomplettOkay
                .WLANokay = bWlanConnected
                .PrintStatus = bOrderOnPrint
                'WLAN kaputt ==> Nur edit , nicht raus
                'nicht gedruckt + Print da
                If .ShowDialog = DialogResult.Cancel Then Exit Sub
                Call Protokoll("KASSE.CmdZusatz.Click Ankommender Zusatztext an Kassenoberfläche " & frmZ.ZText, False, 0)
                ' The row is updated only when the text changed or NoPrint was requested. Single
                ' quotes are doubled for the SQL literal, and Abs(CInt(...)) stores True as 1 and
                ' False as 0.
                If .ZText <> sZText Or .BonNoPrint Then
                    '  Deleted Feld im folgenden als mögliche Lösung aussortiert
                    ' Rückführung auf PDAOrders von Klasse Schlüssel / Bedienung 
                    DB.ExecSQLNonQuery("UPDATE bestellung SET ZusatzBemerkung = '" & Replace(.ZText, "'", "''") & "', NoPrint = " & System.Math.Abs(CInt(.BonNoPrint)) & " WHERE ID = " & SelOrder.PDAID & ";", "KASSE.CmdZusatz.Click ")
                End If
                ' NextOrder is acted on even when the note did not change.
                If .NextOrder Then SendNextOrderBon()
            End With
        Catch ex As Exception
            Call Protokoll("KASSE.CmdZusatz.Click " & ex.ToString, True, 0)
        Finally
            ' The dialog is disposed here on every path, including the Cancel exit.
            If Not frmZ Is Nothing Then frmZ.Dispose() : frmZ = Nothing
            dtOrder = Nothing
            OrderDaten = Nothing
        End Try
    End Sub
#End Region

    Private Sub Splitter_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Splitter.Resize
        ' The dish panel takes the form width minus the group panel and the splitter.
        GEGericht.Width = Me.Width - GEGruppe.Width - Splitter.Width
    End Sub


#Region "-------------- Beilagenmanagement---------------"
    ''' <summary>
    ''' Books an article shortcut. Articles with forced side dishes or options are written at once
    ''' through PDABestellung and shown at the top of lvwOrder. Other articles are only gathered in
    ''' cShortCutOrders.
    ''' </summary>
    Private Sub ArtikelClick(ByVal nButtonIndex As Integer, ByVal strPLU As String, ByVal nMenge As Short, ByVal bBeilagenZwang As Boolean, ByVal bOptionenExist As Boolean)
        'Erweiterei am 12.10.07 von bOptionenExist
        Dim nMengeBuf As Integer = 1
        Dim nMengeOrderID As Integer = 0
        Dim drArray() As DataRow = Nothing
        Dim drArtikel As DataRow = Nothing
        Dim oGerichtOrderExistBefore As clsOrder 'Sammelgericht 
        Dim oGerichtOrder As clsOrder 'Sammelgericht
        Dim sGewaehlteOption As String = ""
        Dim sMoeglicheOptionen As String = ""

        Dim bZurBestellungWechseln As Boolean = False
        Try
            If Len(strPLU) = 0 Then Exit Sub
            ' Stores the inverse of WLAN.ChangeOne; the end of the method uses it to decide
            ' whether to switch to the first tab.
            bZurBestellungWechseln = Not WLAN.ChangeOne
            Call Protokoll("ArtikelClick mit PLU " & strPLU & "  BeilagenZwang ? " & bBeilagenZwang & "   Optionen ? " & bOptionenExist, False, 0)
            nTimeArtikelKlick = Environment.TickCount
            ' A non-numeric quantity box leaves the quantity at 1.
            If IsNumeric(Me.txtAnzahl.Text) Then nMengeBuf = CInt(Me.txtAnzahl.Text)
            'Je nach UserProperty von Artikel vielleicht eher 1764 => 1 * 21 * 12
            nMengeOrderID = nMengeBuf  'nMenge der Funktionsparameter spielt derzeit keine Rolle
            oGerichtOrder = New clsOrder(strPLU)
            oGerichtOrder.Menge = nMengeOrderID
            oGerichtOrder.MustUseBeilage = bBeilagenZwang
            oGerichtOrder.OptionenExist = bOptionenExist

            If bBeilagenZwang Or bOptionenExist Then
                'Keine Sammlung von Gerichten
                'Erst ein Gericht wird immer verbucht, dann sofort Beilagenauswahl
                '! Die Zuordnung nach PLU ist hier noch nicht möglich. Daher
                'Reihenfolge 1. PLU abtesten ob Beilage oder Gericht
                '      2. In diesem Fall : nach Option testen

                Cursor.Current = Cursors.WaitCursor

                ' The PLU must exist in dtGerichte; otherwise the click ends with nothing booked
                ' and the wait cursor still set.
                drArray = dtGerichte.Select("PLU = '" & strPLU & "'")
                If drArray.Length = 0 Then Exit Sub
                drArtikel = drArray(0)
                ' The side-dish flag is compared to the text "TRUE", so side dishes are refused as
                ' main articles.
                If drArtikel.Item("ArtikelBeilage") = "TRUE" Then
                    Call MsgBox("Eine Beilage kann nicht direkt gebucht werden.", MBoxInfo, "Systemmeldung GKMobil")
                    Exit Sub
                End If
                'Optionen gleich nebenbei testen :

                'Nur Option
                If bOptionenExist Then
                    ' Options are offered only when ArtikelOption is non-empty after Trim.
                    ' Otherwise sGewaehlteOption stays empty.
                    If Not IsDBNull(drArtikel.Item("ArtikelOption")) Then
                        sMoeglicheOptionen = Trim(CStr(drArtikel.Item("ArtikelOption")))
                        If Len(sMoeglicheOptionen) > 0 Then
                            Call Protokoll(Space(30) & "KASSE.cmdEnter Artikel mit Optionen " & sMoeglicheOptionen, False, 0)
                            sGewaehlteOption = sMoeglicheOptionen
                            frmKO.InOptionen = sMoeglicheOptionen
                            Cursor.Current = Cursors.Default
                            ' OutOption is cleared before the dialog, so the value read afterwards
                            ' is the one picked in this call.
                            frmKO.OutOption = "" ' vorm Betreten
                            ' Both flags are set before the dialog because lvwClick, per the notes
                            ' here, reads them when the state changes.
                            bNoReload = True 'sonst liest lvwClick wegen Zustandswechsel neu ein
                            bChangedOptionen = True 'A Fonds perdu ==> wird in lvwClick genullt
                            ' vorher in cmdEnter
                            frmKO.ShowDialog()

                            Call Protokoll("---------------------  nach ShowDialog Optionen  -----------------", False, 0)
                            ' Anders als bei Beilage hier
                            ' Wir speichern jetzt schon, da 2 Hauptgerichte auswählbar
                            sGewaehlteOption = frmKO.OutOption
                        End If
                    End If
                End If
                Call Protokoll(Space(30) & " zum Artikel gewählte Optionen " & sGewaehlteOption, False, 0)
                With oGerichtOrder
                    ' Column 2 holds the name, with quotes doubled; column 3 holds the possible
                    ' side dishes.
                    .Name = Replace(drArtikel.Item(2).ToString, "'", "''")
                    .SendeKZ = 0
                    .IsBeilage = False 'Is wahr ==> frnBeilagen ==> Drucker = 5 ==> In Order ID ist Hauptgericht sichtbar
                    .MoeglicheBeilagen = drArtikel.Item(3).ToString
                    .GewaehlteBeilagen = ""
                    .GewaehlteOption = sGewaehlteOption
                    .MengeOrderID = nMengeOrderID
                    .Gast = g_Kasse.Gast
                    ' Guest 0 is booked as guest 1.
                    If g_Kasse.Gast = 0 Then .Gast = 1
                    .Gang = drArtikel.Item("Gang").ToString
                    .MustUseBeilage = bBeilagenZwang
                    .Drucker = System_Printers.spNothing
                    .Mwst = 0
                    ' PDABestellung inserts the order and returns the PDAID that later updates
                    ' use. The call comes before the list insert so the displayed order already
                    ' carries its ID.
                    .PDAID = PDABestellung(oGerichtOrder, "") 'Insert der Bestellung
                    Call Protokoll(" .. Hauptgericht sofort angezeigt in lvwOrder  " & oGerichtOrder.Name, False, 0)
                    ' Index 0 puts the newest order at the top, and SelOrder then points to it.
                    lvwOrder.Items.Insert(0, FillViewOrder(oGerichtOrder))
                    'aktuell selektiertes Item in ListView
                    Cursor.Current = Cursors.Default
                    ' zunächst auf leer stellen und dann neuester Wert in Me.SelOrder
                    ' selektierter Kassenartikel
                    SelOrder = oGerichtOrder
                    Cursor.Current = Cursors.Default
                    ' The side-dish picker opens only for forced side dishes. Option-only articles
                    ' are complete at this point.
                    If bBeilagenZwang Then StartBeilagenAuswahl(True)
                End With
            Else
                Call Protokoll("# # #   ArtikelKlick  PLU = " & strPLU, False, 0)
                ' Repeated clicks on a plain article are merged by PLU. For example, PLU 12
                ' clicked with quantity 2 and then 3 gives one entry with Menge 5. Nothing is
                ' written to the database here.
                If cShortCutOrders.Contains(strPLU) Then
                    Call Protokoll("      => Anzahl wird erhöht", False, 0)
                    oGerichtOrderExistBefore = CType(cShortCutOrders.Item(strPLU), clsOrder)
                    oGerichtOrderExistBefore.Menge += oGerichtOrder.Menge
                Else
                    Call Protokoll("      => neuer Eintrag", False, 0)
                    cShortCutOrders.Add(oGerichtOrder, strPLU)
                End If
            End If
            If bZurBestellungWechseln Then
                Me.TabControl1.SelectedIndex = 0
            End If
        Catch ex As Exception
            Call Protokoll("KASSE.ArtikelClick " & ex.Message, True, 0)
        Finally
            drArtikel = Nothing
            oGerichtOrder = Nothing
            oGerichtOrderExistBefore = Nothing
            drArray = Nothing
            sMoeglicheOptionen = Nothing
            sGewaehlteOption = Nothing
        End Try
    End Sub
#End Region

#Region "-------------- Gruppen ---------------"
    Private Sub GruppeClick(ByVal nButtonIndex As Integer)
        ' The first control of cmdPageGroups is the arrow whose GroupIndex holds the current group
        ' scroll offset.
        Dim PfeilUpG As Pfeil = CType(Me.cmdPageGroups.Controls(0), Pfeil)
        Try
            ' The button index is added to the arrow offset: button 2 with offset 8 selects group
            ' 10, and the shortcut page restarts at 0.
            GroupIndex = nButtonIndex + PfeilUpG.GroupIndex
            nShortCutPageNumber = 0
            Call LoadShortCuts(GroupIndex, 0)
        Catch ex As Exception
            Call Protokoll("KASSE.GruppeClick " & ex.Message, True, 0)
        Finally
            PfeilUpG = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Fills the group buttons from group numbers nMin to nMin+8. First every button is cleared, so
    ''' unused ones stay blank.
    ''' </summary>
    Private Sub LoadGruppen(ByVal nMin As Integer)
        'Erweiterung für Mini
        Dim Asplit(3) As String
        Dim i As Integer = 0
        Dim oSC As ShortCut = Nothing
        Dim drGroup As DataRow
        Dim dtGroup As New DataTable
        Try
            Cursor.Current = Cursors.WaitCursor
            For Each oSc In pGroups.Controls
                With oSc
                    .Gericht = ""
                    .Farbe = Nothing
                End With
            Next

            ' The range covers nine group numbers, but the i < 8 check fills only the first eight
            ' rows found. With nMin 8, a row for group 16 is read and ignored when groups 8 to 15
            ' all exist.
            dtGroup = DB.ExecSQL("SELECT * FROM shortcutgroup WHERE GroupNumber >= " & nMin & " AND GroupNumber <= " & nMin + 8 & " ORDER BY GroupNumber;", "KASSE.LoadGruppen")
            For Each drGroup In dtGroup.Rows
                If i < 8 Then
                    oSC = CType(Me.pGroups.Controls(i), ShortCut)
                    With oSC
                        .Gericht = drGroup.Item(1).ToString
                        ' Tag keeps the first column of the group row.
                        .Tag = drGroup.Item(0)
                        Asplit = Split(drGroup.Item(2).ToString, "|")
                        ' Colour is stored as "r|g|b", as with the shortcuts, and is applied only
                        ' when at least three parts exist.
                        If UBound(Asplit) > 1 Then
                            .Farbe = Color.FromArgb(CInt(Asplit(0)), CInt(Asplit(1)), CInt(Asplit(2)))
                        End If
                    End With
                    i += 1
                End If
            Next
            For Each oSc In pGroups.Controls
                oSc.Refresh()
            Next
        Catch ex As Exception
            Call Protokoll("KASSE.LoadGruppen " & ex.Message, True, 0)
        Finally
            dtGroup = Nothing
            Asplit = Nothing
            oSC = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Private Sub LoadShortCuts(ByVal GruppenIndex As Integer, ByVal nPageIndex As Integer)
        Dim Asplit(3) As String
        ' There are 32 buttons per page, so nPageIndex must be 0 to 7. For example, nPageIndex 2
        ' loads Number 64 to 95, and Number 70 lands on Artikel(6).
        Dim nStart() As Integer = {0, 32, 64, 96, 128, 160, 192, 224}
        Dim dtShortCuts As New DataTable
        Dim drShortCut As DataRow
        Dim strOptionen As String = ""
        Dim bOption As Boolean = False
        Dim bBeilage As Boolean = False
        Dim drArray() As DataRow = Nothing
        Dim i As Short
        Try
            Cursor.Current = Cursors.WaitCursor
            ' All 32 article buttons are reset first, so numbers without a row show as empty
            ' buttons without a PLU.
            For i = 0 To 31
                With Artikel(i)
                    .Gericht = ""
                    .PLU = ""
                    .OptionenExist = False
                    .BeilagenZwang = False
                    .Menge = 0
                    .Farbe = Nothing
                End With
            Next

            dtShortCuts = DB.ExecSQL("SELECT * FROM ShortCut WHERE GroupNumber = " & GruppenIndex & " AND Number >= " & nStart(nPageIndex) & " AND Number <= " & nStart(nPageIndex) + 31 & " ORDER BY Number;", "KASSELoadShortCuts")
            For Each drShortCut In dtShortCuts.Rows
                ' Subtracting the page start gives the button index 0 to 31.
                With Artikel(CInt(drShortCut.Item(1)) - nStart(nPageIndex))
                    bOption = False
                    .Gericht = drShortCut.Item(2).ToString
                    .PLU = drShortCut.Item(3).ToString
                    'Neu im Rahmen von MehrfachOptionen ==> 13.10.07

                    drArray = dtGerichte.Select("PLU = '" & drShortCut.Item(3).ToString & "'")
                    If drArray.Length > 0 Then
                        ' A non-blank ArtikelOption marks the button as having options. bOption is
                        ' reset for each row, so one article's flag does not carry over to the
                        ' next.
                        strOptionen = drArray(0).Item("ArtikelOption").ToString
                        If Len(strOptionen.Trim) > 0 Then bOption = True
                        .OptionenExist = bOption
                        ' A null BeilagenZwang leaves the flag False from the reset.
                        If Not IsDBNull(drArray(0).Item("BeilagenZwang")) Then .BeilagenZwang = CBool(drArray(0).Item("BeilagenZwang"))
                    End If
                    ' Colour is stored as "r|g|b". Without all three parts, the colour stays
                    ' Nothing from the reset above.
                    Asplit = Split(drShortCut.Item(4).ToString, "|")
                    If UBound(Asplit) > 1 Then
                        .Farbe = Color.FromArgb(CInt(Asplit(0)), CInt(Asplit(1)), CInt(Asplit(2)))
                    End If
                End With
            Next

            For i = 0 To 31
                ' Buttons are redrawn only after all rows are applied.
                Artikel(i).Refresh()
            Next
        Catch ex As Exception
            Call Protokoll("KASSE.LoadShotCuts " & ex.ToString, True, 0)
        Finally
            dtShortCuts = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub

#Region "---------- Rabattgewährung ---------------------------------"

    ''' <summary>
    ''' Sets a discount on the selected order. It is blocked in demo mode and without the P_RR
    ''' right. Side dishes are updated in bestellungbeilagen and main articles in bestellung.
    ''' </summary>
    Private Sub cmdRabatt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRabatt.Click
        Dim fRabatt As frmKasseRabatt
        Dim sTabelle As String = "bestellung"
        Dim sRabattRec As String = ""
        Try
            If g_App.Demo Then
                Call MsgBox("In der Demo-Version können Sie derzeit keine Rabatt vergeben.", MBoxInfo, "Demo-Version")
                Exit Sub
            End If
            If g_Kasse.P_RR = False Then 'Menüsperre
                Call MsgBox(" S i e  dürfen keine Rabatte vergeben.", MBoxInfo, "  Fehlende Rechte ...  ")
                Exit Sub
            End If

            With Me.lvwOrder
                If .Items.Count = 0 Then Exit Sub
                If .SelectedIndices.Count = 0 Then Exit Sub
                If SelOrder.IsBeilage Then
                    sTabelle = "bestellungbeilagen"
                End If
            End With
            fRabatt = New frmKasseRabatt
            With fRabatt
                .Gericht = SelOrder.Name : .Preis = SelOrder.Preis
                ' Cancel disposes the dialog and leaves both the list and the database unchanged.
                If .ShowDialog = DialogResult.Cancel Then fRabatt.Dispose() : fRabatt = Nothing : Exit Sub 'Abbruch
                ' Art 0 is shown as a percentage, such as "10 %". Any other Art is shown as an
                ' amount in the "##,##0.00" format.
                If .Art = 0 Then
                    sRabattRec = CStr(.Preis) & " %"
                Else
                    sRabattRec = Format(.Preis, "##,##0.00")
                End If
                fRabatt.Dispose()
                ' The text goes into the third column of the row at g_Last.lvwIndex, so that index
                ' must match the selected order.
                Me.lvwOrder.Items(g_Last.lvwIndex).SubItems(2).Text = sRabattRec
                ' CStr follows the current culture, so a comma decimal such as 2,5 is written as
                ' 2.5 in the SQL. InRabatt is set to 1 and RabattArt stores the chosen Art.
                DB.ExecSQLNonQuery("UPDATE " & sTabelle & " SET Preis = " & Replace(CStr(.Preis), ",", ".") & ", InRabatt = 1, RabattArt = " & .Art & " WHERE ID = " & SelOrder.PDAID & ";", "KASSE.cmdRabatt_Click  ")
            End With
            fRabatt = Nothing
        Catch ex As Exception
            Call Protokoll("KASSE.cmdRabatt_Click " & ex.Message, True, 0)
        End Try
    End Sub
#End Region

#Region "--------- Windows Elements --------"
#End Region

End Class
