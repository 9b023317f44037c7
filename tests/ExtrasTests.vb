''' <summary>
''' The order screen's jobs on a selected order: extras, discount, cancellation, guests and courses.
''' Table T2 of station 1 holds the stand-in's seed orders (sent, with server IDs): guest 1
''' Kaesespaetzle with a Beilagensalat and Apfelstrudel, guest 2 Pils.
''' </summary>
Public Class ExtrasTests
    ' Starts the program, syncs (if asked), logs in with the PIN and opens the table of station 1.
    Private Shared Sub AtTable(ByVal pin As String, ByVal tisch As String, ByVal body As Action(Of frmKasse), Optional ByVal synced As Boolean = True)
        ' Failure is shared by all tests and cleared first, so a failure kept from an earlier test
        ' is not rethrown here.
        Failure = Nothing
        RunProgram(Sub(main)
                       ' The wait's result is ignored: sync and login go ahead even if the flag
                       ' does not turn on within 15 s.
                       WaitFor(Function() WLAN.PDAServer_KomplettOkay, 15)
                       If synced Then Sync(main)
                       Login(main, pin, Sub(st)
                                            ' pB1 is station 1's control in the station panel;
                                            ' tisch names the table control to tap.
                                            Tap(st.pStation.Controls("pB1"))
                                            WhileShown(Of frmKasse)(Sub() Tap(st.pTische.Controls(tisch)),
                                                                    Guard(Of frmKasse)(Sub(k)
                                                                                           ' the list loads twice: local rows, then the server's
                                                                                           WaitFor(Function() False, 2)
                                                                                           body(k)
                                                                                       End Sub))
                                        End Sub)
                   End Sub)
        ' Rethrown after the program has finished, wrapped so the kept failure stays the inner
        ' exception.
        If Failure IsNot Nothing Then Throw New Exception("test body failed", Failure)
    End Sub

    ' A body runs inside the program's own event handlers, whose Catch would swallow a failed
    ' assertion and leave its dialog open: keep the first failure, let the dialog close.
    Private Shared Failure As Exception
    ''' <summary>
    ''' Wraps a body so an exception lands in Failure, keeping only the first, instead of reaching
    ''' the program's handler; the wrapper returns normally, so the dialog can close and AtTable
    ''' rethrows later.
    ''' </summary>
    Private Shared Function Guard(Of T As Form)(ByVal body As Action(Of T)) As Action(Of T)
        Return Sub(f)
                   Try
                       body(f)
                   Catch ex As Exception
                       If Failure Is Nothing Then Failure = ex
                   End Try
               End Sub
    End Function

    ' Types the PLU on the pad and presses Ok; gives the list 1.5 s to reload.
    Private Shared Sub Book(ByVal k As frmKasse, ByVal plu As String)
        For Each c As Char In plu
            ' Each character clicks the pad button named 'cmd' plus that character, e.g. '101'
            ' clicks cmd1, cmd0, cmd1; a character with no such button fails the cast.
            CType(k.CountPanel.Controls("cmd" & c), Button).PerformClick()
        Next
        k.cmdEnter.PerformClick()
        ' A condition that is never true makes WaitFor simply wait the full 1.5 s.
        WaitFor(Function() False, 1.5)
    End Sub

    ' A tap on the list row that shows the dish (after a tap on the sync picture if it is missing:
    ' a list reload asked for while one runs is dropped).
    Private Shared Sub Pick(ByVal k As frmKasse, ByVal name As String)
        ' Waits up to 3 s; only if the dish is still missing is a new reload asked for, then up to
        ' 5 s more. That result is not checked: First below fails if the row never appears.
        If Not WaitFor(Function() Texts(k).Any(Function(t) t.Contains(name)), 3) Then
            Tap(k.pBSynchron)
            WaitFor(Function() Texts(k).Any(Function(t) t.Contains(name)), 5)
        End If
        k.lvwOrder.SelectedItems.Clear()
        ' The selection is cleared first, so only one row ends up selected; a row matches when its
        ' second column ends in '*' plus the name, e.g. '1*Tomatensuppe' or a side-dish row '+je
        ' 1*Beilagensalat'.
        k.lvwOrder.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text.EndsWith("*" & name)).Selected = True
    End Sub

    Private Shared Function Texts(ByVal k As frmKasse) As List(Of String)
        ' The second column of each row, count*name, in list order.
        Return k.lvwOrder.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToList()
    End Function

    Private Shared Function Row(ByVal sql As String) As DataRow
        ' The first row, or Nothing when the query returns none, which the cancel tests use to
        ' check a row is gone.
        Return DB.ExecSQL(sql).Rows.Cast(Of DataRow)().FirstOrDefault()
    End Function

    <Fact>
    Public Sub ExtrasAreStoredAndNextCourseIsSent()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            AtTable("1", "T1", Sub(k)
                                   Book(k, "101")
                                   Pick(k, "Tomatensuppe")
                                   WhileShown(Of frmKasseZusatz)(Sub() k.cmdZusatz.PerformClick(),
                                       Guard(Of frmKasseZusatz)(Sub(z)
                                           ' kurz finds a visible button by its caption; hidden
                                           ' buttons with the same caption are skipped.
                                           Dim kurz = Function(t As String) z.Controls.OfType(Of Button)().First(Function(b) b.Visible AndAlso b.Text = t)
                                           kurz("o.Zw.").PerformClick()
                                           ' The short-text button puts its long text in with a
                                           ' leading space.
                                           Assert.Equal(" ohne Zwiebeln", z.txtZusatz.Text)
                                           Tap(z.pBDelete)
                                           ' The delete picture clears the whole text.
                                           Assert.Equal("", z.txtZusatz.Text)
                                           Tap(z.pBSIP)
                                           Assert.True(z.InputPanel.Enabled)
                                           z.txtZusatz.Text = "Ohne Salz"
                                           ' The typed text is set directly, then the 'scharf'
                                           ' button appends its long text; the stored value below
                                           ' shows the result 'Ohne Salz bitte scharf'.
                                           kurz("scharf").PerformClick()
                                           ' NoPrint is stored with the order, checked as True
                                           ' below.
                                           z.cmdNoPrint.PerformClick()
                                           Assert.True(z.cmdNext.Visible)
                                           ' Pressing cmdNext is what leads to the '798' line
                                           ' checked below.
                                           z.cmdNext.PerformClick()
                                           Tap(z.pBClose)
                                       End Sub))
                                   Dim r = Row("SELECT ZusatzBemerkung, NoPrint FROM bestellung WHERE PLU = '101'")
                                   Assert.Equal("Ohne Salz bitte scharf", r(0))
                                   Assert.True(CBool(r(1)))
                                   Assert.True(srv.Received("798"), "no 798")
                                   ' The first 798 line received ends with '{#}1{#}1{#}T1{#}', the
                                   ' table name last.
                                   Assert.EndsWith("{#}1{#}1{#}T1{#}", srv.Lines().First(Function(l) l.Contains("<- 798")))
                               End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DiscountByPercentButtonAndByTypedAmount()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            AtTable("1", "T1", Sub(k)
                                   Book(k, "401")
                                   Book(k, "402")
                                   Pick(k, "Apfelschorle 0,5l")
                                   WhileShown(Of frmKasseRabatt)(Sub() k.cmdRabatt.PerformClick(),
                                       Guard(Of frmKasseRabatt)(Sub(f)
                                           ' cmdProz1 carries '10 %'; with Enter it gives the
                                           ' picked 402 a stored Preis of 10 with RabattArt 0.
                                           Assert.Equal("10 %", f.cmdProz1.Text)
                                           f.cmdProz1.PerformClick()
                                           f.cmdEnter.PerformClick()
                                       End Sub))
                                   Pick(k, "Mineralwasser 0,5l")
                                   WhileShown(Of frmKasseRabatt)(Sub() k.cmdRabatt.PerformClick(),
                                       Guard(Of frmKasseRabatt)(Sub(f)
                                           ' 2, comma, 5, Enter gives an amount of 2,50, stored
                                           ' for 401 as Preis 2,5 with RabattArt 1.
                                           For Each b In {f.cmd2, f.cmdKomma, f.cmd5, f.cmdEnter} : b.PerformClick() : Next
                                       End Sub))
                                   ' The third list column shows both discounts in list order: the
                                   ' percentage as '10 %', the amount as '2,50'.
                                   Assert.Equal({"10 %", "2,50"}, k.lvwOrder.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text).ToArray())
                                   ' String.Join formats the decimal with the current culture, so
                                   ' the expected texts carry a comma, as in '2,5'.
                                   Assert.Equal("10|True|0", String.Join("|", Row("SELECT Preis, InRabatt, RabattArt FROM bestellung WHERE PLU = '402'").ItemArray))
                                   Assert.Equal("2,5|True|1", String.Join("|", Row("SELECT Preis, InRabatt, RabattArt FROM bestellung WHERE PLU = '401'").ItemArray))
                                   ' A digit after a percentage starts an amount; a cleared amount leaves the price set (a free item's).
                                   WhileShown(Of frmKasseFreierArtikel)(Sub()
                                                                            ' An amount typed as a PLU opens the free-item
                                                                            ' dialog; its OK books the item, stored under PLU
                                                                            ' '400-Diverses' at price 4,5.
                                                                            k.txtPLU.Text = "4,50"
                                                                            k.cmdEnter.PerformClick()
                                                                        End Sub, Sub(d) d.Controls.OfType(Of Button)().First(Function(x) x.Text = "OK").PerformClick())
                                   ' Each entry is 'dish|button names'; Find with True searches
                                   ' the whole dialog. For 402, percentage button 2 then 5 ends as
                                   ' Preis 5 with RabattArt 1; for the free item, neither 1-Clear
                                   ' nor '2,,' changes its price of 4,5.
                                   For Each keys In {"Apfelschorle 0,5l|cmdProz2 cmd5 cmdEnter", "Diverser Artikel|cmd1 cmdClear cmdEnter", "Diverser Artikel|cmd2 cmdKomma cmdKomma cmdEnter"}
                                       Pick(k, keys.Split("|"c)(0))
                                       WhileShown(Of frmKasseRabatt)(Sub() k.cmdRabatt.PerformClick(),
                                           Guard(Of frmKasseRabatt)(Sub(f)
                                               For Each b In keys.Split("|"c)(1).Split(" "c) : CType(f.Controls.Find(b, True)(0), Button).PerformClick() : Next
                                           End Sub))
                                   Next
                                   Assert.Equal("5|True|1 4,5|True|1", String.Join("|", Row("SELECT Preis, InRabatt, RabattArt FROM bestellung WHERE PLU = '402'").ItemArray) & " " & String.Join("|", Row("SELECT Preis, InRabatt, RabattArt FROM bestellung WHERE PLU = '400-Diverses'").ItemArray))
                               End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub CancelUnsentAtOnceAndSentThroughTheServer()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            AtTable("1", "T2", Sub(k)
                                   Book(k, "401")
                                   Pick(k, "Mineralwasser 0,5l")
                                   ' An unsent order is deleted at once by Storno, with no
                                   ' question and no 597 line.
                                   k.cmdStorno.PerformClick()
                                   Assert.Null(Row("SELECT ID FROM bestellung WHERE PLU = '401'"))
                                   ' Waits out the list reload before the next pick.
                                   WaitFor(Function() False, 1.5)
                                   Pick(k, "Apfelstrudel")
                                   ' Set up before the click, since the question box appears
                                   ' during it; Yes confirms.
                                   OnForm(Function(f) AnswerMessage(f, "wirklich stornieren", DialogResult.Yes))
                                   k.cmdStorno.PerformClick()
                                   ' A sent order is removed only when the server's reply arrives,
                                   ' hence the wait.
                                   Assert.True(WaitFor(Function() Row("SELECT ID FROM bestellung WHERE PLU = '301'") Is Nothing), "598 did not remove it")
                                   Assert.True(WaitFor(Function() Not Texts(k).Any(Function(t) t.Contains("Apfelstrudel"))))
                                   Assert.DoesNotContain(Texts(k), Function(t) t.Contains("Mineralwasser"))
                               End Sub)
            ' The confirmation lists the cancelled item on a second line, joined by CRLF.
            Assert.Contains("Storno korrekt erstellt" & vbCrLf & "1 * Apfelstrudel", Messages)
            Dim storno = srv.Lines().Where(Function(l) l.Contains("<- 597")).ToList()
            ' Exactly one 597 line, for the sent order only; it ends with the table and ' //
            ' 4{#}'.
            Assert.Equal(1, storno.Count)
            Assert.EndsWith("{#}T2{#} // 4{#}", storno(0))
            Assert.Contains(srv.Lines(), Function(l) l.Contains("cancelled 1/T2: 1 x Apfelstrudel"))
        End Using
    End Sub

    ' The 598 names the cancelled order; another order tapped before it arrives stays.
    <Fact>
    Public Sub CancelReplyRemovesTheConfirmedOrderWithItsSideDish()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            AtTable("1", "T2", Sub(k)
                                   Book(k, "401")
                                   Pick(k, "Kaesespaetzle")
                                   OnForm(Function(f) AnswerMessage(f, "wirklich stornieren", DialogResult.Yes))
                                   k.cmdStorno.PerformClick()
                                   ' Another order is picked right after the click, before the
                                   ' reply arrives; the reply must remove the cancelled one
                                   ' anyway.
                                   Pick(k, "Mineralwasser 0,5l")
                                   ' '598#1\R' is the reply line the server sends back.
                                   Assert.True(WaitFor(Function() srv.Lines().Any(Function(l) l.Contains("-> 598#1\R"))))
                                   Assert.True(WaitFor(Function() Row("SELECT ID FROM bestellung WHERE PLU = '203'") Is Nothing))
                                   ' An extra second lets any wrong removal happen before 401 is
                                   ' checked to be still there.
                                   WaitFor(Function() False, 1)
                                   Assert.NotNull(Row("SELECT ID FROM bestellung WHERE PLU = '401'"))
                                   ' The cancelled order's side dish, PLU 504, goes with it.
                                   Assert.Null(Row("SELECT ID FROM bestellungbeilagen WHERE PLU = '504'"))
                               End Sub)
        End Using
    End Sub

    ' Anna (2222) lacks the rights RR (discount) and RS (cancelling a sent order).
    <Fact>
    Public Sub DiscountAndCancelRefusedWithoutTheRight()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            Dim opened As Boolean = False
            AtTable("2222", "T1", Sub(k)
                                      Book(k, "401")
                                      Pick(k, "Mineralwasser 0,5l")
                                      ' opened becomes True only if the discount dialog appears.
                                      WhileShown(Of frmKasseRabatt)(Sub() k.cmdRabatt.PerformClick(), Sub(f) opened = True)
                                      Tap(k.pBClose)
                                      ' Closing the table sends the new order; its '600' line must
                                      ' reach the server, so the next start finds the order there.
                                      Assert.True(srv.Received("600"))
                                  End Sub)
            Assert.False(opened)
            Assert.Contains(" S i e  dürfen keine Rabatte vergeben.", Messages)
            ' Next start: the table loads the sent order from the server.
            AtTable("2222", "T1", Sub(k)
                                      Pick(k, "Mineralwasser 0,5l")
                                      k.cmdStorno.PerformClick()
                                      WaitFor(Function() False, 1)
                                      Assert.Contains(Texts(k), Function(t) t.Contains("Mineralwasser"))
                                      ' Without RS the cancel is refused: the row stays in the
                                      ' list and InStorno stays False.
                                      Assert.False(CBool(Row("SELECT InStorno FROM bestellung WHERE PLU = '401'")(0)))
                                  End Sub, synced:=False)
            Assert.Contains(" S i e  dürfen keine Stornos vornehmen.", Messages)
            ' No 597 line at all across both starts.
            Assert.DoesNotContain(srv.Lines(), Function(l) l.Contains("<- 597"))
        End Using
    End Sub

    <Fact>
    Public Sub GuestFilterMoveAndAll()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            AtTable("1", "T2", Sub(k)
                                   ' guest opens the guest panel, types the guest number on the
                                   ' count pad and presses the given button, then waits for the
                                   ' reload; cmdSet moves the picked order, cmdOther shows only
                                   ' that guest's orders.
                                   Dim guest = Sub(n As String, b As Button)
                                                   k.cmdGuest.PerformClick()
                                                   Assert.True(k.pGuest.Visible)
                                                   CType(k.CountPanel.Controls("cmd" & n), Button).PerformClick()
                                                   b.PerformClick()
                                                   WaitFor(Function() False, 1.5)
                                               End Sub
                                   ' An unsent order with a side dish moves to guest 4.
                                   Book(k, "203")
                                   Pick(k, "Kaesespaetzle")
                                   WhileShown(Of frmKasseBeilagen)(Sub() k.cmdBeilage.PerformClick(),
                                       Guard(Of frmKasseBeilagen)(Sub(b)
                                           ' cmd1 picks the first side dish, listed afterwards as
                                           ' '+je 1*Beilagensalat'.
                                           b.cmd1.PerformClick()
                                           Tap(b.pBClose)
                                       End Sub))
                                   WaitFor(Function() False, 1.5)
                                   Pick(k, "Kaesespaetzle")
                                   guest("4", k.cmdSet)
                                   Assert.Equal({"1*Kaesespaetzle", "+je 1*Beilagensalat"}, Texts(k))
                                   ' IsSending = 0 selects the unsent rows; both the order and its
                                   ' side dish carry guest 4.
                                   Assert.Equal(4, CInt(Row("SELECT Gast FROM bestellung WHERE IsSending = 0")(0)))
                                   Assert.Equal(4, CInt(Row("SELECT Gast FROM bestellungbeilagen WHERE IsSending = 0")(0)))
                                   ' Guest 2 alone, then its sent order moves to guest 3 on the server too.
                                   guest("2", k.cmdOther)
                                   Assert.Equal({"2*Pils 0,5l"}, Texts(k))
                                   Pick(k, "Pils 0,5l")
                                   guest("3", k.cmdSet)
                                   ' The list still shows the moved Pils, while the database now
                                   ' gives it guest 3.
                                   Assert.Equal({"2*Pils 0,5l"}, Texts(k))
                                   Assert.Equal(3, CInt(Row("SELECT Gast FROM bestellung WHERE PLU = '403'")(0)))
                                   Assert.True(srv.Received("800"))
                                   ' The 800 line ends with ' // 3{#}2{#}3{#}'.
                                   Assert.Contains(" // 3{#}2{#}3{#}", srv.Lines().First(Function(l) l.Contains("<- 800")))
                                   ' The server's 808 reply must empty the GastChange table.
                                   Assert.True(WaitFor(Function() Row("SELECT ID FROM GastChange") Is Nothing), "808 did not clear GastChange")
                                   Assert.True(k.cmdAll.Visible)
                                   k.cmdAll.PerformClick()
                                   WaitFor(Function() False, 1.5)
                                   ' Six rows in all: the four seed rows (dish, side dish,
                                   ' dessert, beer) plus the booked dish and its side dish.
                                   Assert.Equal(6, Texts(k).Count)
                               End Sub)
            Assert.Contains(srv.Lines(), Function(l) l.Contains("-> 808"))
        End Using
    End Sub

    <Fact>
    Public Sub CourseButtonMovesToTheNextCourse()
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            AtTable("1", "T1", Sub(k)
                                   Book(k, "101")
                                   Pick(k, "Tomatensuppe")
                                   ' One press moves from Vorspeise to Hauptgang; two more come
                                   ' back to Vorspeise, so three presses go round the three
                                   ' courses the sync stored.
                                   k.cmdGang.PerformClick()
                                   Assert.Equal("Hauptgang", k.txtGang.Text)
                                   Assert.Equal("Hauptgang", Row("SELECT Gang FROM bestellung")(0))
                                   k.cmdGang.PerformClick()
                                   k.cmdGang.PerformClick()
                                   Assert.Equal("Vorspeise", Row("SELECT Gang FROM bestellung")(0))
                               End Sub)
        End Using
    End Sub
End Class
