''' <summary>Sending orders to the register (600 and its replies) and the overdue-orders warning.</summary>
Public Class SendTests
    ' Books a dish with the PLU pad: its digits, then OK.
    Private Sub Book(ByVal k As frmKasse, ByVal plu As String)
        ' Each character of the PLU is matched to a button named "cmd" plus that character in
        ' CountPanel, so "401" clicks cmd4, cmd0 and cmd1 in that order. The Enter button then
        ' books the dish.
        For Each c As Char In plu
            CType(k.CountPanel.Controls("cmd" & c), Button).PerformClick()
        Next
        k.cmdEnter.PerformClick()
    End Sub

    ' The rows of a query, fields joined by "|", rows by ";".
    Private Function Rows(ByVal sql As String) As String
        Return String.Join(";", DB.ExecSQL(sql).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)))
    End Function

    ' An order row of table A1 (station Terrasse).
    Private Sub AddOrder(ByVal plu As String, ByVal name As String, ByVal isSending As Integer, ByVal datum As Date, Optional ByVal beilage As String = "")
        ' Writes straight into bestellung, bypassing the order screen, with fixed values: station
        ' 2, table A1, one portion, guest 1 and PersonalID 1. The date is formatted with the
        ' invariant culture so the text does not depend on the machine's culture, and beilage goes
        ' into the Beilage column unchanged.
        DB.ExecSQLNonQuery("INSERT INTO bestellung (PLU, Anzahl, Name, StationID, StationName, Tisch, Preis, Steuersatz, Drucker, ArtikelOption, Beilage, Druck, Datum, Gang, Gast, PersonalID, IsSending) " &
                           "VALUES ('" & plu & "', 1, '" & name & "', 2, 'Terrasse', 'A1', 0, 0, 0, '', '" & beilage & "', 0, '" & datum.ToString("yyyy-M-d H:mm:ss", Globalization.CultureInfo.InvariantCulture) & "', '', 1, 1, " & isSending & ");")
    End Sub

    ''' <summary>
    ''' Books three dishes at A1 through the order screen, adds a side dish to one of them and
    ''' closes the table. It then checks what was sent, and that reopening the table lists the
    ''' orders with the server's prices without making new rows.
    ''' </summary>
    <Fact>
    Public Sub LeftTableSendsItsOrdersAndReopenedTableListsThemWithServerPrices()
        Using srv As New PdaServer()
            ' START_STATION puts the station screen on Terrasse, whose table A1 is used below.
            FreshFolder(Konfig(srv.Port) & "START_STATION{#}Terrasse{#}" & vbCrLf)
            RunProgram(Sub(main)
                           ' Sync and login start only after the program reports the server as
                           ' fully reachable.
                           WaitFor(Function() WLAN.PDAServer_KomplettOkay)
                           Sync(main)
                           Login(main, "1", Sub(st)
                                                OpenTable(st, "A1", Sub(k)
                                                                        Book(k, "401")
                                                                        Book(k, "101")
                                                                        ' A side dish chosen for a dish booked once the first load of the list is over.
                                                                        Dim bw = GetType(frmKasse).GetField("bwLoadOrders", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(k)
                                                                        ' bwLoadOrders is not public, so it is read by
                                                                        ' reflection, and its IsBusy flag is polled until
                                                                        ' the load ends.
                                                                        Assert.True(WaitFor(Function() Not bw.IsBusy))
                                                                        Book(k, "203")
                                                                        ' This is a function, not a stored item, so each
                                                                        ' call looks at the current items of lvwOrder.
                                                                        Dim dish = Function() k.lvwOrder.Items.Cast(Of ListViewItem)().FirstOrDefault(Function(i) i.SubItems(1).Text = "1*Kaesespaetzle")
                                                                        Assert.True(WaitFor(Function() dish() IsNot Nothing))
                                                                        dish().Selected = True
                                                                        ' WhileShown opens the side-dish form with
                                                                        ' cmdBeilage and runs the body while it is shown.
                                                                        ' The body clicks cmd1; the later checks expect a
                                                                        ' Beilagensalat row with PLU 504.
                                                                        WhileShown(Of frmKasseBeilagen)(Sub() k.cmdBeilage.PerformClick(), Sub(b)
                                                                                                                                                b.cmd1.PerformClick()
                                                                                                                                                Tap(b.pBClose)
                                                                                                                                                ' Closing deactivates it (through a window manager, which Xvfb lacks).
                                                                                                                                                GetType(Form).GetMethod("OnDeactivate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {EventArgs.Empty})
                                                                                                                                            End Sub)
                                                                        ' Closing the order screen is the step that sends
                                                                        ' the table's orders.
                                                                        Tap(k.pBClose)
                                                                    End Sub)
                                                ' After closing, A1 has table status 2 in
                                                ' stationsdetails.
                                                Assert.Equal("2", Rows("SELECT TischStatus FROM stationsdetails WHERE TischName = 'A1'"))
                                                Assert.True(srv.Received("600"))
                                                ' The three rows, in booking order 401, 101, 203,
                                                ' must each reach IsSending 3 with SOrderID still 0.
                                                ' The check polls because the change is not in place
                                                ' right after closing.
                                                Assert.True(WaitFor(Function() Rows("SELECT PLU, IsSending, SOrderID FROM bestellung ORDER BY ID") = "401|3|0;101|3|0;203|3|0"))
                                                OpenTable(st, "A1", Sub(k)
                                                                        Dim liste = Function() String.Join(";", k.lvwOrder.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text & "|" & i.SubItems(2).Text))
                                                                        ' The wait comes first and the Assert.Equal second,
                                                                        ' so a timeout still fails with the actual list text
                                                                        ' in the message. The side dish line follows its
                                                                        ' dish, and prices use a decimal comma.
                                                                        WaitFor(Function() liste() = "1*Kaesespaetzle|11,80;+je 1*Beilagensalat|3,20;1*Tomatensuppe|4,50;1*Mineralwasser 0,5l|3,20")
                                                                        Assert.Equal("1*Kaesespaetzle|11,80;+je 1*Beilagensalat|3,20;1*Tomatensuppe|4,50;1*Mineralwasser 0,5l|3,20", liste())
                                                                        ' Reopening activates it (through a window manager, which Xvfb lacks).
                                                                        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(k, {EventArgs.Empty})
                                                                    End Sub)
                                                ' After reopening, the same three rows carry an
                                                ' SOrderID above 0 and IsSending 4.
                                                Assert.Equal("401|4;101|4;203|4", Rows("SELECT PLU, IsSending FROM bestellung WHERE SOrderID > 0 ORDER BY ID"))
                                                Assert.Equal("504|4", Rows("SELECT PLU, IsSending FROM bestellungbeilagen")) ' no second, unsent copy
                                            End Sub)
                       End Sub)
            ' Checked after RunProgram returns: the server's log holds a receipt line for table A1
            ' with the soup.
            Assert.Contains(srv.Lines(), Function(l) l.Contains("bon 2/A1: 1 x Tomatensuppe"))
        End Using
    End Sub

    ''' <summary>
    ''' Orders written directly to the database with IsSending 1 are sent in the background. The
    ''' test checks how the replies are handled: an unknown PLU, a resend of an order the server
    ''' already has, and an order waiting for its side dish.
    ''' </summary>
    <Fact>
    Public Sub RepliesMarkUnknownDishesWithAMessageAndDropDuplicates()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            RunProgram(Sub(main)
                           WaitFor(Function() WLAN.PDAServer_KomplettOkay)
                           Sync(main)
                           Login(main, "1", Sub(st)
                                                AddOrder("999", "Geisterteller", 1, Now)
                                                AddOrder("401", "Mineralwasser 0,5l", 1, Now)
                                                ' PLU 999 must end at 6 and Mineralwasser at 3,
                                                ' within a wait of 15.
                                                Assert.True(WaitFor(Function() Rows("SELECT PLU, IsSending FROM bestellung ORDER BY ID") = "999|6;401|3", 15))
                                                Assert.Contains(Messages, Function(m) m.Contains("unbekannte PLUs"))
                                                ' The 601 was lost: the order goes out again, the server knows it.
                                                DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 1 WHERE PLU = '401';")
                                                ' After the resend, the 401 row is gone from
                                                ' bestellung entirely, and only the unknown dish
                                                ' remains.
                                                Assert.True(WaitFor(Function() Rows("SELECT PLU, IsSending FROM bestellung ORDER BY ID") = "999|6", 15))
                                                ' An order whose side dish is not written yet waits for it and goes out with it.
                                                AddOrder("203", "Kaesespaetzle", 1, Now, "1*504")
                                                ' The Beilage column names "1*504", but no
                                                ' bestellungbeilagen row exists yet. The row must
                                                ' keep IsSending 1 for the whole wait of 5,
                                                ' otherwise the message given here is reported.
                                                Assert.False(WaitFor(Function() Rows("SELECT IsSending FROM bestellung WHERE PLU = '203'") <> "1", 5), "sent without its side dish")
                                                ' BeilageZurOrderID links the side dish to its
                                                ' order. The ID comes from Rows, which gives a plain
                                                ' number here only because exactly one row has PLU
                                                ' 203.
                                                DB.ExecSQLNonQuery("INSERT INTO bestellungbeilagen (PLU, Anzahl, Name, StationID, Tisch, BeilageZurOrderID, IsSending) VALUES ('504', 1, 'Beilagensalat', 2, 'A1', " & Rows("SELECT ID FROM bestellung WHERE PLU = '203'") & ", 1);")
                                                Assert.True(WaitFor(Function() Rows("SELECT IsSending FROM bestellung WHERE PLU = '203'") = "3", 15))
                                            End Sub)
                       End Sub)
            ' The server log must contain a line with "-> 698".
            Assert.Contains(srv.Lines(), Function(l) l.Contains("-> 698"))
            ' The dish and its side dish, the latter written with a leading "B", must travel in
            ' one line.
            Assert.Contains(srv.Lines(), Function(l) l.Contains("{#}203{#}") AndAlso l.Contains("{#}B504{#}"))
            ' Mineralwasser was sent twice but appears in exactly one server line, so the
            ' duplicate is dropped.
            Assert.Single(srv.Lines(), Function(l) l.Contains("x Mineralwasser"))
        End Using
    End Sub

    ''' <summary>
    ''' The server process is frozen so that sent orders get no reply. A one-second check then opens
    ''' the overdue warning twice, and the test works its details, close and delete buttons.
    ''' </summary>
    <Fact>
    Public Sub UnconfirmedOrdersOpenTheOverdueWarningWhoseButtonsWork()
        Using srv As New PdaServer()
            ' OLDORDER lines first: later lines must not reset them to the defaults.
            FreshFolder("OLDORDERTIMER{#}1000{#}" & vbCrLf & "OLDORDERINTERVAL{#}1{#}" & vbCrLf & Konfig(srv.Port))
            ' First warning: details, then the close picture; the next tick's warning: delete.
            Dim shown As New List(Of String)
            ' Forms other than frmOldOrders return False and are left for other handlers. The
            ' first warning taps the details link and the close picture; every later one clicks
            ' delete.
            OnForm(Function(f)
                       If Not TypeOf f Is frmOldOrders Then Return False
                       Dim oo = CType(f, frmOldOrders)
                       If shown.Count = 0 Then
                           Tap(oo.LinkLabel1)
                           Tap(oo.pBClose)
                       Else
                           oo.cmdDelete.PerformClick()
                       End If
                       ' Each shown warning is recorded as its message text, with " still open"
                       ' added if the form is still visible and " without close picture" added if
                       ' pBClose has no image.
                       shown.Add(oo.lblMsg.Text & If(oo.Visible, " still open", "") & If(oo.pBClose.Image Is Nothing, " without close picture", ""))
                       ' Any warning still visible is closed here, so no warning stays open after
                       ' the handler.
                       If oo.Visible Then oo.Close()
                       Return True
                   End Function)
            RunProgram(Sub(main)
                           WaitFor(Function() WLAN.PDAServer_KomplettOkay)
                           Sync(main)
                           Login(main, "1", Sub(st)
                                                ' The timer interval matches the OLDORDERTIMER value
                                                ' of 1000 from the settings file.
                                                Assert.Equal(1000, st.OldOrderTimer.Interval)
                                                Assert.Contains("OLDORDERTIMER{#}1000{#}", File.ReadAllText(Path.Combine(AppDir, "KonfigPDA.ini"))) ' kept by the sync
                                                ' The stand-in stops answering; released orders (one booked half an hour ago,
                                                ' with a side dish) are sent and stay unconfirmed.
                                                Process.Start("kill", "-STOP " & CType(GetType(PdaServer).GetField("_p", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(srv), Process).Id).WaitForExit()
                                                ' Datediff(mi) counts minute boundaries: the check comes before the next one.
                                                WaitFor(Function() Now.Second < 45, 16)
                                                ' This order's date is 30 minutes in the past, which
                                                ' gives the "(30 min)" text checked at the end. The
                                                ' "504" in its Beilage column is matched by the next
                                                ' insert.
                                                AddOrder("401", "Mineralwasser 0,5l", 1, Now.AddMinutes(-30), "504")
                                                ' Rows returns a single ID here because this is the
                                                ' only row in bestellung.
                                                DB.ExecSQLNonQuery("INSERT INTO bestellungbeilagen (PLU, Anzahl, Name, StationID, Tisch, BeilageZurOrderID, IsSending) VALUES ('504', 1, 'Beilagensalat', 2, 'A1', " & Rows("SELECT ID FROM bestellung") & ", 1);")
                                                ' This soup is booked now, so it is younger than the
                                                ' one-minute interval and must not appear in the
                                                ' warning text.
                                                AddOrder("101", "Tomatensuppe", 1, Now)
                                                Assert.True(WaitFor(Function() shown.Count = 2, 10))
                                                Assert.Equal(2, shown.Where(Function(m) m.EndsWith("vor mehr als 1 Minuten erfasst und nicht zur Hauptkasse gesendet wurden.")).Count())
                                                ' After the delete, only the soup remains, with
                                                ' IsSending 2.
                                                Assert.True(WaitFor(Function() Rows("SELECT PLU, IsSending FROM bestellung") = "101|2", 10))
                                                ' The deleted order's side dish is gone too, so the
                                                ' query has no rows and gives an empty string.
                                                Assert.Equal("", Rows("SELECT PLU FROM bestellungbeilagen"))
                                            End Sub)
                       End Sub)
            Assert.Contains(Messages, Function(m) m.Contains("(30 min)   1*Mineralwasser 0,5l an Tisch A1 - Terrasse") AndAlso Not m.Contains("Tomatensuppe"))
        End Using
    End Sub

    ''' <summary>
    ''' With no settings file, the message titled "Gastrokassen-Server" is cancelled, and the
    ''' overdue interval and timer take the values 15 and 300000.
    ''' </summary>
    <Fact>
    Public Sub OverdueCheckHasDefaultsWithoutSettingsFile()
        FreshFolder()
        OnForm(Function(f) AnswerMessage(f, "Gastrokassen-Server", DialogResult.Cancel))
        RunProgram(Sub(main)
                       Assert.Equal(15L, g_Kasse.OOInterval)
                       Assert.Equal(300000L, g_Kasse.OOTimer)
                   End Sub)
    End Sub
End Class
