' Wraps one TCP client socket for a Windows Forms program and reports everything as events
' marshalled onto the owner form's thread, so Start must set that form first. Connect probes the
' server, connects a blocking socket and starts an asynchronous receive loop. In that loop
' ReceiveCallBack decodes each chunk, splits it at EOLChar in line mode, raises ReceiveData for
' each piece and re-arms itself. Send, IsConnected and Close share one Shared lock around the
' socket. Loss of the link is reported through Connected(False) and errors through the Exception
' event.
Imports System
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.ComponentModel

Public Class clsTCP
    Inherits System.ComponentModel.Component


#Region " Windows Component Designer generated code "

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Windows.Forms class composition support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'Note: The Component Designer requires the following procedure
    'It can be modified using the Component Designer.  Do not modify
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    ''' <summary>
    ''' Both lock objects are Shared, so every instance uses the same locks. _propertySyncObj guards
    ''' the properties. _socketSyncObj serializes Poll, Available, Send and Close across all
    ''' instances.
    ''' </summary>
    Private Shared _propertySyncObj As New ArrayList
    Private Shared _socketSyncObj As New ArrayList
    ''' <summary>
    ''' Nothing before Connect, after a failed connect and after Close; IsConnected treats Nothing
    ''' as not connected.
    ''' </summary>
    Private _mySocket As Socket
    ''' <summary>
    ''' Size of each receive buffer. The first buffer takes the value at Connect, and each later
    ''' re-arm takes the current PacketSize.
    ''' </summary>
    Private _packetSize As Integer = 4096
    Private _lineMode As Boolean = True
    Private _eolChar As Char = vbLf
    ''' <summary>
    ''' Used only when Send gets "A"; received bytes are decoded with Encoding.Default instead.
    ''' </summary>
    Private _ascii As New ASCIIEncoding
    Private _ownerForm As System.Windows.Forms.Form

    Public Event ReceiveData(ByVal sender As Object, ByVal _receiveData As String)
    Private Delegate Sub RaiseReceive_DelegateObject(ByVal _receiveData As String)
    ''' <summary>
    ''' Off the form's thread it calls itself again on that thread through Invoke, which waits for
    ''' the handlers. ReceiveCallBack therefore re-arms only after every handler of a chunk has
    ''' returned. There is no Try here, so a failing handler reaches ReceiveCallBack's outer catch.
    ''' </summary>
    Private Sub Sub_RaiseReceive(ByVal _receiveData As String)
        'Called by Event-Thread from "ReceiveCallBack"

        If _ownerForm.InvokeRequired Then
            _ownerForm.Invoke(New RaiseReceive_DelegateObject(AddressOf Sub_RaiseReceive), New Object() {_receiveData})
        Else
            RaiseEvent ReceiveData(Me, _receiveData)
        End If
    End Sub

    Public Event Connected(ByVal sender As Object, ByVal _connected As Boolean)
    Private Delegate Sub RaiseConnectedEvent_DelegateObject(ByVal _connected As Boolean)
    ''' <summary>
    ''' Same marshalling as Sub_RaiseReceive, but every failure, including a missing owner form
    ''' before Start, is swallowed and the event is dropped.
    ''' </summary>
    Private Sub Sub_RaiseConnected(ByVal _connected As Boolean)
        Try
            If _ownerForm.InvokeRequired Then
                _ownerForm.Invoke(New RaiseConnectedEvent_DelegateObject(AddressOf Sub_RaiseConnected), New Object() {_connected})
            Else
                RaiseEvent Connected(Me, _connected)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Event Exception(ByVal sender As Object, ByVal _ex As Exception)
    Private Delegate Sub RaiseExceptionEvent_DelegateObject(ByVal _ex As Exception)
    Private Sub Sub_RaiseException(ByVal _ex As Exception)
        Try
            If _ownerForm.InvokeRequired Then
                If _ownerForm Is Nothing Then
                Else
                    'Called by Event-Thread from "ReceiveCallBack"
                    _ownerForm.Invoke(New RaiseExceptionEvent_DelegateObject(AddressOf Sub_RaiseException), New Object() {_ex})
                End If
            Else
                RaiseEvent Exception(Me, _ex)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the form that all events are raised on; call it before Connect.
    ''' </summary>
    Public Sub Start(ByVal Owner As System.Windows.Forms.Form)
        _ownerForm = Owner
    End Sub

    ''' <summary>
    ''' If the address does not parse, the Exception event is raised and no connection is tried.
    ''' Failures from the inner Connect are only logged and never thrown to the caller; a failed
    ''' connection raises Connected(False).
    ''' </summary>
    Public Sub Connect(ByVal HostIP As String, ByVal port As Integer)
        Dim ipAddr As System.Net.IPAddress = Nothing

        Try
            ipAddr = System.Net.IPAddress.Parse(HostIP)
        Catch ex As Exception
            Call Sub_RaiseException(New Exception(" ! ! ! (1) PDA-Server ist unter der ungültigen IP-Addresse " & HostIP & " nicht erreichbar", ex))
        End Try

        ' A parse failure has already raised Exception and left ipAddr Nothing, so nothing more
        ' happens.
        Try
            If ipAddr Is Nothing Then
            Else
                Me.Connect(ipAddr, port)
            End If
        Catch ex As Exception
            ' Failures from the inner overloads stop here, logged with the time and not rethrown.
            GlobaleVars.Protokoll("CONNECT-Versuch Me.Connect für clsTCP gescheitert " & Now(), False, 0)
        End Try

    End Sub

    Public Sub Connect(ByVal serverAddress As System.Net.IPAddress, ByVal port As Integer)
        Dim endPoint As New System.Net.IPEndPoint(serverAddress, port)

        Try
            Me.Connect(endPoint)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' A throwaway non-blocking socket probes the endpoint for at most 1000 ms. The real socket
    ''' connects with a blocking call only if that probe succeeds. If the probe times out or the
    ''' connect fails with a socket error, the socket is released and Connected(False) is raised.
    ''' </summary>
    Public Sub Connect(ByVal endPoint As System.Net.IPEndPoint)

        ' Start time for the log line and for the 6000 ms slow-network warning.
        Dim nStartTicks As Long = Environment.TickCount

        Me._mySocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim _probeSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

        Try
            _probeSocket.Blocking = False
            Dim result As IAsyncResult = _probeSocket.BeginConnect(endPoint, Nothing, _probeSocket)
            ' True only means the probe's connect finished within 1000 ms. A quick refusal also
            ' finishes, and the real connect below then fails with a SocketException.
            Dim success As Boolean = result.AsyncWaitHandle.WaitOne(1000, False)
            _probeSocket.Close()

            If success Then
                ' Blocking connect; if the server refuses, the SocketException branch closes the
                ' socket and raises Connected(False).
                _mySocket.Connect(endPoint)
                If cLogLevel.LogWLAN Then Protokoll("nach dem mySocket.connect " & (Environment.TickCount - nStartTicks).ToString & "  ms  das Ergebnis ist " & success, False, 0)
            Else
                Me._mySocket.Close()
                Me._mySocket = Nothing
                Call Sub_RaiseConnected(False)
                Exit Sub
            End If

            ' Measured from before the probe: a 900 ms probe plus a 5200 ms connect gives 6100 ms
            ' and shows the box. MsgBox blocks this thread until answered, and the answer is not
            ' used.
            If Environment.TickCount - nStartTicks > 6000 Then
                MsgBox("Ihr Netzwerk ist sehr langsam und/oder der PDA-Server ist unter der IP  " & endPoint.Address.ToString & "  nicht erreichbar.", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Netzwerk-Verbindung")
                Call Protokoll("Ihr Netzwerk ist sehr langsam und/oder der PDA-Server ist unter der IP  " & endPoint.Address.ToString & "  nicht erreichbar. Verb.zeit betrug " & (Environment.TickCount - nStartTicks).ToString & " ms", False, 0)
            End If
            ' Right after connecting with no data waiting, Poll is False, so IsConnected reports
            ' True; see its table.
            If Me.IsConnected Then
                Call Sub_RaiseConnected(True)
            End If
        Catch argEx As ArgumentException
            Exit Sub
        Catch toEx As TimeoutException
            Exit Sub
        Catch sockEx As SocketException
            Call Protokoll(Now() & " CONNECT-Versuch  " + "_mySocket.Connect(endPoint) gescheitert " & sockEx.Message, False, 0)
            Me._mySocket.Close()
            Me._mySocket = Nothing
            Call Sub_RaiseConnected(False)
            Exit Sub
        Catch dEx As ObjectDisposedException
            Exit Sub
        Catch ex As Exception

            Call Protokoll(Now() & " CONNECT-Versuch  " + "_mySocket.Connect(endPoint) gescheitert " & ex.Message, False, 0)
            ' The only failure thrown from this overload before receiving starts; the string
            ' overload catches and logs it.
            Throw New Exception("Kann keine Verbindung herstellen mit dem PDA-Server unter der Adresse " & endPoint.Address.ToString, ex)
        End Try

        ' The buffer is also passed as the state, so ReceiveCallBack gets it back from AsyncState.
        Dim dataByte(_packetSize - 1) As Byte

        Try
            Me._mySocket.BeginReceive(dataByte, 0, dataByte.Length, SocketFlags.None, AddressOf Me.ReceiveCallBack, dataByte)
        Catch ex As Exception
            Throw New Exception("! ! ! Fehler beim Daten-Empfang vom PDA-Server ", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Combines Poll with a one-microsecond timeout and Available. A missing socket, or any
    ''' exception, gives False.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Dim returnVal As Boolean = False

        Try

            If Me._mySocket Is Nothing Then
                Return returnVal
            End If

            ' The lock is taken twice, and Close can clear _mySocket in between, so each block
            ' checks for Nothing again.
            SyncLock _socketSyncObj
                Try
                    If _mySocket IsNot Nothing Then
                        returnVal = _mySocket.Poll(1, SelectMode.SelectRead)
                    End If
                Catch ex As SocketException

                    Call Protokoll(" ! ! ! clsTCP SocketException: IsConnected nach Status-Bestimmung des Sockets (Poll) " + ex.Message & "   " & Now(), False, 0)
                    Return returnVal
                Catch ex As Exception
                    Call Protokoll(" ! ! !   clsTCP: IsConnected  nach nach Status-Bestimmung des Sockets (Poll) " + ex.Message & "   " & Now(), False, 0)
                    Return returnVal
                End Try
            End SyncLock

            If Me._mySocket Is Nothing Then
                Return returnVal
            End If

            Dim nAvailable As Integer
            SyncLock _socketSyncObj
                If _mySocket IsNot Nothing Then
                    nAvailable = Me._mySocket.Available
                End If
            End SyncLock

            ' Poll reads True both when data waits and when the peer has closed, and Available
            ' tells these apart. With Poll True and 0 bytes the result is False (peer closed).
            ' With Poll True and 12 bytes it is True, and with Poll False it is True.
            If returnVal And nAvailable = 0 Then
                returnVal = False
            Else
                returnVal = True
            End If

        Catch sock As SocketException
            Call Protokoll(" ! ! ! clsTCP SocketException in IsConnected " + sock.Message & "   " & Now(), False, 0)
            returnVal = False
        Catch ex As Exception
            Call Protokoll(" ! ! ! clsTCP: Exception in IsConnected  " + ex.Message & "   " & Now(), False, 0)
            returnVal = False
        Finally
            ' Makes returnVal the result on every path; the early Returns above all carry False.
            IsConnected = returnVal
        End Try


    End Function

    Public Sub Send(ByVal data As String, _
    Optional ByVal encodeMethod As String = "A")

        ' A closed peer raises Connected(False) instead of sending.
        If Not Me.IsConnected Then
            Call Sub_RaiseConnected(False)
            Exit Sub
        End If

        Dim buffer() As Byte

        ' Any value other than "A" selects the system default code page, the same one used to
        ' decode received data.
        If encodeMethod = "A" Then
            buffer = _ascii.GetBytes(data)
        Else
            buffer = System.Text.Encoding.Default.GetBytes(data)
        End If

        SyncLock _socketSyncObj
            ' The shared lock keeps a send from interleaving with Poll, Available or Close. Send
            ' errors are not caught here and reach the caller.
            Me._mySocket.Send(buffer, buffer.Length, SocketFlags.None) '  nur hier auftreten  SocketException (0x00002746): Eine Verbindung wurde vom Remotehost aktiv abgelehnt.
        End SyncLock

    End Sub

    ''' <summary>
    ''' Closes the socket whenever there is one, also after the remote side closed it; only a
    ''' connected socket is shut down first. Socket errors are swallowed. After the field is
    ''' cleared, IsConnected returns False, so Connected(False) is raised, outside the lock: its
    ''' handlers run on the form's thread, which may be waiting for that lock in Send.
    ''' </summary>
    Public Sub Close()

        Try
            If Me._mySocket IsNot Nothing Then
                SyncLock _socketSyncObj

                    If Me._mySocket IsNot Nothing Then
                        If Me._mySocket.Connected Then Me._mySocket.Shutdown(SocketShutdown.Both)
                        Me._mySocket.Close()
                        Me._mySocket = Nothing
                    End If

                End SyncLock
                If Not IsConnected() Then
                    Call Sub_RaiseConnected(False)
                End If
            End If
        Catch sock As SocketException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a pool thread for each completed receive. When reading the state or EndReceive
    ''' fails, it raises Exception, raises Connected(False) if the link is down, and returns without
    ''' re-arming, which ends the loop.
    ''' </summary>
    Private Sub ReceiveCallBack(ByVal ar As IAsyncResult)
        Dim readBytes As Integer = 0
        Dim buffer As Byte() = Nothing

        Try
            Try
                buffer = CType(ar.AsyncState, Byte())
            Catch ex As Exception
                Call Sub_RaiseException(ex)
                If Not IsConnected() Then
                    Call Sub_RaiseConnected(False)
                End If
                Exit Sub
            End Try

            Try
                ' Returns 0 when the peer closed. No data is then raised, and the IsConnected
                ' check below ends the loop.
                readBytes = Me._mySocket.EndReceive(ar)
            Catch ex As Exception
                Call Sub_RaiseException(ex)
                If Not IsConnected() Then
                    Call Sub_RaiseConnected(False)
                End If
                Exit Sub
            End Try

            If readBytes > 0 Then
                ReDim Preserve buffer(readBytes - 1)
                Dim data As String = System.Text.Encoding.Default.GetString(buffer, 0, readBytes)

                If Me._lineMode Then
                    Dim chars() As Char = {Me.EOLChar}
                    ' Split keeps the text after the last separator: "A\nB\n" raises "A\n", "B\n"
                    ' and an empty string, while "A\nB" raises "A\n" and "B". A line cut across
                    ' two chunks arrives in two ReceiveData calls, so handlers must join the
                    ' pieces themselves.
                    Dim dataGroups() As String = data.Split(chars)
                    Dim i As Integer

                    For i = 0 To dataGroups.Length - 1
                        If i = dataGroups.Length - 1 Then
                            Call Sub_RaiseReceive(dataGroups(i))
                        Else
                            Call Sub_RaiseReceive(dataGroups(i) & Me.EOLChar)
                        End If

                    Next

                Else
                    Call Sub_RaiseReceive(data)
                End If

            End If

            ' Checked after raising, so the last data before a close is still delivered.
            If Not Me.IsConnected Then
                Call Sub_RaiseConnected(False)
                Exit Sub
            End If

            'noch nicht ganz Thread-sicher, da ein Reconnect im laufenden Betrieb nicht zugelassen wird
            ReDim buffer(PacketSize - 1)

            Try
                ' A new array of the current PacketSize is passed as the state, so only one
                ' receive is pending at a time.
                Me._mySocket.BeginReceive(buffer, 0, buffer.Length, SocketFlags.None, AddressOf Me.ReceiveCallBack, buffer)
            Catch ex As Exception
                Call Sub_RaiseException(ex)
                If Not IsConnected() Then
                    Call Sub_RaiseConnected(False)
                End If
            End Try

        Catch ex As Exception
            ' Any other failure, such as a ReceiveData handler throwing through Invoke, raises
            ' Exception and closes the socket. Close can raise Connected(False) a second time.
            Call Sub_RaiseException(ex)
            If Not IsConnected() Then
                Call Sub_RaiseConnected(False)
            End If
            Close()
        End Try

    End Sub

    Public Shared Sub AcceptCallback(ByVal ar As IAsyncResult)


    End Sub

    ''' <summary>
    ''' ReceiveCallBack reads this through the property on the receive thread, so a change applies
    ''' from the next chunk.
    ''' </summary>
    Public Property EOLChar() As Char
        Get
            SyncLock _propertySyncObj
                Return Me._eolChar
            End SyncLock
        End Get
        Set(ByVal Value As Char)
            SyncLock _propertySyncObj
                Me._eolChar = Value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' When False, each chunk goes out whole in one ReceiveData call.
    ''' </summary>
    Public Property LineMode() As Boolean
        Get
            SyncLock _propertySyncObj
                Return Me._lineMode
            End SyncLock
        End Get
        Set(ByVal Value As Boolean)
            SyncLock _propertySyncObj
                Me._lineMode = Value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' For example, 4096 gives buffer indices 0 to 4095; a change while connected applies from the
    ''' next re-arm.
    ''' </summary>
    Public Property PacketSize() As Integer
        Get
            SyncLock _propertySyncObj
                Return Me._packetSize
            End SyncLock
        End Get
        Set(ByVal Value As Integer)
            SyncLock _propertySyncObj
                Me._packetSize = Value
            End SyncLock
        End Set
    End Property
End Class
