' Handles the order side of the form: it writes orders to the local bestellung tables, saves
' queued shortcut orders on a worker thread, reloads a table's open orders in a background worker
' and processes server replies on the TCP_NextOrder connection. Shortcut orders collected in
' cShortCutOrders are drained by ShortCutOrderSave on the ShortCutOrder thread, which calls
' PDABestellung for each booking. bwLoadOrders reads the open orders of g_Kasse's station, table
' and guest into cListViewItems. Its completion handler then shows them and decides whether
' cmdTotal may be used. Replies with code 808 delete the acknowledged GastChange rows, and the
' Disposed handler releases the child forms, the thread and both workers.
Imports OpenNETCF
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Data.SqlServerCe
Imports System.Threading
Imports System.Drawing
Imports OpenNETCF.ComponentModel
Imports OpenNETCF.Diagnostics
Imports ZenvaVio.GlobaleVars


Imports System.Text.RegularExpressions

Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds incoming text to szInMess and handles each complete message, one per '\R' marker, as a
    ''' three-character command followed by its payload. Text after the last marker stays in
    ''' szInMess and is finished by the next call, so a message split across two receives is still
    ''' handled whole.
    ''' </summary>
    Private Sub TCP_NextOrder_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles TCP_NextOrder.ReceiveData
        Dim szBefehl As String = ""
        Dim nPosEnde As Integer = 0
        Dim aIDs() As String = Nothing
        Dim MsgText As String = Nothing

        Try
            If bShowAllMemoryTests = True Then MemoryTest(True, "TCP_NextOrder_ReceiveData")

            szInMess = szInMess + _receiveData
            Protokoll(Space(20) & "TCP_NEXTORDER:" & _receiveData, False)

            Do While szInMess.Length > 0
                ' CompareMethod.Text makes the search case-insensitive, so a lower-case "\r" also
                ' ends a message. Without a marker the loop stops and waits for more data.
                nPosEnde = InStr(szInMess, "\R", CompareMethod.Text)
                If nPosEnde <= 0 Then Exit Do
                szBefehl = Mid(szInMess, 1, 3)
                ' The payload runs from position 4 up to the marker; for "80812#13\R" nPosEnde is 9, so
                ' Mid(4, 5) gives "12#13".
                MsgText = Mid(szInMess, 4, nPosEnde - 4)
                ' Drops the command, payload and the two-character marker; "808" + "12#13" + "\R"
                ' has length 10 and nPosEnde = 9, so Right keeps 10 - 9 - 1 = 0 characters.
                szInMess = Microsoft.VisualBasic.Right(szInMess, Len(szInMess) - nPosEnde - 1)
                ' Commands other than 100, 101 and 808 are consumed from the buffer and otherwise
                ' ignored.
                Select Case szBefehl
                    Case "100"
                        Protokoll(" # GAST_UMBUCHUNG: Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus.")
                        TCP_Gast.Close()
                    Case "101"
                        If cLogLevel.LogORDERS = True Then Protokoll("TCP_NEXTORDER: Anfrage wird vom Server verarbeitet. Bitte haben Sie einen Moment Geduld...")
                        ' Code 101 changes no state; the short sleep only holds this handler
                        ' before it reads the next buffered message.
                        System.Threading.Thread.Sleep(100)
                    Case "808"
                        ' The payload is a '#'-separated ID list; "12#13#" gives "12", "13" and an
                        ' empty last entry, which the Len check skips.
                        aIDs = MsgText.Split("#"c)
                        If cLogLevel.LogORDERS = True Then Protokoll(Space(50) & "TCP_NEXTORDER:" & MsgText)
                        Dim z As Integer

                        For z = 0 To UBound(aIDs)
                            _IDOkay = aIDs(z)
                            If Len(_IDOkay) <> 0 Then DB.ExecSQLNonQuery("DELETE FROM GastChange WHERE ID = " & _IDOkay & ";", "KASSETCP_NextOrder.Datenempfang ")
                        Next

                        ' After the loop _IDOkay holds only the last entry of the list, so that is
                        ' the ID this log line shows.
                        If cLogLevel.LogORDERS = True Then Protokoll("TCP_NEXTORDER: alles ordentlich erledigt für die IDs " & _IDOkay & " => werden gelöscht")
                        ' As with code 100, a finished 808 reply closes TCP_Gast.
                        TCP_Gast.Close()
                End Select
            Loop

        Catch ex As Exception
            Protokoll("KASSETCP_NEXTORDER:.Datenempfang " & ex.Message, True)
        Finally
            aIDs = Nothing
            MsgText = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets Enabled on the order-entry buttons and panels in one step; False locks them all and the
    ''' default True unlocks them.
    ''' </summary>
    Private Sub EnableAllButtons(Optional ByVal bAktiv As Boolean = True)
        Try
            cmdRabatt.Enabled = bAktiv
            cmdZusatz.Enabled = bAktiv
            cmdTotal.Enabled = bAktiv
            cmdBeilage.Enabled = bAktiv
            cmdStorno.Enabled = bAktiv
            cmdEnter.Enabled = bAktiv
            CountPanel.Enabled = bAktiv
            pcmdArtikel.Enabled = bAktiv
            GEGericht.Enabled = bAktiv

        Catch ex As Exception
            Protokoll("KASSE.DeactivateAllButton " & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Lays out the guest panel, the order list and the extra-button panel above CountPanel. The
    ''' two sizes are measured once, with zero marking "not yet measured", and are reused on later
    ''' calls. Setting nKorrektHeightLvwOrder back to 0 forces a new measurement.
    ''' </summary>
    Private Sub ReSize()
        Try
            If nKorrektHeightLvwOrder = 0 Then

                ' Example: CountPanel.Top 300 and pGangGast.Height 40 give a list height of 259
                ' and a panel top of 260 plus 4 / _nF.
                nKorrektHeightLvwOrder = CountPanel.Top - pGangGast.Height - 1
                nKorrektTopGastPanel = CountPanel.Top - pGangGast.Height + (4 / _nF)
            End If

            pGangGast.Top = nKorrektTopGastPanel
            With lvwOrder
                .Height = nKorrektHeightLvwOrder
            End With
            pExtraButton.Height = nKorrektHeightLvwOrder

            ' cmdTotal reaches from its own top to one pixel above the panel bottom, capped at 80;
            ' with panel height 259 and top 150 it would be 108.
            cmdTotal.Height = pExtraButton.Height - cmdTotal.Top - 1

            If cmdTotal.Height > 80 Then
                cmdTotal.Height = 80
            End If
        Catch ex As Exception
            Protokoll("KASSE.ReSize " & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Releases what the form holds. Child forms are disposed before their references are cleared,
    ''' the shortcut queue is emptied, its thread is aborted and both background workers are
    ''' disposed.
    ''' </summary>
    Private Sub frmKasse_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Try
            If bShowAllMemoryTests = True Then MemoryTest(True, " frmKasse_Disposed.Start  ")

            If Not frmBO Is Nothing Then
                frmBO.Dispose()
                frmBO = Nothing
            End If

            If Not frmKO Is Nothing Then
                frmKO.Dispose()
                frmKO = Nothing
            End If

            If Not frmT Is Nothing Then
                frmT.Dispose()
                frmT = Nothing
            End If
            SelOrder = Nothing
            AddOrder = Nothing

            drO = Nothing
            dtKarte = Nothing
            dtWarengruppen = Nothing
            dtB = Nothing
            dtBB = Nothing
            szSortArtikel = Nothing
            Artikel = Nothing

            colorGuest = Nothing
            colorTasten = Nothing
            colorNormal = Nothing
            colorWait = Nothing
            g_Last = Nothing


            If Not cShortCutOrders Is Nothing Then
                cShortCutOrders.Clear()
                cShortCutOrders = Nothing
            End If

            If Not ShortCutOrder Is Nothing Then
                ShortCutOrder.Abort()
                ShortCutOrder = Nothing
            End If

            If Not bwPreLoad Is Nothing Then
                bwPreLoad.Dispose()
                bwPreLoad = Nothing
            End If

            If Not bwLoadOrders Is Nothing Then
                bwLoadOrders.Dispose()
                bwLoadOrders = Nothing
            End If

            ' DoEvents lets any messages raised by these disposals be processed before the handler
            ' returns.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Protokoll("KASSE.Disposed " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one order row and returns its new ID, or 0 when cOrder is Nothing or any step throws.
    ''' szFkt "B" writes a side dish into bestellungbeilagen, tied to its order through
    ''' BeilageZurOrderID and MengeOrderID. Any other value writes a main order into bestellung.
    ''' Both kinds start with Druck 0 and take station, table and staff from g_Kasse.
    ''' </summary>
    Public Function PDABestellung(ByVal cOrder As clsOrder, Optional ByVal szFkt As String = "") As Integer
        Dim nResult As Integer = 0
        Dim szTab As String = ""
        Dim dt As New DataTable
        Try
            If cOrder Is Nothing Then
                nResult = 0
                Exit Function
            End If

            With cOrder
                If szFkt = "B" Then
                    szTab = "bestellungbeilagen"
                    szSQl = "INSERT INTO bestellungbeilagen (PLU, Anzahl, Name, StationID, StationName, Tisch, BeilageZurOrderID, MengeOrderID, Gast, Druck, PersonalID) VALUES ('" &
                     SqlText(.PLU) & "', " & .Menge & ", '" & .Name & "', " & g_Kasse.StationID & ", '" & SqlText(g_Kasse.StationName) & "', '" & SqlText(g_Kasse.Tisch) & "', " &
                     .BeilagezurOrderID & ", " & .MengeOrderID & ", " & .Gast & ", 0, " & g_Kasse.PersonalID & ");"

                Else
                    szTab = "bestellung"
                    ' Preis and Steuersatz are written with a dot as decimal separator, so 3,5
                    ' under a comma culture becomes 3.5. Name is used as given; ShortCutOrderSave
                    ' doubles its quotes before calling.
                    szSQl = "INSERT INTO bestellung (PLU, Anzahl, Name, StationID, StationName, Tisch, Preis, Steuersatz, Drucker, artikeloption, beilage, Druck, Datum, Gang, Gast, PersonalID) VALUES ('" &
                     SqlText(.PLU) & "', " & .Menge & ", '" & .Name & "', " & g_Kasse.StationID & ", '" & SqlText(g_Kasse.StationName) & "', '" & SqlText(g_Kasse.Tisch) & "', " &
                     Replace(.Preis.ToString, ",", ".") & ", " & Replace(.Mwst.ToString, ",", ".") & ", " & .Drucker & ", '" & SqlText(.GewaehlteOption) & "', '" & SqlText(.GewaehlteBeilagen) & "', 0, '" & DBDatum() & "','" & SqlText(.Gang) & "', " & .Gast & ", " & g_Kasse.PersonalID & ");"

                End If
                Dim aff As Integer = DB.ExecSQLNonQuery(szSQl, "KASSEPDABestellung ")
                ' A failed insert only shows a message; the ID lookup below still runs.
                If aff <= 0 Then
                    MsgBox("Bestellung(en) konnte(n) nicht gespeichert werden.")
                Else
                    ' nCountNewOrders keeps a running total of inserted rows across calls.
                    nCountNewOrders = nCountNewOrders + aff
                End If

                ' The new ID is taken as the highest ID among unsent rows (IsSending = 0) of this
                ' station, table and PLU, so this relies on the row just written being the latest
                ' such row.
                dt = DB.ExecSQL("SELECT MAX(ID) FROM " & szTab & " WHERE StationID = " & g_Kasse.StationID & " AND Tisch = '" & SqlText(g_Kasse.Tisch) & "' AND PLU = '" & SqlText(.PLU) & "' AND IsSending = 0;", "clsDB.PDABestellung ")
                ' When no row matches, MAX yields NULL, which cannot convert to Integer; that
                ' throws, and the catch returns 0.
                nResult = dt.Rows(0).Item(0)

            End With


        Catch ex As Exception
            Protokoll("Global.PDABestellung " & ex.Message & vbNewLine & "Letzter Befehl " & szSQl, True)
            nResult = 0
        Finally
            PDABestellung = nResult
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes so the text can sit inside a SQL literal: Chef's becomes Chef''s.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return Replace(Convert.ToString(value), "'", "''")
    End Function



#Region " Threading-Sequencen "
    ''' <summary>
    ''' Starts ShortCutOrderSave on a new background thread at highest priority; the thread is kept
    ''' in ShortCutOrder so the Disposed handler can abort it.
    ''' </summary>
    Private Sub CreateThread()
        ShortCutOrder = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf ShortCutOrderSave))
        With ShortCutOrder
            .Name = "ShortCutOrder"
            .Priority = System.Threading.ThreadPriority.Highest
            .IsBackground = True ' damit beendet wenn Hauptprogramm beendet wird
            .Start()

            If cLogLevel.LogORDERS = True Then
                Protokoll("- - - " & .Name & "  zum Abspeichern der ShortCut-Bestellungen angelegt  " & Now() & " - - - ")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Drains cShortCutOrders. Each queued clsOrder is completed from its dish row in dtGerichte,
    ''' may ask for an option, is saved through PDABestellung and is then removed. Orders whose PLU
    ''' has no dish row are removed unsaved.
    ''' </summary>
    Private Sub ShortCutOrderSave()
        Dim szGewaehlteOption As String = ""
        Dim drA() As DataRow = Nothing
        Dim drAR As DataRow = Nothing
        Dim cOrder As New clsOrder
        Dim szMoeglicheOptionen As String = ""
        Try
            If Not cShortCutOrders Is Nothing Then
                If cShortCutOrders.Count = 0 Then Exit Sub
            End If

            Dim nC As Int16
            ' Walks the 1-based collection from the end, so removing item nC does not shift the
            ' items still to be visited.
            For nC = cShortCutOrders.Count To 1 Step -1
                cOrder = CType(cShortCutOrders.Item(nC), clsOrder)

                If dtGerichte.Rows.Count = 0 Then
                    fStation.StartPreLoad()
                End If

                drA = dtGerichte.Select("PLU = '" & SqlText(cOrder.PLU) & "'")
                If drA.Length > 0 Then
                    drAR = drA(0)
                    ' A side dish cannot be booked on its own. It leaves the queue, and the
                    ' orders still to be done are saved.
                    If Trim(drAR(3).ToString) = "TRUE" Then
                        MsgBox("Eine Beilage kann nicht direkt gebucht werden.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Systemmeldung GKMobil")
                        cShortCutOrders.Remove(nC)
                        Continue For
                    End If

                    szMoeglicheOptionen = ""
                    If Not IsDBNull(drAR(4).ToString) Then
                        szMoeglicheOptionen = Trim(drAR(4).ToString)
                        ' Only dishes with option text show the option dialog.
                        ' szGewaehlteOption then holds the chosen option.
                        If Len(szMoeglicheOptionen) > 0 Then
                            szGewaehlteOption = szMoeglicheOptionen
                            With frmKO
                                .InOptionen = szMoeglicheOptionen
                                .OutOption = ""
                                ' Shown on the form's thread, since this also runs on the ShortCutOrder thread.
                                Me.Invoke(New MethodInvoker(AddressOf .ShowDialog))
                                szGewaehlteOption = .OutOption
                            End With
                        End If
                    End If


                    ' Fills the order from the dish row by column position (2, 3, 5 and 6), so a
                    ' change in dtGerichte's column order changes what is stored.
                    With cOrder
                        .Name = Replace(drAR(2).ToString, "'", "''")
                        .SendeKZ = 0
                        .IsBeilage = False
                        .MoeglicheBeilagen = drAR(3).ToString
                        .GewaehlteBeilagen = ""
                        .GewaehlteOption = szGewaehlteOption
                        .MengeOrderID = cOrder.Menge
                        .Gast = g_Kasse.Gast
                        ' Guest 0 stands for the all-guests view (see bwLoadOrders_DoWork), so
                        ' such bookings go to guest 1.
                        If g_Kasse.Gast = 0 Then .Gast = 1

                        .Gang = drAR(6).ToString
                        If Not IsDBNull(drAR(5)) Then
                            .MustUseBeilage = drAR(5).ToString
                        End If
                        .Drucker = System_Printers.spNothing
                        .Mwst = 0.0R
                        ' SaveOnlyOnePlu books the quantity as separate rows of one each. With
                        ' Menge 3 the loop bounds are fixed at the start, so the loop still runs
                        ' three times after .Menge is set to 1, giving three inserts. PDAID ends
                        ' as the last row's ID, and side-dish selection starts after each insert
                        ' when required.
                        If WLAN.SaveOnlyOnePlu = True Then
                            Dim n As Integer
                            For n = cOrder.Menge To 1 Step -1
                                .Menge = 1
                                .MengeOrderID = 1
                                .PDAID = PDABestellung(cOrder)

                                If .MustUseBeilage = True Then
                                    StartBeilagenAuswahl(True)
                                End If
                            Next
                        Else
                            ' Otherwise a single row carries the whole quantity.
                            .MengeOrderID = cOrder.Menge
                            .PDAID = PDABestellung(cOrder)

                            If .MustUseBeilage = True Then
                                StartBeilagenAuswahl(True)
                            End If

                        End If

                    End With


                End If

                ' Reached both for saved orders and for PLUs not found in dtGerichte.
                cShortCutOrders.Remove(nC)
            Next

        Catch ex As Exception
            Protokoll("KASSE.ShortCutOrderSave:  Thread-Abbruch " & vbNewLine & ex.Message, True)
        Finally
            ' When started by CreateThread, aborting ShortCutOrder ends the very thread running
            ' this method. Each thread therefore drains the queue once, and a new batch needs
            ' another CreateThread.
            If Not ShortCutOrder Is Nothing Then ShortCutOrder.Abort()
            szGewaehlteOption = Nothing
            szMoeglicheOptionen = Nothing
            drA = Nothing
            drAR = Nothing
            cOrder = Nothing
        End Try
    End Sub


#End Region

#Region "BackgroundWorker Dispay und PreLoad Orders "

    ''' <summary>
    ''' Must run before bwLoadOrders is started, since it creates the worker and wires its DoWork
    ''' and RunWorkerCompleted handlers.
    ''' </summary>
    Private Sub InitBW()
        bwLoadOrders = New BackgroundWorker(Me)
        bwLoadOrders.WorkerSupportsCancellation = True
        AddHandler bwLoadOrders.DoWork, AddressOf bwLoadOrders_DoWork
        AddHandler bwLoadOrders.RunWorkerCompleted, AddressOf bwLoadOrders_RunWorkerCompleted

    End Sub


    ''' <summary>
    ''' Rebuilds cListViewItems from the open orders (InRechnung = 0, InStorno = 0) of g_Kasse's
    ''' station and table, for one guest or, with Gast 0, for all guests. e.Result carries the count
    ''' of orders with ServerID 0 to bwLoadOrders_RunWorkerCompleted, which turns it into cmdTotal's
    ''' state.
    ''' </summary>
    Private Sub bwLoadOrders_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim nGast As Integer
        Dim sw As New Stopwatch
        Dim szSQLGaeste As String = ""
        Dim dt As New DataTable
        Try
            sw.Start()
            ' The counter and the list are reset first, so a reload never adds to the items of the
            ' previous one.
            nWithOutServerID = 0
            cListViewItems.Clear()

            If g_App.Demo Then
                DB.ExecSQL("UPDATE bestellung SET IsSending = 4 WHERE StationID = " & g_Kasse.StationID & " AND Tisch = '" & SqlText(g_Kasse.Tisch) & "' AND InRechnung = 0 AND InStorno = 0 AND IsSending = 5;", "KASSE.FillPDAOrders")

            End If

            szSQl = "SELECT PLU, Anzahl, Name, IsSending, SOrderID, Preis, ID, ArtikelBeilage, Beilage,Druck, Gang, Gast, ArtikelOption FROM bestellung WHERE StationID = " & g_Kasse.StationID & " AND Tisch = '" & SqlText(g_Kasse.Tisch) & "' AND InRechnung = 0 AND InStorno = 0 "
            ' Rows are ordered by IsSending and then newest ID first; when one guest is filtered,
            ' the guest number is a middle key.
            If g_Kasse.Gast = 0 Then
                szSQl = szSQl & "ORDER BY IsSending ASC, ID DESC;"   ' = Summe aller Bestellungen
            Else
                szSQl = szSQl & "AND Gast = " & g_Kasse.Gast & " ORDER BY IsSending ASC, Gast ASC, ID DESC;"
            End If

            szSQLGaeste = "SELECT Gast FROM bestellung WHERE StationID = " & g_Kasse.StationID & " AND Tisch = '" & SqlText(g_Kasse.Tisch) & "' AND InRechnung = 0 AND InStorno = 0 "
            If g_Kasse.Gast = 0 Then
                szSQLGaeste = szSQLGaeste & " GROUP BY Gast;"    ' alle Gasterstellten Bestellungen
            Else
                szSQLGaeste = szSQLGaeste & "AND Gast = " & g_Kasse.Gast & "  GROUP BY Gast;"
            End If

            ' With exactly one guest nGast ends as that guest; with none or several it stays -1.
            nGast = -1

            dt = DB.ExecSQL(szSQLGaeste, "KASSEbwLoadOrders_DoWork ")
            Dim nAnzahlGaeste As Integer = 0
            Dim drKR As DataRow
            For Each drKR In dt.Rows
                nGast = drKR("Gast")
                nAnzahlGaeste = nAnzahlGaeste + 1
            Next
            If nAnzahlGaeste > 1 Then nGast = -1


            Dim dr As DataRow

            Dim cO As clsOrder
            Try
                dt = DB.ExecSQL(szSQl, "KASSEbwLoadOrders_DoWork ")
                For Each dr In dt.Rows
                    cO = Nothing
                    cO = New clsOrder
                    ' Each row becomes a clsOrder through LoadFromDtR and then one list item
                    ' through FillViewOrder.
                    cO.LoadFromDtR(dr, False)

                    If cO.ServerID = 0 Then
                        nWithOutServerID = nWithOutServerID + 1
                    End If

                    cListViewItems.Add(FillViewOrder(cO))

                    ' Orders with side-dish text also load their side dishes by the order's ID.
                    If Len(dr("Beilage").ToString) > 0 Then
                        LoadPDABeilagen(CLng(dr("ID")))
                    End If

                Next

                e.Result = nWithOutServerID

            Catch ex As Exception
                Protokoll("KASSEbwLoadOrders_DoWork  Fehler beim Anzeigen der Bestellungen " & ex.ToString, True)
                ' The order that failed counts as one without a server ID, so cmdTotal stays
                ' disabled.
                e.Result = nWithOutServerID + 1
            End Try
            Protokoll(" # # # #  Nachladen der " & dt.Rows.Count & " Bestellungen nach " & sw.ElapsedMilliseconds & " ms beendet => Anzeige kann erfolgen    " & Now, False, LogArt.Orders)

        Catch ex As Exception
            Protokoll("KASSEbwLoadOrders_DoWork  Fehler beim Anzeigen der Bestellungen " & ex.ToString, True)
            bReloadStarted = False
        Finally
            ' bReloadStarted is cleared however DoWork ends, so the flag never stays set after the
            ' worker finishes.
            bReloadStarted = False
        End Try
    End Sub

#Region "BackroundWorker RunWorkerCOmpleted ==> Bestellungen anzeigen und ggf cmdTotal aktivieren"
    ''' <summary>
    ''' Runs after DoWork: shows the collected items, then sets cmdTotal from the count in e.Result.
    ''' With 2 orders lacking a server ID cmdTotal is disabled; with 0 it follows
    ''' WLAN.PDAServer_KomplettOkay. Demo mode enables it in every case.
    ''' </summary>
    Private Sub bwLoadOrders_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        Dim bServerOkay As Boolean = True
        Try
            ShowListViewOrder()
            nWithOutServerID = e.Result

            ' Total is allowed only when every order has a server ID and WLAN reports the server
            ' complete. Without WLAN bServerOkay stays True.
            If nWithOutServerID > 0 Then
                cmdTotal.Enabled = False
            Else
                If Not WLAN Is Nothing Then bServerOkay = WLAN.PDAServer_KomplettOkay
                cmdTotal.Enabled = bServerOkay
            End If

            If g_App.Demo = True Then
                cmdTotal.Enabled = True
            End If

            Protokoll("nach ShowListViewOrder existieren  " & nWithOutServerID & "  Bestellung ohne ServerID => cmdTotal.Enabled = " & cmdTotal.Enabled, False)

        Catch ex As Exception
            Protokoll("KASSE bwLoadOrders_RunWorkerCompleted " & ex.ToString, True)

        End Try


    End Sub

#End Region
#End Region


End Class
