' Fetches the open orders for this till's station and table from a PDA server over TCP, and stores
' them in the local bestellung and bestellungbeilagen tables. Start keeps the owner form and, when
' the server link is flagged as fully okay, connects and sends a "650" request. ReceiveData
' buffers incoming text until a complete message arrives and dispatches on its three-character
' code. On "651" it closes the connection and passes the payload to LoadOrderInPDA. Progress and
' the final result go out as WorkingStatus and Complete events on the owner form's thread, so
' Start must run before any event is raised.
Option Strict On
Option Explicit On

Imports System.Net.Sockets
Imports System.Threading

Public Class clsLoadOrders
    Inherits System.ComponentModel.Component
#Region " Vom Komponenten-Designer generierter Code "

    ''' <summary>
    ''' Chains to the parameterless constructor so the TCP component is created, then registers with
    ''' the container so the container's disposal also disposes this component.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Fügt die Komponente zur Containerunterstützung von Windows Forms hinzu.
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'Auf Aufruf für Komponenten-Designer erforderlich.
        InitializeComponent()

    End Sub

    'Die Komponente überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only an explicit Dispose releases the designer container and the TCP component it owns;
        ' finalizer calls skip it.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Komponenten-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Komponenten-Designer erforderlich.
    'Sie kann mit dem Komponenten-Designer geändert werden.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.Tcp_LoadOrder = New ZenvaVio.clsTCP(components)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Exception and ReceiveData handlers below follow whatever instance
    ''' is assigned, including the one Start creates.
    ''' </summary>
    Friend WithEvents Tcp_LoadOrder As ZenvaVio.clsTCP
#End Region

    ''' <summary>
    ''' Prefix put in front of every log line from this class.
    ''' </summary>
    Private Const _cO As String = "TCP_LoadOrder"   ' Sub/Funktionsnamen ergänzt für das Sub Protokoll
    Private _Testausschriften As Boolean = False

    ''' <summary>
    ''' Set only at the end of LoadOrderInPDA or in its catch blocks and never reset before a new
    ''' load, so it carries the value from the last run until then.
    ''' </summary>
    Private bComplete As Boolean = False
    ''' <summary>
    ''' Set by Stopp and read by SleepIntermittently; nothing shown sets it back to False.
    ''' </summary>
    Private bStopped As Boolean = False
    Private nStatus As Int32 = 0
    Private _Owner As Form
    ''' <summary>
    ''' Receive buffer that holds partial server text across ReceiveData calls until an end marker
    ''' arrives.
    ''' </summary>
    Private szInMess As String = ""
    Private g_Out As OutGoing
    ''' <summary>
    ''' Payload of the last complete message, without its three-character code and end marker.
    ''' </summary>
    Private _szDataStream As String
    Private Structure OutGoing
        Dim Mess As String
        Dim Data() As Byte
        Dim Bytes As Int32
    End Structure

#Region "G E B E R E I G N I S S E"
    'WorkingStatus
    Public Event WorkingStatus(ByVal sender As Object, ByVal nStatus As Int32)
    ''' <summary>
    ''' Lets the status raise be marshalled onto the owner form's thread.
    ''' </summary>
    Private Delegate Sub WorkingStatus_DelegateObject(ByVal nStatus As Int32)
    Private Sub Sub_WorkingStatus(ByVal nStatus As Int32)
        ' Called from the socket's receive path, so when off the UI thread it re-enters itself
        ' through Invoke. Invoke is synchronous, so handlers finish before processing continues.
        ' _Owner must already be set by Start.
        If _Owner.InvokeRequired() Then
            Dim NewDelegate As New WorkingStatus_DelegateObject(AddressOf Sub_WorkingStatus)
            _Owner.Invoke(NewDelegate, New Object() {nStatus})
        Else
            RaiseEvent WorkingStatus(Me, nStatus)
        End If
    End Sub
    'Complete
    Public Event Complete(ByVal sender As Object, ByVal bComplete As Boolean, ByVal mStationID As Int64, ByVal mTischName As String, ByVal mAnzahl As Int16)
    ''' <summary>
    ''' Same marshalling as the status event, carrying the load result, station ID, table name and
    ''' line count.
    ''' </summary>
    Private Delegate Sub Complete_DelegateObject(ByVal bComplete As Boolean, ByVal mStationID As Int64, ByVal mTischName As String, ByVal mAnzahl As Int16)
    Private Sub Sub_Complete(ByVal bComplete As Boolean, ByVal mStationID As Int64, ByVal mTischName As String, ByVal mAnzahl As Int16)
        If _Owner.InvokeRequired() Then
            Dim NewDelegate As New Complete_DelegateObject(AddressOf Sub_Complete)
            _Owner.Invoke(NewDelegate, New Object() {bComplete, mStationID, mTischName, mAnzahl})
        Else
            RaiseEvent Complete(Me, bComplete, mStationID, mTischName, mAnzahl)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Replaces the designer-created TCP instance with a fresh one on each call. The connection is
    ''' only attempted when WLAN.PDAServer_KomplettOkay is True; otherwise this call only stores the
    ''' owner and logs.
    ''' </summary>
    Public Sub Start(ByVal Owner As Form)
        Try
            _Owner = Owner
            Me.Tcp_LoadOrder = New clsTCP
            If cLogLevel.LogORDERS Then Protokoll(_cO & ".Start : erneuter Versuch " & CStr(Now) & "  beim aktuellen Verbindungs-Zustand " & CStr(WLAN.PDAServer_KomplettOkay), False, 0)
            If WLAN.PDAServer_KomplettOkay = True Then StartTCPControl()
        Catch ex As Exception
            Protokoll(_cO & ".Start " & ex.Message, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Sleeps in 500 ms steps until the total is reached or Stopp sets bStopped. Example: totalTime
    ''' 1200 gives sleeps at elapsed 0, 500 and 1000, so 1500 ms in all. After a stop it returns at
    ''' once.
    ''' </summary>
    Private Sub SleepIntermittently(ByVal totalTime As Int32)

        Dim elapsedTime As Int32 = 0
        Dim sleepInterval As Int32 = 500

        While Not bStopped And elapsedTime < totalTime
            Thread.Sleep(sleepInterval)
            elapsedTime += sleepInterval
        End While

    End Sub

    Private Sub StartTCPControl()
        Dim bSocketException As Boolean = False
        ' Stays 0 here, so the request's last field is always "0".
        Dim n64StationID As Integer = 0
        Try
            ' für ActiveSync-Test
            If bActiveSyncTest = True Then Server.Name = TestServerIP
            ' Einladungsmeldung an den PDA-Server vorbereiten
            g_Out.Mess = "650" & g_Kasse.Maschine & "{#}" & CStr(g_Kasse.StationID) & "{#}" & g_Kasse.Tisch & "{#}" & CStr(n64StationID) & "\R"
            ' Request layout is "650" followed by machine, station ID, table and that 0, separated
            ' by "{#}", ending with the literal two characters backslash and R. VB strings have no
            ' escapes, so this is not a carriage return.
            With Me.Tcp_LoadOrder
                ' Daten als reinen Datenstrom versenden
                .LineMode = False
                .Start(_Owner)
                Try
                    ' A failed first connect abandons this attempt with only a log entry; no retry
                    ' happens here.
                    .Connect(Server.Name, Server.Port)
                Catch ex As Exception
                    If cLogLevel.LogORDERS Then Protokoll(_cO & " Verbindung zum Router kann  n i c h  t  hergestellt werden ", False, 0)
                    Exit Sub
                End Try
                ' Sende senden der Meldung, wenn beim Verbindungsaufbau alles gut ging 
                If .IsConnected Then
                    Try
                        ' A SocketException on the first send triggers exactly one reconnect and
                        ' resend below. A second failure is only logged.
                        .Send(g_Out.Mess, "A")
                    Catch ex As SocketException
                        If cLogLevel.LogORDERS Then Protokoll(_cO & " SocketException bei der 1. Verbindungs-Anfrage an den Server " & ex.Message, True, 0)
                        bSocketException = True
                    End Try
                    ' zweimal ist Musterbrechend
                    If bSocketException = True Then
                        Application.DoEvents()
                        Try
                            .Connect(Server.Name, Server.Port)
                        Catch ex As Exception
                            Protokoll(_cO & " Verbindung zum Router kann  n i c h  t  hergestellt werden ", False, 0)
                            Exit Sub
                        End Try
                        ' senden der Meldung: zweiter Versuch
                        Try
                            .Send(g_Out.Mess, "A")
                        Catch ex As SocketException
                            If cLogLevel.LogORDERS Then Protokoll(_cO & " SocketException bei der 2. Verbindungs-Anfrage an den Server " & ex.Message, True, 0)
                        End Try
                    End If
                    Application.DoEvents()
                Else
                    ' Not connected after a connect that did not throw: one more connect is tried,
                    ' and the request is sent only if that one succeeds.
                    If cLogLevel.LogORDERS Then Protokoll(_cO & "  Verbindung zum Router besteht, aber PDA-Server nicht erreichbar => Daten können nicht gesendet werden => erneuter Versuch", False, 0)
                    Try
                        .Connect(Server.Name, Server.Port)
                    Catch ex As Exception
                        If cLogLevel.LogORDERS Then Protokoll(_cO & " Verbindung zum Router kann  n i c h  t  hergestellt werden ", False, 0)
                        Exit Sub
                    End Try
                    If .IsConnected Then .Send(g_Out.Mess, "A")
                End If

            End With
        Catch ex As Exception
            ' Any other failure is logged and swallowed, so callers never see an exception from
            ' here.
            Protokoll(_cO & ".StartTCPControl " & ex.Message, True, 0)
        End Try
    End Sub

    Public Sub Stopp()
        Try
            ' Closing the connection first means a failing Close skips setting bStopped.
            Me.Tcp_LoadOrder.Close()
            ' Die Processing -Schleifen abbrechen:
            bStopped = True
        Catch ex As Exception
            Protokoll(_cO & ".Stopp - Fehler beim Beenden der PDA-Server-Kontrolle " & ex.Message, True, 0)
        End Try
    End Sub

    Private Sub Tcp_LoadOrder_Exception(ByVal sender As Object, ByVal _ex As System.Exception) Handles Tcp_LoadOrder.Exception
        If cLogLevel.LogORDERS Then Protokoll(_cO & ".TCP_LoadOrder in der Verbindung zum PDA-Server: " & _ex.Message, True, 0)
    End Sub

    ''' <summary>
    ''' Appends each chunk to szInMess and handles every complete message in it. A trailing partial
    ''' message stays buffered for the next call.
    ''' </summary>
    Private Sub Tcp_LoadOrder_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles Tcp_LoadOrder.ReceiveData
        Dim Code As String = ""
        Dim nEndePos As Integer = 0
        Dim szZeile As String = ""
        Try
            szInMess = szInMess & _receiveData
            While szInMess.Length > 0
                ' mit  F e r t i g  -  M a r k e nach Komplettheit der Übertragung suchen
                nEndePos = InStr(szInMess, "\R", CompareMethod.Text)
                If nEndePos > 0 Then
                    Code = Mid(szInMess, 1, 3)
                    ' Worked example: "651abc\R" gives nEndePos 7, code "651" and data Mid(4, 3) =
                    ' "abc". The remainder is Right(8 - 7 - 1) = "", which drops the two marker
                    ' characters.
                    _szDataStream = Mid(szInMess, 4, nEndePos - 4)
                    ' Drops the handled message plus both marker characters, so the next loop pass
                    ' starts at the following message's code.
                    szInMess = Microsoft.VisualBasic.Right(szInMess, Microsoft.VisualBasic.Len(szInMess) - nEndePos - 1)
                Else
                    'TESTAUSSCHRIFTEN
                    If _Testausschriften = True Then Protokoll(Microsoft.VisualBasic.Space(100) & _cO & ".TCP_LoadOrder.ReceiveData : " _
                      & "Schleife verlassen, weil Ende-KZ noch fehlt", False, 0)
                    Exit While
                End If

                ' damit es nicht mehr im Finally abgezogen wird
                szZeile = vbNewLine & " # PDAORDER: Antwort vom Server eingetroffen mit Nummer: " & Code & vbNewLine & "zu verarbeitende Meldung " & szInMess

                ' Only the text built for the last message in this call reaches the log, because
                ' each pass rebuilds szZeile and Finally logs it once.
                Select Case Code
                    Case "100"
                        ' Fehlermeldung vom PDA-Server
                        Protokoll(_cO & ".TCP_LoadOrder.ReceiveData :  Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus.", False, 0)
                    Case "101"
                        ' Bestellungsanfrage lauft noch
                        szZeile = szZeile & " Bitte Geduld, die Anfrage nach offenen Bestellungen ist in Arbeit."
                        ' Sleeps 50 ms on the receive path; the request is not resent.
                        System.Threading.Thread.Sleep(50)

                    Case "651"
                        ' Bestellungsdaten sind angekommen
                        szZeile = szZeile & " Die Bestelldaten sind angekommen und werden nun in die DB gespeichert."

                        ' Status 4 is raised before the load, so handlers see 4 first and then 1,
                        ' 2 and 3 from LoadOrderInPDA.
                        Me.Sub_WorkingStatus(4)
                        ' Closes the connection before the database work starts, and the loop then
                        ' goes on with any text still buffered.
                        Stopp()
                        'TESTAUSSCHRIFTEN
                        If _Testausschriften Then Protokoll(Microsoft.VisualBasic.Space(100) & _cO & ".TCP_LoadOrder.ReceiveData : 6 5 1  - " _
                               & "Die Bestelldaten sind komplett angekommen und werden nun in die DB gespeichert. " _
                               & " Länge der Zeichenkette = " & Microsoft.VisualBasic.Len(_szDataStream), False, 0)
                        If Microsoft.VisualBasic.Len(_szDataStream) > 0 Then LoadOrderInPDA(_szDataStream)

                    Case "999"
                        ' Abmeldung wegen Lizenzen-Schwund
                        LizenzExit(" Laden von Bestellungen ")
                        Protokoll(_cO & ".TCP_LoadOrder.ReceiveData :  Laden von Bestellungen zum Server " & CStr(Now) & " misslungen wegen fehlender Lizenzen " & vbNewLine, False, 0)

                    Case Else
                        Protokoll(_cO & ".TCP_LoadOrder.ReceiveData :  Serverantwort: unbekannt " & Code, False, 0)
                End Select
            End While

        Catch ex As Exception
            Protokoll(_cO & ".TCP_LoadOrder.ReceiveData : " & ex.Message, True, 0)
        Finally
            If cLogLevel.LogORDERS Then Protokoll(szZeile, False, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds local order rows from the "651" payload: lines are split on CR, and fields within a
    ''' line on "{#}". The first line carries the station ID and table, and every later line is one
    ''' order or side-dish row. Complete is raised from Finally in every case, including the early
    ''' exit on empty data.
    ''' </summary>
    Private Sub LoadOrderInPDA(ByVal strEingehendeDaten As String)
        Dim sSQL As String = ""
        Dim dtB As System.Data.DataTable
        Dim nStationID As Int32
        Dim szTischName As String
        Dim nAnzahl As Int16
        Dim g As Int32
        Dim lngBestellNummer As Int64
        Dim szPLU As String = "", szSQL_PDA As String = ""
        Dim szLokaleID As String
        Dim aBestellzeilen() As String = Nothing
        Dim aBestelldaten() As String = Nothing
        Dim aDaten() As String = Nothing

        szTischName = ""
        nStationID = 0
        nAnzahl = 0
        Try
            If Microsoft.VisualBasic.Len(strEingehendeDaten) = 0 Then Exit Sub

            ' Verarbeitung der zeilenweise eingehenden Daten
            aBestellzeilen = strEingehendeDaten.Split(CChar(vbCr))
            ' UBound gives the last index, so nAnzahl is the line count minus one. More than 32767
            ' lines overflow Int16 and end in the general catch.
            nAnzahl = CShort(UBound(aBestellzeilen))

            For g = 0 To nAnzahl
                aBestelldaten = Split(aBestellzeilen(g), "{#}", -1, CompareMethod.Text)
                ' Lines with fewer than two fields, such as an empty trailing line, are skipped
                ' without a log entry.
                If UBound(aBestelldaten) > 0 Then


                    ' Header line: field 1 is the station ID and field 2 the table name. Rows of
                    ' that station with IsSending above 2 are cleared first, so the inserts
                    ' replace them.
                    If g = 0 Then
                        ' das ist dieser 'z' - Datensatz

                        Sub_WorkingStatus(1)

                        nStationID = CInt(aBestelldaten(1))
                        szTischName = aBestelldaten(2)

                        sSQL = "DELETE FROM bestellung WHERE StationID = " & nStationID
                        ' A string compared with Nothing in VB compares as "", so the table filter
                        ' is added only when the till's table is non-empty.
                        If g_Kasse.Tisch <> Nothing Then sSQL = sSQL & " AND Tisch = '" & SqlText(szTischName) & "'"
                        sSQL = sSQL & " AND IsSending > 2;"
                        DB.ExecSQLNonQuery(sSQL, _cO & ".LoadOrderInPDA ")
                        sSQL = "DELETE FROM bestellungbeilagen WHERE StationID = " & nStationID
                        If g_Kasse.Tisch <> Nothing Then sSQL = sSQL & " AND Tisch = '" & SqlText(szTischName) & "'"
                        sSQL = sSQL & " AND IsSending > 2;"
                        DB.ExecSQLNonQuery(sSQL, _cO & ".LoadOrderInPDA ")

                    Else
                        ' Row lines need at least 12 fields, indexes 0 to 11. Shorter ones are
                        ' logged and skipped.
                        If UBound(aBestelldaten) < 11 Then
                            'Protkollausgabe
                            Protokoll(_cO & ".LoadOrderInPDA  : P1 Daten nicht vollständig angekommen " _
                              & " im Durchlauf-Index " & CStr(g), True, 0)
                        Else

                            Sub_WorkingStatus(2)

                            ' Lines split on CR keep the LF of a CRLF pair at their start, so it
                            ' is trimmed off the PLU.
                            szPLU = aBestelldaten(0).Trim(CChar(vbLf))
                            ' A leading "B" marks a side dish, which goes into bestellungbeilagen
                            ' with its own field layout.
                            If Microsoft.VisualBasic.Mid(szPLU, 1, 1) = "B" Then
                                szPLU = Microsoft.VisualBasic.Mid$(szPLU, 2)
                                szLokaleID = aBestelldaten(10)
                                ' When field 9 names this machine and field 10 is numeric, the
                                ' local row with that ID is deleted first so the insert does not
                                ' duplicate it.
                                If aBestelldaten(9) = g_Kasse.Maschine And IsNumeric(szLokaleID) Then
                                    DB.ExecSQLNonQuery("DELETE FROM bestellungbeilagen WHERE StationID = " & nStationID & _
                                                       " AND Tisch = '" & SqlText(szTischName) & "' AND ID = " & CLng(szLokaleID) & ";", _cO & ".LoadOrderInPDA ")
                                End If
                                lngBestellNummer = CLng(aBestelldaten(7))
                                dtB = DB.ExecSQL("SELECT ID FROM bestellung WHERE SOrderID = " & lngBestellNummer & ";", _cO & ".LoadOrderInPDA ")
                                ' The server order number is swapped for the local bestellung ID
                                ' when a row with that SOrderID exists; otherwise the server
                                ' number is kept as the link.
                                If dtB.Rows.Count > 0 Then lngBestellNummer = CLng(dtB.Rows(0)("ID"))
                                ' Field 2 holds quantity and quantity-order ID joined by "*".
                                ' Example: "2*7" gives Anzahl 2 and MengeOrderID 7.
                                aDaten = aBestelldaten(2).Split(CChar("*"))
                                szSQL_PDA = "INSERT INTO bestellungbeilagen (PLU, Anzahl, MengeOrderID, " _
                                    & "Name, " _
                                    & "Tisch, StationID, IsSending, SOrderID, Preis, BeilageZurOrderID, " _
                                  & "Druck, Gast, PersonalID) VALUES ('" _
                                    & SqlText(szPLU) & "', " & SqlZahl(aDaten(0)) & ", " & SqlZahl(aDaten(1)) & ", '" _
                                    & SqlText(aBestelldaten(1)) & "', '" & SqlText(aBestelldaten(4)) & "', " & SqlZahl(aBestelldaten(5)) & ", 4, " & SqlZahl(aBestelldaten(6)) & ", " _
                                    & SqlZahl(Replace$(aBestelldaten(3), ",", ".")) & ", " & lngBestellNummer & ", " & SqlZahl(aBestelldaten(8)) & ", " _
                                    & SqlZahl(aBestelldaten(10)) & ", " & SqlZahl(aBestelldaten(11)) & ");"
                            Else
                                ' Main rows read fields up to index 14. A line with 12 to 14
                                ' fields passes the check above but raises
                                ' IndexOutOfRangeException, which aborts the whole load.
                                szLokaleID = aBestelldaten(11)
                                If aBestelldaten(9) = g_Kasse.Maschine And IsNumeric(szLokaleID) Then
                                    DB.ExecSQLNonQuery("DELETE FROM bestellung WHERE StationID = " & nStationID & _
                                                       " AND Tisch = '" & SqlText(szTischName) & "' AND ID = " & CLng(szLokaleID) & ";", _cO & ".LoadOrderInPDA ")
                                    Protokoll("&&&&&&&  DELETE FROM bestellung WHERE StationID = " & nStationID & _
                                                       " AND Tisch = '" & szTischName & "' AND ID = " & CLng(szLokaleID) & ";", False, 0)
                                End If
                                ' Commas in the price become dots, so "3,50" passes SqlZahl as
                                ' "3.50". IsSending is written as 4, which the header-line deletes
                                ' above remove on a later load.
                                szSQL_PDA = "INSERT INTO bestellung (PLU, Anzahl, Name, Tisch, StationID, IsSending, SOrderID, Preis, " _
                                    & "Beilage, DiffTag, DiffMin, Druck, Gast, Gang, PersonalID) VALUES ('" _
                                    & SqlText(szPLU) & "', " & SqlZahl(aBestelldaten(2)) & ", '" & SqlText(aBestelldaten(1)) & "', '" _
                                    & SqlText(aBestelldaten(4)) & "', " & SqlZahl(aBestelldaten(5)) & ", 4, " & SqlZahl(aBestelldaten(6)) & ", " _
                                    & SqlZahl(Replace$(aBestelldaten(3), ",", ".")) & ", '" & SqlText(aBestelldaten(7)) & "', " & SqlZahl(aBestelldaten(8)) & ", " & SqlZahl(aBestelldaten(9)) & ", " _
                                    & SqlZahl(aBestelldaten(10)) & ", " & SqlZahl(aBestelldaten(12)) & ", '" & SqlText(aBestelldaten(13)) & "', " & SqlZahl(aBestelldaten(14)) & ");"
                            End If

                            DB.ExecSQLNonQuery(szSQL_PDA, _cO & ".LoadOrderInPDA ")
                        End If
                    End If
                End If
                'Meldung ans UNI
                Application.DoEvents()
            Next


            ' After the For loop, g is one past nAnzahl, so it equals the number of lines.
            ' Example: three lines leave g at 3.
            If cLogLevel.LogORDERS Then Protokoll(_cO & " : " & CStr(g) & " DS in PDA-DB geladen ", False, 0)
            Me.Sub_WorkingStatus(3)
            bComplete = True

        Catch ex As System.IndexOutOfRangeException
            'Protkollausgabe
            Protokoll(_cO & ".LoadOrderInPDA  : Daten nicht vollständig angekommen, weil zu viele DS " & ex.ToString, True, 0)
            ' The specific catch comes before the general one; both mark the load as failed. Rows
            ' already written stay in the database.
            bComplete = False
        Catch ex As Exception
            Protokoll(_cO & ".LoadOrderInPDA " & ex.ToString, True, 0)
            bComplete = False
        Finally
            dtB = Nothing
            aBestellzeilen = Nothing
            aBestelldaten = Nothing
            ' Raised from Finally, so handlers always get the station and table parsed so far, or
            ' 0 and "" if the header was never read.
            Sub_Complete(bComplete, nStationID, szTischName, nAnzahl)

        End Try
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value stays inside its SQL string literal; for example "O'Neil"
    ''' becomes "O''Neil". Nothing yields "".
    ''' </summary>
    Private Shared Function SqlText(ByVal szWert As String) As String
        If szWert Is Nothing Then Return ""
        Return szWert.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Accepts only digits, dots and one leading sign after trimming, so "-3.5" passes while "1,5"
    ''' or "1e5" throws FormatException. That exception ends LoadOrderInPDA through its general
    ''' catch.
    ''' </summary>
    Private Shared Function SqlZahl(ByVal szWert As String) As String
        If szWert Is Nothing Then Return ""
        Dim szZahl As String = szWert.Trim()
        For i As Integer = 0 To szZahl.Length - 1
            Dim c As Char = szZahl.Chars(i)
            If Not (Char.IsDigit(c) OrElse c = "."c OrElse (i = 0 AndAlso (c = "-"c OrElse c = "+"c))) Then
                Throw New FormatException("Ungültiger Zahlenwert: " & szWert)
            End If
        Next
        Return szZahl
    End Function

    ''' <summary>
    ''' Drops the references this class holds; the TCP component itself is released through the
    ''' designer container in Dispose.
    ''' </summary>
    Private Sub clsLoadOrders_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            _Owner = Nothing
            g_Out = Nothing
            _szDataStream = Nothing

        Catch ex As Exception
            Protokoll(_cO & ".Disposed " & ex.ToString, True, 0)
        End Try

    End Sub

End Class
