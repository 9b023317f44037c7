' Handles the order list of the till form: selecting an order, cancelling it, choosing its side
' dishes, and loading the product groups and dishes from the local database. Selecting a list row
' copies its clsOrder Tag into SelOrder, sets the buttons from that order's state and fills the
' guest and course fields. The cancel and side-dish handlers then work on SelOrder. They write to
' the bestellung and BestellungBeilagen tables for the current station and table, then update the
' list or send a "{#}"-separated text message through TCP_Storno. Every handler catches its own
' exceptions and logs them through Protokoll instead of rethrowing.
Imports System.Data.SqlServerCe
Imports ZenvaVio.GlobaleVars
Imports OpenNETCF.WindowsCE
Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form

#Region " Steuerelemente"

#End Region

#Region " Global"

#End Region

    ''' <summary>
    ''' Fills the guest and course boxes from the order in the first selected list row. If no row is
    ''' selected, or its Tag cannot be read, both boxes are cleared. When bMoreGuests is True,
    ''' OneGuestNumber is ignored. Example: CheckGastGang(False, 3) with no selection leaves
    ''' txtGuest "3" and txtGang empty.
    ''' </summary>
    Private Sub CheckGastGang(ByVal bMoreGuests As Boolean, ByVal OneGuestNumber As Integer)
        Dim oOrder As clsOrder = Nothing
        Try
            If bMoreGuests = False Then
                txtGuest.Text = OneGuestNumber.ToString()
            End If

            If lvwOrder.SelectedIndices.Count > 0 Then
                Try
                    oOrder = lvwOrder.Items(lvwOrder.SelectedIndices(0)).Tag
                Catch ex As Exception
                    Protokoll("KASSE.CheckGastGang TAG-Object ist leer" & ex.ToString, True, 0)
                End Try
            End If

            ' oOrder stays Nothing when nothing is selected or the Tag assignment failed, so both
            ' cases take the clearing branch.
            If Not oOrder Is Nothing Then
                txtGuest.Text = oOrder.Gast.ToString
                txtGang.Text = oOrder.Gang
            Else
                txtGuest.Text = ""
                txtGang.Text = ""
                If bMoreGuests = False Then
                    txtGuest.Text = OneGuestNumber.ToString
                End If
            End If
        Catch ex As Exception
            Protokoll("KASSE.CheckGastGang " & ex.Message, True, 0)
        Finally
            oOrder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Turns any value into text and doubles each apostrophe so it fits inside a single-quoted SQL
    ''' literal, e.g. Tisch "O'Hara" becomes 'O''Hara'. Every query in this class that embeds a
    ''' string goes through it.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Appends one list item to cListViewItems for each side-dish row of the main order nBOID at
    ''' the current station and table. Items are added in the order the rows are returned. If an
    ''' exception occurs, rows handled before it stay added.
    ''' </summary>
    Private Sub LoadPDABeilagen(ByVal nBOID As Long)
        Dim dtList As New DataTable 'Lokale Liste der Daten
        Dim oOR As DataRow
        Dim Bestellung As clsOrder
        ' Daten aus der Datenbank lesen
        Try
            dtList = GlobaleVars.DB.ExecSQL("SELECT PLU, Anzahl, Name, IsSending, SOrderID, Preis, ID, BeilageZurOrderID, Druck, MengeOrderID, Gast" & _
                                        " FROM BestellungBeilagen WHERE StationID=" & _
                                        g_Kasse.StationID & " AND Tisch='" & SqlText(g_Kasse.Tisch) & "' AND BeilageZurOrderID=" & nBOID & ";", "KASSE.LoadPDABeilagen")

            For Each oOR In dtList.Rows
                ' New Order, Fill Properties
                If Not Bestellung Is Nothing Then
                    Bestellung = Nothing
                End If
                ' A fresh clsOrder per row, so each list item's Tag holds its own object and does
                ' not share one that gets overwritten.
                Bestellung = New clsOrder
                Bestellung.LoadFromDtR(oOR, True)
                cListViewItems.Add(FillViewOrder(Bestellung))
            Next
        Catch ex As Exception
            Protokoll("KASSE.LoadPDABeilagen " & ex.Message, True, 0)
        Finally
            dtList = Nothing
            Bestellung = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the selected order. An order not yet synchronized (ServerID 0) is deleted locally at
    ''' once. A synchronized one needs the P_RS right and a confirmation; it is then marked InStorno
    ''' and every marked order of the table is sent to the server. In the demo it is deleted locally
    ''' instead.
    ''' </summary>
    Private Sub cmdStorno_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStorno.Click
        Dim sStorno As String = ""   ' Storno-String für Server

        Try
            Protokoll(Space(50) & " STORNO starten  " & Now, False, 0)
            ' Storno - einer von mehreren ?
            With lvwOrder
                ' The handler relies on SelOrder matching the selected row, which
                ' lvwOrder_SelectedIndexChanged sets, so it does nothing without a selection.
                If .Items.Count = 0 Then Exit Sub
                If .SelectedIndices.Count = 0 Then Exit Sub
            End With

            ' Beilagen können nicht direkt storniert werden
            If SelOrder.IsBeilage Then
                ' Side dishes are refused here. The hint depends on SendeKZ: above 2 the main dish
                ' must be cancelled, otherwise the side-dish window removes them.
                sStorno = "Die Beilage kann nicht storniert werden." & vbCrLf
                If SelOrder.SendeKZ > 2 Then
                    sStorno &= "Wählen Sie das entsprechende Hauptgericht aus und stornieren Sie dieses."
                Else
                    sStorno &= "Beilagen werden über die Auswahl im Beilagen-Fenster entfernt."
                End If
                MsgBox(sStorno)
                Exit Sub
            End If
            Protokoll("STORNO für " & SelOrder.PLU & "   " & SelOrder.Name & "  " & Now, False, 5)

            ' ServerID 0 means the server has no copy yet, so deleting the local rows is the whole
            ' cancellation and nothing is sent.
            If SelOrder.ServerID = 0 Then
                ' Bestellung noch nicht synchronisiert, d.h. neue Bestellung da und auch neu stornieren ...
                ' Damit entfällt auch eine eventuell vorhandene Beilage (halt sofort).
                GlobaleVars.DB.ExecSQLNonQuery("DELETE FROM bestellungbeilagen WHERE Tisch = '" & _
                                           SqlText(g_Kasse.Tisch) & "' AND StationID = " & g_Kasse.StationID & " AND BeilageZurOrderID = '" & SqlText(SelOrder.PDAID) & "';", "KASSE.Storno.Click ")
                ' The side dishes are deleted before the main order because they are found through
                ' BeilageZurOrderID, which holds the main order's PDAID.
                GlobaleVars.DB.ExecSQLNonQuery("DELETE FROM bestellung WHERE Tisch = '" & _
                                           SqlText(g_Kasse.Tisch) & "' AND StationID = " & g_Kasse.StationID & " AND ID = " & SelOrder.PDAID, "KASSE.Storno.Click ")
                ' The row is removed before FillPDAOrders runs, so the list does not show the
                ' deleted order while it reloads.
                lvwOrder.Items.RemoveAt(lvwOrder.SelectedIndices(0))
                Protokoll(Space(100) & " Start FillPDAOrders nach erfolgtem Sofort-Storno", False, 0)
                FillPDAOrders("cmdStorno.Click")
            Else

                ' ************* SERVER-SEITS STORNIEREN *****************
                If g_Kasse.P_RS = False Then
                    ' The box offers OK and Cancel, but either answer ends the handler.
                    MsgBox(" S i e  dürfen keine Stornos vornehmen.", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, " Artikel-Storno : Fehlende Rechte ... ")
                    Exit Sub
                End If
                ' Anzeigen der Sicherheitsmeldung 
                If MsgBox("Möchten Sie diesen Artikel wirklich stornieren?", _
                    MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Artikel-Storno") = MsgBoxResult.No Then Exit Sub

                ' Optisch in der Liste setzen
                lvwOrder.Items(lvwOrder.SelectedIndices(0)).ImageIndex = 1
                If GlobaleVars.cLogLevel.LogEXTRAS Then Protokoll("STORNO für " & SelOrder.PLU & "   " & SelOrder.Name & "  " & Now, False, 5)
                ' TopServer stornieren (setzte InStorno=True auf dem Server, beim Bediener die Order löschen)
                If g_App.Demo Then
                    ' In der Demo-Version alles nicht starten, sondern gleich lokal löschen, da das Starten von PDABON bei der Demo vermieden werden soll
                    GlobaleVars.DB.ExecSQLNonQuery("DELETE FROM bestellungbeilagen WHERE Tisch = '" & _
                                           SqlText(g_Kasse.Tisch) & "' AND StationID = " & g_Kasse.StationID & " AND BeilageZurOrderID = '" & SqlText(SelOrder.PDAID) & "';", "KASSE.Storno.Click ")
                    ' In the demo the synchronized order is deleted here, not marked InStorno.
                    ' LoadStornoDaten below can then only find orders marked earlier.
                    GlobaleVars.DB.ExecSQLNonQuery("DELETE FROM bestellung WHERE Tisch = '" & _
                                           SqlText(g_Kasse.Tisch) & "' AND StationID = " & g_Kasse.StationID & " AND ID = " & SelOrder.PDAID & ";", "KASSE.Storno.Click ")
                    Protokoll(Space(100) & " Start FillPDAOrders nach Storno in Demo-Version", False, 0)
                    FillPDAOrders("cmdStorno.Click")
                Else
                    ' Bestellung lokal als storniert markieren
                    GlobaleVars.DB.ExecSQLNonQuery("UPDATE Bestellung SET InStorno = 1 WHERE SORDERID = " & SelOrder.ServerID & ";", "KASSE.Storno.Click ")
                End If
                ' The message covers all orders of this table still marked InStorno = 1, not only
                ' the one just cancelled. An empty result means nothing is sent.
                sStorno = LoadStornoDaten()
                ' Nur senden, wenn Storno-Daten vorhanden sind
                If Len(sStorno) > 0 Then
                    Protokoll("STORNO TCP_Storno wird gestartet  " & sStorno, False, 5)
                    ' Start, Connect and Send are called in this order on the shared TCP_Storno
                    ' object. The same sequence is used in SendNextOrderBon.
                    With TCP_Storno
                        .Start(Me)
                        .Connect(Server.Name, Server.Port)
                        .Send(sStorno, "A")
                    End With
                End If
            End If

            ' Outside the demo this also runs after a local delete. The buttons stay disabled
            ' until other code enables them again.
            If g_App.Demo = False Then
                'Nach der Storno-Bestellung sofort CMD-Buttons sperren, damit keine neue Order hereinkommt
                ' das Füllen der Artikel-Ordristen erfolgt über die Station-Forms und die Datenbank-EVENTS!
                ' These disables Command-Buttons until Data are reloaded via PDABON and LoadBestellungen
                ' ENABLES via cmdNaechsterDatensatz
                cmdTotal.Enabled = False
                cmdBeilage.Enabled = False
                cmdStorno.Enabled = False
                cmdZusatz.Enabled = False
            End If
        Catch ex As Exception
            Protokoll("KASSE.Storno.Click " & ex.Message, True, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the cancel message. It is a header of "597", machine, staff ID, station and table
    ''' separated by "{#}" and ending in CRLF, then each marked SORDERID followed by "{#}", then the
    ''' two characters \R. Example: IDs 12 and 15 give the header line, then "12{#}15{#}\R". It
    ''' returns "" when no row matches or a query fails.
    ''' </summary>
    Private Function LoadStornoDaten() As String
        Dim szStorno As String ' Storno-String für Server
        Dim dtList As New DataTable 'Lokale Liste der Daten
        Dim oOR As DataRow
        ' Storno-Befehl absetzen, erst einmal Storno Datenbank auf der PDA-Seite updaten markieren
        szStorno = ""
        Try
            szStorno = "597" & g_Kasse.Maschine & "{#}" & _
           g_Kasse.PersonalID & "{#}" & _
           g_Kasse.StationID & "{#}" & _
           g_Kasse.Tisch & "{#}" & vbCrLf
            ' StornoString vollständig erstellen, d.h. alle Daten ZEILENWEISE sammeln und zum Server schicken
            ' ist zur Zeit nur die Order, weil Beilagen nicht storniert werden können.
            dtList = GlobaleVars.DB.ExecSQL("SELECT SORDERID FROM Bestellung WHERE StationID = " & _
                                       g_Kasse.StationID & " AND Tisch = '" & SqlText(g_Kasse.Tisch) & "' AND InStorno = 1 AND SORDERID <> 0;", "KASSE.LoadStornoDaten")
            ' Only rows with SORDERID <> 0 are selected, so every ID sent is one the server
            ' assigned.
            For Each oOR In dtList.Rows
                szStorno &= oOR("SORDERID").ToString & "{#}"
            Next
            szStorno &= "\R"
            ' The header and terminator are built first and dropped here when there are no rows,
            ' so the caller's Len check skips sending.
            If dtList.Rows.Count = 0 Then
                ' Wenn keine Order gefunden wurde, wird nichts gesendet
                szStorno = ""
            End If
        Catch ex As Exception
            Protokoll("KASSELoadStornoDaten " & ex.Message, True, 0)
            szStorno = ""
        Finally
            ' Assigning the function name in Finally returns szStorno on both the normal path and
            ' the error path.
            LoadStornoDaten = szStorno
            szStorno = Nothing
            dtList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends a one-line "798" message with the same header fields as the cancel message and the \R
    ''' ending directly after the table. A failure is logged with the second Protokoll argument
    ''' False, unlike the other handlers in this class.
    ''' </summary>
    Private Sub SendNextOrderBon()
        Dim szNextOrderBon As String = ""
        Try
            szNextOrderBon = "798" & g_Kasse.Maschine & "{#}" & _
           g_Kasse.PersonalID & "{#}" & _
           g_Kasse.StationID & "{#}" & _
           g_Kasse.Tisch & "{#}\R"
            With TCP_Storno
                .Start(Me)
                .Connect(Server.Name, Server.Port)
                .Send(szNextOrderBon, "A")
            End With
        Catch ex As Exception
            Protokoll("KASSE.SendNextOrderBon " & ex.Message, False, 0)
        End Try
    End Sub


    Private Sub lvwOrder_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwOrder.ItemActivate
        Protokoll(Space(150) & "ItemActivate " & lvwOrder.Items.Count, False, 0)
    End Sub


    ''' <summary>
    ''' Makes the first selected row the current order (SelOrder) and records its index and IDs in
    ''' g_Last. It loads the dish's possible and mandatory side dishes from dtGerichte, then enables
    ''' the buttons by sync state and SendeKZ.
    ''' </summary>
    Private Sub lvwOrder_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwOrder.SelectedIndexChanged
        Dim nIndex As Integer = 0
        Dim Artikeldaten() As DataRow

        Try
            ' While bReloadStarted is set, selection changes caused by a reload are ignored, so
            ' SelOrder and g_Last keep their values.
            If bReloadStarted Then Exit Sub
            If lvwOrder.SelectedIndices.Count <= 0 Then Exit Sub
            nIndex = lvwOrder.SelectedIndices(0)
            Try
                ' If the Tag cannot be assigned, SelOrder keeps the previous order and the steps
                ' below work with that one.
                SelOrder = lvwOrder.Items(nIndex).Tag
            Catch ex As Exception
                Protokoll("KASSElvwOrder.SelctedIndexChanged TAG-Object ist leer" & ex.ToString, True, 0)
            End Try
            Try
                SelOrder.LvwIndex = nIndex
            Catch ex As Exception
                Protokoll("KASSElvwOrder.SelctedIndexChanged SelOrder.LvwIndex  ist leer" & ex.ToString, True, 0)
            End Try
            g_Last.lvwIndex = nIndex
            g_Last.PdaID = SelOrder.PDAID
            g_Last.ServerID = SelOrder.ServerID
            g_Last.SendeKZ = SelOrder.SendeKZ
            ' With dtGerichte empty the PLU lookup below would find nothing, so
            ' fStation.StartPreLoad is called first when a station form exists.
            If dtGerichte.Rows.Count = 0 AndAlso Not fStation Is Nothing Then
                fStation.StartPreLoad()
            End If

            ' Hier noch die Beilage ermitteln, um Festlegung von Beilage und "PFlicht" beim MENU zu unterstützen.
            Artikeldaten = dtGerichte.Select("PLU = '" & SqlText(SelOrder.PLU) & "'")
            If Artikeldaten.Length > 0 Then
                ' Columns 3 and 5 of the matching dtGerichte row are read by position, so the
                ' column order of dtGerichte must not change. A DBNull in column 5 leaves
                ' MustUseBeilage unchanged.
                SelOrder.MoeglicheBeilagen = Artikeldaten(0)(3)
                If Not IsDBNull(Artikeldaten(0)(5)) Then SelOrder.MustUseBeilage = Artikeldaten(0)(5)
            End If

            ' Buttons setzen
            With SelOrder
                'Zusatz darf immer gemacht werden, da be-standene Zusatzgerichte auch verändert (z.B. Anzahl angepasst) werden können müssen
                cmdZusatz.Enabled = True
                ' For an unsynchronized order, SendeKZ 0 enables cancel, side dishes, discount
                ' and, depending on UseSFolge, course. Values 1 to 4 disable cancel, side dishes
                ' and course but leave discount as it was. Any other value changes no button.
                If .ServerID = 0 Then

                    Select Case .SendeKZ
                        Case 0 ' offene Bestellung, man kann daher alles machen
                            cmdStorno.Enabled = True
                            cmdBeilage.Enabled = True
                            cmdRabatt.Enabled = True
                            cmdGang.Enabled = g_Kasse.UseSFolge
                        Case 1, 2, 3, 4 ' Startet das Drucken, Keine Aktionen per Hand mehr möglich!
                            cmdStorno.Enabled = False
                            cmdBeilage.Enabled = False
                            cmdGang.Enabled = False
                    End Select
                Else ' Synchronisierte Bestellung - dann Beilage unzulässig, oder aber schon bezahlt (also bis 4)
                    ' For a synchronized order only cancelling can be enabled, and only when
                    ' SendeKZ is 4.
                    cmdBeilage.Enabled = False
                    cmdStorno.Enabled = False
                    If .SendeKZ = 4 Then
                        ' nur stornieren erlaubt
                        cmdStorno.Enabled = True
                    End If
                    cmdRabatt.Enabled = False
                    cmdGang.Enabled = False
                End If

            End With
            ' Passing True means the 1 is never used. The boxes show the selected order's guest
            ' and course, or are cleared.
            CheckGastGang(True, 1)

        Catch ex As Exception
            Protokoll("KASSElvwOrder.SelctedIndexChanged " & ex.ToString, True, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Refills dtWarengruppen with each distinct WarenGruppe from Gerichte in ascending order, then
    ''' loads the dishes of the first group. Example: groups "Bier" and "Wein" load the "Bier"
    ''' dishes.
    ''' </summary>
    Private Sub LoadWarenGruppen()
        Dim dtList As New DataTable 'Lokale Liste der Daten
        Dim oOR As DataRow
        Dim oNR As DataRow = Nothing
        Try
            If dtWarengruppen Is Nothing Then Exit Sub
            With dtWarengruppen
                .Rows.Clear()
                dtList = DB.ExecSQL("SELECT WarenGruppe " & _
                                        " FROM Gerichte" & _
                                        " GROUP BY WarenGruppe" & _
                                        " ORDER BY WarenGruppe ASC;", "KASSELoadWarenGruppen")
                For Each oOR In dtList.Rows
                    oNR = .NewRow
                    oNR(0) = oOR(0)
                    .Rows.Add(oNR)
                Next

                ' bNoPreLoad False is passed, so LoadGerichtByWarenGruppe fills dtKarte but does
                ' not select the first dish.
                If .Rows.Count > 0 Then
                    ' 1. Gruppe die im Select zuoberst steht
                    LoadGerichtByWarenGruppe(.Rows(0)(0).ToString, False)
                End If
            End With
        Catch ex As Exception
            Protokoll("KASSE.LoadWarenGruppen " & ex.Message, True, 0)
        Finally
            dtList = Nothing
            oNR = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the contents of dtKarte with the dishes of one group. The sort order comes from
    ''' WLAN.SortArtikel. With bNoPreLoad True and at least one dish, the first entry is selected so
    ''' its selection event reads that dish.
    ''' </summary>
    Private Sub LoadGerichtByWarenGruppe(ByVal szWarenGruppe As String, Optional ByVal bNoPreLoad As Boolean = True)
        Dim oNR As DataRow = Nothing
        Dim szSelect As String = ""
        Dim nSort As Integer
        Dim dtList As New DataTable
        Dim oRows As DataRowCollection
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Erst alles leer machen ... Fallback bei ERROR
            oRows = dtKarte.Rows
            ' Clearing first means a failed query leaves an empty menu rather than the previous
            ' group's dishes.
            oRows.Clear()
            nSort = WLAN.SortArtikel
            ' hier kein CDbl notwendig, da Artikelgruppen auch Buchstaben sind
            szSelect = "SELECT PLU, Name FROM Gerichte WHERE WarenGruppe='" & SqlText(szWarenGruppe) & "'"
            ' Only SortArtikel 0 to 3 index szSortArtikel. Any other value leaves the query
            ' unsorted.
            If nSort >= 0 And nSort <= 3 Then
                ' Example: SortArtikel 2 appends ORDER BY with szSortArtikel(2). Values such as -1
                ' or 4 skip indexing, so the array is never read out of range.
                szSelect = szSelect & " ORDER BY " & szSortArtikel(nSort) & ";"
            End If
            dtList = DB.ExecSQL(szSelect, "KASSE.LoadGerichtByWarenGruppe")
            For Each oOR As DataRow In dtList.Rows
                ' New Article, Fill Properties
                oNR = dtKarte.NewRow
                ' dtKarte takes Name in column 0 and PLU in column 1, the reverse of the query's
                ' column order.
                oNR(0) = oOR("Name")
                oNR(1) = oOR("PLU")
                oRows.Add(oNR)
            Next

            If bNoPreLoad AndAlso oRows.Count > 0 Then
                ' Den Datapointer auf die Datenquelle setzen, dann wird über den Event auch der Datenbankwert gelesen
                GEGericht.Select(0)
            End If
        Catch ex As Exception
            Protokoll("KASSE.LoadGerichtByWarenGruppe  " & ex.ToString, True, 0)
        Finally
            dtList = Nothing
            oNR = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Private Sub cmdBeilage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdBeilage.Click
        StartBeilagenAuswahl(False)
    End Sub

    ''' <summary>
    ''' Opens the modal side-dish window for SelOrder and saves what was chosen. frmBO is created
    ''' once and then reused, so each call resets its inputs before ShowDialog.
    ''' </summary>
    Private Sub StartBeilagenAuswahl(Optional ByVal bZwang As Boolean = False)
        Dim sz As String = ""
        Dim swStart As New OpenNETCF.Diagnostics.Stopwatch

        Try
            If bShowAllMemoryTests Then MemoryTest(True, " vor Beilagenfenster.New")
            If frmBO Is Nothing Then
                frmBO = New frmKasseBeilagen
            End If

            If bShowAllMemoryTests Then MemoryTest(True, "nach Beilagenfenster.New")
            Cursor.Current = Cursors.WaitCursor

            With SelOrder
                ' When side dishes are mandatory the list checks are skipped, because this path
                ' can also be reached without a selected row.
                If Not .MustUseBeilage Then
                    ' Bei Pflichtauswahl, keine Exit Sub, da PopUp durch Order-Complete kommt
                    If lvwOrder.Items.Count = 0 Then Exit Sub
                    If lvwOrder.SelectedIndices.Count = 0 Then Exit Sub
                End If
                ' Nur anzeigen, wenn der User noch keine Rechte zum Ändern hat
                If Not g_Kasse.UseFreeExtras Then
                    ' Without the UseFreeExtras right the window is refused when no side dishes
                    ' are defined or the field holds "TRUE". An Exit Sub here still runs the
                    ' Finally block, which resets the cursor.
                    If Len(.MoeglicheBeilagen) = 0 Or .MoeglicheBeilagen = "TRUE" Then
                        MsgBox("Für dieses Gericht sind keine Beilagen definiert worden oder das Gericht ist selber eine Beilage.", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Systemmeldung GKMobil")
                        Exit Sub
                    End If
                    ' SendeKZ above 2 also blocks the window without the right, matching the hint
                    ' in cmdStorno_Click.
                    If .SendeKZ > 2 Then
                        MsgBox("Es können keine Beilagen zum Gericht gebucht werden, da die Bestellung bereits zur Hauptkasse gesendet wurde.", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Systemmeldung GKMobil")
                        Exit Sub
                    End If
                End If
                ' Wenn beide Bedingungen nicht zutreffen, darf die Beilage abgewählt werden, sofern noch synchronisiert
            End With

            Cursor.Current = Cursors.Default
            'Modal
            With frmBO
                ' The current selection is passed in through OutOption and read back from it after
                ' the dialog closes, so cancelling the window without changes keeps the old
                ' selection.
                .bBeilage = True
                .InOptionen = SelOrder.MoeglicheBeilagen
                .OutOption = SelOrder.GewaehlteBeilagen
                .ForceUseOne = SelOrder.MustUseBeilage
                .ShowDialog()
                ' **************  ab hier wird nach Beendigung von BOFormular weitergemacht ... 
                Protokoll(Now & "   *** *** *** Beilagen-Auswahlfenster wurde verlassen ", False, 3)
                ' The stopwatch is replaced and started only after the dialog closes, so the time
                ' logged in Finally counts from closing to the end of saving.
                swStart = New OpenNETCF.Diagnostics.Stopwatch
                swStart.Start()

                sz = .OutOption
                SelOrder.GewaehlteBeilagen = sz
            End With

            Cursor.Current = Cursors.WaitCursor
            ' Saving happens after each dialog, even when the selection is unchanged, because
            ' SaveBeilagenInDB rebuilds all side-dish rows of the order.
            SaveBeilagenInDB()
            ' The choice that ChangedBeilagen reported is saved now, so a later Activated must not
            ' save it again for the order selected then.
            bChangedBeilagen = False
        Catch ex As Exception
            Protokoll("KASSE.StartBeilagenAuswahl " & ex.Message, True, 0)
        Finally
            Protokoll(Now & "   Speichern der Beilagen ist nach " & swStart.ElapsedMilliseconds & " ms nach Schließen erledigt ", False, 3)
            If bShowAllMemoryTests Then MemoryTest(True, "  nach Beilagenfenster  ")

            Cursor.Current = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Stores SelOrder.GewaehlteBeilagen in the main order, deletes all its side-dish rows, then
    ''' creates one side-dish order per entry. Entries are separated by "|" and each is quantity "*"
    ''' PLU. Example: "2*105|1*230" creates PLU 105 with quantity 2 and PLU 230 with quantity 1.
    ''' </summary>
    Private Sub SaveBeilagenInDB()
        Dim sz As String = SelOrder.GewaehlteBeilagen
        Dim szMengePLU() As String
        Dim szEintraege() As String
        Dim a As Integer
        Dim [oR] As DataRow
        Dim oBeilage As clsOrder

        Try
            With SelOrder

                DB.ExecSQLNonQuery("UPDATE bestellung SET Beilage = '" & SqlText(sz) & "' WHERE ID = " & .PDAID & ";", "KASSE.StartBeilagenAuswahl  ")
                ' Old side dishes are deleted before the new ones are added, so each save replaces
                ' the set instead of adding to it.
                DB.ExecSQLNonQuery("DELETE FROM BestellungBeilagen WHERE BeilagezurOrderID = " & _
                                   .PDAID & _
                                   " AND StationID=" & GlobaleVars.g_Kasse.StationID & _
                                   " AND Tisch='" & SqlText(GlobaleVars.g_Kasse.Tisch) & "' ;", "KASSE.StartBeilagenAuswahl  ")

                ' A blank selection stops after the delete, which removes every side dish of the
                ' order.
                If sz.Trim > "" Then

                    szEintraege = Split(sz, "|")
                    For a = 0 To UBound(szEintraege)
                        ' Datensatz in BESTELLUNGBEILAGEN, der bereits erfaßt wurde, jetzt vom Server holen und in Datensatzwurzel aufnehmen
                        szMengePLU = Split(szEintraege(a), "*")
                        ' The PLU is looked up through Rows.Find, so dtBeilagen needs a primary
                        ' key on the PLU. An entry without "*" makes index 1 fail, and the
                        ' exception is logged.
                        [oR] = dtBeilagen.Rows.Find(szMengePLU(1))
                        If [oR] Is Nothing Then
                            MsgBox("Dieses Gericht konnte nicht gefunden werden. Prüfen Sie, ob Sie eine gültige PLU eingegeben haben oder verwenden Sie die Speisekarte.", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Systemmeldung GKMobil")
                            ' Leaving at an unknown PLU keeps the side dishes already created in
                            ' this loop. Later entries are not created, and the old rows are
                            ' already deleted.
                            Exit Sub
                        Else
                            ' Nun jetzt die Bestellung als Beilage erzeugen, zugehörige Order-Zeile holen
                            oBeilage = New clsOrder
                            With oBeilage
                                .PLU = szMengePLU(1)
                                .Menge = szMengePLU(0)
                                .Gast = g_Kasse.Gast
                                ' Guest 0 is stored as guest 1.
                                If g_Kasse.Gast = 0 Then .Gast = 1
                                .Name = [oR]("Name").ToString
                                Protokoll(" .... Beilage sofort ID   " & SelOrder.PDAID, False, 0)
                                .BeilagezurOrderID = SelOrder.PDAID
                                .MengeOrderID = SelOrder.MengeOrderID
                                .IsBeilage = True
                                ' Secure write of PDASeite
                                .GewaehlteOption = ""
                                ' PDABestellung with "B" stores the side dish, and the ID it
                                ' returns becomes PDAID before the list item is built.
                                .PDAID = PDABestellung(oBeilage, "B") ' Speichert und gibt die PDA-ID zurück
                                ' Each side dish is inserted at the position right below the main
                                ' dish. With "2*105|1*230", 230 therefore appears above 105 until
                                ' the list is reloaded.
                                Protokoll("Index-Position des Hauptgerichtes : " & SelOrder.LvwIndex, False, 0)
                                ' Am Index der aktuellen Bestellung teilen und einfügen, bis LoaderTimer übernehmen kann.
                                lvwOrder.Items.Insert(SelOrder.LvwIndex + 1, FillViewOrder(oBeilage))
                                Protokoll(" .... Beilage sofort angezeigt in lvwOrder   " & .Name, False, 0)

                            End With

                            txtAnzahl.Text = ""

                        End If
                    Next
                End If

            End With

        Catch ex As Exception
            Protokoll("KASSE.SaveBeilagenInDB " & ex.Message, True, 0)
        End Try

    End Sub


End Class
