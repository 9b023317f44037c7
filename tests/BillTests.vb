''' <summary>
''' Settling a table with frmKasseTotal (TOTAL on the order screen). The stand-in's seed has sent
''' orders on table T2 of station 1: 2 x Kaesespaetzle with a side salad each (23,60 + 6,40),
''' 2 x Pils (8,20) and 1 x Apfelstrudel (5,90), 44,10 in all; server IDs 1 (salad 2), 3 and 4.
''' </summary>
Public Class BillTests
    ''' <summary>
    ''' First failure stored by Safe during the current test. It is Shared, so AtTable clears it
    ''' before each run and rethrows it after the program has closed.
    ''' </summary>
    Private Shared _failed As Exception

    ''' <summary>
    ''' A body that runs inside a dialog's modal loop keeps its failure for the end of the test: thrown
    ''' there, it would end in Mono's unhandled-exception dialog and leave the dialogs open.
    ''' </summary>
    Private Shared Function Safe(Of T)(ByVal body As Action(Of T)) As Action(Of T)
        ' Runs body but stores any exception instead of throwing it. Only the first one is kept
        ' and later ones are dropped, so the caller must check _failed once every dialog is gone.
        Return Sub(x)
                   Try
                       body(x)
                   Catch ex As Exception
                       If _failed Is Nothing Then _failed = ex
                   End Try
               End Sub
    End Function

    ''' <summary>Logs in with the PIN and opens table T2 of station 1; body runs once its orders show.</summary>
    Private Shared Sub AtTable(ByVal pin As String, ByVal body As Action(Of PdaServer, frmKasse), Optional ByVal beforeLogin As Action = Nothing)
        ' Cleared here because the Shared field may still hold the failure of the previous test.
        _failed = Nothing
        ' Set only after body returns. It stays False when the order screen never opens, and also
        ' when Safe swallowed a failure inside body.
        Dim reached = False
        Using srv As New PdaServer()
            FreshFolder(Konfig(srv.Port))
            RunProgram(Sub(main)
                           Sync(main)
                           ' beforeLogin runs after Sync and before Login, so a change it makes to
                           ' the local database is already in place when the PIN logs in.
                           If beforeLogin IsNot Nothing Then beforeLogin()
                           Login(main, pin, Safe(Of frmStation)(Sub(st) OpenTable(st, 1, "T2", Sub(k)
                                                                                                      Assert.True(WaitFor(Function() k.lvwOrder.Items.Count = 3 AndAlso k.cmdTotal.Enabled, 20), "orders not loaded")
                                                                                                      body(srv, k)
                                                                                                      reached = True
                                                                                                  End Sub)))
                       End Sub)
        End Using
        ' The stored failure is thrown before the reached check, so the real cause is what the
        ' test reports.
        If _failed IsNot Nothing Then Throw New Exception("test body failed", _failed)
        Assert.True(reached, "table body did not run to its end")
    End Sub

    ''' <summary>Taps the station's picture, then the table, as the waiter does; body runs while frmKasse is up.</summary>
    Private Shared Sub OpenTable(ByVal st As frmStation, ByVal station As Long, ByVal tisch As String, ByVal body As Action(Of frmKasse))
        ' Picks the picture whose Tag is the clsStation with this ID. First throws when no such
        ' station is shown.
        Tap(st.pStation.Controls.OfType(Of PictureBox)().First(Function(p) TypeOf p.Tag Is clsStation AndAlso CType(p.Tag, clsStation).ID = station))
        Dim t As Tisch = st.pTische.Controls.OfType(Of Tisch)().First(Function(x) x.TischName = tisch)
        ' A Nothing result fails the test here, since tapping the table is expected to bring up
        ' the order screen.
        Assert.NotNull(WhileShown(Of frmKasse)(Sub() Tap(t), Safe(body)))
    End Sub

    ''' <summary>Taps TOTAL; body runs while frmKasseTotal is up.</summary>
    Private Shared Function Total(ByVal k As frmKasse, ByVal body As Action(Of frmKasseTotal)) As frmKasseTotal
        Return WhileShown(Of frmKasseTotal)(Sub() k.cmdTotal.PerformClick(),
                                            Safe(Of frmKasseTotal)(Sub(t)
                                                ' Mono raises Activated only through a window manager, which Xvfb lacks;
                                                ' the device raises it when the dialog shows.
                                                GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(t, {EventArgs.Empty})
                                                body(t)
                                            End Sub))
    End Function

    ''' <summary>The handheld's name in its messages.</summary>
    Private Shared Function M() As String
        Return GlobaleVars.g_Kasse.Maschine
    End Function

    Private Shared Function Rows(ByVal lv As ListView) As String()
        ' Each row as its columns 2 and 3, quantity with name and then price, e.g.
        ' "2*Kaesespaetzle 23,60". A side dish row starts with "+je".
        Return lv.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(2).Text & " " & i.SubItems(3).Text).ToArray()
    End Function

    Private Shared Function Count(ByVal sql As String) As Integer
        ' First cell of the first result row, meant for COUNT(*) and other single-value queries.
        Return CInt(GlobaleVars.DB.ExecSQL(sql, "").Rows(0)(0))
    End Function

    ''' <summary>Bills everything by the payment tab's button, with the guest count on ctlNum.</summary>
    Private Shared Sub Bill(ByVal t As frmKasseTotal, ByVal button As Button, ByVal guests As String)
        ' With nothing checked, cmdAllR moves every position to the bill, as the first test shows.
        t.cmdAllR.PerformClick()
        t.cmdTotal.PerformClick()
        ' Index 2 is the payment tab; index 0 holds the open positions and index 1 the bill.
        Assert.Equal(2, t.tbAbrechnung.SelectedIndex)
        button.PerformClick()
        Assert.True(t.cNUm.Visible)
        ' Each digit presses the numpad button named "cmd" plus that digit, so "3" presses cmd3.
        ' An empty string presses no digit, and only Enter follows.
        For Each c As Char In guests
            CType(t.cNUm.CountPanel.Controls("cmd" & c), Button).PerformClick()
        Next
        t.cNUm.cmdEnter.PerformClick()
    End Sub

    <Fact>
    Public Sub TotalMovesPositionsBothWaysWithSumsAndClosePutsThemBack()
        AtTable("1", Sub(srv, k)
                         Dim t = Total(k, Sub(f)
                                              ' Seed positions in the order shown. 23,60 + 6,40 +
                                              ' 8,20 + 5,90 gives the 44,10 checked on the next
                                              ' line.
                                              Assert.Equal({"1*Apfelstrudel 5,90", "2*Kaesespaetzle 23,60", "+je 1*Beilagensalat 6,40", "2*Pils 0,5l 8,20"}, Rows(f.lvwBestellung))
                                              Assert.Equal("44,10 €", f.lblBSumme.Text)
                                              ' Checking the side dish checks its dish; both go to the bill.
                                              f.lvwBestellung.Items(2).Checked = True
                                              Assert.True(f.lvwBestellung.Items(1).Checked)
                                              f.cmdAllR.PerformClick()
                                              Assert.Equal(1, f.tbAbrechnung.SelectedIndex)
                                              Assert.Equal({"2*Kaesespaetzle 23,60", "+je 1*Beilagensalat 6,40"}, Rows(f.lvwAbrechnung))
                                              ' Only the dish and its salad moved: 23,60 + 6,40 =
                                              ' 30,00 is on the bill, and 8,20 + 5,90 = 14,10 is
                                              ' left.
                                              Assert.Equal("30,00 €", f.lblRSumme.Text)
                                              Assert.Equal("14,10 €", f.lblBSumme.Text)
                                              ' Nothing checked: "Zurück" takes all back, "Übernehmen" all over.
                                              f.cmdAllB.PerformClick()
                                              Assert.Equal(0, f.tbAbrechnung.SelectedIndex)
                                              Assert.Empty(f.lvwAbrechnung.Items)
                                              Assert.Equal("44,10 €", f.lblBSumme.Text)
                                              f.cmdAllR.PerformClick()
                                              Assert.Equal("44,10 €", f.lblSumme2.Text)
                                              ' Three rows, one per main order. The side salad
                                              ' lives in bestellungbeilagen, which the refusal
                                              ' test counts apart.
                                              Assert.Equal(3, Count("SELECT COUNT(*) FROM bestellung WHERE InRechnung = 1"))
                                              Tap(f.pBClose)
                                          End Sub)
                         Assert.False(t.Visible)
                         Assert.Equal(0, Count("SELECT COUNT(*) FROM bestellung WHERE InRechnung = 1"))
                         Assert.True(WaitFor(Function() k.lvwOrder.Items.Count = 3), "orders not back")
                         Assert.DoesNotContain(srv.Lines(), Function(l) l.Contains("<- 652"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub SplitSendsTheDishAndShowsItsParts()
        AtTable("1", Sub(srv, k)
                         Total(k, Sub(t)
                                      ' Item 1 is the 2*Kaesespaetzle, with its salad shown below
                                      ' it.
                                      t.lvwBestellung.Items(1).Selected = True
                                      t.cmdSplit.PerformClick()
                                      ' The dish and its salad become two of each, so 4 rows turn
                                      ' into 6.
                                      Assert.True(WaitFor(Function() t.lvwBestellung.Items.Count = 6), "split parts not shown: " & String.Join(";", Rows(t.lvwBestellung)))
                                      ' Prices are split per part, 23,60 into 11,80 and 6,40 into
                                      ' 3,20, so the sum stays 44,10.
                                      Assert.Equal({"1*Apfelstrudel 5,90", "1*Kaesespaetzle 11,80", "+je 1*Beilagensalat 3,20", "1*Kaesespaetzle 11,80", "+je 1*Beilagensalat 3,20", "2*Pils 0,5l 8,20"}, Rows(t.lvwBestellung))
                                      Assert.Equal("44,10 €", t.lblBSumme.Text)
                                  End Sub)
                         Dim log = srv.Lines()
                         ' Logged request, with CRLF shown as " // ": the handheld, PID 1, station
                         ' 1 and table T2, then server ID 1 of the dish.
                         Assert.Contains(log, Function(l) l.EndsWith("<- 697{#}" & M() & "{#}1{#}1{#}T2 // 1{#}"))
                         Dim i = log.FindIndex(Function(l) l.EndsWith("-> 679\R"))
                         Assert.True(i > 0 AndAlso log.Skip(i).Any(Function(l) l.Contains("<- 650" & M() & "{#}1{#}T2")), "no reload after 679")
                     End Sub)
    End Sub

    <Fact>
    Public Sub CashBillWithReceiptLeavesNothingAndMarksTheTableBilled()
        AtTable("1", Sub(srv, k)
                         ' A refresh from the register gives the rows new local IDs, apart from the server's.
                         Tap(k.pBSynchron)
                         ' Two 650 requests: one from opening the table and one from the refresh.
                         Assert.True(WaitFor(Function() srv.Lines().Where(Function(l) l.Contains("<- 650" & M() & "{#}1{#}T2")).Count() = 2 AndAlso k.lvwOrder.Items.Count = 3))
                         Dim t = Total(k, Sub(f)
                                              Assert.True(f.optZABar.Checked)
                                              ' Cash (preselected, B) with a printed receipt for 2
                                              ' guests.
                                              Bill(f, f.cmdBon, "2")
                                          End Sub)
                         Assert.True(WaitFor(Function() Messages.Any(Function(m) m.Contains("Erfolgreiche Abrechnung"))), "no success shown")
                         Assert.Contains("RE-Nr.  1", Messages.First(Function(m) m.Contains("Erfolgreiche")))
                         Assert.False(t.Visible)
                         ' The bill body carries the handheld, PID 1, station 1, table T2, payment
                         ' B, bill type B, printer BON and 2 guests, then server IDs 1, 3 and 4.
                         ' The local IDs renewed by the refresh are not what is sent.
                         Assert.Contains(srv.Lines(), Function(l) l.EndsWith("<- 652{#}" & M() & "{#}1{#}1{#}T2{#}B{#}B{#}BON{#}2 // 1{#} // 3{#} // 4{#}"))
                         Assert.Contains(srv.Lines(), Function(l) l.EndsWith("invoice 1 1/T2: 44.10 (B, B, BON, guests 2)"))
                         ' After a successful bill, both local order tables are empty and the
                         ' table is marked as billed.
                         Assert.Equal(0, Count("SELECT COUNT(*) FROM bestellung"))
                         Assert.Equal(0, Count("SELECT COUNT(*) FROM bestellungbeilagen"))
                         Assert.Equal(CInt(GlobaleVars.TischStatus.abgerechnet), Count("SELECT TischStatus FROM stationsdetails WHERE StationID = 1 AND TischName = 'T2'"))
                         Assert.Empty(k.lvwOrder.Items)
                     End Sub)
    End Sub

    <Fact>
    Public Sub InvoiceByCardOnA4ForThreeGuests()
        AtTable("1", Sub(srv, k)
                         Total(k, Sub(t)
                                      t.optZAKarte.Checked = True
                                      ' Card (K) with an A4 invoice (R) for 3 guests.
                                      Bill(t, t.cmdRechnung, "3")
                                      ' WahlPrinterRe: the bill waits for the printer.
                                      Assert.True(t.cmdP2.Visible)
                                      Assert.False(t.cmdRechnung.Enabled)
                                      ' Nothing is sent before a printer has been chosen.
                                      Assert.DoesNotContain(srv.Lines(), Function(l) l.Contains("<- 652"))
                                      t.cmdP2.PerformClick()
                                  End Sub)
                         Assert.True(WaitFor(Function() Messages.Any(Function(m) m.Contains("Erfolgreiche Abrechnung"))), "no success shown")
                         Assert.Contains(srv.Lines(), Function(l) l.EndsWith("<- 652{#}" & M() & "{#}1{#}1{#}T2{#}K{#}R{#}A4{#}3 // 1{#} // 3{#} // 4{#}"))
                         Assert.Contains(srv.Lines(), Function(l) l.EndsWith("invoice 1 1/T2: 44.10 (K, R, A4, guests 3)"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub BillTheRegisterRefusesIsReported()
        AtTable("1", Sub(srv, k)
                         ' Meanwhile the Pils (server ID 3) is billed elsewhere: the register refuses the whole bill.
                         Using c As New Net.Sockets.TcpClient("127.0.0.1", srv.Port)
                             Dim b = Text.Encoding.ASCII.GetBytes("652{#}X{#}1{#}1{#}T2{#}B{#}O{#}BON{#}1" & vbCrLf & "3{#}\R")
                             c.GetStream().Write(b, 0, b.Length)
                             Assert.True(WaitFor(Function() srv.Lines().Any(Function(l) l.Contains("-> 653X"))))
                         End Using
                         Total(k, Sub(t)
                                      ' Without the bill sender nothing is deleted; the bill goes once it is back.
                                      Dim sender = GlobaleVars.clsSR
                                      GlobaleVars.clsSR = Nothing
                                      Bill(t, t.cmdWithOutBon, "")
                                      GlobaleVars.clsSR = sender
                                      Assert.Contains(Messages, Function(m) m.Contains("keine Rechnungen an den Server gesendet"))
                                      ' Three main orders and one side dish are still stored
                                      ' locally; the two counts are joined as text, giving "3 1".
                                      Assert.Equal("3 1", Count("SELECT COUNT(*) FROM bestellung") & " " & Count("SELECT COUNT(*) FROM bestellungbeilagen"))
                                      Bill(t, t.cmdWithOutBon, "")
                                  End Sub)
                         Assert.True(WaitFor(Function() Messages.Any(Function(m) m.Contains("konnte  n i c h t  erstellt werden"))), "refusal not shown")
                         Assert.Contains("Tisch T2 (1)", Messages.First(Function(m) m.Contains("konnte")))
                         Assert.Contains(srv.Lines(), Function(l) l.EndsWith("<- 652{#}" & M() & "{#}1{#}1{#}T2{#}B{#}O{#}BON{#}1 // 1{#} // 3{#} // 4{#}"))
                         ' The refusal reply is 100 followed by the handheld, station and table,
                         ' joined by "#".
                         Assert.Contains(srv.Lines(), Function(l) l.EndsWith("-> 100" & M() & "#1#T2\R"))
                         Assert.DoesNotContain(Messages, Function(m) m.Contains("Erfolgreiche"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub TotalRefusedWithoutRightRK()
        ' Ben (3333) serves T2; here the register gives him no right to bill.
        AtTable("3333", Sub(srv, k)
                            ' Total must give Nothing, since no total dialog may open for a waiter
                            ' whose RK was set to 0 by the update passed as beforeLogin.
                            Assert.Null(Total(k, Sub(t)
                                                 End Sub))
                            ' The refusal is shown to the waiter as a message.
                            Assert.Contains(Messages, Function(m) m.Contains("dürfen keine Gäste abrechnen"))
                        End Sub,
                Sub() GlobaleVars.DB.ExecSQLNonQuery("UPDATE personal SET RK = 0 WHERE PIN = '3333';", ""))
    End Sub

    <Fact>
    Public Sub TotalRefusedWhileAnOrderIsUnsent()
        AtTable("1", Sub(srv, k)
                         ' An order typed in but not yet sent adds a fourth row.
                         k.txtPLU.Text = "404"
                         k.cmdEnter.PerformClick()
                         Assert.True(WaitFor(Function() k.lvwOrder.Items.Count = 4))
                         Dim n = Messages.Count
                         Assert.Null(Total(k, Sub(t)
                                              End Sub))
                         ' No new message appears: this refusal is silent, unlike the one for a
                         ' missing RK right.
                         Assert.Equal(n, Messages.Count)
                     End Sub)
    End Sub
End Class
