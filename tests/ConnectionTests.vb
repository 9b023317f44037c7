Imports System.Reflection

''' <summary>Connection status, battery warning, sync with the register and logout, against the PDA server stand-in.</summary>
Public Class ConnectionTests
    ''' <summary>
    ''' Host name of the test machine; the assertions below look for it in the lines the test server
    ''' receives, such as the '200~' line, the '300' line and the '650' load request.
    ''' </summary>
    Private Shared ReadOnly M As String = Net.Dns.GetHostName()

    ''' <summary>The connection flag and the server picture both show the given state.</summary>
    Private Shared Function ServerShows(ByVal pB As PictureBox, ByVal ok As Boolean) As Boolean
        ' True only when the connection flag equals ok and the picture box holds the very image
        ' object at index 1 of the image array for ok, index 0 otherwise; Is compares references,
        ' so an equal-looking copy of the image would not count.
        Return GlobaleVars.WLAN.PDAServer_KomplettOkay = ok AndAlso pB.Image Is GlobaleVars.aPDAServerImages(If(ok, 1, 0))
    End Function

    Private Shared Function Rows(ByVal sql As String) As DataRowCollection
        ' Queries go through the program's own database object, so the assertions read exactly
        ' what the sync wrote.
        Return GlobaleVars.DB.ExecSQL(sql, "test").Rows
    End Function

    <Fact>
    Public Sub StatusTurnsOkWithServerAndNotOkWhenItStops()
        ' The server is disposed twice in this test: once inside the body to make it vanish, then
        ' again by the Using block at the end.
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            RunProgram(Sub(main)
                           ' The flag and picture turn OK some time after start, so this waits up
                           ' to 20 s; the message text appears only if the wait runs out.
                           Assert.True(WaitFor(Function() ServerShows(main.pBServer, True), 20), "server picture not OK")
                           ' The server must have received a '200~' line carrying this machine's
                           ' host name followed by another '~'.
                           Assert.True(srv.Received("200~" & M & "~"))
                           Tap(main.pBServer)
                           ' Tapping the picture adds a status text to the messages; Last is the
                           ' newest, which must name the loopback address.
                           Assert.Contains("i s t  erreichbar (127.0.0.1)", Messages.Last())
                           ' From here nothing listens on the port, so both flag and picture must
                           ' fall back to the not-OK state within the next 20 s.
                           srv.Dispose()
                           Assert.True(WaitFor(Function() ServerShows(main.pBServer, False), 20), "server picture still OK")
                           Tap(main.pBServer)
                           Assert.Contains("n i c h t", Messages.Last())
                           ' The sync dialog shows it too and offers no connect.
                           WhileShown(Of frmSync)(Sub() Tap(main.pBSynchron),
                                                  Sub(f)
                                                      ' The label is filled after the dialog opens; the
                                                      ' wait's result is ignored because the StartsWith
                                                      ' below fails on an empty label anyway.
                                                      WaitFor(Function() f.lblStatSync3.Text <> "", 3)
                                                      Assert.StartsWith("(3) K e i n e", f.lblStatSync3.Text)
                                                      ' With no connection the connect button stays
                                                      ' disabled, so no sync can be started from the
                                                      ' dialog.
                                                      Assert.False(f.cmdConnect.Enabled)
                                                  End Sub)
                           ' The check stops with its component.
                           WLAN.Dispose()
                           ' Disposing the WLAN component must switch its check timer off as well.
                           Assert.False(WLAN.CheckTimer.Enabled)
                       End Sub)
            ' Checked after the program has ended: no message of the whole run may mention 'Akku',
            ' the counterpart of the low-battery test below, which sets a battery level in the
            ' environment.
            Assert.DoesNotContain(Messages, Function(x) x.Contains("Akku"))
        End Using
    End Sub

    <Fact>
    Public Sub LowBatteryShowsWarning()
        ' The level is put in the process environment before the program starts, so it is in place
        ' when the program runs.
        Environment.SetEnvironmentVariable("ZENVAVIO_BATTERY", "25")
        Try
            ' No server is started on port 13999 here; the warning does not depend on one.
            FreshFolder(Konfig(13999))
            RunProgram(Sub(main) Assert.True(WaitFor(Function() Messages.Any(Function(x) x.Contains("A C H T U N G")), 15), "no battery warning"))
        Finally
            ' Setting the variable to Nothing removes it from the process environment; the Finally
            ' does this even after a failed assertion, so later tests in the same process start
            ' without a battery level.
            Environment.SetEnvironmentVariable("ZENVAVIO_BATTERY", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SyncFillsTablesAndSettingsThenStaffLogsIn()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            RunProgram(Sub(main)
                           ' The sync is started only once the connection flag is up, so it is not
                           ' tried against a server still being reached.
                           Assert.True(WaitFor(Function() GlobaleVars.WLAN.PDAServer_KomplettOkay, 20))
                           Sync(main)
                           Assert.StartsWith("Die Synchronisation wurde erfolgreich beendet.", Messages.Last())
                           Dim anna = Rows("SELECT Name, RK, RS, RTZ, RR FROM personal WHERE PIN = '2222'")(0)
                           ' CStr turns the boolean rights into 'True'/'False', so the expected
                           ' array reads as text; for PIN 2222 only RK is set.
                           Assert.Equal({"Anna", "True", "False", "False", "False"}, anna.ItemArray.Select(Function(x) CStr(x)).ToArray())
                           Assert.Equal(3L, CLng(Rows("SELECT COUNT(*) FROM personal")(0)(0)))
                           Assert.Equal("Terrasse", Rows("SELECT StationName FROM stationen WHERE StationID = 2")(0)(0))
                           Assert.Equal(8L, CLng(Rows("SELECT COUNT(*) FROM stationsdetails")(0)(0)))
                           Assert.Equal("480", CStr(Rows("SELECT Oben FROM stationsdetails WHERE TischName = 'T5'")(0)(0)))
                           ' Dishes with a price (free-price items are not in the list), side dish and mandatory side dish.
                           Assert.Equal(15L, CLng(Rows("SELECT COUNT(*) FROM gerichte")(0)(0)))
                           Dim steak = Rows("SELECT ArtikelBeilage, ArtikelOption, BeilagenZwang FROM gerichte WHERE PLU = '202'")(0)
                           ' Side dishes arrive as PLUs joined by '|', options as texts joined by
                           ' '|', and the mandatory-side-dish flag as a boolean, here for PLU 202.
                           Assert.Equal({"501|502|503|504", "blutig|medium|durch", "True"}, steak.ItemArray.Select(Function(x) CStr(x)).ToArray())
                           Assert.Equal("Schnell", Rows("SELECT GroupName FROM shortcutgroup WHERE GroupNumber = 1")(0)(0))
                           Assert.Equal("403", Rows("SELECT PLU FROM shortcut WHERE GroupNumber = 0 AND Number = 2")(0)(0))
                           Assert.Equal("ohne Zwiebeln", Rows("SELECT LangText FROM TextButton WHERE KurzText = 'o.Zw.'")(0)(0))
                           Assert.Equal(3L, CLng(Rows("SELECT COUNT(*) FROM TextButton")(0)(0)))
                           Assert.Equal("Nachspeise", Rows("SELECT Name FROM Speisefolge WHERE Sort = 3")(0)(0))
                           ' No staff-sync line in the log may contain the PIN in quotes, so PINs
                           ' received by the sync do not end up in the log file.
                           Assert.DoesNotContain(File.ReadAllLines(Path.Combine(AppDir, "PDA.log")), Function(l) l.StartsWith("Sync Synchron_Personal") AndAlso l.Contains("'2222'"))
                           Assert.Equal(3L, CLng(Rows("SELECT COUNT(*) FROM Speisefolge")(0)(0)))
                           Dim ini = File.ReadAllText(Path.Combine(AppDir, "KonfigPDA.ini"))
                           ' The sync also writes settings into the ini file as key{#}value pairs;
                           ' the expected port is the test server's own.
                           For Each s In {"WAHLPRINTERRE{#}True", "USESFOLGE{#}True", "CARDVIEW{#}True", "DEBITORVIEW{#}True", "COUNTGUEST{#}True", "PORT{#}" & srv.Port}
                               Assert.Contains(s, ini)
                           Next
                           ' A PIN of the stand-in's staff logs in; the station screen shows the server reachable.
                           Login(main, "2222", Sub(station)
                                                   ' The logged-in name comes from the staff row the
                                                   ' sync just stored, which shows the login reads the
                                                   ' synced table.
                                                   Assert.Equal("Anna", GlobaleVars.g_Kasse.PersonalName)
                                                   ' The station screen has a server picture of its
                                                   ' own, which must reach the same OK state as the
                                                   ' main one within 10 s.
                                                   Assert.True(WaitFor(Function() ServerShows(station.pBServer, True), 10), "station picture")
                                               End Sub)
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SyncWithServerStoppedSaysItCannotConnect()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            RunProgram(Sub(main)
                           Assert.True(WaitFor(Function() GlobaleVars.WLAN.PDAServer_KomplettOkay, 20))
                           Dim status As New List(Of String)
                           ' status collects every text the label takes while the dialog runs,
                           ' since later texts can overwrite the failure text before the dialog
                           ' closes.
                           WhileShown(Of frmSync)(Sub() Tap(main.pBSynchron),
                                                  Sub(f)
                                                      ' The button turns enabled once the dialog has found
                                                      ' the server, so this wait confirms it is reachable
                                                      ' before it is stopped.
                                                      Assert.True(WaitFor(Function() f.cmdConnect.Enabled, 5))
                                                      ' The handler is attached before the stop and the
                                                      ' click, so no status text of the failed attempt is
                                                      ' missed.
                                                      AddHandler f.lStatus.TextChanged, Sub() status.Add(f.lStatus.Text)
                                                      ' Stopping the server between the enabled button and
                                                      ' the click makes the connection attempt itself
                                                      ' fail.
                                                      srv.Dispose()
                                                      f.cmdConnect.PerformClick()
                                                      ' PerformClick returns after the click handler has
                                                      ' run, and by then the dialog must have set its
                                                      ' result to No.
                                                      Assert.Equal(DialogResult.No, f.DialogResult)
                                                  End Sub)
                           ' The trailing ' ... ' belongs to the expected text, since Contains on
                           ' a list needs an exact element match.
                           Assert.Contains("Keine Verbindung zur Hauptkasse möglich ... ", status)
                           Assert.Contains("konnte sich nicht mit der Hauptkasse synchronisieren", Messages.Last())
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ExitPictureSendsLogout()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            RunProgram(Sub(main)
                           ' Waits for the program's first '200~' line, so the exit comes after it
                           ' has connected.
                           Assert.True(srv.Received("200~"))
                           Tap(main.pBExit)
                           ' Closing may dispose the main form or just hide it; either state
                           ' passes.
                           Assert.True(main.IsDisposed OrElse Not main.Visible)
                       End Sub)
            ' Checked after RunProgram returns: the '300' line directly followed by the host name,
            ' with no separator, must arrive within 5 s.
            Assert.True(srv.Received("300" & M, 5), "no logout")
            ' The server's own log line shows it handled the line as a logout of this host.
            Assert.Contains(srv.Lines(), Function(x) x.Contains("logout of " & M))
        End Using
    End Sub

    ''' <summary>
    ''' What send sends to a server that is not up at the first try and is up at the retry: it comes
    ''' up when the first try reports no connection.
    ''' </summary>
    Private Shared Function SentToRetry(ByVal tcp As clsTCP, ByVal send As Action) As String
        ' Binding to port 0 lets the system choose a free port; stopping the listener straight
        ' away leaves that port closed, so the first connection attempt fails.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim up As Boolean = False
        ' Runs on every Connected event. Only the first failed attempt (ok False while up is
        ' False) reopens the same port and sets up; successes and any later event return at once,
        ' so at most one new listener is started.
        AddHandler tcp.Connected, Sub(s, ok)
                                      If ok OrElse up Then Return
                                      l = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, port)
                                      l.Start()
                                      up = True
                                  End Sub
        Dim old As Integer = Server.Port
        ' The global port is switched to the free one only while send runs and restored in Finally
        ' even if send throws, so other code keeps the configured port.
        Server.Port = port
        Try
            send()
        Finally
            Server.Port = old
        End Try
        ' Without a reported failure up stays False and no listener is open; this assertion ends
        ' the helper before AcceptTcpClient could block.
        Assert.True(up, "the first try did not report its failure")
        Try
            ' Two accepts in this order: the first connection is closed unread, the second is the
            ' one whose data is read.
            l.AcceptTcpClient().Close() ' the probe before each connection
            Using c As Net.Sockets.TcpClient = l.AcceptTcpClient()
                ' Returns an empty string when no bytes arrive within 3 s, so the caller's
                ' assertion fails with a readable value instead of blocking on Read.
                If Not WaitFor(Function() c.Available > 0, 3) Then Return ""
                ' The buffer is sized to what is available at that moment; bytes arriving later
                ' are not read, so the whole message has to be there by then.
                Dim buf(c.Available - 1) As Byte
                c.GetStream().Read(buf, 0, buf.Length)
                Return Text.Encoding.ASCII.GetString(buf)
            End Using
        Finally
            ' Stopping in Finally frees the port even when an accept or read throws.
            l.Stop()
        End Try
    End Function

    <Fact>
    Public Sub TableLoadAndBillReachAServerUpOnlyForTheRetry()
        FreshFolder(Konfig(13999))
        RunProgram(Sub(main)
                       Dim loader As New clsLoadOrders()
                       loader.Start(main) ' the server is not reachable: nothing is sent yet
                       ' StartTCPControl is private, so it is looked up by reflection and invoked
                       ' without arguments inside the helper, after the helper has hooked the
                       ' loader's Connected event.
                       Dim load = GetType(clsLoadOrders).GetMethod("StartTCPControl", BindingFlags.NonPublic Or BindingFlags.Instance)
                       ' The request received at the retry must start with '650', the host name
                       ' and the '{#}' separator; the rest is not checked.
                       Assert.StartsWith("650" & M & "{#}", SentToRetry(loader.Tcp_LoadOrder, Sub() load.Invoke(loader, Nothing)))
                       loader.Stopp()
                       Dim bill As New clsSendRechnungen()
                       bill.Start(main)
                       ' TCP_SendRE is a private field, read by reflection so its Connected event
                       ' can be hooked before anything is sent.
                       Dim tcp = CType(GetType(clsSendRechnungen).GetField("TCP_SendRE", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(bill), clsTCP)
                       ' Setting OutgoingData is what starts the send here; the text, including
                       ' the literal '\R', must reach the retry unchanged.
                       Assert.Equal("652{#}" & M & "{#}1\R", SentToRetry(tcp, Sub() bill.OutgoingData = "652{#}" & M & "{#}1\R"))
                       bill.Stopp()
                   End Sub)
    End Sub

    ''' <summary>
    ''' Replies as the connection hands them to the sync: a reply may come in pieces and several in
    ''' one piece; records are split on CRLF, fields on "|", rights are "Wahr"; 100 and an unknown
    ''' code abort.
    ''' </summary>
    <Fact>
    Public Sub SyncRepliesAreJoinedSplitAndErrorsAbort()
        FreshFolder(Konfig(13999))
        RunProgram(Sub(main)
                       ' TCP_ReceiveData is private; invoking it directly feeds reply pieces to
                       ' the dialog without any server, with Nothing as the first argument.
                       Dim receive = GetType(frmSync).GetMethod("TCP_ReceiveData", BindingFlags.NonPublic Or BindingFlags.Instance)
                       ' Each pass uses a new dialog and ends the same replies with a different
                       ' aborting code, '100' or the unknown '42x'.
                       For Each reply In {"100\R", "42x\R"}
                           Using f As New frmSync()
                               ' The first piece holds one whole 502 staff record, a CRLF and a
                               ' second record cut inside its place field ('Ba'); with no '\R' yet
                               ' the reply is unfinished, so the dialog must have no result.
                               receive.Invoke(f, {Nothing, "502" & "7|Eva|Bar|77|Wahr|Falsch|Falsch|Wahr" & vbCrLf & "8|Tom|Ba"})
                               Assert.Equal(DialogResult.None, f.DialogResult)
                               ' The second piece completes the cut record ('Ba' + 'r' gives
                               ' 'Bar'), ends the 502 reply with '\R', then carries a whole 505
                               ' reply and the aborting reply, all in one piece.
                               receive.Invoke(f, {Nothing, "r|88|Falsch|Wahr|Wahr|Falsch\R505" & "3|Bar|1{#}2{#}3\R" & reply})
                               Assert.Equal(DialogResult.Abort, f.DialogResult)
                           End Using
                       Next
                       ' After both passes the table holds exactly these two records once each,
                       ' 'Wahr' stored as True and 'Falsch' as False; the second shows the joined
                       ' halves as place Bar and PIN 88.
                       Dim p = Rows("SELECT ID, Name, Ort, PIN, RK, RS, RTZ, RR FROM personal ORDER BY ID")
                       Assert.Equal("7 Eva Bar 77 True False False True|8 Tom Bar 88 False True True False",
                                    String.Join("|", p.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray))))
                       Assert.Equal("Bar", Rows("SELECT StationName FROM stationen WHERE StationID = 3")(0)(0))
                       ' A record that cannot be stored aborts too; with no WLAN object the status pictures show nothing.
                       Using f As New frmSync()
                           ' This record has three fields where the records above have eight.
                           receive.Invoke(f, {Nothing, "5029|Ute|Bar\R"})
                           Assert.Equal(DialogResult.Abort, f.DialogResult)
                           Dim w As WLANControl = WLAN
                           ' WLAN is Nothing only around the two taps and is restored in Finally,
                           ' so a throwing tap cannot leave the rest of the run without the
                           ' component; the taps pass if they throw nothing.
                           WLAN = Nothing
                           Try
                               Tap(f.pBServer)
                               Tap(f.pBNetwork)
                           Finally
                               WLAN = w
                           End Try
                       End Using
                   End Sub)
    End Sub
End Class
