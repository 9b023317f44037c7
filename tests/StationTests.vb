Imports System.Drawing
Imports System.Reflection
''' <summary>The station screen: stations, tables with their status, table status from the server, opening a table.</summary>
Public Class StationTests
    ''' <summary>Syncs, logs in with the PIN and waits for the server's table status (T3 rings in the seed).</summary>
    Private Sub AtStation(ByVal srv As PdaServer, ByVal pin As String, ByVal body As Action(Of frmStation))
        ' START_STATION makes Restaurant, station 1, the first station shown. Its tables are T1 to
        ' T5.
        FreshFolder(Konfig(srv.Port) & "START_STATION{#}Restaurant{#}" & vbCrLf)
        RunProgram(Sub(main)
                       ' the sync starts once the server shows as reachable (checked every few seconds)
                       Assert.True(WaitFor(Function() GlobaleVars.WLAN.PDAServer_KomplettOkay, 15), "server not reachable")
                       Sync(main)
                       Login(main, pin, Sub(st)
                                            ' The body runs only once T3 is drawn as ringing,
                                            ' which shows the server's table status has arrived.
                                            Assert.True(WaitFor(Function() Status(st, "T3") = GlobaleVars.TischStatus.klingeltGericht), "no table status")
                                            body(st)
                                        End Sub)
                   End Sub)
    End Sub

    Private Shared Function FindTisch(ByVal st As frmStation, ByVal name As String) As Tisch
        ' The name indexer of the Controls collection gives Nothing when no table has that name.
        Return CType(st.pTische.Controls(name), Tisch)
    End Function

    ''' <summary>The status a table is drawn with.</summary>
    Private Shared Function Status(ByVal st As frmStation, ByVal name As String) As Integer
        Dim t As Tisch = FindTisch(st, name)
        ' The status is read from the private field _Status by reflection. The function returns -1
        ' when no such table is shown.
        Return If(t Is Nothing, -1, CInt(GetType(Tisch).GetField("_Status", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(t)))
    End Function

    Private Shared Function Rows(ByVal sql As String) As DataRowCollection
        ' Unlike the Rows of SendTests, this returns the rows themselves, so callers index cells
        ' directly, as in Rows(sql)(0)(0).
        Return GlobaleVars.DB.ExecSQL(sql, "test").Rows
    End Function

    Private Shared Function Picture(ByVal c As Control) As Bitmap
        ' Renders the control into a bitmap of its own size so single pixels can be compared.
        Dim b As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(b, New Rectangle(Point.Empty, b.Size))
        Return b
    End Function

    <Fact>
    Public Sub StartStationShowsItsTablesDrawnWithNames()
        Using srv As New PdaServer()
            AtStation(srv, "1", Sub(st)
                                    ' The station panel holds a picture and a label for each
                                    ' station, in that order, so Controls(1) is the label of
                                    ' station 1.
                                    Assert.Equal({"pB1", "lblStation1", "pB2", "lblStation2"}, st.pStation.Controls.Cast(Of Control).Select(Function(c) c.Name))
                                    Assert.Equal("Restaurant", st.pStation.Controls(1).Text)
                                    Assert.Equal(GlobaleVars.colSelectedStation, st.pStation.Controls(1).ForeColor)
                                    Assert.Equal(1, GlobaleVars.g_Kasse.StationID)
                                    Assert.Equal({"T1", "T2", "T3", "T4", "T5"}, st.pTische.Controls.Cast(Of Control).Select(Function(c) c.Name))
                                    ' Seed T2: Links 480, Oben 60, 300 x 240, six times the screen size at 192 dpi (here 96).
                                    Assert.Equal(New Rectangle(40, 8, 26, 21), FindTisch(st, "T2").Bounds)
                                    Dim square = Picture(FindTisch(st, "T2")), round = Picture(FindTisch(st, "T3"))
                                    ' The corner pixel shows the two shapes: black for the square
                                    ' T2, and the colour 255, 228, 181 for the round T3.
                                    Assert.Equal(Color.Black.ToArgb(), square.GetPixel(0, 0).ToArgb())
                                    Assert.Equal(Color.FromArgb(255, 228, 181).ToArgb(), round.GetPixel(0, 0).ToArgb())
                                    Assert.Equal(Color.White.ToArgb(), square.GetPixel(20, 16).ToArgb())
                                    ' the name in the upper left corner
                                    Assert.Contains(Enumerable.Range(5, 10), Function(x) square.GetPixel(x, 10).GetBrightness() < 0.5)
                                    ' the dishes the screen loads in the background, keyed by PLU
                                    Assert.True(WaitFor(Function() GlobaleVars.dtGerichte.PrimaryKey.Select(Function(c) c.ColumnName).SequenceEqual({"PLU"})), "dishes without their key")
                                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingStationByPictureAndByLabel()
        Using srv As New PdaServer()
            AtStation(srv, "1", Sub(st)
                                    ' Tapping the picture of station 2 switches to its tables A1
                                    ' to A3 and marks its label.
                                    Tap(st.pStation.Controls("pB2"))
                                    Assert.Equal(2, GlobaleVars.g_Kasse.StationID)
                                    Assert.Equal({"A1", "A2", "A3"}, st.pTische.Controls.Cast(Of Control).Select(Function(c) c.Name))
                                    Assert.Equal(GlobaleVars.colSelectedStation, st.pStation.Controls("lblStation2").ForeColor)
                                    ' Switching back through the label works the same way: five
                                    ' tables again, with only lblStation1 marked.
                                    Tap(st.pStation.Controls("lblStation1"))
                                    Assert.Equal(1, GlobaleVars.g_Kasse.StationID)
                                    Assert.Equal(5, st.pTische.Controls.Count)
                                    Assert.Equal(GlobaleVars.colSelectedStation, st.pStation.Controls("lblStation1").ForeColor)
                                    Assert.Equal(GlobaleVars.colStation, st.pStation.Controls("lblStation2").ForeColor)
                                    ' The switch sent 797 with the machine and station 2 to the
                                    ' server.
                                    Assert.True(srv.Received("797{#}" & GlobaleVars.g_Kasse.Maschine & "{#}2"))
                                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub StatusRequestShowsOwnersAndForeignTablesNeedTheRight()
        Using srv As New PdaServer()
            AtStation(srv, "2222", Sub(st)
                                       ' The count of 797 lines before the tap is the baseline.
                                       ' The wait ends once there are more 798 lines than that
                                       ' count.
                                       Dim asked = srv.Lines().Where(Function(l) l.Contains("<- 797")).Count()
                                       Tap(st.pBSynchron)
                                       Assert.True(WaitFor(Function() srv.Lines().Where(Function(l) l.Contains("-> 798")).Count() > asked))
                                       ' The reply stores T2 as open and owned by PersonalID 3,
                                       ' and the drawn table shows the same owner.
                                       Dim r = Rows("SELECT TischStatus, PersonalID FROM stationsdetails WHERE StationID = 1 AND TischName = 'T2'")(0)
                                       Assert.Equal({CLng(GlobaleVars.TischStatus.offen), 3L}, {CLng(r(0)), CLng(r(1))})
                                       Assert.Equal(3, FindTisch(st, "T2").Bediener)
                                       ' Records with name and status only set the status of each table.
                                       GetType(frmStation).GetMethod("TCP_TischStatus_ReceiveData", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(st, {Nothing, "798T4|2{#}T5|1\R"})
                                       Assert.Equal({CInt(GlobaleVars.TischStatus.offen), CInt(GlobaleVars.TischStatus.abgerechnet)}, {Status(st, "T4"), Status(st, "T5")})
                                       ' WhileShown returns Nothing because tapping the other
                                       ' person's table never opens frmKasse for this PIN; the
                                       ' warning is shown instead.
                                       Assert.Null(WhileShown(Of frmKasse)(Sub() Tap(FindTisch(st, "T2")), Sub(k) k.Close())) ' Ben's; Anna lacks RTZ
                                       Assert.Contains(Messages, Function(m) m.Contains("keine Zugriffsrechte für fremde Tische"))
                                   End Sub)
            ' Because the table never opened, nothing naming T2 was sent to the server.
            Assert.DoesNotContain(srv.Lines(), Function(l) l.Contains("{#}T2{#}"))
        End Using
    End Sub

    <Fact>
    Public Sub TappingTheIconOfARingingTableResetsIt()
        Using srv As New PdaServer()
            AtStation(srv, "1", Sub(st)
                                    Dim t3 = FindTisch(st, "T3")
                                    ' a tap on the icon in the lower right corner
                                    Dim iconTap = Sub()
                                                      ' OnMouseDown gets a point two pixels inside the
                                                      ' lower right corner, so the following tap lands on
                                                      ' the icon and not on the table itself.
                                                      GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(t3, {New MouseEventArgs(MouseButtons.Left, 1, t3.Width - 2, t3.Height - 2, 0)})
                                                      Tap(t3)
                                                  End Sub
                                    Assert.Null(WhileShown(Of frmKasse)(iconTap, Sub(k) k.Close())) ' the table does not open
                                    ' T3 goes to free both on screen and in stationsdetails.
                                    Assert.True(WaitFor(Function() Status(st, "T3") = GlobaleVars.TischStatus.frei))
                                    Assert.Equal(CLng(GlobaleVars.TischStatus.frei), CLng(Rows("SELECT TischStatus FROM stationsdetails WHERE StationID = 1 AND TischName = 'T3'")(0)(0)))
                                    ' The reset sent 777 with the machine, station 1 and T3.
                                    Assert.True(srv.Received("777{#}" & GlobaleVars.g_Kasse.Maschine & "{#}1{#}T3"))
                                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TappingATableLoadsItsOrdersIntoTheOrderScreen()
        Using srv As New PdaServer()
            AtStation(srv, "1", Sub(st)
                                    OpenTable(st, "T2", Sub(k)
                                                            ' The wait is for exactly three lines: two dishes
                                                            ' and the side dish of the second one.
                                                            Assert.True(WaitFor(Function() k.lvwOrder.Items.Count = 3)) ' guest 1
                                                            Assert.Equal({"1*Apfelstrudel", "2*Kaesespaetzle", "+je 1*Beilagensalat"}, k.lvwOrder.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text))
                                                            ' Loading the orders stores them locally with
                                                            ' IsSending 4, both in bestellung and in
                                                            ' bestellungbeilagen.
                                                            Assert.Equal(3L, CLng(Rows("SELECT COUNT(*) FROM bestellung WHERE Tisch = 'T2' AND IsSending = 4")(0)(0)))
                                                            Assert.Equal("Beilagensalat", Rows("SELECT Name FROM bestellungbeilagen WHERE Tisch = 'T2' AND IsSending = 4")(0)(0))
                                                            Tap(k.pBClose)
                                                        End Sub)
                                    ' After closing, T2 is open, while T3 stays free after being
                                    ' opened and closed without any orders.
                                    Assert.Equal(GlobaleVars.TischStatus.offen, Status(st, "T2"))
                                    OpenTable(st, "T3", Sub(k) Tap(k.pBClose))
                                    Assert.Equal(GlobaleVars.TischStatus.frei, Status(st, "T3"))
                                    ' The load request for T2 went out as 650 with the machine,
                                    ' station 1, table T2 and 0. Here there is no separator
                                    ' between 650 and the machine.
                                    Assert.True(srv.Received("650" & GlobaleVars.g_Kasse.Maschine & "{#}1{#}T2{#}0"))
                                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TheClosePictureAsksAndReturnsToThePinPad()
        Using srv As New PdaServer()
            ' The OnForm handler reads answer each time it runs, so changing it between the two
            ' taps changes the reply to the logout question.
            Dim answer = DialogResult.No
            AtStation(srv, "1", Sub(st)
                                    OnForm(Function(f) AnswerMessage(f, "Möchten Sie sich wirklich abmelden?", answer))
                                    Tap(st.pBClose)
                                    ' Answering No keeps the station screen open.
                                    Assert.True(st.Visible)
                                    answer = DialogResult.Yes
                                    Tap(st.pBClose)
                                    Assert.False(st.Visible)
                                    ' Answering Yes hides the station screen and leaves the single
                                    ' main form visible.
                                    Assert.True(Application.OpenForms.OfType(Of frmMain)().Single().Visible)
                                End Sub)
        End Using
    End Sub
End Class
