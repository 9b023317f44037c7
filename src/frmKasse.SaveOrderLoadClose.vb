' Books cashier input for one table and handles the form's load, activation, deactivation and
' close. SaveOrder reads the PLU and quantity boxes and picks one of three paths: a free-price
' article, more of the selected order with its side dishes, or a new main dish found in
' GlobaleVars.dtGerichte. Each path saves through PDABestellung or direct SQL and then calls
' FillPDAOrders, which refills the list view on the bwLoadOrders background worker unless that
' worker is already busy. On close, TischSendenFrei moves the table's unsent rows into the sending
' state while bBlockSending is set.
Imports System.Data.SqlServerCe
Imports System.Threading
Imports OpenNETCF
Imports OpenNETCF.ComponentModel

Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The strPLU argument is not used, because it is cleared below and read again from txtPLU. A
    ''' numeric txtAnzahl replaces nMenge. The Finally block always resets the cursor and clears
    ''' AddOrder, including on the early Exit Sub paths.
    ''' </summary>
    Private Sub SaveOrder(Optional ByVal strPLU As String = "", Optional ByVal nMenge As Integer = 1)
        Dim strOption As String
        Dim SaveSelOrder As clsOrder
        Dim decPreis As Decimal

        Dim drArtikel As DataRow
        Dim dtArtikel As DataTable
        Dim dtRowArtikel() As DataRow
        Dim i As Integer = 0

        strOption = ""
        strPLU = ""
        'JETZT ERST FESTSTELLEN, was tatsächlich in der PLU-Box steht !
        dtRowArtikel = Nothing
        SaveSelOrder = Nothing
        i = 0
        dtArtikel = New DataTable
        drArtikel = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            ' txtAnzahl takes priority over the nMenge argument. A non-numeric value keeps the
            ' argument, which defaults to 1.
            If IsNumeric(txtAnzahl.Text) Then nMenge = CInt(txtAnzahl.Text)
            strPLU = txtPLU.Text.Trim()
            ' A comma in the PLU box marks a price, not a PLU. Under a culture whose decimal
            ' separator is the comma, "12,50" passes IsNumeric and becomes 12.50 in decPreis.
            If InStr(1, strPLU, ",") > 0 Then
                '//////////////////////////////////////////////////////
                '/ Einen freien Artikel dazu geben
                '/ im feld .Text der txtPLU  eine Dezimalzahl. Dann freier Artikel erzeugen !
                If Not IsNumeric(strPLU) Then
                    EingabeExit()
                    Exit Sub
                Else
                    ' The dialog edits the tax rate, name and printer, and its result picks the
                    ' PLU. Yes gives "400-Auslage", OK gives "400-Diverses", and any other result
                    ' cancels without saving.
                    decPreis = CDec(strPLU)
                    Dim frm As New frmKasseFreierArtikel
                    With frm
                        .Steuersatz = g_Kasse.Ust
                        .ArtikelName = "Diverser Artikel"
                        .Drucker = System_Printers.spStation
                        Cursor.Current = Cursors.Default

                        Select Case frm.ShowDialog()
                            Case DialogResult.Yes
                                strPLU = "400-Auslage"
                            Case DialogResult.OK
                                strPLU = "400-Diverses"
                            Case Else
                                frm.Dispose()
                                EingabeExit()
                                Exit Sub
                        End Select
                    End With
                    'EINSETZEN der Bestellung
                    Dim oFreierArtikel As New clsOrder
                    ' The form is read only after ShowDialog returns, so the values the user
                    ' edited in the dialog go into the order. The dialog is disposed after the
                    ' order is saved.
                    With oFreierArtikel
                        .PLU = strPLU
                        .Menge = nMenge
                        .Name = frm.ArtikelName
                        .Drucker = frm.Drucker
                        .Mwst = frm.Steuersatz
                        .Gast = g_Kasse.Gast
                        ' Guest 0 is stored as guest 1, so every booking belongs to a real guest.
                        ' The main-dish path below does the same.
                        If g_Kasse.Gast = 0 Then .Gast = 1
                        .Preis = CDbl(decPreis)
                        ' PDABestellung stores the order, and its return value becomes the order's
                        ' PDAID. The list view then shows it only after FillPDAOrders reloads on
                        ' the background worker.
                        .PDAID = PDABestellung(oFreierArtikel)
                    End With
                    frm.Dispose()
                    EingabeExit()
                    FillPDAOrders("SaveOrders")
                End If
                '-
            Else
                ' Anfügen des Menüs oder Eintrag zu Bestellung

                '//////////////////////////////////////////////////////////////////
                '/ Wenn die PLU-Box mit einem + beginnt, wird das Menü angehängt !

                If Strings.Left(Trim(txtPLU.Text), 1) = "+" Then
                    '/////////////////////////////////////////////////////////////////////////////
                    '/ in der ListView müssen Beilagen angehagt werden
                    '/ Es findet hier also keine Sendung statt
                    '/ Hier wird die Bestellung direkt der SelectedOrder::SelOrder.BeilageZurOrderID gezogen
                    '/ Mit Bemerkung der MengeOrder
                    '/
                    '/
                    '/ Beilagen werden im ListView und in der Datenbank zugeordnet durch:
                    '/ Anzahl = 0             -   Beilage zurückgezogen ( leer )
                    '/ Sendekennzeichen = 0   -   Status vor Sendung
                    '/ BeilageZurOrderID      -   ID der SOrderID zu der die Beilage gehört
                    '/ MengeOrderID           -   Der Menge zur Hauptbestellung korreliert mit der Menge der
                    '/                           Anzahl mehrfach angeklickter Beilagen. Der Einfachheit halber
                    '/                           muss die Anzahl der Beilagen immer gleich der Anzahl der OrderID
                    '/                           sein.
                    '/
                    '/
                    If lvwOrder.Items.Count = 0 Or lvwOrder.SelectedIndices.Count = 0 Then
                        EingabeExit()
                        Exit Sub
                    End If
                    ' Only a selected main order can get more quantity. An empty list, no
                    ' selection, or a selected side dish ends the input without changes.
                    SaveSelOrder = SelOrder
                    Dim strAnzahl As String = Trim(Replace(txtPLU.Text, "+", ""))
                    Dim bFound As Boolean = False
                    Dim tmpOrder As clsOrder
                    Dim nAnzahl As Integer = 1

                    ' This is a one-line If with a nested If in its Else branch. "+3" sets
                    ' txtAnzahl to 3, and a lone "+" sets it to 1. Any other text leaves txtAnzahl
                    ' as it was, and if that is not numeric, CInt on the next line throws into the
                    ' outer Catch.
                    If IsNumeric(strAnzahl) Then txtAnzahl.Text = strAnzahl Else If Len(strAnzahl) = 0 Then txtAnzahl.Text = "1"

                    nAnzahl = CInt(txtAnzahl.Text)
                    tmpOrder = SaveSelOrder

                    If tmpOrder.IsBeilage Then
                        EingabeExit()
                        Exit Sub
                    End If
                    ' SendeKZ = 0 means the order has not been sent yet, so its own row can still
                    ' be changed. A sent order instead gets a new booking in the Else branch.
                    If tmpOrder.SendeKZ = 0 Then
                        ' The increment happens in SQL, so the stored Anzahl grows from its
                        ' database value. For example, 2 plus "+3" gives 5, whatever the object in
                        ' memory holds.
                        DB.ExecSQLNonQuery("UPDATE bestellung SET Anzahl = (Anzahl + " & CStr(nAnzahl) & ") WHERE ID = " & CStr(tmpOrder.PDAID) & ";", "KASSE.cmdEnter.Click")
                        '/
                        '//////////////////////////////////////////////////////////////////////////////////////////////
                        '/ übernächsten Beilagen ab dieser Hauptbestellung raussuchen
                        '/ nachgehend die Mengen korrigieren 
                        If Len(tmpOrder.GewaehlteBeilagen) > 0 Then
                            ' Side dishes follow their main order directly in the list view, so
                            ' the scan starts one row below it. The scan stops at the first row
                            ' that is not a side dish. Each side dish's MengeOrderID grows by the
                            ' same nAnzahl, which keeps side-dish counts equal to the main
                            ' quantity.
                            For i = tmpOrder.LvwIndex + 1 To lvwOrder.Items.Count - 1
                                Protokoll("Index " & CStr(i) & "Max " & CStr(lvwOrder.Items.Count - 1))
                                Try
                                    Dim lvwi As ListViewItem = lvwOrder.Items.Item(i)
                                    If Not lvwi Is Nothing Then
                                        ' tmpOrder is reused here for the side-dish row. After the
                                        ' loop it no longer points to the main order.
                                        tmpOrder = lvwi.Tag
                                        If tmpOrder.IsBeilage = False Then
                                            EingabeExit()
                                            Exit For
                                        End If
                                        tmpOrder.MengeOrderID += nAnzahl
                                        Protokoll("UPDATE bestellungbeilagen SET MengeOrderID = (MengeOrderID + " & CStr(nAnzahl) & ") WHERE ID = " & CStr(tmpOrder.PDAID) & " AND BeilageZurOrderID = " & CStr(tmpOrder.BeilagezurOrderID) & ";")
                                        DB.ExecSQLNonQuery("UPDATE bestellungbeilagen SET MengeOrderID = (MengeOrderID + " & CStr(nAnzahl) & ") WHERE ID = " & CStr(tmpOrder.PDAID) & " AND BeilageZurOrderID = " & CStr(tmpOrder.BeilagezurOrderID) & ";", "KASSE.cmdEnter.Click")
                                    End If
                                Catch ex As System.ArgumentOutOfRangeException
                                    ' An index that is out of range is only logged, and the scan
                                    ' moves on to the next index.
                                    Protokoll("KASSE.frmKasse.CmdEnter_Click " & ex.ToString, True)
                                End Try
                            Next
                            EingabeExit()
                        End If
                    Else
                        ' The order is already sent, so its row is left alone. A new booking with
                        ' Menge = nAnzahl is created, and the old side dishes are copied onto it
                        ' below.
                        ' Bestellte Order ist schon gesendet.
                        tmpOrder.Menge = nAnzahl
                        ' Menge is set on the selected order object itself before it is stored
                        ' again. PDABestellung then returns the new row's ID, and 0 or less skips
                        ' the side-dish copy.
                        Dim nID As Long = PDABestellung(tmpOrder)
                        If nID > 0 AndAlso Len(tmpOrder.GewaehlteBeilagen) > 0 Then
                            ' The side dishes are read from the database by the old order's PDAID,
                            ' not from the list view. Each copy is then linked to the new ID with
                            ' MengeOrderID = nAnzahl.
                            dtArtikel = DB.ExecSQL("SELECT PLU, Anzahl, Name, IsSending, SOrderID, Preis, ID, BeilageZurOrderID, Druck, MengeOrderID, Gast FROM bestellungbeilagen WHERE BeilageZurOrderID = " & CStr(tmpOrder.PDAID) & ";", "KASSE.cmdEnter.Click")
                            ' One clsOrder object is reloaded from each row in turn. The "B"
                            ' argument to PDABestellung saves it as a side-dish row.
                            Dim tmpSubOrder As New clsOrder
                            For Each r As DataRow In dtArtikel.Rows
                                tmpSubOrder.LoadFromDtR(r, True)

                                With tmpSubOrder
                                    .BeilagezurOrderID = CInt(nID)
                                    .MengeOrderID = nAnzahl
                                End With

                                PDABestellung(tmpSubOrder, "B")
                            Next
                        End If
                    End If

                    ' Both "+" paths reload the list from the database, so the list view shows the
                    ' new quantities only after the background worker finishes.
                    FillPDAOrders("SaveOrders")
                    EingabeExit()
                Else

                    '/////////////////////////////////////////////////////////////////////////////
                    '/ neue Hauptbestellungen einfügen !
                    '/
                    If GlobaleVars.dtGerichte.Rows.Count = 0 Then fStation.StartPreLoad()
                    ' Quotes in the PLU are doubled for the DataTable.Select expression. Only the
                    ' first matching row is used.
                    dtRowArtikel = GlobaleVars.dtGerichte.Select("PLU = '" & Replace(strPLU, "'", "''") & "'")
                    If dtRowArtikel.Length > 0 Then
                        Protokoll(vbNewLine & vbNewLine & Space(155) & "KASSE.cmdEnter Artikel mit PLU " & strPLU & " gebucht" & vbNewLine & vbNewLine)
                        drArtikel = dtRowArtikel(0)
                        Dim strMoeglicheBeilagen As String

                        ' Column 3 holding "TRUE" marks a side dish, which may only be attached
                        ' through the "+" path or the side-dish selection.
                        If Trim(drArtikel.Item(3).ToString) = "TRUE" Then
                            MsgBox("Eine Beilage kann nicht direkt gebucht werden.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Systemmeldung GKMobil")
                            EingabeExit()
                            Exit Sub
                        End If
                        If Len(txtAnzahl.Text) > 0 AndAlso IsNumeric(txtAnzahl.Text) Then nMenge = CInt(txtAnzahl.Text)
                        strMoeglicheBeilagen = ""
                        If Not IsDBNull(drArtikel.Item(4).ToString) Then
                            strMoeglicheBeilagen = Trim(drArtikel.Item(4).ToString)
                            If Len(strMoeglicheBeilagen) > 0 Then
                                Protokoll(Space(30) & "KASSE.cmdEnter Artikel mit Optionen oder Beilagen " & strMoeglicheBeilagen)
                                strOption = strMoeglicheBeilagen
                                'Optionen
                                With frmKO
                                    ' The frmKO dialog gets the article's option list and hands
                                    ' back the chosen option in OutOption. If column 4 is empty,
                                    ' strOption stays "".
                                    .InOptionen = strMoeglicheBeilagen
                                    .OutOption = ""
                                    Cursor.Current = Cursors.Default
                                    .ShowDialog()
                                    strOption = .OutOption
                                End With
                            End If
                        End If

                        ' AddOrder is a form field, so StartBeilagenAuswahl and other members can
                        ' reach the new order while it is being built. It is cleared again right
                        ' after.
                        AddOrder = New clsOrder
                        With AddOrder
                            .PLU = strPLU
                            .Menge = nMenge
                            ' The name is stored with doubled quotes, ready for SQL built as
                            ' strings.
                            .Name = Replace(drArtikel.Item(2).ToString, "'", "''")
                            .SendeKZ = 0
                            .IsBeilage = False
                            .MoeglicheBeilagen = drArtikel.Item(3).ToString
                            .GewaehlteBeilagen = ""
                            .GewaehlteOption = strOption
                            .MengeOrderID = nMenge
                            .Gast = g_Kasse.Gast
                            If g_Kasse.Gast = 0 Then .Gast = 1
                            .Gang = drArtikel.Item(6).ToString
                            ' MustUseBeilage stays at its default when column 5 is DBNull. When it
                            ' is True, side-dish selection starts right after the order is shown.
                            If Not IsDBNull(drArtikel.Item(5)) Then .MustUseBeilage = CBool(drArtikel.Item(5).ToString)
                            .Drucker = System_Printers.spNothing
                            .Mwst = 0
                            ' Printer and tax rate are set to spNothing and 0 here, unlike the
                            ' free article, which takes both from its dialog.
                            .PDAID = PDABestellung(AddOrder)
                            Protokoll(Space(50) & "PDAID der neuen Bestellung " & CStr(.PDAID))
                            ' The new dish is inserted at the top and selected at once, so the
                            ' user sees it before the background reload. Making it SelOrder also
                            ' makes it the target of a following "+" entry.
                            lvwOrder.Items.Insert(0, FillViewOrder(AddOrder))
                            'Aktualisierung des zuletzt selektierten Artikels (-> Deaktivierung der + muss immer in der Revision von Sending passieren)

                            Protokoll(" .. Hauptgericht sofort angezeigt in lvwOrder  " & AddOrder.Name)
                            SelOrder = AddOrder
                            Cursor.Current = Cursors.Default

                            If .MustUseBeilage Then
                                StartBeilagenAuswahl(True)
                            End If
                            AddOrder = Nothing
                        End With

                        EingabeExit()
                        Protokoll("Nachladen der Datenbank notwendig, weil neue Bestellungen gespeichert => FillPDAOrders")
                        ' The reload brings the list view in line with the database, including the
                        ' PDAID just stored.
                        FillPDAOrders("SaveOrders")
                    Else
                        ' An unknown PLU only clears the PLU box. Quantity and cmdTotal are left
                        ' unchanged.
                        MsgBox("Diese PLU existiert nicht", MsgBoxStyle.OkOnly, " Artikel-Auswahl ")
                        txtPLU.Text = ""
                        Exit Sub
                    End If

                End If
            End If

            ' After a booking, cmdTotal is disabled outside demo mode. The early Exit Sub paths
            ' return before this point and leave the button as it was.
            If Not g_App.Demo Then
                If cmdTotal.Enabled Then
                    cmdTotal.Enabled = False
                End If
            End If
            Protokoll(" SAVE Order : cmdTotal.Enabled = " & cmdTotal.Enabled)

        Catch ex As Exception


            Protokoll(_cE & ex.ToString, True)
        Finally
            Cursor.Current = Cursors.Default
            SaveSelOrder = Nothing
            drArtikel = Nothing
            AddOrder = Nothing
            dtArtikel = Nothing
        End Try
    End Sub

    Private Sub frmKasse_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
    End Sub

    ''' <summary>
    ''' Counts the table's rows that still wait to be sent, starts the first background load, and
    ''' picks the starting guest.
    ''' </summary>
    Private Sub frmKasse_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As New DataTable

        Try
            nCountNoSend = 0
            nCountNewOrders = 0
            nCountServerOrders = 0
            Protokoll(Space(150) & " # # #   frmKasse_Load gestartet " & Now())
            bReloadStarted = False
            Cursor.Current = Cursors.WaitCursor

            '//////////////////////////////////////////////////////////////////////////////////
            '/ Anzahl der zu sendenden Bestellungen feststellen 
            dt = DB.ExecSQL("SELECT COUNT(ID) AS AnzB FROM Bestellung WHERE StationID = " & g_Kasse.StationID & " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "' AND IsSending <= 2;", "KASSE.Load")
            ' IsSending <= 2 counts rows that are new, released or being sent. Main orders and
            ' side dishes are added together, for example 4 + 3 gives nCountNoSend = 7.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                'Datenbanktransfer vorbereiten
                nCountNoSend = CInt(dt.Rows(0).Item("AnzB"))
            End If

            dt = DB.ExecSQL("SELECT COUNT(ID) AS AnzBB FROM BestellungBeilagen WHERE StationID = " & g_Kasse.StationID & " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "' AND IsSending <= 2;", "KASSE.Load")
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                'Datenbanktransfer vorbereiten
                nCountNoSend += dt.Rows(0).Item("AnzBB")
            End If

            Protokoll(vbNewLine & "### ### ### ### " & vbNewLine & CStr(nCountNoSend) & " nicht gesendete DS noch vorhanden" & vbNewLine & "### ### ### ### " & vbNewLine)

            ' The list is emptied before the worker starts, so the background load fills it from
            ' scratch.
            lvwOrder.Items.Clear()

            ' The worker is started only after CreateThread and InitBW.
            CreateThread()
            InitBW()
            bwLoadOrders.RunWorkerAsync()

            lblTisch.Text = g_Kasse.Tisch

            ' MIN over no rows gives DBNull, so a table without orders keeps guest 1. Otherwise
            ' the lowest guest number with orders is used.
            g_Kasse.Gast = 1
            dt = DB.ExecSQL("SELECT MIN(Gast) AS MinGast FROM Bestellung WHERE StationID=" & g_Kasse.StationID & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "';", "KASSE.Load")
            If Not IsDBNull(dt.Rows(0).Item("MinGast")) Then g_Kasse.Gast = CInt(dt.Rows(0).Item("MinGast"))

            ' CheckAllGaeste returns -1 when the table has no orders or more than one guest. In
            ' those cases cmdAll is shown.
            If CheckAllGaeste() = -1 Then cmdAll.Visible = True

            ReSize()
            txtPLU.Focus()

        Catch ex As Exception


            Protokoll("KASSE.Load " & ex.ToString, True)
        Finally
            dt = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Stores pending side-dish changes first, then starts a list reload unless one is running or
    ''' bNoReload asks to skip it once.
    ''' </summary>
    Private Sub frmKasse_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' SaveBeilagenInDB runs on the UI thread before the reload starts, so the reload reads
            ' the side dishes already saved.
            If bChangedBeilagen Then
                Protokoll(Space(50) & " = = => Speichern der Beilagen abwarten ******************")
                SaveBeilagenInDB()
                bChangedBeilagen = False
                Protokoll(Space(50) & " = = => Speichern der Beilagen beendet ******************")
            End If
            Protokoll(Space(125) & " # # #   frmKasse_Activated      # # # " & Now())

            If bwLoadOrders.IsBusy Then
                Protokoll("KASSE.Activated : BackgroundWorker arbeitet bereits => nicht nochmal starten !" & Now(), False, LogArt.Orders)
            Else
                ' bNoReload skips only one activation, because it is reset below. It is reset only
                ' when the worker was idle, so a skip requested while the worker is busy carries
                ' over to the next activation.
                If bNoReload = False Then
                    Protokoll("KASSE.Activated : Nachladen der Bestellungen im HG ins ListView starten  " & Now(), False, LogArt.Orders)
                    bwLoadOrders.RunWorkerAsync()
                Else
                    Protokoll("KASSE.Activated : Nachladen der Bestellungen  n i c h t  starten  " & Now(), False, LogArt.Orders)
                End If

                bNoReload = False
            End If
            lvwOrder.BackColor = colorWait

            ' The timer is switched off in Deactivate and on again here, so it only runs while
            ' this form is active.
            If TimerKasse.Enabled = False Then TimerKasse.Enabled = True

            WLAN.ActiveForm = "Kasse"

        Catch ex As Exception

            Protokoll("KASSE.Activated " & ex.ToString, True)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes Activated: stops the timer, clears the active form on WLAN, and asks both workers to
    ''' cancel.
    ''' </summary>
    Private Sub frmKasse_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Try
            bRechteSperreTischZugriff = False
            TimerKasse.Enabled = False

            If Not WLAN Is Nothing Then
                WLAN.ActiveForm = ""
            End If

            ' CancelAsync only sets a cancel request, which the worker itself must check.
            If bwLoadOrders Is Nothing = False Then
                bwLoadOrders.CancelAsync()
            End If
            ' A failure to cancel bwPreLoad is logged with its own message.
            Try
                If bwPreLoad Is Nothing = False Then
                    bwPreLoad.CancelAsync()
                End If
            Catch ex As Exception
                Protokoll("KASSE.Deactivate  =>  bwPreLoad.CancelAsync  " & ex.Message, True)
            End Try

        Catch ex As Exception

            Protokoll("KASSE.Deactivate  " & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the table's only guest number, or -1 if there are no orders, more than one guest, or
    ''' an error. Orders of guest 2 alone give 2, while guests 1 and 3 give -1.
    ''' </summary>
    Private Function CheckAllGaeste() As Integer
        Dim nCount As Integer = 0
        Dim retVal As Integer = -1
        Dim dt As New DataTable

        Try
            dt = DB.ExecSQL("SELECT Gast FROM Bestellung WHERE StationID=" & g_Kasse.StationID & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' GROUP BY Gast;", "KASSECheckAllGaeste")
            For Each dr As DataRow In dt.Rows
                retVal = CInt(dr.Item("Gast"))
                nCount += 1
            Next
            ' With several groups, retVal holds the last guest read and is replaced here by -1.
            If nCount > 1 Then
                retVal = -1
            End If

        Catch ex As Exception

            retVal = -1
            Protokoll("KASSE.CheckAllGaeste: " & ex.Message, True)
        Finally
            dt = Nothing
            ' The result is assigned in Finally, so the error path also returns -1.
            CheckAllGaeste = retVal
        End Try
    End Function

    Private Sub pBClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBClose.Click
        Try
            ' DialogResult is set before the table is released, so the caller sees OK. Close is
            ' skipped if TischSendenFrei throws out to this handler.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

            TischSendenFrei(g_Kasse.StationID, g_Kasse.Tisch)
            Me.Close()

        Catch ex As Exception

            Protokoll("KASSE.Close.Click => TischSendenFrei " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the table's new rows for sending, acknowledges returned ones, and in demo mode
    ''' plays the server's reply.
    ''' </summary>
    Private Sub TischSendenFrei(ByVal StationID As Long, ByVal TischName As String)
        Dim RowsAffected As Integer = 0
        Dim strTisch As String = Replace(TischName, "'", "''")

        Try
            bBlockSending = True 'Sending nicht zulassen, dass nicht Daten, die hier manipuliert werden, schon als gesendet markiert werden !
            'IsSending = 1       Autosending starten
            'IsSending = 2       gerade Senden
            'IsSending = 3       Erfolgreich gesendet
            'IsSending = 4       Gesendet und zurückbekommen
            'IsSending = 5       Quittiert nach 4

            RowsAffected = DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 1 WHERE Tisch = '" & strTisch & "' AND StationID = " & StationID & " AND IsSending = 0;", "KASSE.TischSendenFreigabe")
            ' IsSending 4 becomes 5, which acknowledges returned rows. These rows are not counted
            ' in RowsAffected.
            DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 5 WHERE Tisch = '" & strTisch & "' AND StationID = " & StationID & " AND IsSending = 4;", "KASSE.TischSendenFreigabe")

            ' RowsAffected counts only 0-to-1 changes in both tables. For example, 3 orders and 2
            ' side dishes give 5, and then TischStatus becomes 2.
            RowsAffected += DB.ExecSQLNonQuery("UPDATE bestellungbeilagen SET IsSending = 1 WHERE Tisch = '" & strTisch & "' AND StationID = " & StationID & " AND IsSending = 0;", "KASSE.TischSendenFreigabe")
            DB.ExecSQLNonQuery("UPDATE bestellungbeilagen SET IsSending = 5 WHERE Tisch = '" & strTisch & "' AND StationID = " & StationID & " AND IsSending = 4;", "KASSE.TischSendenFreigabe")

            If RowsAffected > 0 Then DB.ExecSQLNonQuery("UPDATE stationsdetails SET TischStatus = 2 WHERE StationID=" & StationID & " AND TischName = '" & strTisch & "';", "KASSE.TischSendenFreigabe")

            ' Demo mode has no server, so released rows go straight to returned (4) with fixed
            ' prices and SorderID 1.
            If g_App.Demo Then
                'Aktualisieren der Bestellung, da in Datenbank-Demo = 0 eingetragen
                DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 4, Preis = 5.55, SorderID = 1 WHERE Tisch = '" & strTisch & "' AND StationID = " & StationID & " AND IsSending = 1;", "KASSE.TischSendenFreigabe")
                DB.ExecSQLNonQuery("UPDATE bestellungbeilagen SET IsSending = 4, Preis = 1.11, SorderID = 1 WHERE Tisch = '" & strTisch & "' AND StationID = " & StationID & " AND IsSending = 1;", "KASSE.TischSendenFreigabe")
                DB.ExecSQLNonQuery("UPDATE stationsdetails SET TischStatus = 2 WHERE StationID=" & StationID & " AND TischName = '" & strTisch & "';", "KASSE.TischSendenFreigabe")
            End If

        Catch ex As Exception
            ' bBlockSending is reset in both Catch and Finally, so sending is never left blocked
            ' after this method.
            bBlockSending = False
            Protokoll("KASSE.TischSendenFrei " & ex.ToString, True)
        Finally
            bBlockSending = False

            ' The logged count covers only newly released rows, and it is also logged after an
            ' error.
            If cLogLevel.LogORDERS Then Protokoll(Now() & "  " & CStr(RowsAffected) & " Bestellungen vom Tisch " & TischName & " zum Senden freigegeben")
        End Try
    End Sub

#Region "BAckGroundworker"

    ''' <summary>
    ''' Only stores the status passed in nStatus in nServerOrderStatus.
    ''' </summary>
    Private Sub ServerOrdersWorkingsStatus(ByVal sender As Object, ByVal nStatus As Integer)
        nServerOrderStatus = nStatus
    End Sub

    ' Asynchrones Aufrufen von FillPDAOrders
    Public Sub FillPDAOrders(Optional ByVal strCallFrom As String = "")
        ' A request made while the worker is busy is logged and dropped, not queued. The current
        ' run must then already pick up the newest data.
        If bwLoadOrders.IsBusy Then
            Protokoll("FILLPDAORDERS soll gestartet werden, aber BackgroundWorker arbeitet bereits : Aufruf aus " & strCallFrom, False, LogArt.Dplg)
        Else
            Protokoll("FILLPDAORDERS  wird gestartet durch Aufruf aus " & strCallFrom, False, LogArt.Dplg)
            bwLoadOrders.RunWorkerAsync()
        End If
    End Sub
#End Region

End Class
