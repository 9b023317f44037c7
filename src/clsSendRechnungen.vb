''' <summary>
''' Sends one invoice request over TCP, waits for the server's reply and reports the outcome through
''' the Complete event. Start must run first: it binds the owner form, creates the connection object
''' and wires its receive and error handlers. Assigning a non-empty OutgoingData then connects and
''' sends. Incoming text is buffered and split into numbered replies: 653 stores station, table and
''' invoice ID and signals success, 100 signals failure, and both close the connection through
''' Stopp.
''' </summary>
Public Class clsSendRechnungen
    Private _Station As String = ""
    Private _Tisch As String = ""
    Private _RechnungsID As String = ""
    Private _PrintErgebnis As Boolean = False
    Private Structure OutGoing
        Dim Mess As String
        Dim Data() As Byte
        Dim Bytes As Integer
    End Structure
    ''' <summary>
    ''' Outgoing request; its Mess text is what SendperTCP transmits.
    ''' </summary>
    Private g_Out As OutGoing
    Private _Owner As Form
    Private TCP_SendRE As clsTCP

    ''' <summary>
    ''' Receive buffer: text can arrive in chunks and stays here until a full reply ending in the
    ''' two characters \R is present.
    ''' </summary>
    Private szInMess As String = ""
    Private _szDataStream As String
    ''' <summary>
    ''' Set True by Start and by a 653 reply, and set False while a send is pending or after a 100
    ''' or unknown reply.
    ''' </summary>
    Private _bComplete As Boolean = False
    Private Const szErr As String = " ! ! !  FEHLER: SERVER-RECHNUNG "
    Private Const szM As String = " # # # SERVER-RECHNUNG "
    Private WaitTimerClose As System.Windows.Forms.Timer
    Private Delegate Sub Complete_DelegateObject(ByVal bComplete As Boolean)
    Public Event Complete(ByVal sender As Object, ByVal bComplete As Boolean)

    ''' <summary>
    ''' Raises Complete on the owner form's thread. When called from another thread, Invoke
    ''' re-enters this method on the UI thread, so handlers can touch controls. _Owner is set in
    ''' Start, which must come before any call.
    ''' </summary>
    Private Sub Sub_Complete(ByVal bComplete As Boolean)
        If _Owner.InvokeRequired Then
            Dim d As New Complete_DelegateObject(AddressOf Sub_Complete)
            _Owner.Invoke(d, New Object() {bComplete})
        Else
            RaiseEvent Complete(Me, bComplete)
        End If
    End Sub

    Public ReadOnly Property IsCompleted() As Boolean
        Get
            IsCompleted = _bComplete
        End Get
    End Property

    Public ReadOnly Property Station() As String
        Get
            Station = _Station
        End Get
    End Property

    Public ReadOnly Property Tisch() As String
        Get
            Tisch = _Tisch
        End Get
    End Property

    Public ReadOnly Property RechnungsID() As String
        Get
            RechnungsID = _RechnungsID
        End Get
    End Property

    Public Property OutgoingData() As String
        Get
            OutgoingData = g_Out.Mess
        End Get
        Set(ByVal Value As String)
            g_Out.Mess = Value
            ' An empty string is only stored. A non-empty one clears the completion flag and sends
            ' at once, so the caller then waits for Complete. Without a prior Start, TCP_SendRE is
            ' Nothing and SendperTCP's outer Catch logs the failure.
            If Len(g_Out.Mess) > 0 Then
                _bComplete = False
                SendperTCP()
            End If
        End Set
    End Property

    Public Sub Start(ByVal Owner As Form)
        Try
            _Owner = Owner
            TCP_SendRE = New clsTCP
            AddHandler TCP_SendRE.ReceiveData, AddressOf TCPReceiveData
            AddHandler TCP_SendRE.Exception, AddressOf TCPError
            ' True here means idle and ready, not that an invoice was settled.
            _bComplete = True
        Catch ex As Exception
            Protokoll("  ! ! ! F E H L E R   clsSendRechnungen.Start " & ex.Message, False, 0)
        End Try
    End Sub

    Private Sub TCPReceiveData(ByVal sender As Object, ByVal _receiveData As String)
        Dim nEndePos As Integer = 0
        Dim aFelder() As String = Nothing
        Dim sMeldungsNummer As String = ""
        Try
            szInMess += _receiveData

            While (szInMess.Length > 0)
                ' CompareMethod.Text makes the search case-insensitive, so \r also ends a reply.
                ' With no terminator yet, the loop stops and the fragment stays buffered for the
                ' next chunk.
                nEndePos = InStr(szInMess, "\R", CompareMethod.Text)
                If nEndePos <= 0 Then Exit While
                ' Example: buffer "653#S1#T5#R7\Rrest" (length 18) puts the terminator at 13,
                ' gives number "653" and data Mid(4, 9) = "#S1#T5#R7", and leaves Right(18 - 13 -
                ' 1) = "rest" in the buffer.
                sMeldungsNummer = Mid(szInMess, 1, 3)
                _szDataStream = Mid(szInMess, 4, nEndePos - 4)
                szInMess = Right(szInMess, Len(szInMess) - nEndePos - 1)
                If cLogLevel.LogORDERS Then Protokoll(vbNewLine & szM & "Antwort vom Server eingetroffen mit Nummer: " & sMeldungsNummer & vbNewLine & "zu verarbeitende Meldung " & _szDataStream, False, 0)

                Select Case (sMeldungsNummer)
                    Case "100"
                        ' The data begins with #, so element 0 is empty. In the example, element 1
                        ' is S1 (station), 2 is T5 (table) and 3 is R7 (invoice ID). Too few
                        ' fields throw, the outer Catch logs, and the loop ends with the rest of
                        ' the buffer kept.
                        aFelder = _szDataStream.Split(Chr(35))
                        _Tisch = UCase(aFelder(2))
                        _Station = UCase(aFelder(1))
                        _bComplete = False
                        Sub_Complete(False)
                        Protokoll(" ! ! !  FEHLER: SERVER-RECHNUNG  1 0 0 - Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus.", False, 0)
                        Stopp()
                    ' Interim reply: only logged. The connection stays open and Complete is not
                    ' raised.
                    Case "101"
                        If cLogLevel.LogORDERS Then
                            Protokoll(" # # # SERVER-RECHNUNG  1 0 1 - Bitte Geduld, die Anfrage nach offenen Bestellungen ist in Arbeit.", False, 0)
                        End If
                    Case "653"
                        aFelder = _szDataStream.Split(Chr(35))
                        _RechnungsID = UCase(aFelder(3))
                        _Tisch = UCase(aFelder(2))
                        _Station = UCase(aFelder(1))
                        _bComplete = True
                        Sub_Complete(True)
                        If cLogLevel.LogORDERS Then
                            Protokoll(" # # # SERVER-RECHNUNG  6 5 3 - Die Abrechnung ist erfolgt.", False, 0)
                        End If
                        ' Closes after the final reply. Assigning OutgoingData again runs
                        ' SendperTCP, which starts and connects anew.
                        Stopp()
                    ' Unknown numbers mark the request incomplete but neither raise Complete nor
                    ' close the connection.
                    Case Else
                        Protokoll(" ! ! !  FEHLER: SERVER-RECHNUNG Serverantwort: unbekannt " & sMeldungsNummer, False, 0)
                        _bComplete = False
                End Select
            End While
        Catch exA As Exception
            Protokoll(" ! ! !  FEHLER :  ! ! !  FEHLER: SERVER-RECHNUNG " & exA.Message, False, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Errors reported by the connection object are only logged, and no Complete event follows.
    ''' </summary>
    Private Sub TCPError(ByVal sender As Object, ByVal _ex As System.Exception)
        Protokoll("! ! !  TCP-Fehler beim Senden der Rechnungen " & _ex.Message, False, 0)
    End Sub

    ''' <summary>
    ''' Connects to Server.Name and Server.Port and sends the message with the argument "A". A
    ''' failed connect logs and returns without raising Complete, so callers get no event in that
    ''' case.
    ''' </summary>
    Private Sub SendperTCP()

        Dim bSocketException As Boolean = False

        Try

            ' In sync-test mode this assignment overwrites Server.Name itself, so the change
            ' persists beyond this call.
            If bActiveSyncTest = True Then Server.Name = TestServerIP
            With TCP_SendRE
                .LineMode = False
                .Start(_Owner)
                Try
                    .Connect(Server.Name, Server.Port)
                Catch ex As Exception

                    Protokoll(" ! ! ! StartTCPControl: Verbindung zum Router kann " & _
                             " n i c h " & _
                             " t  hergestellt werden  " & Now, False, 0)
                    Return
                End Try

                If cLogLevel.LogORDERS Then
                    Protokoll("StartTCPControl  gestartet und erste Verbindungs-Überprüfung von TCP_SendOrder ergibt: " & .IsConnected(), False, 0)
                End If
                If .IsConnected() Then
                    Try
                        .Send(g_Out.Mess, "A")
                    Catch SockEx As System.Net.Sockets.SocketException
                        Protokoll(" ! ! ! StartTCPControl : SocketException bei der Verbindungs-Anfrage an den Server " & _
                                 SockEx.Message, False, 0)
                        bSocketException = True
                    End Try

                    ' A SocketException on the first send triggers exactly one reconnect and
                    ' resend. DoEvents first lets pending window messages run.
                    If bSocketException Then
                        System.Windows.Forms.Application.DoEvents()
                        Try
                            Protokoll("   StartTCPControl: Verbindung zum Router soll erneut hergestellt werden " & Server.Name & " an Port " & Server.Port, False, 0)
                            .Connect(Server.Name, Server.Port)
                        Catch ex As Exception

                            Protokoll(" ! ! ! StartTCPControl: Verbindung zum Router kann " & _
                                     " n i c h " & _
                                     " t  hergestellt werden  " & Now, False, 0)

                            Return
                        End Try

                        Try
                            Protokoll(" StartTCPControl VerbindungsAnfrage an das PDA-Server-Programm wird nun " & _
                                      "erneut gestellt - doch vorher nochmal Connection prüfen " & .IsConnected(), False, 0)
                            .Send(g_Out.Mess, "A")
                        Catch SockErr As System.Net.Sockets.SocketException
                            Protokoll("StartTCPControl SocketException bei der Verbindungs-Anfrage an den Server " & _
                                     SockErr.Message, False, 0)
                        End Try
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Else
                    ' This branch reconnects once and sends the message if that connection stands.
                    Protokoll("   ! ! ! StartTCPControl: Verbindung zum Router besteht, aber PDA-Server nicht erreichbar " & _
                             "=> Daten können nicht gesendet werden => erneuter Versuch", False, 0)
                    Try
                        Protokoll("   StartTCPControl: Verbindung zum Router soll erneut hergestellt werden " & Server.Name & " an Port " & Server.Port, False, 0)
                        .Connect(Server.Name, Server.Port)
                    Catch ex As Exception

                        Protokoll(" ! ! ! StartTCPControl: Verbindung zum Router kann " & _
                                 " n i c h " & _
                                 " t  hergestellt werden  " & Now, False, 0)

                        Return
                    End Try
                    If .IsConnected() Then .Send(g_Out.Mess, "A")

                End If

            End With
        Catch ex2 As Exception
            Protokoll("! ! ! StartTCPControl " & ex2.Message, False, 0)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Closes the connection. It is called after reply 100 or 653 and is public for callers. Close
    ''' errors are logged, not rethrown.
    ''' </summary>
    Public Sub Stopp()
        Try
            TCP_SendRE.Close()
        Catch ex As Exception
            Protokoll(" ! ! ! STOP TCP_SendRE " & ex.Message, False, 0)
        End Try
    End Sub
End Class
