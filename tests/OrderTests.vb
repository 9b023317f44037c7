Public Class OrderTests
    ''' <summary>Rows as a sync brings them: staff, a table, dishes with options and side dishes, shortcuts.</summary>
    Private Shared Sub Seed()
        ' Runs inside the RunProgram body, after frmMain shows and before login, so the login and
        ' the order screen read these rows. The PLU 501 to 504 rows carry ArtikelBeilage 'TRUE'
        ' and are the side dishes of 201 and 203. PLU 201 has BeilagenZwang 1, 102 has three
        ' options, and 404 leaves ArtikelOption and BeilagenZwang NULL. Shortcut 402 sits at
        ' position 40 of group 0, so the shortcut test reaches it only after paging down.
        For Each sql As String In {
            "INSERT INTO personal (ID, Name, Ort, PIN, RK, RS, RTZ, RR) VALUES (1, 'Chef', 'Restaurant', '1', 1, 1, 1, 1)",
            "INSERT INTO stationen VALUES (1, 'Restaurant', '255{#}228{#}181')",
            "INSERT INTO stationsdetails (StationID, TischName, Oben, Links, Breite, Hoehe, Form, BorderColor, HGColor, FGColor) VALUES (1, 'T1', 60, 60, 300, 240, 0, '0{#}0{#}0', '255{#}255{#}255', '0{#}0{#}0')",
            "INSERT INTO gerichte (PLU, WarenGruppe, Name, ArtikelBeilage, ArtikelOption, BeilagenZwang, Gang) VALUES " &
                "('101', 'Vorspeisen', 'Tomatensuppe', '', '', 0, 'Vorspeise'), ('102', 'Vorspeisen', 'Gemischter Salat', '', 'Essig-Oel|Joghurt|French', 0, 'Vorspeise'), " &
                "('201', 'Hauptgerichte', 'Wiener Schnitzel', '501|502|503', '', 1, 'Hauptgang'), ('203', 'Hauptgerichte', 'Kaesespaetzle', '504', '', 0, 'Hauptgang'), " &
                "('401', 'Getraenke', 'Mineralwasser', '', '', 0, ''), ('402', 'Getraenke', 'Apfelschorle', '', '', 0, ''), ('404', 'Getraenke', 'Kaffee', '', NULL, NULL, ''), " &
                "('501', 'Beilagen', 'Pommes frites', 'TRUE', '', 0, ''), ('502', 'Beilagen', 'Bratkartoffeln', 'TRUE', '', 0, ''), " &
                "('503', 'Reis', 'Reis', 'TRUE', '', 0, ''), ('504', 'Salate', 'Beilagensalat', 'TRUE', '', 0, ''), " &
                "('400-Auslage', '', 'Auslage', '', '', 0, ''), ('400-Diverses', '', 'Diverser Artikel', '', '', 0, '')",
            "INSERT INTO shortcutgroup VALUES (0, 'Getraenke', '173|216|230'), (1, 'Schnell', '255|218|185'), (8, 'Mehr', '255|218|185')",
            "INSERT INTO shortcut VALUES (0, 1, 'Wasser', '401', '173|216|230'), (0, 40, 'Schorle', '402', '173|216|230'), (1, 0, 'Salat', '102', ''), (8, 0, 'Suppe', '101', ''), (0, 0, 'Kaffee', '404', ''), (8, 1, 'Pommes', '501', '')"}
            ' Each statement gets its closing semicolon here, so the strings above carry none.
            GlobaleVars.DB.ExecSQLNonQuery(sql & ";", "test")
        Next
    End Sub

    ''' <summary>Presses the order pad's keys: digits, "*", "+", ",", "C" and "=" for OK.</summary>
    Private Shared Sub PressKeys(ByVal k As frmKasse, ByVal keys As String)
        ' Only digits and the five signs below are meant; any other character finds no "cmd"
        ' button in CountPanel, and the CType result is Nothing.
        For Each c As Char In keys
            Select Case c
                Case "*"c : k.cmdMal.PerformClick()
                Case "+"c : k.cmdPlus.PerformClick()
                Case ","c : k.cmdKomma.PerformClick()
                Case "C"c : k.cmdClear.PerformClick()
                Case "="c : k.cmdEnter.PerformClick()
                ' Digit buttons are looked up by name, e.g. "7" clicks CountPanel's "cmd7".
                Case Else : CType(k.CountPanel.Controls("cmd" & c), Button).PerformClick()
            End Select
        Next
    End Sub

    ''' <summary>The order list as the user reads it: "Menge*Name" per line.</summary>
    Private Shared Function Lines(ByVal k As frmKasse) As List(Of String)
        ' Takes the second column of each row, which holds "Menge*Name" for dishes and "+je
        ' n*Name" for their side dishes. The order matches lvwOrder's items, which Pick relies on
        ' when it uses an index.
        Return k.lvwOrder.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToList()
    End Function

    Private Shared Function Rows(ByVal sql As String) As DataTable
        Return GlobaleVars.DB.ExecSQL(sql, "test")
    End Function

    ''' <summary>Starts the program with the seed rows, logs in with PIN 1 and opens table T1.</summary>
    Private Shared Sub AtTable(ByVal body As Action(Of frmKasse))
        ' Collects the first failure from either the test body or the UI thread, and reports it
        ' after the program has shut down.
        Dim err As Exception = Nothing
        Dim opened As Boolean = False
        ' If(err, ...) keeps the earliest exception, so a later follow-on error does not hide the
        ' cause.
        Dim onError As Threading.ThreadExceptionEventHandler = Sub(o, e) err = If(err, e.Exception) ' e.g. a failed paint
        AddHandler Application.ThreadException, onError
        ' The Using block kills the server process even when the run throws.
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            Try
                RunProgram(Sub(main)
                           Seed()
                           Login(main, "1", Sub(st) OpenTable(st, "T1", Sub(k)
                                                                              opened = True
                                                                              Try
                                                                                  body(k)
                                                                              Catch ex As Exception
                                                                                  ' Kept rather than rethrown, so that OpenTable,
                                                                                  ' Login and RunProgram close their forms normally.
                                                                                  err = ex
                                                                              End Try
                                                                          End Sub))
                       End Sub)
            Catch ex As Exception
                ' Adds the program's message box texts to the failure, since they usually explain
                ' why login or the table failed.
                Throw New Exception(String.Join(" / ", Messages), ex) ' what the program said
            End Try
        End Using
        RemoveHandler Application.ThreadException, onError
        If err IsNot Nothing Then Throw New Exception("order screen", err)
        ' Catches the case where no exception was raised but the order screen never appeared.
        Assert.True(opened, "order screen not opened")
    End Sub

    ''' <summary>Raises a control's DoubleClick as a double tap would.</summary>
    Private Shared Sub DoubleTap(ByVal c As Control)
        ' OnDoubleClick is protected, so it is reached through reflection, just as Harness.Tap
        ' reaches OnClick.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>WhileShown for the order screen's dialogs: a failed check closes the dialog and fails the test.</summary>
    Private Shared Sub Dialog(Of T As Form)(ByVal open As Action, ByVal body As Action(Of T))
        Dim err As Exception = Nothing
        ' The body's exception is swallowed inside the handler, so WhileShown still closes the
        ' dialog before the failure is raised here.
        Dim f As T = WhileShown(Of T)(open, Sub(d)
                                                 Try
                                                     body(d)
                                                 Catch ex As Exception
                                                     err = ex
                                                 End Try
                                             End Sub)
        If err IsNot Nothing Then Throw New Exception(GetType(T).Name, err)
        ' WhileShown returns Nothing when no dialog of type T appeared while open ran.
        Assert.True(f IsNot Nothing, GetType(T).Name & " not shown")
    End Sub

    ''' <summary>Waits until the order list has been reloaded from the database.</summary>
    Private Shared Sub Settle(ByVal k As frmKasse)
        ' bw is typed Object, so IsBusy is resolved late, at run time.
        Dim bw = GetType(frmKasse).GetField("bwLoadOrders", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(k)
        Assert.True(WaitFor(Function() Not bw.IsBusy))
    End Sub

    Private Shared Sub Pick(ByVal k As frmKasse, ByVal line As String)
        ' Waits for a running reload first, so the line found next is not from the list about to
        ' be replaced.
        Settle(k)
        Assert.True(WaitFor(Function() Lines(k).Contains(line)), "not listed: " & line & " in " & String.Join(" / ", Lines(k)))
        k.lvwOrder.Items(Lines(k).IndexOf(line)).Selected = True
    End Sub

    ''' <summary>
    ''' An unknown PLU must book nothing, and a dish with NULL columns must still book.
    ''' </summary>
    <Fact>
    Public Sub PluPadBooksDish()
        AtTable(Sub(k)
                    ' With no quantity typed, OK books one of the PLU.
                    PressKeys(k, "101=")
                    Assert.True(WaitFor(Function() Lines(k).Contains("1*Tomatensuppe")))
                    Assert.Equal(1, Rows("SELECT * FROM bestellung WHERE PLU = '101' AND Anzahl = 1 AND Tisch = 'T1'").Rows.Count)
                    ' 999 has no gerichte row; the program's message box is answered OK by the
                    ' harness, and its text is recorded in Messages.
                    PressKeys(k, "999=")
                    Assert.Contains("Diese PLU existiert nicht", Messages)
                    Assert.Equal(1, Rows("SELECT * FROM bestellung").Rows.Count)
                    PressKeys(k, "404=") ' a dish whose BeilagenZwang is NULL
                    Pick(k, "1*Kaffee")
                    ' Storno becomes usable once an order line is selected.
                    Assert.True(k.cmdStorno.Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub PadQuantityPlusAndClear()
        AtTable(Sub(k)
                    ' C clears the digits typed so far into the PLU field.
                    PressKeys(k, "12C")
                    Assert.Equal("", k.txtPLU.Text)
                    ' "*" turns the typed digits into the quantity.
                    PressKeys(k, "3*")
                    Assert.Equal("3", k.txtAnzahl.Text)
                    ' With a quantity already set, the first C only clears the pending "4", and
                    ' the second C clears the quantity.
                    PressKeys(k, "4C")
                    Assert.Equal("3", k.txtAnzahl.Text)
                    PressKeys(k, "C")
                    Assert.Equal("", k.txtAnzahl.Text)
                    PressKeys(k, "3*101=")
                    Pick(k, "3*Tomatensuppe")
                    ' "+2" with a line selected adds to it: 3 + 2 = 5, then "+" alone adds one
                    ' more, 5 + 1 = 6.
                    PressKeys(k, "+2=")
                    Pick(k, "5*Tomatensuppe")
                    PressKeys(k, "+=")
                    Pick(k, "6*Tomatensuppe")
                    ' Marks every row as sent (IsSending 3) and reloads. A later "+2" must then
                    ' add a new row of 2, leaving the sent row at 6, as the final rows "6 3|2 0"
                    ' show.
                    GlobaleVars.DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 3;", "test")
                    k.FillPDAOrders()
                    Pick(k, "6*Tomatensuppe")
                    PressKeys(k, "+2=")
                    Assert.True(WaitFor(Function() Lines(k).Contains("2*Tomatensuppe")))
                    Assert.Equal("6 3|2 0", String.Join("|", Rows("SELECT Anzahl, IsSending FROM bestellung ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1))))
                End Sub)
    End Sub

    <Fact>
    Public Sub FreeItemOkAuslageAndCancel()
        AtTable(Sub(k)
                    For Each b In {"OK", "Auslage", "Abbrechen"}
                        ' A comma turns the typed number into a price and opens the free item
                        ' dialog three times. OK books 400-Diverses, Auslage books 400-Auslage,
                        ' and Abbrechen books nothing.
                        Dialog(Of frmKasseFreierArtikel)(Sub() PressKeys(k, "4,50="), Sub(d) d.Controls.OfType(Of Button)().First(Function(x) x.Text = b).PerformClick())
                    Next
                    ' Two rows are expected. Both keep the name "Diverser Artikel" and the price
                    ' 4.50; CDbl drops the trailing zero.
                    Assert.Equal("400-Diverses Diverser Artikel 4,5|400-Auslage Diverser Artikel 4,5", String.Join("|", Rows("SELECT PLU, Name, Preis FROM bestellung ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1) & " " & CDbl(r(2)))))
                End Sub)
    End Sub

    <Fact>
    Public Sub MenuTabBooksDishOnDoubleTap()
        AtTable(Sub(k)
                    k.TabControl1.SelectedTab = k.Karte
                    ' The condition is never true, so this just pumps messages for half a second
                    ' while the Karte page builds.
                    WaitFor(Function() False, 0.5)
                    Dim groups = CType(k.GEGruppe.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString).ToList()
                    ' The empty group comes first and comes from the two 400- rows with no
                    ' WarenGruppe.
                    Assert.Equal({"", "Beilagen", "Getraenke", "Hauptgerichte", "Reis", "Salate", "Vorspeisen"}, groups)
                    ' Row 3 of the group grid is Hauptgerichte; tapping it loads that group's
                    ' dishes.
                    k.GEGruppe.CurrentCell = New DataGridCell(groups.IndexOf("Hauptgerichte"), 0)
                    Tap(k.GEGruppe)
                    Assert.Equal("Kaesespaetzle", k.GEGericht.Item(1, 0))
                    k.GEGericht.CurrentCell = New DataGridCell(1, 0)
                    ' The double tap is raised on the first column's TextBox, and must switch back
                    ' to the Order tab and book one Kaesespaetzle.
                    DoubleTap(CType(k.GEGericht.TableStyles(0).GridColumnStyles(0), DataGridTextBoxColumn).TextBox) ' where Mono's taps arrive
                    Assert.Same(k.Order, k.TabControl1.SelectedTab)
                    Assert.True(WaitFor(Function() Lines(k).Contains("1*Kaesespaetzle")))
                End Sub)
    End Sub

    <Fact>
    Public Sub ShortcutsCountUpAndBookOnReturn()
        AtTable(Sub(k)
                    k.TabControl1.SelectedTab = k.ShortCuts
                    WaitFor(Function() False, 0.5) ' paints the page as the user sees it
                    Dim btn = Function(i As Integer) CType(k.pcmdArtikel.Controls("Artikel_" & i), ShortCut)
                    For Each arrow As Control In {k.pcmdPage.Controls("UP"), k.pcmdPage.Controls("Down"), k.cmdPageGroups.Controls("UpG"), k.cmdPageGroups.Controls("DownG")}
                        ' Each arrow must be wider than 10 pixels and lie wholly inside its
                        ' parent's client area.
                        Assert.True(arrow.Width > 10 AndAlso arrow.Parent.ClientRectangle.Contains(arrow.Bounds), arrow.Name & " cannot be seen")
                    Next
                    Tap(k.pGroups.Controls(1))
                    ' Group 1 button 0 is Salat (102). It has options, so the options dialog opens
                    ' and closing it books the first option.
                    Dialog(Of frmKasseOptionen)(Sub() Tap(btn(0)), Sub(o) Tap(o.pBClose))
                    Assert.Equal("102 Essig-Oel", String.Join("|", Rows("SELECT PLU, ArtikelOption FROM bestellung").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1))))
                    Tap(k.pGroups.Controls(0))
                    Tap(btn(0)) ' Kaffee: ArtikelOption and BeilagenZwang NULL
                    ' Two taps on Wasser count its button up to 2 instead of booking twice.
                    Tap(btn(1)) : Tap(btn(1))
                    Assert.Equal(2, btn(1).Menge)
                    Tap(k.pcmdPage.Controls("Down"))
                    ' After one Down, position 40 (Schorle) is expected on button 8.
                    Tap(btn(8))
                    Tap(k.cmdPageGroups.Controls("DownG"))
                    Tap(k.pGroups.Controls(0))
                    Tap(btn(0))
                    Tap(btn(1)) ' Pommes, a side dish: refused, the other orders are booked
                    ' So far only the Salat from the options dialog is in bestellung. The counted
                    ' shortcuts show up in the list once the Order tab is selected, which gives
                    ' five lines.
                    Assert.Equal(1, Rows("SELECT * FROM bestellung").Rows.Count)
                    k.TabControl1.SelectedTab = k.Order
                    Assert.True(WaitFor(Function() Lines(k).Count = 5), String.Join(" / ", Lines(k)))
                    Assert.Equal({"1*Apfelschorle", "1*Gemischter Salat/Essig-Oel", "1*Kaffee", "1*Tomatensuppe", "2*Mineralwasser"}, Lines(k).OrderBy(Function(x) x).ToArray())
                    Assert.Contains("Eine Beilage kann nicht direkt gebucht werden.", Messages)
                End Sub)
    End Sub

    <Fact>
    Public Sub OptionIsChosenAndBookedWithDish()
        AtTable(Sub(k)
                    Dialog(Of frmKasseOptionen)(Sub() PressKeys(k, "102="),
                                                    Sub(o)
                                                        Assert.Equal({"Essig-Oel", "Joghurt", "French"}, o.lvwOption.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                                                        ' Assert.False on WaitFor means StationPanel's Top
                                                        ' stayed 0 for the whole second.
                                                        Assert.False(WaitFor(Function() o.StationPanel.Top <> 0, 1), "the close picture is scrolled out of sight")
                                                        ' Clears whatever is selected, so that only Joghurt
                                                        ' (index 1) is chosen.
                                                        o.lvwOption.SelectedItems.Clear()
                                                        o.lvwOption.Items(1).Selected = True
                                                        Tap(o.pBClose)
                                                    End Sub)
                    Assert.True(WaitFor(Function() Lines(k).Contains("1*Gemischter Salat/Joghurt")))
                    Assert.Equal("Joghurt", Rows("SELECT ArtikelOption FROM bestellung").Rows(0)(0))
                End Sub)
    End Sub

    <Fact>
    Public Sub MandatorySideDishesChosenStoredAndListed()
        AtTable(Sub(k)
                    Dialog(Of frmKasseBeilagen)(Sub() PressKeys(k, "201="),
                                                    Sub(b)
                                                        ' Closing with no side dish chosen must warn, and
                                                        ' the dialog must stay up for the rest of the body.
                                                        Tap(b.pBClose)
                                                        Assert.Contains("Zu diesem Gericht muss eine Beilage ausgewählt werden.", Messages)
                                                        ' One row is expected: 503 (Reis) is 201's only side
                                                        ' dish in group "Reis".
                                                        b.cmdWG2.PerformClick()
                                                        Assert.Equal(1, CType(b.GEBeilagen.DataSource, DataTable).Rows.Count)
                                                        ' As the totals show, each digit button adds that
                                                        ' many of the current side dish. Reis gets 2; Pommes
                                                        ' gets 1 + 3 + 1 from the double tap, making 5.
                                                        ' Bratkartoffeln gets 1 and is removed again through
                                                        ' cmdClear on its GEAuswahl row.
                                                        b.cmd2.PerformClick()
                                                        b.cmdWG0.PerformClick()
                                                        b.cmd1.PerformClick()
                                                        b.cmd3.PerformClick()
                                                        DoubleTap(CType(b.GEBeilagen.TableStyles(0).GridColumnStyles(0), DataGridTextBoxColumn).TextBox)
                                                        b.GEBeilagen.CurrentCell = New DataGridCell(1, 0)
                                                        b.cmd1.PerformClick()
                                                        b.GEAuswahl.CurrentCell = New DataGridCell(2, 0)
                                                        b.cmdClear.PerformClick()
                                                        Tap(b.pBClose)
                                                    End Sub)
                    Settle(k)
                    ' Side dishes follow their dish as "+je" lines.
                    Assert.Equal({"1*Wiener Schnitzel", "+je 2*Reis", "+je 5*Pommes frites"}, Lines(k).ToArray())
                    ' The dish row stores the choice as "count*PLU" pairs joined by "|".
                    Assert.Equal("2*503|5*501", Rows("SELECT Beilage FROM bestellung").Rows(0)(0))
                    Assert.Equal("503 2|501 5", String.Join("|", Rows("SELECT PLU, Anzahl FROM bestellungbeilagen ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1))))
                End Sub)
    End Sub

    <Fact>
    Public Sub BeilageButtonOpensChoiceOfSelectedOrder()
        AtTable(Sub(k)
                    ' 203 names a side dish but its BeilagenZwang is 0, so booking it opens no
                    ' dialog; the choice is made later through cmdBeilage.
                    PressKeys(k, "203=")
                    Pick(k, "1*Kaesespaetzle")
                    Dialog(Of frmKasseBeilagen)(Sub() k.cmdBeilage.PerformClick(),
                                                    Sub(b)
                                                        b.cmd1.PerformClick()
                                                        Tap(b.pBClose)
                                                    End Sub)
                    Assert.True(WaitFor(Function() Lines(k).Contains("+je 1*Beilagensalat")), String.Join(" / ", Lines(k)))
                    Pick(k, "1*Kaesespaetzle")
                    Dialog(Of frmKasseBeilagen)(Sub() k.cmdBeilage.PerformClick(),
                                                    Sub(b)
                                                        ' Reopening shows the earlier choice, so cmd2 adds
                                                        ' to it: 1 + 2 = 3.
                                                        Assert.Equal("1 * Beilagensalat", CType(b.GEAuswahl.DataSource, DataTable).Rows(0)("Name"))
                                                        b.cmd2.PerformClick()
                                                        Tap(b.pBClose)
                                                    End Sub)
                    Assert.True(WaitFor(Function() Lines(k).Contains("+je 3*Beilagensalat")), String.Join(" / ", Lines(k)))
                    Assert.Equal("3*504", Rows("SELECT Beilage FROM bestellung").Rows(0)(0))
                    Pick(k, "1*Kaesespaetzle")
                    PressKeys(k, "+=")
                    Pick(k, "2*Kaesespaetzle")
                    ' After marking the rows as sent, "+" adds a new row of 1 beside the sent row
                    ' of 2.
                    GlobaleVars.DB.ExecSQLNonQuery("UPDATE bestellung SET IsSending = 3;", "test")
                    k.FillPDAOrders()
                    Pick(k, "2*Kaesespaetzle")
                    PressKeys(k, "+=")
                    Pick(k, "1*Kaesespaetzle")
                    ' Each order row is expected to get its own copy of the side dish (504, 3 per
                    ' dish), with MengeOrderID equal to that row's quantity: 2 for the first row
                    ' and 1 for the second.
                    Assert.Equal("1 504 3 2|2 504 3 1", String.Join("|", Rows("SELECT BeilageZurOrderID, PLU, Anzahl, MengeOrderID FROM bestellungbeilagen ORDER BY ID").Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray))))
                End Sub)
    End Sub

    <Fact>
    Public Sub ButtonBarRaisesIndexAndTakesTexts()
        ' Needs no running program: the bar is made, tapped and read directly.
        Dim bar As New ctlButtonBar()
        Dim got As New List(Of Integer)
        AddHandler bar.Button_Click, Sub(i) got.Add(i)
        bar.ButtonTexte = {"Neu", "Alt", "Ende"}
        For Each b In {bar.Button1, bar.Button2, bar.Button3}
            Tap(b)
        Next
        ' Button_Click passes the button's number counted from 1, and ButtonTexte fills the texts
        ' in button order.
        Assert.Equal({1, 2, 3}, got)
        Assert.Equal("Neu Alt Ende", bar.Button1.Text & " " & bar.Button2.Text & " " & bar.Button3.Text)
    End Sub
End Class
