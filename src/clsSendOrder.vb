''' <summary>
''' Sends pending orders and their side dishes from the local bestellung and bestellungbeilagen
''' tables to a server over the TCP connection in TCP_SendOrder, and writes the server's replies
''' back into those tables. Start runs a polling loop on the calling thread until Stopped is set. On
''' each round it reconnects through StartTCPControl when needed and calls SendeBestellungen about
''' every three seconds. SendeBestellungen packs every row with IsSending 1 or 2 into one "600"
''' message, marks those rows 2 and sends the message. Replies arrive through the ReceiveData event,
''' which splits the incoming text at the "\R" terminator and hands the listed IDs to UpdateOrder.
''' The IsSending column is the state shared by both directions: rows stay in the send set while it
''' is 1 or 2, and leave it when UpdateOrder sets 3, 4 or 6 or deletes them.
''' </summary>
Public Class clsSendOrder
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Creates the component and registers it with the given container, so that disposing the
    ''' container also disposes this component.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required by the Component Designer
        Container.Add(Me)
    End Sub

    ''' <summary>
    ''' Builds the designer container and a first TCP_SendOrder instance; Start replaces that
    ''' instance with a fresh clsTCP before connecting.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are released only on an explicit Dispose call; when disposing is
        ' False, as from a finalizer, they are left alone.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.TCP_SendOrder = New clsTCP(Me.components)
        '
        'clsSendOrder
        '

    End Sub

#End Region

#Region "Deklarationen"
    ''' <summary>
    ''' WithEvents ties the Connected, Exception and ReceiveData handlers below to whatever instance
    ''' this field holds, including the one Start assigns later.
    ''' </summary>
    Friend WithEvents TCP_SendOrder As clsTCP
    ''' <summary>
    ''' Passed with every DB call as the caller name, with the method name appended.
    ''' </summary>
    Private Const _cSO = "clsSendOrder"
    ''' <summary>
    ''' Appended to every UpdateOrder statement, so a reply changes only rows that are still waiting
    ''' (1) or in flight (2); rows already at 3, 4 or 6 are left untouched.
    ''' </summary>
    Private Const cE As String = " AND (IsSending = 2 or Issending = 1);"

    ''' <summary>
    ''' SendeBestellungen fills Mess with the complete message and clears it after a successful
    ''' Send.
    ''' </summary>
    Private Structure OutGoing
        Public Mess As String
        Public Data() As Byte
        Public Bytes As Integer
    End Structure

    Private _IsCompleted As Boolean = False
    Public ReadOnly Property IsCompleted() As Boolean
        Get
            IsCompleted = _IsCompleted
        End Get
    End Property


    ''' <summary>
    ''' The Finally block of SendeBestellungen resets this to False on every exit.
    ''' </summary>
    Private _Working As Boolean = False
    Public Property Working() As Boolean
        Get
            Working = _Working
        End Get
        Set(ByVal Value As Boolean)
            _Working = Value
        End Set
    End Property


    ''' <summary>
    ''' Set to False whenever SendeBestellungen catches an exception outside the Send block.
    ''' </summary>
    Private _ServerOkay As Boolean = False
    Public ReadOnly Property ServerOkay() As Boolean
        Get
            Return _ServerOkay
        End Get
    End Property

    Private g_Out As OutGoing
    ''' <summary>
    ''' Row count from the last SendeBestellungen run that got past the first count check.
    ''' </summary>
    Private _nRecords As Integer = 0
    Public ReadOnly Property nRecords() As Integer
        Get
            nRecords = _nRecords
        End Get
    End Property

    ''' <summary>
    ''' Kept across calls, so it counts the rounds aborted for missing side dishes since the last
    ''' forced send; a round whose counts match does not reset it.
    ''' </summary>
    Private nCancelSends As Short = 0
    ''' <summary>
    ''' Checked by the Start loop and by SleepIntermittently; setting Stopped to True ends both
    ''' within one 500 ms step.
    ''' </summary>
    Private bStopped As Boolean = False
    Public WriteOnly Property Stopped() As Boolean
        Set(ByVal Value As Boolean)
            bStopped = Value
        End Set
    End Property
    ''' <summary>
    ''' Receive buffer that holds text not yet ended by "\R", so a reply split over several
    ''' ReceiveData events is put back together.
    ''' </summary>
    Private _InMess As String

#End Region

#Region "public Private Instance Methods"
    Private _Owner As System.Windows.Forms.Form

    ''' <summary>
    ''' Blocks the caller until Stopped is True. An exception that escapes the loop ends it, and
    ''' sending then stops until Start is called again.
    ''' </summary>
    Public Sub Start()
        Try

            TCP_SendOrder = New clsTCP()
            StartTCPControl()

            Do While Not bStopped
                If WLAN.PDAServer_KomplettOkay Then
                    ' A failed connect in StartTCPControl only leaves IsConnected False, so the
                    ' connect is retried here on each round.
                    If Not TCP_SendOrder.IsConnected() Then
                        '*******************************************2007-05-16
                        StartTCPControl()
                        '*******************************
                    End If
                    ' A short pause before each send, whether or not a reconnect just happened.
                    System.Threading.Thread.Sleep(100)
                    SendeBestellungen()
                    If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.CLSSendeOrder wurde gestartet " & Now & " - - - " & vbCrLf, False, 0)
                Else
                    If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.CLSSendeOrder: Server-Verbindungs-Zustand " & WLAN.PDAServer_KomplettOkay & " => keine Senden von Bestellungen möglich   ", True, 0)
                End If

                ' Spaces the rounds: 3000 ms in 500 ms steps, which is six sleeps unless Stopped
                ' is set in between.
                SleepIntermittently(3000)
                Application.DoEvents()
            Loop

        Catch ex As Exception
            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.Start " & ex.Message, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Configures and connects TCP_SendOrder. It is called when Start begins, from the Start loop
    ''' on a lost connection, and after a socket error during Send.
    ''' </summary>
    Private Sub StartTCPControl()
        Try
            ' In test mode Server.Name is overwritten with the test address before connecting, and
            ' it stays changed afterwards.
            If bActiveSyncTest Then
                Server.Name = TestServerIP
            End If
            With TCP_SendOrder

                .LineMode = False

                .Start(fStation)
                Try
                    ' A connect failure is logged and the method returns without rethrowing;
                    ' callers see only IsConnected False.
                    .Connect(Server.Name, Server.Port)
                Catch ezz As Exception
                    If cLogLevel.LogORDERS Then Protokoll("clsSendOrder StartTCPControl: Verbindung zum Router kann  n i c h  t  hergestellt werden ", True, 0)
                    Exit Sub
                    'Veraendert(2012-01-26)
                End Try
                If cLogLevel.LogORDERS Then Protokoll("TCP_clsSendOrder  erstmalig gestartet" & Now, False, 0)
            End With
        Catch ex As Exception
            Protokoll("clsSendOrder.StartTCPControl" & ex.Message, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every pending row from both tables, builds one message from them, checks the block
    ''' flag and the side-dish count, and then marks the rows and sends the message.
    ''' </summary>
    Public Sub SendeBestellungen()
        'Händische Bedienung : Revision 2007-004
        '###########################################################################################
        Dim strRecords As String = ""
        ' This local shadows the nRecords property; its value is copied into _nRecords once both
        ' tables are packed.
        Dim nRecords As Integer = 0

        Dim tblBestellung As DataTable

        Dim ColBeilagen As String
        Dim ColBeilagenAnzahl As Short = 0
        Dim Brow As DataRow

        Try
            ' A cheap count query first, so that nothing is built or logged when no rows are
            ' pending.
            tblBestellung = DB.ExecSQL("SELECT COUNT(*) FROM bestellung " & _
                                        "WHERE IsSending = 1 OR IsSending = 2;", _cSO & ".SendeBestellungen ")
            If tblBestellung.Rows(0)(0) = 0 Then
                If cLogLevel.LogORDERS Then Protokoll("clsSendOrder:  K E I N E  nicht gesendeten DS vorhanden " & Now, False, 0)
                Exit Sub
            End If
            ' The header is the "600" message code and the Maschine value. Every field, including
            ' the last one of each record, ends with "{#}".
            strRecords = "600" & g_Kasse.Maschine & "{#}"

            tblBestellung = DB.ExecSQL("SELECT PLU, " & _
                                              "Anzahl, " & _
                                                "Preis, " & _
                                                "StationID, " & _
                                                "Tisch, " & _
                                                "Steuersatz, " & _
                                                "Drucker, " & _
                                                "ArtikelOption, " & _
                                                "Beilage, " & _
                                                "ID, " & _
                                                "ZusatzBemerkung, " & _
                                                "InRabatt, " & _
                                                "RabattArt, " & _
                                                "Gang, " & _
                                                "Gast, " & _
      "Name, " & _
      "NoPrint, " & _
      "PersonalID " & _
      "FROM bestellung " & _
      "WHERE IsSending = 1 OR IsSending = 2 " & _
      "ORDER BY ID;", _cSO & ".SendeBestellungen ")
            ColBeilagenAnzahl = 0
            For Each Brow In tblBestellung.Rows
                ' Because strRecords already starts with the header, this comparison is true for
                ' every row. Each record, the first one included, therefore starts with CR-LF.
                If strRecords <> "600" Then strRecords = strRecords & vbCrLf

                ' An order record has 21 fields; fields 7, 9 and 13 are always empty.
                strRecords = strRecords & Brow("StationID") & "{#}"
                strRecords = strRecords & Brow("Tisch") & "{#}"
                strRecords = strRecords & Brow("Gast") & "{#}"

                strRecords = strRecords & Brow("PLU").ToString & "{#}"
                strRecords = strRecords & Brow("Anzahl").ToString & "{#}"
                strRecords = strRecords & Brow("Name").ToString & "{#}"
                strRecords = strRecords & "{#}"
                strRecords = strRecords & Brow("PersonalID").ToString & "{#}"
                strRecords = strRecords & "{#}" '{#}{#}
                strRecords = strRecords & Brow("Preis") & "{#}"
                strRecords = strRecords & Brow("Steuersatz") & "{#}"
                strRecords = strRecords & Brow("Drucker") & "{#}"
                strRecords = strRecords & "{#}"
                strRecords = strRecords & Brow("ArtikelOption") & "{#}"
                strRecords = strRecords & Brow("Beilage") & "{#}"
                strRecords = strRecords & Brow("ID") & "{#}"
                ' CR-LF inside Zusatzbemerkung becomes "{vbcrlf}", because CR-LF separates the
                ' records within the message.
                strRecords = strRecords & Replace(Brow("Zusatzbemerkung").ToString(), vbCrLf, "{vbcrlf}") & "{#}"
                strRecords = strRecords & Brow("InRabatt") & "{#}"
                strRecords = strRecords & Brow("RabattArt") & "{#}"
                strRecords = strRecords & Brow("Gang") & "{#}"
                strRecords = strRecords & Brow("NoPrint") & "{#}"

                ' Beilage lists side-dish entries separated by "|". For example, "a|b|c" gives
                ' UBound 2 and adds 3 to the expected side-dish count.
                If Len(Brow("Beilage")) > 0 Then
                    ColBeilagen = Brow("Beilage")
                    Dim tmp() As String = ColBeilagen.Split(CChar("|"))
                    ColBeilagenAnzahl = ColBeilagenAnzahl + UBound(tmp) + 1
                End If
                nRecords = nRecords + 1
            Next
            ' Side-dish rows are read ordered by the order they belong to and appended after all
            ' order records.
            tblBestellung = DB.ExecSQL("SELECT PLU, " & _
                                        "Anzahl, " & _
                                        "StationID, " & _
                                        "Tisch, " & _
                                        "BeilageZurOrderID, " & _
      "ID, " & _
                                        "MengeOrderID, " & _
                                        "InRabatt, " & _
                                        "RabattArt, " & _
                                        "Preis,Gast, Name, PersonalID " & _
                                          "FROM bestellungbeilagen " & _
                                          "WHERE IsSending = 1 OR IsSending = 2 " & _
                                          "ORDER BY BeilageZurOrderID;", _cSO & ".SendeBestellungen ")
            For Each Brow In tblBestellung.Rows
                If strRecords <> "600" Then strRecords = strRecords & vbCrLf

                strRecords = strRecords & Brow("StationID") & "{#}"
                strRecords = strRecords & Brow("Tisch") & "{#}"
                strRecords = strRecords & Brow("Gast") & "{#}"

                ' The "B" prefix marks a side-dish record. Replies carry the same prefix on IDs,
                ' and UpdateOrder uses it to choose bestellungbeilagen.
                strRecords = strRecords & "B" & Brow("PLU").ToString & "{#}"
                strRecords = strRecords & Brow("Anzahl").ToString & "{#}"
                strRecords = strRecords & Brow("Name").ToString & "{#}"
                strRecords = strRecords & "{#}"
                strRecords = strRecords & Brow("PersonalID").ToString & "{#}"
                '--------------------------------------------------------------------------
                strRecords = strRecords & "{#}" '{#}{#}
                ' A side-dish record has 15 fields; BeilageZurOrderID and MengeOrderID link it to
                ' its order rows.
                strRecords = strRecords & Brow("BeilageZurOrderID") & "{#}"
                strRecords = strRecords & Brow("ID") & "{#}"
                strRecords = strRecords & Brow("MengeOrderID") & "{#}"
                strRecords = strRecords & Brow("InRabatt") & "{#}"
                strRecords = strRecords & Brow("RabattArt") & "{#}"
                strRecords = strRecords & Brow("Preis") & "{#}"
                nRecords = nRecords + 1
            Next
            '###########################################################################################
            _nRecords = nRecords

            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.SendeBestellungen Es wurden " & nRecords & " offene Bestellungen gezählt und nun überprüft  " & Now, False, 0)
            ' The count check was a separate query, so the rows may have changed between the two
            ' reads; if none were packed, nothing is sent.
            If nRecords <= 0 Then Exit Sub

            ' If the block flag is set, waits 2 s once. If it is still set, it is cleared and this
            ' round is skipped, so a block stops at most one round.
            If bBlockSending Then
                System.Threading.Thread.Sleep(2000)
                If bBlockSending Then
                    bBlockSending = False
                    If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.SendeBestellungen Das Senden der Bestellungen wurde abgebrochen, weil Sendesperre von frmKasse gesetzt war." & Now, False, 0)
                    Exit Sub
                Else
                    '<OK>
                End If
            End If

            ' At this point tblBestellung holds the bestellungbeilagen rows, so Rows.Count is the
            ' number of pending side-dish records.
            If cLogLevel.LogORDERS Then Protokoll(Now & " : " & "Anzahl zugeordnete Beilagen : " & ColBeilagenAnzahl & " <=> Anzahl gefundene Beilagen : " & tblBestellung.Rows.Count, False, 0)
            ' The order rows announce more side dishes (from their Beilage lists) than
            ' bestellungbeilagen holds pending, so some side dishes are not written or released yet.
            ' The send is skipped up to three times; on the fourth abort everything is sent anyway
            ' and the counter starts over.
            If ColBeilagenAnzahl > tblBestellung.Rows.Count Then
                nCancelSends = nCancelSends + 1
                If nCancelSends > 3 Then
                    If cLogLevel.LogORDERS Then Protokoll("Abbruchzähler war größer als 3 => nun wird trotz fehlender Beilagen gesendet", False, 0)
                    nCancelSends = 0
                Else
                    If cLogLevel.LogORDERS Then Protokoll("Abbruch dieses Sende-Vorganges, weil Beilagen fehlen", False, 0)
                    Exit Sub
                End If
            End If

            ' "\R" is a backslash followed by R, two characters. It ends the message, and
            ' ReceiveData splits replies at the same marker.
            g_Out.Mess = strRecords & "\R"

            If cLogLevel.LogORDERS Then Protokoll(Space(150) & "Daten zum Senden sind gesammelt : clsSendOrder = " & strRecords & vbCrLf & _
                " mit einer DS-Länge von " & Len(strRecords) & " Zeichen", False, 0)
            With TCP_SendOrder
                ' When not connected, no row is marked, so the rows keep their status and are
                ' packed again on the next round.
                If .IsConnected() Then
                    Try
                        ' Marked "gerade Senden" until the reply confirms them; PruefeOldOrders
                        ' reports rows left so.
                        DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 2 WHERE IsSending = 1;", _cSO & ".SendeBestellungen ")
                        ' Because the select takes both 1 and 2, rows left at 2 are packed and
                        ' sent again on later rounds until a reply moves them on.
                        DB.ExecSQLNonQuery("UPDATE bestellungbeilagen SET IsSending = 2 WHERE IsSending = 1;", _cSO & ".SendeBestellungen ")
                        .Send(g_Out.Mess, "U")

                        If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.SendeBestellungen  1: Bestellungen an den PDA-Server gesendet " & g_Out.Mess & "   " & Now, False, 0)
                        g_Out.Mess = ""
                    Catch ex As System.Net.Sockets.SocketException
                        Protokoll("clsSendOrder.SendeBestellungen  SocketException bei der Verbindungs-Anfrage an den Server " & ex.Message, True, 0)
                        ' After a socket error during Send, the connection is closed and rebuilt
                        ' at once; rows already marked 2 go out on the next round.
                        .Close()
                        '*******************************************2007-05-16
                        StartTCPControl()
                        '*******************************
                    End Try
                    Application.DoEvents()
                Else
                    Protokoll("clsSendOrder.SendeBestellungen  : TCP-Socket für SendBestellung ist nicht verbunden", True, 0)
                End If
            End With
        Catch exs As System.Net.Sockets.SocketException
            ' None of these handlers rethrows, so Start keeps looping after any failure in here.
            Protokoll("clsSendOrder.SendeBestellungen  Socket-Fehler " & _
                exs.ToString & vbCrLf & _
                exs.ErrorCode, True, 0)
            _ServerOkay = False

        Catch exi As System.IO.IOException
            Protokoll("clsSendOrder.SendeBestellungen  IO-Fehler " & _
                exi.ToString, True, 0)
            _ServerOkay = False

        Catch ex As Exception
            Protokoll("clsSendOrder.SendeBestellungen  Sonstige Exception " & _
                ex.ToString, True, 0)
            _ServerOkay = False

        Finally
            ' Finally also runs on the early Exit Sub paths, so Working is False after every call.
            tblBestellung = Nothing
            _Working = False
        End Try
    End Sub

    ''' <summary>
    ''' Only closes TCP_SendOrder; ending the Start loop is done separately by setting Stopped to
    ''' True.
    ''' </summary>
    Public Sub Stopp()
        Try
            If cLogLevel.LogORDERS Then Protokoll("! ! ! STOP clsSendeBestellungen " & Now, False, 0)
            TCP_SendOrder.Close()
        Catch ex As Exception
            Protokoll("clsSendOrder.Stopp - Fehler beim Beenden " & ex.Message, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a server reply to the listed rows. It sets IsSending to a new status, or deletes the
    ''' rows when bDelete is True.
    ''' </summary>
    Private Sub UpdateOrder(ByVal szID As String, ByVal bOkay As Boolean, Optional ByVal bDelete As Boolean = False)
        Dim strSQL As String = ""
        Dim x As Integer = 0
        ' The target status is 3 on success, 4 in demo mode and 6 when bOkay is False; the delete
        ' path ignores it.
        Dim new_SendStatus As Integer = 3
        Dim sSign As String = "#"
        Dim szLog As String = ""
        Dim nID As Long = 0

        Try
            If GlobaleVars.g_App.Demo Then new_SendStatus = 4
            If bOkay = False Then
                new_SendStatus = 6
                ' Successful replies separate their IDs with "#", failed ones with "*".
                sSign = "*"
            End If

            If bShowAllMemoryTests Then MemoryTest(True, _cSO & ".UpdateOrder.Beginn ")

            If Len(Trim(szID)) > 0 Then
                ' For example, szID "12#B7" with bOkay True splits into {"12", "B7"}.
                Dim aIDs() As String = Split(szID, sSign)
                If cLogLevel.LogORDERS Then Protokoll("  clsSendOrder : ankommende DS-Zahl " & aIDs.Length & "    Inhalt: " & szID, False, 0)
                If aIDs.Length > 0 Then
                    For x = 0 To UBound(aIDs)
                        szLog = szLog & Space(60) & "# UPDATEORDERS: abzuarbeitende ID " & aIDs(x) & vbCrLf
                        ' Continuing the example, "B7" gives nID 7 and the statement UPDATE
                        ' bestellungbeilagen SET IsSending = 3 WHERE ID = 7 plus cE. "12" goes to
                        ' the bestellung branch instead.
                        If Mid(aIDs(x), 1, 1) = "B" Then
                            ' Entries that are not numeric, such as the empty one a trailing
                            ' separator leaves, are skipped. Only the parsed number goes into the
                            ' statement.
                            If Not Long.TryParse(Mid(aIDs(x), 2), nID) Then Continue For
                            If bDelete Then
                                strSQL = "DELETE FROM bestellungbeilagen " & _
                                  "WHERE ID = " & nID & cE
                            Else
                                strSQL = "UPDATE bestellungbeilagen SET IsSending = " & new_SendStatus & " " & _
                                            "WHERE ID = " & nID & cE
                            End If
                        Else
                            If Not Long.TryParse(aIDs(x), nID) Then Continue For
                            If bDelete Then
                                strSQL = "DELETE FROM bestellung WHERE ID = " & nID & cE
                            Else
                                strSQL = "UPDATE bestellung SET IsSending =  " & new_SendStatus & "  " & _
                                     "WHERE ID = " & nID & cE

                            End If

                        End If
                        DB.ExecSQLNonQuery(strSQL, _cSO & "UpdateOrder ")
                    Next
                End If
                ' After the loop, x equals the number of entries, skipped ones included; this is 2
                ' for "12#B7".
                szLog = szLog & Space(110) & "# UPDATEORDERS erfolgreich für " & x & " DS    " & Now & vbCrLf
                ' When ShowInfos is on, this message box blocks the receive handler until it is
                ' dismissed.
                If bOkay AndAlso WLAN.ShowInfos Then MsgBox("Es wurden  " & x & "  Datensätze erfolgreich zur Hauptkasse übertragen", MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "  Bestellungen ")
            End If
        Catch ex As Exception
            Protokoll("clsSendOrder.UPDATEORDERS " & ex.ToString, True, 0)
        Finally
            ' The log lines collected for each ID are written in one call, also after an
            ' exception.
            If Len(szLog) > 0 Then
                If cLogLevel.LogORDERS Then Protokoll(szLog, False, 0)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Waits up to totalTime in 500 ms steps and checks bStopped before each step. A total that is
    ''' not a multiple of 500 rounds up: 1200 gives three sleeps, 1500 ms.
    ''' </summary>
    Private Sub SleepIntermittently(ByVal totalTime As Integer)
        ' We want to wait for totalTime milliseconds.
        Dim elapsedTime As Integer = 0
        '-----------------------------------------------------------------------
        Dim sleepInterval As Integer = 500    'VB2010

        While Not bStopped And elapsedTime < totalTime
            ' Do something that takes an notable amount of time. 
            System.Threading.Thread.Sleep(sleepInterval)

            elapsedTime = elapsedTime + sleepInterval
        End While
    End Sub

    Private Sub TCP_SendOrder_Connected(ByVal sender As Object, ByVal _connected As Boolean) Handles TCP_SendOrder.Connected
        If cLogLevel.LogORDERS Then Protokoll("clsSendOrder PDA-Server-Verbindung ? " & _connected, False, 0)
    End Sub

    ''' <summary>
    ''' Any error the connection reports closes it; the Start loop reconnects on its next round.
    ''' </summary>
    Private Sub TCP_SendOrder_Exception(ByVal sender As Object, ByVal _ex As System.Exception) Handles TCP_SendOrder.Exception
        Protokoll("clsSendOrder Verbindung zum PDA-Server: " & _ex.Message, True, 0)
        TCP_SendOrder.Close()
    End Sub

    ''' <summary>
    ''' Appends each received fragment to _InMess and handles every complete reply in it, in arrival
    ''' order.
    ''' </summary>
    Private Sub TCP_SendOrder_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles TCP_SendOrder.ReceiveData
        Dim InTyp As String = ""
        Dim InInhalt As String = ""
        Dim InEnde As Integer = 0

        Try

            _InMess = _InMess & _receiveData
            Do While _InMess.Length > 0

                ' CompareMethod.Text makes the terminator search case-insensitive.
                InEnde = InStr(_InMess, "\R", CompareMethod.Text)
                If InEnde > 0 Then
                    ' A reply is a 3-character code followed by content up to "\R". For
                    ' "60112#B7\R" (10 characters), InEnde is 9, InTyp is "601" and InInhalt is
                    ' Mid(4, 5), which is "12#B7".
                    InTyp = Mid(_InMess, 1, 3)
                    InInhalt = Mid(_InMess, 4, InEnde - 4)

                    ' Drops the reply together with its two-character terminator. Here Len 10 − 9
                    ' − 1 = 0 leaves the buffer empty; any reply that follows stays for the next
                    ' pass.
                    _InMess = Right(_InMess, Len(_InMess) - InEnde - 1)
                    If cLogLevel.LogORDERS Then Protokoll(vbCrLf & "clsSendOrder.TCP_SendOrder.ReceiveData Antwort vom Server eingetroffen mit Nummer: " & InTyp & "zu verarbeitende Meldung " & InInhalt, False, 0)
                    Select Case InTyp
                        ' On a server error the connection closes and the rows are not touched, so
                        ' rows at 2 are sent again later.
                        Case "100"
                            Protokoll("clsSendOrder.TCP_SendOrder.ReceiveData  Bei der Bearbeitung Ihrer Bestellungen löste der Server einen Fehler aus.", False, 0)
                            TCP_SendOrder.Close()
                        Case "101"
                            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.TCP_SendOrder.ReceiveData  Anfrage wird vom Server verarbeitet. Bitte haben Sie einen Moment Geduld...", False, 0)
                        Case "601"
                            ' The listed rows are confirmed (status 3, or 4 in demo mode) and the
                            ' connection is closed; the Start loop reconnects before the next
                            ' send.
                            UpdateOrder(InInhalt, True, False)
                            TCP_SendOrder.Close()
                            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.TCP_SendOrder.ReceiveData  Bestellungen sind OKAY ", False, 0)
                        Case "698"
                            ' The rows were sent twice, so the listed rows, separated by "*", are
                            ' deleted instead of updated.
                            UpdateOrder(InInhalt, False, True)
                            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.TCP_SendOrder.ReceiveData    Bestellungen wurden  d o p p e l t  gesendet ", False, 0)

                        Case "697"
                            MsgBox("In der letzten Bestellungen waren unbekannte PLUs enthalten. Ihre PDA-Datenbank ist nicht synchron.", MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Synchronisation notwendig")
                            ' Status 6 takes the rows out of the send query, so they are not sent
                            ' again.
                            UpdateOrder(InInhalt, False)
                            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.TCP_SendOrder.ReceiveData  in der Bestellungen waren  u n b e k a n n t e  P L U s  enthalten " & vbCrLf & InInhalt, False, 0)
                        Case "999"
                            LizenzExit(" Senden von Bestellungen zum Server ")
                            Protokoll(vbCrLf & " Senden von Bestellungen zum Server " & Now & " misslungen wegen fehlender Lizenzen " & vbCrLf, False, 0)

                        Case Else
                            If cLogLevel.LogORDERS Then Protokoll("clsSendOrder.TCP_SendOrder.ReceiveData  Serverantwort: unbekannt " & InTyp, False, 0)
                    End Select
                Else
                    ' An incomplete reply waits in _InMess for the next ReceiveData event.
                    Exit Do
                End If
            Loop
            Application.DoEvents()

        Catch ex As Exception
            Protokoll("clsSendOrder PDAORDER " & ex.Message, True, 0)
        End Try
    End Sub
#End Region
End Class
