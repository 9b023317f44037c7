Imports System.Data.SqlServerCe
Imports System.Globalization.CultureInfo
Imports System.Threading
Imports System.Net.Sockets
Imports OpenNETCF.Net
Imports System.Drawing
Imports System.Data

Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form

    ' ab version 2.40 dürften nur die Gänge weitergeschalten werden, für die bestellt wurde.


#Region "Storno"
    ' ###################################################################################################################################
    ' Abbruch erzeugen, vorige Meldung abfangen + Storno erzeugen
    ' ###################################################################################################################################

    Private Sub TCP_Storno_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles TCP_Storno.ReceiveData
        Dim MsgAnfang As String = ""
        Dim nPosEnde As Integer = 0
        Dim szFelder() As String = Nothing
        Dim MsgText As String = Nothing
        Dim Antwort As String = "Fehler beim Storno."
        Dim szStornoArtikel As String = ""

        Dim msgStyle As MsgBoxStyle = MsgBoxStyle.Critical
        Dim nResult As Integer = 0
        Dim DT As New DataTable

        Try

            szInMess = szInMess & _receiveData ' die empfangenen Daten zwischenspeichern

            While szInMess.Length > 0
                ' A message is a three-character code, then its text, then the two literal
                ' characters backslash and R. VB does not treat "\R" as an escape, and
                ' CompareMethod.Text also matches "\r".
                nPosEnde = InStr(szInMess, "\R", CompareMethod.Text)

                If nPosEnde <= 0 Then
                    ' noch kein vollstaendiger Nachrichtensatz da,also Abbruch
                    Exit Sub
                End If

                MsgAnfang = Mid(szInMess, 1, 3)
                MsgText = Mid(szInMess, 4, nPosEnde - 4)
                ' For "598A#12\R" (length 9) the backslash is at 8, so the code is "598", MsgText
                ' is Mid(4, 4) = "A#12", and Right(9 - 8 - 1) leaves "" after the R.
                szInMess = Microsoft.VisualBasic.Right(szInMess, Len(szInMess) - nPosEnde - 1)

                ' Codes other than 100, 101, 598 and 999 are removed from the buffer without any
                ' action.
                Select Case MsgAnfang
                    Case "100"
                        ' Anfrage wurde bemängelt
                        Protokoll("KASSE.TCP_Storno.ReceiveData  Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus.", False)
                        ' A rejected request ends the exchange, and no local table is changed.
                        TCP_Storno.Close()
                    Case "101"
                        ' Anfrage gehandelt, bitte warten ...
                        If cLogLevel.LogEXTRAS Then

                            Protokoll("KASSE.TCP_Storno.ReceiveData  Storno-Befehl wird vom Server verarbeitet. Bitte haben Sie einen Moment Geduld...", False)

                        End If

                    Case "598"
                        ' Alle Stornos erstellt
                        TCP_Storno.Close()                      ' Client schließen, da die IPEndPoints immer unterschiedlich sind, muss immer neu erzeugt werden

                        ' The text needs at least one "#", and field 1 must be numeric. The string
                        ' is converted to Long, so anything else throws, the loop ends and any
                        ' further messages stay in szInMess.
                        szFelder = MsgText.Split("#")
                        ' Sofern die Meldung vom Server korrekt empfangen, kann Nachricht in Server-DB gelöscht werden
                        _IDOkay = szFelder(1)      ' die zwischengespeicherte Nachrichten-ID wiederherstellen

                        If cLogLevel.LogEXTRAS Then
                            Protokoll("KASSE.TCP_Storno.ReceiveData  Stornos ordentlich erledigt für die ID " & _IDOkay & " => kann gelöscht werden")
                        End If

                        ' Bestellung zurückholen und merken, da nach dem storno Nummer, Name und Anzahl weg sind
                        Dim nPDAID As Long = 0          ' lokale ID der bestätigten Bestellung
                        Try
                            ' Errors in this block are swallowed, so the confirmation and the
                            ' local deletes below still run, with szStornoArtikel left empty.
                            DT = DB.ExecSQL("SELECT Name, Tisch, Anzahl FROM bestellung WHERE SOrderID = " & _IDOkay & ";", "KASSE.TCP_Storno.ReceiveData ")
                            If DT.Rows.Count > 0 Then
                                szStornoArtikel = vbCrLf & DT.Rows(0)(2).ToString & " * " & DT.Rows(0)(0).ToString
                            End If
                            For Each dr As DataRow In DB.ExecSQL("SELECT ID, SOrderID FROM bestellung WHERE InStorno = 1;", "KASSE.TCP_Storno.ReceiveData ").Rows
                                If CLng(dr("SOrderID")) = _IDOkay Then nPDAID = CLng(dr("ID"))
                            Next
                            nResult = DB.ExecSQLNonQuery("DELETE FROM Bestellung WHERE SORDERID = " & _IDOkay & ";", "KASSE.TCP_Storno.ReceiveData ")
                            If cLogLevel.LogEXTRAS Then
                                Protokoll(nResult & " DS aus Bestellungen aufgrund des Stornos gelöscht")
                            End If
                        Catch ex As Exception
                            ' Datenbank hat einen Fehler ausgelöst
                        End Try

                        ' Only this case shows a box, so the default style and the error text in
                        ' Antwort are not displayed.
                        msgStyle = MsgBoxStyle.Information
                        Antwort = "Storno korrekt erstellt" & szStornoArtikel

                        If WLAN.ShowInfos Then
                            MsgBox(Antwort, msgStyle, " Storno ")
                        End If

                        ' Both deletes match the local ID of the confirmed order, the side dishes
                        ' by BeilageZurOrderID and the order by ID.
                        nResult = DB.ExecSQLNonQuery("DELETE FROM bestellungbeilagen WHERE Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "' AND StationID = " & g_Kasse.StationID &
                                                         " AND BeilageZurOrderID = '" & nPDAID & "';", "KASSE.TCP_Storno.ReceiveData ")
                        If cLogLevel.LogEXTRAS Then
                            Protokoll(nResult & " DS aus Beilagen aufgrund des Stornos gelöscht")
                        End If

                        ' nun noch die Ursprungsbestellung löschen
                        nResult = DB.ExecSQLNonQuery("DELETE FROM bestellung WHERE Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "' AND StationID = " & g_Kasse.StationID &
                                                         " AND ID = " & nPDAID, "KASSE.TCP_Storno.ReceiveData ")
                        If cLogLevel.LogEXTRAS Then
                            Protokoll(nResult & " DS aus Bestellungen aufgrund des Stornos gelöscht")
                        End If

                        Thread.Sleep(250)
                        FillPDAOrders("nach Empfang Stornodaten")

                    Case "999"
                        ' Lizenzproblem
                        LizenzExit(" Senden eines Stornos ")
                        TCP_Storno.Close()                      ' Client schließen, da die IPEndPoints immer unterschiedlich sind, muss immer neu erzeugt werden

                End Select
            End While

        Catch ex As Exception
            ' meist Datenbankzugriff
            Protokoll("KASSE.TCP_Storno.ReceiveData Storno Bestellung " & ex.Message, True)
        Finally
            DT = Nothing
            MsgText = Nothing
            szFelder = Nothing
        End Try
    End Sub

#End Region
#Region "Gastwechsel"

    ' ###################################################################################################################################
    ' Gast in bestellungen updaten + in Datenbank updaten
    '####################################################################################################################################

    Private Sub TCP_Gast_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles TCP_Gast.ReceiveData
        Dim MsgAnfang As String = ""
        Dim nPosEnde As Integer = 0
        Dim szFelder() As String = Nothing
        Dim MsgText As String = Nothing

        Try
            szInMess = szInMess & _receiveData ' die empfangenen Daten zwischenspeichern

            Protokoll(Space(50) & " empfangene Daten " & szInMess)
            While szInMess.Length > 0
                nPosEnde = InStr(szInMess, "\R", CompareMethod.Text)

                If nPosEnde <= 0 Then
                    ' noch kein vollstaendiger Nachrichtensatz da,also Abbruch
                    Exit Sub
                End If

                MsgAnfang = Mid(szInMess, 1, 3)
                MsgText = Mid(szInMess, 4, nPosEnde - 4)
                szInMess = Microsoft.VisualBasic.Right(szInMess, Len(szInMess) - nPosEnde - 1)

                Select Case MsgAnfang
                    Case "100"
                        ' Anfrage wurde bemängelt
                        Protokoll(" # GAST_UMBUCHUNG: der Server löste einen Fehler bei dieser Anfrage aus.")
                        TCP_Gast.Close()
                    Case "101"
                        ' Anfrage gehandelt, bitte warten ...
                        If cLogLevel.LogEXTRAS Then
                            Protokoll(" # GAST_UMBUCHUNG: Anfrage wird vom Server verarbeitet. Bitte haben Sie einen Moment Geduld...")
                        End If
                        Thread.Sleep(100)
                    Case "808"
                        ' Alle werden übertragen
                        szFelder = MsgText.Split("#")
                        If cLogLevel.LogEXTRAS Then
                            Protokoll(Space(50) & " # GAST_UMBUCHUNG: " & MsgText)
                        End If

                        ' Sofern die Meldung vom Server korrekt empfangen, kann Nachricht in Server-DB gelöscht werden
                        For i As Integer = 0 To UBound(szFelder)
                            Protokoll(Space(50) & i & " : empfangenes Detail " & szFelder(i))
                            _IDOkay = 0
                            If Len(szFelder(i)) > 0 Then
                                _IDOkay = CLng(szFelder(i))      ' die zwischengespeicherte Nachrichten-ID wiederherstellen
                            End If
                            If _IDOkay > 0 Then
                                DB.ExecSQLNonQuery("DELETE FROM GastChange WHERE ID = " & _IDOkay & ";", "KASSETCP_Gast.ReceiveData")
                            End If
                        Next

                        ' After the loop _IDOkay holds only the last field's value, so this line
                        ' names just that ID, or 0 if the last field was empty.
                        If cLogLevel.LogEXTRAS Then Protokoll("  # GAST_UMBUCHUNG: erledigt für die IDs " & _IDOkay & " => werden gelöscht")
                        TCP_Gast.Close()

                End Select
            End While

        Catch ex As Exception
            ' meist Datenbankzugriff
            Protokoll("KASSETCP_Gast.ReceiveData" & ex.Message, True)
        Finally
            MsgText = Nothing
            szFelder = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sends every GastChange row not yet marked as sending in one request, then marks them. The
    ''' rows are deleted only when the server answers with 808 and their IDs.
    ''' </summary>
    Private Sub LoadDataGastChange()
        Dim DT As DataTable = Nothing
        Dim RQlist As String = ""       ' aggregiert die zu übertragenden Updates
        Dim vorlage As String = ""
        Try
            vorlage = "800" & g_Kasse.Maschine & vbCrLf
            ' Zusammenstellung der Datansätze für die Requests
            RQlist = ""
            DT = DB.ExecSQL("SELECT ID, SID, OldGast, NewGast FROM GastChange WHERE ISSending = 0 ORDER BY ID;", "KASSE.LoadDataGastChange  ")
            For Each dRow As DataRow In DT.Rows
                ' For example, "55{#}1{#}3{#}7" moves server order 55 from guest 1 to guest 3 as
                ' row 7.
                RQlist &= dRow(1) & "{#}" & dRow(2) & "{#}" & dRow(3) & "{#}" & dRow(0) & vbCrLf ' dRow(0) = ID wird zur Rückmeldung bei gelungener Übertragung benötigt
            Next

            With TCP_Gast
                .Start(Me)
                Thread.Sleep(50)
                ' starten einer Verbindung
                .Connect(Server.Name, Server.Port)
                Thread.Sleep(100)
                ' With no pending rows the request still goes out, holding only the "800" header
                ' line and the terminator.
                .Send(vorlage & RQlist & "\R", "A")
            End With

            ' This marks every row in the table, not just those read above. Rows with IsSending =
            ' 1 are never selected again and leave only through an 808 reply. An exception thrown
            ' by Start, Connect or Send skips this, so those rows are sent again next time.
            DB.ExecSQLNonQuery("UPDATE GastChange SET IsSending = 1;", "KASSE.LoadDataGastChange  ")

        Catch ex As Exception
            Protokoll("KASSE.LoadDataGastChange " & ex.Message, True)
        Finally
            DT = Nothing
        End Try
    End Sub

    Private Sub TCP_Gast_Exception(ByVal sender As Object, ByVal _ex As System.Exception) Handles TCP_Gast.Exception
        Protokoll("KASSETCP_Gast.Exception: beim Umsetzen eines Gastes: " & _ex.Message, True)
    End Sub


#End Region

    ''' <summary>
    ''' Only a complete load stores the server order count and refills the list. An incomplete one
    ''' changes nothing.
    ''' </summary>
    Private Sub ServerOrdersComplete(ByVal sender As Object, ByVal bComplete As Boolean, ByVal mStationID As Long, ByVal mTischName As String, ByVal nDS As Int16)
        If bComplete Then
            nCountServerOrders = nDS
            FillPDAOrders(" frmKasse.ServerOrdersComplete")
        End If
    End Sub


    Private Sub frmKasse_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Up Then
        End If

        If e.KeyCode = Keys.Down Then
        End If
        If e.KeyCode = Keys.Left Then
        End If

        If e.KeyCode = Keys.Right Then
        End If

        If e.KeyCode = Keys.Enter Then
        End If
    End Sub




    ''' <summary>
    ''' Toggles the guest panel. cmdSet_Click and cmdOther_Click call it with Nothing to close the
    ''' panel again after a guest is chosen.
    ''' </summary>
    Private Sub cmdGuest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGuest.Click
        Try
            pGuest.Visible = Not pGuest.Visible

            TabControl1.SuspendLayout()
            If pGuest.Visible Then
                ' die Buttons des Gastbereiches einblenden
                ' sowie die übrigen Buttons des Ordnerbereiches ausblenden
                bNoGastClick = False

                ' aktieren
                SetGuestColor(True)

                cmdKomma.Visible = False
                ' tab inhalt entfernen
                With TabControl1.TabPages
                    ' bTabRefresh is True only while pages are removed here. The re-adding below
                    ' does not set it.
                    bTabRefresh = True

                    If .Contains(Karte) Then .RemoveAt(.IndexOf(Karte))
                    If .Contains(ShortCuts) Then .RemoveAt(.IndexOf(ShortCuts))

                    bTabRefresh = False
                End With

                ' deaktivieren
                cmdRabatt.Enabled = False
                cmdZusatz.Enabled = False
                cmdBeilage.Enabled = False
                cmdStorno.Enabled = False
                cmdTotal.Enabled = False

                txtGuest.Text = ""
            Else

                bNoGastClick = True

                cmdKomma.Visible = True


                SetGuestColor(False)


                ' tab inhalt wieder einfügen soweit gewünscht
                With TabControl1.TabPages
                    ' Pages are appended at the end, ShortCuts before Karte, and only when the
                    ' WLAN settings allow them.
                    If WLAN.ShowShortCut Then If Not .Contains(ShortCuts) Then .Add(ShortCuts)
                    If WLAN.ShowKarte Then If Not .Contains(Karte) Then .Add(Karte)
                End With
            End If

            TabControl1.ResumeLayout()

        Catch ex As Exception
            Protokoll(" frmKasse.cmdGuest_click " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Colours the guest button, the digit keys and Clear. cmdKomma is not coloured.
    ''' </summary>
    Private Sub SetGuestColor(ByVal bGuestUse As Boolean)
        ' aktivieren
        Dim GuestColor As Color = colorTasten
        Try
            If bGuestUse Then
                GuestColor = colorGuest
            End If


            cmdGuest.BackColor = GuestColor

            cmd0.BackColor = GuestColor
            cmd1.BackColor = GuestColor
            cmd2.BackColor = GuestColor
            cmd3.BackColor = GuestColor
            cmd4.BackColor = GuestColor
            cmd5.BackColor = GuestColor
            cmd6.BackColor = GuestColor
            cmd7.BackColor = GuestColor
            cmd8.BackColor = GuestColor
            cmd9.BackColor = GuestColor
            cmdClear.BackColor = GuestColor

        Catch ex As Exception
            Protokoll("KASSE.SetGuestColor " & ex.Message, True)
        Finally
            GuestColor = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Moves the selected order and its side dishes to the guest in txtGuest and queues the move
    ''' for the server. Called with sender Nothing (from cmdAll), it sets guest 0, skips the
    ''' selection check, changes no rows and only switches the guest shown.
    ''' </summary>
    Private Sub cmdSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSet.Click
        Dim nGast As Integer = 1
        Dim nRowsAffected As Integer = 0
        Dim szSQL As String
        Try


            If sender Is Nothing Then
                nGast = 0
            Else
                ' Gast und ggf. Bewirtungsgrund 
                ' ersten Gast frei gesetzt ?
                If lvwOrder.SelectedIndices.Count = 0 Then Exit Sub

                ' Empty or non-numeric input means guest 1.
                If IsNumeric(txtGuest.Text) Then
                    nGast = CInt(txtGuest.Text)
                Else
                    nGast = 1                                   ' voreinstellung Hauptgast
                End If
            End If

            If cLogLevel.LogEXTRAS Then
                Protokoll("neu ausgewählter Gast " & nGast & "  derzeitiger Gast Kasse " & g_Kasse.Gast)
            End If

            If g_Kasse.Gast <> nGast Then
                ' nur dann gibt es etwas zu ändern

                If nGast <> 0 Then
                    ' begonnen wurde vom gast 0 eine Menge und wuide in einem Durchgang auf Gast x gesetzt.

                    ' Tabelle Bestellungen updaten
                    szSQL = "UPDATE Bestellung SET Gast=" & nGast & " WHERE StationID=" & g_Kasse.StationID & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' "
                    ' When the stored guest no longer matches SelOrder.Gast, this update changes
                    ' no row. Then nothing is queued for the server and the side dishes stay as
                    ' they are.
                    If nGast <> 0 Then szSQL = szSQL & "AND Gast=" & SelOrder.Gast & " "
                    szSQL = szSQL & "AND ID=" & SelOrder.PDAID & ";"
                    nRowsAffected = DB.ExecSQLNonQuery(szSQL)

                    ' wenn Update erfolgreich, update auch für den Server sichern
                    If nRowsAffected > 0 Then
                        ' Only orders known to the server (ServerID <> 0) get a GastChange row,
                        ' and local-only orders are just updated. SelOrder.Gast still holds the
                        ' previous guest here, so it goes in as OldGast.
                        If SelOrder.ServerID <> 0 Then
                            With SelOrder
                                szSQL = "INSERT INTO GastChange (SID, PID, OldGast, NewGast, IsSending) VALUES (" & .ServerID & ", " & .PDAID & ", " & SelOrder.Gast & ", " & nGast & ", 0);"
                            End With
                            nRowsAffected = DB.ExecSQLNonQuery(szSQL)
                            If nRowsAffected > 0 Then
                                ' In demo mode the row is queued but not sent.
                                If Not g_App.Demo Then
                                    LoadDataGastChange()        ' Gastumbuchung aufzeichnen und versenden
                                End If
                            End If

                        End If

                        ' auch Tabelle Beilagen updaten
                        szSQL = "UPDATE BestellungBeilagen SET Gast=" & nGast & " WHERE StationID=" & g_Kasse.StationID & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' "
                        If nGast <> 0 Then
                            szSQL = szSQL & "AND Gast=" & SelOrder.Gast & " "
                        End If
                        szSQL = szSQL & "AND BeilageZurOrderID=" & SelOrder.PDAID & ";"
                        nRowsAffected = DB.ExecSQLNonQuery(szSQL)
                    End If

                End If

                ' Gast auch auf den neuem Wert bei der Kasse hochschalten
                g_Kasse.Gast = nGast

                If CheckAllGaeste() = -1 Then
                    cmdAll.Visible = True
                End If

                Protokoll(Space(100) & " Start FillPDAOrders nach Setzen eines GAstes")
                FillPDAOrders("nach Setzen eines GAstes")
            End If
            ' Only a button click closes the panel here. The call from cmdAll leaves the panel as
            ' it is.
            If Not sender Is Nothing Then
                cmdGuest_Click(Nothing, Nothing)
            End If


        Catch ex As Exception
            Protokoll(Now() & " ! ! !  F E H L E R cmdSet_Click " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Only switches the guest shown, with no database change. The guest panel is toggled even when
    ''' the guest is unchanged.
    ''' </summary>
    Private Sub cmdOther_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOther.Click
        Dim nGast As Integer = 1
        Try
            If IsNumeric(txtGuest.Text) Then
                nGast = CInt(txtGuest.Text)
            Else
                nGast = 1 ' voreinstellung Hauptgast
            End If


            If g_Kasse.Gast <> nGast Then
                g_Kasse.Gast = nGast
                Protokoll(Space(100) & " Start FillPDAOrders nach Setzen eines Gastes 2")
                FillPDAOrders("nach Setzen eines Gastes 2")
            End If
            cmdGuest_Click(Nothing, Nothing)

        Catch ex As Exception
            Protokoll("! ! !  F E H L E R  cmdOther_Click " & ex.Message)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        cmdSet_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Finds the waiter with the most orders on this table. If that is not the logged-in waiter and
    ''' the logged-in waiter lacks P_RTZ, all buttons are deactivated outside demo mode.
    ''' </summary>
    Private Function CheckPersonalID() As Boolean     ' prüft, ob der ST seine eigenen Tische bedient

        Dim nAnzahlBestellungen As Int16 = 0    ' Summe der doppelten Bestellungen
        Dim nMaxPersonalID As Long = 0
        Dim DT As New DataTable

        Dim bEigenerTisch As Boolean = False


        Try
            'User-ID auslesen, welcher bei Index Personal_ID = "x" die meißten Best. hat.
            DT = DB.ExecSQL("SELECT COUNT(ID) AS AnzahlBestellungen, PersonalID FROM Bestellung WHERE StationID = " & g_Kasse.StationID &
                                " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "' GROUP BY PersonalID;", "KASSECheckPersonalID")
            For Each DR As DataRow In DT.Rows
                ' Strict < means a tie keeps the waiter from the earlier row, so counts of 3 for
                ' PersonalID 5 and then 3 for 8 keep 5. With no orders the count stays 0 and no
                ' check is made.
                If nAnzahlBestellungen < DR("AnzahlBestellungen") Then
                    nAnzahlBestellungen = DR("AnzahlBestellungen")
                    nMaxPersonalID = DR("PersonalID")
                End If
            Next

            If nMaxPersonalID = g_Kasse.PersonalID Then
                bEigenerTisch = True
            End If

            If (Not bEigenerTisch) And (nAnzahlBestellungen > 0) Then
                ' der am Tisch bestellende Kellner ist nicht identisch mit dem angemeldeten
                If Not g_App.Demo Then
                    If Not g_Kasse.P_RTZ Then    ' Rechte für TischZugriff: Hat die Person Rechte um einen anderen Tisch zu bedienen 
                        ' Once bRechteSperreTischZugriff is set, later calls skip the box but
                        ' still deactivate the buttons.
                        If Not bRechteSperreTischZugriff Then
                            ' MBoxInfo is OKCancel plus Information, and the answer is not read.
                            MsgBox(" S i e  dürfen keine fremden Tische bedienen.", MBoxInfo, "  Fehlende Rechte ...  ")
                        End If

                        If cLogLevel.LogEXTRAS Then
                            Protokoll(" S i e  dürfen keine fremden Tische bedienen.  => STOP ", False, 0)
                        End If

                        bRechteSperreTischZugriff = True

                        EnableAllButtons(False)
                    End If
                End If
            End If

        Catch ex As Exception
            Protokoll("KASSE.CheckPersonalID " & ex.Message, True)
        Finally
            DT = Nothing
        End Try
    End Function

    Private Sub cmdGang_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGang.Click
        ' Side dishes keep their course, and only main items cycle.
        If Not SelOrder.IsBeilage Then
            NaechsterGang()
        End If
    End Sub

    ''' <summary>
    ''' Moves an unprinted order to the next course in aGang. Printed orders, and courses not found
    ''' in the list by exact string match, are left unchanged.
    ''' </summary>
    Private Sub NaechsterGang()
        Dim nMaxGang As Integer = 0       ' in Registry die max Anzahl der GangTabs
        Dim nRowsAffected As Integer = 0       ' Ergebnis des Updates in Datenbank

        Dim sGang As String                 ' verwendet als Zwischenwariable beim Durchlaufen der Array-Elemente der Gänge
        Dim i As Integer

        sGang = ""

        ' Gang prüfen
        Try
            If Not SelOrder.Druck Then

                ' aGang(0) holds a number. With "4", nMaxGang is 3 and the cycle is aGang(1) to
                ' aGang(2) to aGang(3) and back to aGang(1).
                nMaxGang = CInt(aGang(0)) - 1
                sGang = ""

                For i = 1 To nMaxGang
                    If SelOrder.Gang = aGang(i) Then
                        If i < nMaxGang Then
                            sGang = aGang(i + 1)
                        Else
                            sGang = aGang(1)
                        End If

                        ' SelOrder.Gang changes before the update, so it holds the new course even
                        ' when no row was updated. The list item tag and txtGang follow only on
                        ' success.
                        SelOrder.Gang = sGang
                        Protokoll("Update-Befehl Gang: UPDATE bestellung SET Gang = '" & sGang & "' WHERE OrderID = " & SelOrder.PDAID & ";")
                        nRowsAffected = DB.ExecSQLNonQuery("UPDATE bestellung SET Gang = '" & Replace(sGang, "'", "''") & "' WHERE ID = " & SelOrder.PDAID & ";", "KASSE.NaechsterGang ")
                        If nRowsAffected > 0 Then
                            ' Aufgrund "Eindeutigkeit" Labeltext als Vergleich zwischen DB und Listview
                            txtGang.Text = sGang
                            ' SelOrder.LvwIndex must still be the row of this order in lvwOrder.
                            lvwOrder.Items.Item(SelOrder.LvwIndex).Tag = SelOrder        ' schreibt die Orderklasse in den Listeneintrag
                        End If

                        Exit For

                    End If
                Next
            End If
        Catch ex As Exception
            Protokoll("KASSE.NaechsterGang " & ex.Message, True)
        Finally
            nRowsAffected = 0
        End Try
    End Sub

#Region "Methods for TCP_NextOrder_ "

    Private Sub TCP_NextOrder_Exception(ByVal sender As Object, ByVal _ex As System.Exception) Handles TCP_NextOrder.Exception
        Protokoll("KASSE.TCP_NextOrder: bei Meldung zum Senden eines Küchenbons an den Server: " & _ex.Message, True)
    End Sub

#End Region

End Class
