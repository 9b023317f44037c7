' Stand-in for the main register's PDA server, which cannot be had here.
' Listener and dispatch: one thread per connection, messages end with the two characters "\R",
' every reply is a 3-character code, text and "\R", sent in one write per request.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module Programm
    ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Sub Main(args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 13000)
        Dim datei = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PdaServer.seed.txt"))
        Laden(datei)
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        l.Start()
        Log("PDA server stand-in listening on 127.0.0.1:" & port & ", data from " & datei)
        Do
            Dim c = l.AcceptTcpClient()
            Dim t As New Thread(Sub() Bedienen(c))
            t.IsBackground = True
            t.Start()
        Loop
    End Sub

    ' Reads until the handheld closes; each complete message is answered at once. An empty
    ' connection (the client's probe) just ends here.
    Sub Bedienen(c As TcpClient)
        Dim rest = ""
        Try
            Using c
                Dim s = c.GetStream()
                Dim buf(4095) As Byte
                Do
                    Dim n = s.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    rest &= Latin1.GetString(buf, 0, n)
                    Dim p = rest.IndexOf("\R", StringComparison.Ordinal)
                    Do While p >= 0
                        Dim msg = Dekodieren(rest.Substring(0, p))
                        rest = rest.Substring(p + 2)
                        Dim zu = False
                        Log("<- " & Kurz(msg))
                        Dim r As String
                        Try
                            r = Antwort(msg, zu)
                        Catch ex As Exception
                            Log("   error: " & ex.Message)
                            r = "100\R"
                        End Try
                        If r <> "" Then
                            Log("-> " & Kurz(r))
                            Dim b = Latin1.GetBytes(r)
                            s.Write(b, 0, b.Length)
                        End If
                        If zu Then Exit Sub
                        p = rest.IndexOf("\R", StringComparison.Ordinal)
                    Loop
                Loop
            End Using
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ' Most requests are ASCII; 600 comes in the handheld's default code page (UTF-8 under Mono).
    Function Dekodieren(s As String) As String
        Try
            Return New UTF8Encoding(False, True).GetString(Latin1.GetBytes(s))
        Catch ex As DecoderFallbackException
            Return s
        End Try
    End Function

    Function Antwort(msg As String, ByRef schliessen As Boolean) As String
        Dim code = If(msg.Length >= 3, msg.Substring(0, 3), msg)
        Dim body = If(msg.Length > 3, msg.Substring(3), "")
        SyncLock Sperre
            Select Case code
                Case "200"
                    Dim f = body.Split("~"c)
                    If f.Length > 2 Then Geraete(f(1)) = f(2)
                    Return "201" & Now.ToString("yyyy-MM-dd HH:mm:ss", Inv) & "\R"
                Case "300"
                    Log("   logout of " & body & If(Geraete.Remove(body), "", " (was not registered)"))
                    schliessen = True
                    Return ""
                Case "500", "551", "554", "553", "555", "558", "557"
                    Return Sync(code)
                Case "600" : Return Bestellen(body)
                Case "650" : Return Liste(body)
                Case "597" : Return Storno(body)
                Case "798"
                    schliessen = True
                    Return NaechsterGang(body)
                Case "800" : Return GastWechsel(body)
                Case "797", "777"
                    Dim f = Split(body, "{#}")
                    If f.Length < 3 Then Return "100\R"
                    If code = "777" AndAlso f.Length > 3 Then Ruf.Remove(Key(Zahl(f(2)), f(3)))
                    Return If(code = "797", "798", "779") & TischStatus(Zahl(f(2))) & "\R"
                Case "652" : Return Rechnung(body)
                Case "697" : Return Teilen(body)
            End Select
        End SyncLock
        Return "100\R"
    End Function

    Public Sub Log(s As String)
        Console.WriteLine(Now.ToString("HH:mm:ss ") & s)
        Console.Out.Flush()
    End Sub

    Function Kurz(s As String) As String
        s = s.Replace(vbCrLf, " // ")
        Return If(s.Length > 300, s.Substring(0, 300) & " ...", s)
    End Function
End Module
