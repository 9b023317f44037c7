' Shows a strip of station icons and, for the selected station, a panel of table controls, and
' opens the checkout form when a table is clicked. On load it starts a background preload of
' course names and dish tables, starts worker threads for sending orders and invoices unless in
' demo mode, and builds the station strip from the Stationen table. If that table is empty it
' forces a sync dialog. Selecting a station stores it in g_Kasse, rebuilds the tables from the
' Tische table, and sends a TCP status request. The replies are buffered in _szBuffer, cut at "\R"
' markers, and applied to stationsdetails and the table controls through _szDataStream. Closing
' stops the loaders and threads and closes the license and login connections, while a timer keeps
' checking for overdue orders.
Imports ZenvaVio.clsSendOrder
Imports ZenvaVio.clsSendRechnungen
Imports ZenvaVio.clsLoadOrders

Imports System.Threading

Public Class frmStation

    Inherits System.Windows.Forms.Form
    '#######################################################################################

    Private Const _TestAusschriften As Boolean = False
    Private Const _cS As String = "STATION"

    ''' <summary>
    ''' False while clslb reports working status 1, and True once clslb raises Complete.
    ''' </summary>
    Private bLoadPDAOrderComplete As Boolean
    ''' <summary>
    ''' Set in StationClick's Finally to the station just handled. It is Nothing when the click
    ''' failed before the station was read from the picture's Tag.
    ''' </summary>
    Private OldSelectedStation As clsStation

    ''' <summary>
    ''' pBStation and lblNStation are reused for each station row in LoadStations. After the loop,
    ''' pBStation refers to the last station picture created.
    ''' </summary>
    Friend pBStation As PictureBox
    Friend lblNStation As Label
    Friend cmdTisch As PictureBox
    Friend lblNTisch As Label

    ''' <summary>
    ''' Order loader whose events are wired once in the constructor. It is restarted on every
    ''' station and table click, and set to Nothing while closing, which is why TischClick checks it
    ''' first.
    ''' </summary>
    Friend clslb As clsLoadOrders

    Private _StationLabelBackColor As Color = Color.FromArgb(255, 255, 189)
    Private _StationLabelFont As Font = New Font("Tahoma", GlobaleVars.nFontSizeTxt, FontStyle.Regular)
    ''' <summary>
    ''' mRGB receives the three colour parts split out in LoadTische. _Stationen and _Tische start
    ''' empty and are replaced through the write-only properties.
    ''' </summary>
    Private mRGB() As String = New String(3) {}, _Stationen As New DataTable(), _Tische As New DataTable()


    ''' <summary>
    ''' Payload of the last complete server reply: the text between the 3-character code and the
    ''' "\R" marker. SaveTischStatus reads it.
    ''' </summary>
    Private _szDataStream As String
    ''' <summary>
    ''' Holds received text across ReceiveData calls until a "\R" marker completes a message. Both
    ''' TCP receivers append to this one buffer.
    ''' </summary>
    Private _szBuffer As String = ""
    Private Const _LTS As String = "TISCHSTATUS"        ' Objekt-Name zum Versenden


    Private nServerOrderStatus As Integer = 0
    ''' <summary>
    ''' Created once, either in Load or on the first table click, and reused modally for every
    ''' table. Closing stops its timer and closes it.
    ''' </summary>
    Private fKasse As frmKasse = Nothing
    ''' <summary>
    ''' Counts station selections. The count only appears in StationClick's error log.
    ''' </summary>
    Private nStationKlicks As Long = 0

    ''' <summary>
    ''' Stored as Object and cast back to Color in pStation_EnabledChanged and StationAnsicht.
    ''' Disposed sets both to Nothing.
    ''' </summary>
    Private StationBackColorWait As Object = Color.FromArgb(196, 196, 196)
    Private StationBackColorNormal As Object = Color.FromArgb(255, 255, 189)

    ''' <summary>
    ''' Must be set before the form loads, because LoadStations iterates these rows. If it is left
    ''' at the empty default table, LoadStations finds no stations and returns False.
    ''' </summary>
    Public WriteOnly Property Stationen() As DataTable
        Set(ByVal value As DataTable)
            _Stationen = value
        End Set
    End Property
    ''' <summary>
    ''' Rows are filtered by StationID in LoadTische. Each row must supply Breite, Hoehe, Links,
    ''' Oben, HGColor, TischName, Form and TischStatus.
    ''' </summary>
    Public WriteOnly Property Tische() As DataTable
        Set(ByVal value As DataTable)
            _Tische = value
        End Set
    End Property

    ''' <summary>
    ''' InitBWPreLoad creates the worker here, so StartPreLoad in Load can run it without recreating
    ''' it. The loader handlers are attached only once, for the life of the form.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        InitBWPreLoad()

        clslb = New clsLoadOrders
        AddHandler clslb.WorkingStatus, AddressOf LoadPDaOrderWorkingStatus
        AddHandler clslb.Complete, AddressOf LoadPDAOrderComplete
    End Sub

    Private Sub frmStation_Activated(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Hides the shared wait form whenever this form regains focus.
        If fWait.Visible Then
            fWait.Visible = False
        End If
        ' Marks this form as active for the WLAN object. Deactivate clears the value again.
        GlobaleVars.WLAN.ActiveForm = "Station"
    End Sub

    ''' <summary>
    ''' Steps run in this order: start the preload worker, reset the colours, start the worker
    ''' threads (skipped in demo mode), then build the station strip, which also selects a station
    ''' and loads its tables.
    ''' </summary>
    Private Sub frmStation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Cursor.Current = Cursors.WaitCursor

            StartPreLoad()

            pTische.Refresh()
            GlobaleVars.LogFileKuerzen()

            StationAnsicht()

            If Not GlobaleVars.g_App.Demo Then
                CreatePDAOrderThread()
                CreateServerOrderThread()
                CreateSendeREThread()               ' Senden von Rechnungen
            End If
            Cursor.Current = Cursors.Default

            ' LoadStations returns False both when there are no rows and when it throws. After the
            ' sync dialog it is called once more, and that second result is not checked.
            If Not LoadStations() Then
                ' Möglicherweise ist es nicht die erste Anmeldung, also keine Synchronisation
                ' und eine neue Session hat begonnen, nachdem der PDA-Server wieder zurückgesetzt wurde
                ' => damit liegen keine Stationen mehr vor
                ' => Neuanmeldung erzwingen

                Dim fs As New frmSync
                fs.ShowDialog()

                LoadStations()
            End If

            ' OOTimer is taken as the interval in milliseconds between overdue-order checks.
            OldOrderTimer.Interval = CInt(GlobaleVars.g_Kasse.OOTimer)

            If fKasse Is Nothing Then
                fKasse = New frmKasse()
            End If

        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.Load " & ex.Message)

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub frmStation_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        GlobaleVars.WLAN.ActiveForm = ""
    End Sub

    ''' <summary>
    ''' Demo mode closes without asking. DoEvents lets pending paints run before Close triggers the
    ''' long Closing handler.
    ''' </summary>
    Private Sub pBClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBClose.Click
        If Not GlobaleVars.g_App.Demo Then
            If MsgBox("Möchten Sie sich wirklich abmelden?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), "") = MsgBoxResult.No Then
                Return
            End If
            Me.Refresh()
        End If

        Application.DoEvents()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Clears and removes both panels and closes the checkout form first. It then shows a status
    ''' text box while each background worker is stopped in its own Try block. That way a failure in
    ''' one block does not skip the next one, and only the ServerOrder block logs its exception.
    ''' </summary>
    Private Sub frmStation_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim txt As TextBox

        Try
            pStation.Controls.Clear()
            pTische.Controls.Clear()

            Me.Controls.Remove(pTische)
            Me.Controls.Remove(pStation)

            fKasse.TimerKasse.Enabled = False
            fKasse.Close()

            ' The status text box is built in code and is the only visible control once the panels
            ' are removed. Each block below appends one progress line to it.
            txt = New TextBox
            With txt
                .BorderStyle = BorderStyle.None
                .Size = New Size(480, 550)
                .Multiline = True
                .ReadOnly = True
                .Location = New Point(5, 75)
                .BackColor = Color.White
                .ForeColor = Color.Black
                .Visible = True
                .Text = "Bitte warten ..."
            End With
            Me.Controls.Add(txt)
            Me.Refresh()

            Cursor.Current = Cursors.WaitCursor
            '############################################################################
            ' Die Prozesse laufen bereits
            Try
                With txt
                    .Text = .Text & vbCrLf & "> Prozess zum Laden der Bestellungen beendet"

                    ' clsSB is stopped here and checked again in the third block, where the
                    ' Nothing test turns the second stop into a no-op.
                    If Not clslb Is Nothing Then
                        clslb.Stopp()
                        clslb = Nothing
                    End If
                    If Not clsSB Is Nothing Then
                        clsSB.Stopp()
                        clsSB = Nothing
                    End If

                    ' The reference is cleared whether or not Abort ran, so later code sees no
                    ' PDAOrder thread.
                    If Not GlobaleVars.PDAOrder Is Nothing Then
                        GlobaleVars.PDAOrder.Abort()
                    End If
                    GlobaleVars.PDAOrder = Nothing

                    If GlobaleVars.cLogLevel.LogEXTRAS Then
                        GlobaleVars.Protokoll(Space(60) & " PDAOrder.Thread wird beendet, weil Station-Fenster geschlossen wird. ", False)
                    End If
                End With
            Catch exP As Exception
            End Try
            Try
                With txt
                    .Text = .Text & vbCrLf & "> Prozess zum Senden der Rechnungen beendet"

                    If Not GlobaleVars.clsSR Is Nothing Then
                        GlobaleVars.clsSR.Stopp()
                        GlobaleVars.clsSR = Nothing
                    End If

                    If Not GlobaleVars.SendeRE Is Nothing Then
                        GlobaleVars.SendeRE.Abort()
                    End If
                    GlobaleVars.SendeRE = Nothing

                    If GlobaleVars.cLogLevel.LogEXTRAS Then
                        GlobaleVars.Protokoll(Space(60) & " SendeRE.Thread  wird beendet, weil Station-Fenster geschlossen wird. ", False)
                    End If
                End With
            Catch exSR As Exception
            End Try
            Try
                With txt
                    .Text = .Text & vbCrLf & "> Prozess zum Senden der Bestellungen beendet"


                    If Not clsSB Is Nothing Then
                        clsSB.Stopp()
                        clsSB = Nothing
                    End If

                    If Not GlobaleVars.ServerOrder Is Nothing Then
                        GlobaleVars.ServerOrder.Abort()
                    End If
                    GlobaleVars.ServerOrder = Nothing

                    If GlobaleVars.cLogLevel.LogEXTRAS Then
                        GlobaleVars.Protokoll(Space(60) & " ServerOrder.Thread  wird beendet, weil Station-Fenster geschlossen wird. ", False)
                    End If
                End With
            Catch exSO As Exception
                GlobaleVars.Protokoll("STATIONException beim frmStation.Close " & exSO.ToString)
            End Try

            Try
                With txt
                    .Text = .Text & vbCrLf & "> Prozess zur Synchronisation beendet"
                End With
            Catch exTS As Exception
            End Try

            ' Closing CL_Lizenz here goes through the inner Catch. The later Close call has no
            ' inner Try, so its exceptions reach the outer Catch and are logged.
            Try
                If Not GlobaleVars.CL_Lizenz Is Nothing Then
                    GlobaleVars.CL_Lizenz.Close()
                End If
            Catch exCL As Exception

            End Try

            If Not GlobaleVars.CL_Lizenz Is Nothing Then
                GlobaleVars.CL_Lizenz.Close()
            End If

            Try
                If Not GlobaleVars.CL_Login Is Nothing Then
                    GlobaleVars.CL_Login.Close()
                End If

                With txt
                    .Text = .Text & vbCrLf & "> Abmeldung am Server erfolgt ..."
                End With

            Catch exCL As Exception

            End Try

        Catch ex As Exception

            GlobaleVars.Protokoll("STATION.Closing " & ex.Message)

        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Drops the form's references once it is disposed. bwPreLoad is the only object that is
    ''' explicitly disposed.
    ''' </summary>
    Private Sub frmStation_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            If Not StationBackColorWait Is Nothing Then
                StationBackColorWait = Nothing
            End If
            If Not StationBackColorNormal Is Nothing Then
                StationBackColorNormal = Nothing
            End If

            If Not fKasse Is Nothing Then
                fKasse = Nothing
            End If

            If Not clslb Is Nothing Then
                clslb = Nothing
            End If

            If Not _Stationen Is Nothing Then
                _Stationen = Nothing
            End If
            If Not _Tische Is Nothing Then
                _Tische = Nothing
            End If

            If Not bwPreLoad Is Nothing Then
                bwPreLoad.Dispose()
                bwPreLoad = Nothing
            End If
        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.Disposed " & ex.ToString)
        End Try
    End Sub

#Region "PreLoad für Gerichte und Beilagen"
    ' --------------------------------------------------------------------------
    ' dient zum Laden der Gericht-Listen und Bediener-Listen, um später
    ' das langwierige Laden der Listen aus der SDF-DB zu vermeiden.
    ' Der Laufzeitgewinn ist gleich 0, weil der erste Zugriff auf die SDF-DB
    ' extrem schnell vonstatten geht. Man muss nur die erste Verbindung
    ' herstellen
    Private bwPreLoad As OpenNETCF.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Recreates the worker if Disposed has cleared it, then runs bwPreLoad_DoWork asynchronously.
    ''' Errors from starting the worker are only logged.
    ''' </summary>
    Public Sub StartPreLoad()
        Try
            If bwPreLoad Is Nothing Then
                InitBWPreLoad()
            End If

            If Not bwPreLoad Is Nothing Then
                ' Start the asynchronous operation
                bwPreLoad.RunWorkerAsync()
            End If
        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.StartPreLoad " & ex.Message)
        End Try
    End Sub

#End Region

    ' ############################################################################################
    ' Verarbeitung von Messages
    ' ============================================================================================

    Private Sub pStation_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pStation.EnabledChanged
        ' StationClick disables pStation while it works, so the strip shows the grey wait colour
        ' until the Finally re-enables it.
        With pStation
            If .Enabled Then
                .BackColor = CType(StationBackColorNormal, Color)
            Else
                .BackColor = CType(StationBackColorWait, Color)
            End If
        End With
    End Sub

    ' ============================================================================================

    Private Function LoadStations() As Boolean
        ' Builds one picture and one label per station row, sizes the strip, and selects a start
        ' station. All pixel sizes are divided by _nF; for example, the picture is 47x55 when _nF
        ' is 1 and 23.5x27.5 (then converted to Size) when _nF is 2.
        Dim StationenRow As DataRow, nStations As Integer = 0
        Dim nLabelHoehe As Single = 0, nStreifenHoehe As Single, nBildHoehe As Single, nLabelBreite As Single, nBildBreite As Single
        Dim tL As Single
        Dim cStation As String = "", StationID As Long = 0
        Dim Sta As clsStation = Nothing, pBStartStation As PictureBox = Nothing
        Dim nTickCount As Integer = 0

        nBildBreite = 47 / GlobaleVars._nF
        nBildHoehe = 55 / GlobaleVars._nF

        nTickCount = Environment.TickCount


        Try
            Cursor.Current = Cursors.WaitCursor

            StationAnsicht()
            pStation.Controls.Clear()

            nLabelBreite = 90

            nLabelHoehe = 28
            nStreifenHoehe = 135

            If Not GlobaleVars.WLAN Is Nothing Then
                ' StationHeight 2 selects taller labels (52) and a taller strip (155). Any other
                ' value keeps 28 and 135.
                If GlobaleVars.WLAN.StationHeight = 2 Then
                    nLabelHoehe = 52
                    nStreifenHoehe = 155
                End If
            End If

            nLabelHoehe = nLabelHoehe / GlobaleVars._nF
            nStreifenHoehe = nStreifenHoehe / GlobaleVars._nF
            nLabelBreite = nLabelBreite / GlobaleVars._nF

            ' Controls are named pB<n> and lblStation<n>, with n counting from 1. StationClick
            ' tells pictures and labels apart only by these name prefixes.
            For Each StationenRow In _Stationen.Rows
                nStations += 1

                pBStation = New PictureBox
                With pBStation                        ' 
                    .Name = "pB" & nStations
                    .Image = My.Resources.Station

                    .SizeMode = PictureBoxSizeMode.StretchImage
                    .Size = New Size(nBildBreite, nBildHoehe)           ' 

                    cStation = StationenRow("StationName").ToString
                    StationID = CLng(StationenRow("StationID"))

                    Sta = New clsStation
                    With Sta
                        .Color = StationenRow("BGColor").ToString
                        .ID = StationID
                        .Name = cStation
                    End With
                    ' The picture's Tag carries the clsStation that StationClick copies into
                    ' g_Kasse.
                    .Tag = Sta

                    ' The first row is the default start station. A row whose name equals
                    ' WLAN.StartStation overrides it, and if several rows match, the last match
                    ' wins.
                    If nStations = 1 Then
                        GlobaleVars.g_Kasse.StationName = cStation
                        GlobaleVars.g_Kasse.StationID = StationID

                        GlobaleVars.g_Kasse.StationHGColor = StationenRow("BGColor").ToString
                        pBStartStation = pBStation
                    End If
                    If Not GlobaleVars.WLAN Is Nothing Then
                        If cStation = GlobaleVars.WLAN.StartStation Then
                            GlobaleVars.g_Kasse.StationName = cStation
                            GlobaleVars.g_Kasse.StationID = StationID

                            GlobaleVars.g_Kasse.StationHGColor = StationenRow("BGColor").ToString
                            pBStartStation = pBStation
                        End If
                    Else
                        GlobaleVars.Protokoll(Space(30) & Now & " ! ! !   WLAN Is Nothing", False)
                    End If

                    ' Stations sit 100/_nF apart, starting at 20/_nF. With _nF = 1, the third
                    ' station gets CInt(20 + 100*2) = 220; with _nF = 2 it gets 110.
                    tL = CInt((20 / GlobaleVars._nF) + (100 / GlobaleVars._nF) * (nStations - 1))
                    .Location = New Point(tL, 5)

                    pStation.Controls.Add(pBStation)
                    AddHandler pBStation.Click, AddressOf StationClick
                End With

                ' ---------------------------------------------------------------------------------

                lblNStation = New Label
                With lblNStation                        ' 
                    .Name = "lblStation" & nStations
                    .Text = cStation                        ' 

                    .TextAlign = ContentAlignment.TopLeft
                    ' Each label starts 15/_nF left of its picture and 60/_nF lower. With _nF = 1
                    ' and tL = 220, the label lands at (205, 65).
                    .Location = New Point(tL - (15 / GlobaleVars._nF), 5 + (60 / GlobaleVars._nF))
                    .Size = New Size(nLabelBreite, nLabelHoehe)
                    .Font = _StationLabelFont
                    .BackColor = _StationLabelBackColor
                    ' The label's Tag points to its picture, so a label click is redirected to the
                    ' picture in StationClick and the selected label can be found by reference.
                    .Tag = pBStation
                End With
                pStation.Controls.Add(lblNStation)
                AddHandler lblNStation.Click, AddressOf StationClick
            Next


            ' The station strip sits at the bottom. pTische fills the height between StationPanel
            ' at the top and the strip.
            pStation.Height = CInt(nStreifenHoehe)
            pTische.Height = Me.Height - StationPanel.Height - pStation.Height
            pStation.Top = StationPanel.Height + pTische.Height
            pStation.Refresh()

            ' With no rows, the user is told to synchronise and the caller gets False. No station
            ' is selected and no tables are loaded.
            If nStations <= 0 Then
                MsgBox("Keine Stationen vorhanden. Bitte synchronisieren Sie den PDA mit der Hauptkasse.", CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Information, MsgBoxStyle))
                Return False
            End If
            ' Erste Sation bei Programmbeginn: Passive/Inaktive Station

            LoadStations = True

            ' If no row matches StartStation, pBStartStation still refers to the first station,
            ' and that one is selected. StationClick then sets the g_Kasse station fields from
            ' the station it is given.
            If pBStartStation Is Nothing Then
                pBStartStation = pBStation
            End If

            ' Called directly with Nothing as the event args. StationClick does not use them.
            StationClick(pBStartStation, Nothing)
        Catch ex As Exception
            LoadStations = False
            GlobaleVars.Protokoll("STATION.LoadStations " & ex.Message)

        Finally
            If GlobaleVars.cLogLevel.LogENVIR Then
                ' Logs the elapsed milliseconds since nTickCount, even when loading failed.
                GlobaleVars.Protokoll(Space(100) & "Laden der Stationsansicht für  " & GlobaleVars.g_Kasse.StationName & " dauert " & Environment.TickCount - nTickCount & " ms ", False)
            End If


            Cursor.Current = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Resets the header colour, the strip colour and the close button image. LoadStations calls
    ''' this again on every reload.
    ''' </summary>
    Private Sub StationAnsicht()
        StationPanel.BackColor = Color.FromArgb(75, 91, 151)
        pStation.BackColor = CType(StationBackColorNormal, Color)

        pBClose.Image = My.Resources.cmdClose_Text
    End Sub

    ''' <summary>
    ''' Handles clicks on a station picture or its label. It highlights the chosen station, copies
    ''' it into g_Kasse, restarts the order loader, rebuilds the tables, and then asks the server
    ''' for current table statuses.
    ''' </summary>
    Private Sub StationClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As Control
        Dim st As clsStation = Nothing
        ' Code InitLayout: Sender.Tag enthält die Pointer auf das darunter liegende Label.lblStation, welches das ForeColor hat

        ' A station label stands for the picture in its Tag.
        If TypeOf sender Is Label Then sender = CType(sender, Label).Tag
        Try
            ' Disabling the strip also switches it to the wait colour. Finally re-enables it, even
            ' when an exception occurs.
            pStation.Enabled = False

            ' Old table controls are removed before the new station's tables are added.
            pTische.Controls.Clear()
            pTische.Refresh()

            nStationKlicks += 1
            If GlobaleVars.bShowAllMemoryTests Then
                GlobaleVars.MemoryTest(True, "  StationClick.Anfang  ")
            End If

            For Each ctrl In pStation.Controls
                ' Every picture is first reset to the normal icon and every label to colStation.
                ' Only the label whose Tag is the clicked picture gets colSelectedStation.
                If Mid(ctrl.Name, 1, 2) = "pB" Then
                    CType(ctrl, PictureBox).Image = My.Resources.Station
                End If
                If Mid(ctrl.Name, 1, 10) = "lblStation" Then
                    CType(ctrl, Label).ForeColor = GlobaleVars.colStation
                    If CType(ctrl, Label).Tag Is sender Then                            ' Die Labels haben diesen Inhalt
                        CType(ctrl, Label).ForeColor = GlobaleVars.colSelectedStation
                    End If
                End If
            Next

            CType(sender, PictureBox).Image = My.Resources.SelectedStation

            st = CType(CType(sender, PictureBox).Tag, clsStation)

            If GlobaleVars.cLogLevel.LogEXTRAS Then
                GlobaleVars.Protokoll(vbCrLf & Space(110) & " - - - - - STATIONCLICK - - -  " & st.Name & "  ID = " & st.ID & " - - ", False)
            End If


            ' These fields drive LoadTische's row filter and background colour, and the station ID
            ' sent in TischStatusAnfrage.
            GlobaleVars.g_Kasse.StationName = st.Name
            GlobaleVars.g_Kasse.StationID = st.ID
            GlobaleVars.g_Kasse.StationHGColor = st.Color

            ' Start Preload of Orders before read the heck out of the server
            clslb.Start(Me)


            ' Tables first show the statuses stored in _Tische. The server's statuses arrive
            ' later, when a 798 reply reaches TCP_TischStatus_ReceiveData.
            LoadTische(GlobaleVars.g_Kasse.StationID)
            If GlobaleVars.cLogLevel.LogEXTRAS Then
                GlobaleVars.Protokoll(Space(130) & " - - - - - LoadTische durch => LoadTischStatus ", False)
            End If
            TischStatusAnfrage()

        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.Click: " & ex.Message & vbCrLf & " KLicks = " & nStationKlicks)

        Finally
            OldSelectedStation = st
            pStation.Enabled = True
            If Not st Is Nothing Then
                st = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the Tisch controls for one station from _Tische, whose layout values are six times
    ''' the on-screen size. For example, Links 600, Oben 300, Breite 120, Hoehe 90 with _nF 1 gives
    ''' location (100, 55) and a control size of 21x16.
    ''' </summary>
    Private Sub LoadTische(ByVal StationID As Long)
        Dim tW, tH As Integer, t As Tisch, tDr() As DataRow, td As DataRow
        Dim nTickCounter As Integer = 0

        nTickCounter = Environment.TickCount

        Try
            Cursor.Current = Cursors.WaitCursor

            With pTische
                .SuspendLayout()
                ' StationHGColor must hold three integers separated by "{#}". With fewer parts,
                ' mRGB(2) raises, the error is logged, and no tables are added.
                mRGB = Split(GlobaleVars.g_Kasse.StationHGColor, "{#}", -1, CompareMethod.Text)
                .BackColor = Color.FromArgb(CInt(mRGB(0)), CInt(mRGB(1)), CInt(mRGB(2)))
                With .Controls
                    tDr = _Tische.Select("StationID = " & StationID)
                    For Each td In tDr
                        tW = td("Breite") / 6
                        tH = td("Hoehe") / 6
                        t = New Tisch
                        With t
                            ' Only the location is divided by _nF. Breite and Hoehe, and therefore
                            ' the control size, are not scaled by it.
                            .Location = New Point(td("Links") / 6 / GlobaleVars._nF, CInt(td("Oben") / 6 + 5) / GlobaleVars._nF)
                            .Breite = tW
                            .Hoehe = tH
                            .Links = 0
                            .Oben = 0
                            .Width = CInt(.Breite + 1)
                            .Height = CInt(.Hoehe + 1)
                            .HGColor = td("HGColor").ToString
                            .ControlHGColor = GlobaleVars.g_Kasse.StationHGColor
                            .TischName = td("TischName").ToString
                            .TischForm = CInt(td("Form"))
                        End With
                        .Add(t)

                        t.TischStatus = CInt(td("TischStatus"))
                        AddHandler t.TischClick, AddressOf TischClick
                        AddHandler t.StatusReset, AddressOf Tisch_StatusReset
                    Next
                End With
                pBSynchron.Visible = True
            End With
        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.LoadTische " & ex.Message)

        Finally
            Cursor.Current = Cursors.Default
            ' ResumeLayout is in Finally so the panel lays out again even after a failed load.
            pTische.ResumeLayout()
            If Not t Is Nothing Then
                t = Nothing
            End If
            tDr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Raised by a Tisch with its name and owning staff ID. Tables owned by someone else are
    ''' refused unless the user has P_RTZ or the app is in demo mode. Otherwise statuses are
    ''' refreshed from the database, the checkout form is shown modally, and the table's status is
    ''' set from the result.
    ''' </summary>
    Private Sub TischClick(ByVal sender As Object, ByVal strTischName As String, ByVal nBedienerID As Long)
        Dim OffeneBestellungen As Short = 0, nNeuerStatus As Integer = GlobaleVars.TischStatus.frei

        Try
            Cursor.Current = Cursors.WaitCursor
            ' Stores the click time for other parts of the program.
            GlobaleVars.nTischKlickZeit = Environment.TickCount

            ' Wenn der Tisch einem fremden Bediener gehört
            GlobaleVars.g_Kasse.Tisch = strTischName
            ' Each table is opened with the guest number reset to 1.
            GlobaleVars.g_Kasse.Gast = 1

            ' An owner ID of 0 or less means the table is unowned, so anyone may open it.
            If nBedienerID > 0 AndAlso nBedienerID <> GlobaleVars.g_Kasse.PersonalID Then
                If Not GlobaleVars.g_App.Demo Then
                    If Not GlobaleVars.g_Kasse.P_RTZ Then
                        GlobaleVars.Protokoll(" = = = > keine Zugriffsrechte für fremde Tische = STOP", False)
                        MsgBox("S i e  haben keine Zugriffsrechte für fremde Tische.", CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Information, MsgBoxStyle), "  Fehlende Rechte ...  ")
                        Return
                    End If
                End If
            End If

            Cursor.Current = Cursors.Default

            ' Reloads status and owner for every table of the station from stationsdetails before
            ' the dialog opens.
            LoadTischStatus()

            ' Start Preload of Orders before read the heck out of the server
            If clslb IsNot Nothing Then
                clslb.Start(Me)
            End If

            If fKasse Is Nothing Then
                fKasse = New frmKasse()
            End If

            fKasse.ShowDialog()

            OffeneBestellungen = fKasse.OffeneBestellungen

            ' Any non-zero count of open orders marks the table offen; zero marks it frei.
            If OffeneBestellungen <> 0 Then
                ' Wenn Bestellungen auf Tisch vorliegen 
                nNeuerStatus = GlobaleVars.TischStatus.offen
            End If

            CType(sender, Tisch).TischStatus = nNeuerStatus

        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.TischClick " & ex.ToString)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Background threads do not keep the process alive. Their references are kept in GlobaleVars
    ''' so Closing can abort them.
    ''' </summary>
    Private Sub CreatePDAOrderThread()
        GlobaleVars.PDAOrder = New Thread(AddressOf PDAOrderSend)
        With GlobaleVars.PDAOrder
            .Name = "PDAOrder"
            .Priority = ThreadPriority.Normal
            .IsBackground = True

            .Start()
            If GlobaleVars.cLogLevel.LogORDERS Then
                GlobaleVars.Protokoll("- - - " & .Name & "  zum Senden von Bestellungen gestartet  " & Now & " - - - ", False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs on the PDAOrder thread and starts the order sender stored in clsSB. Socket errors and
    ''' other errors are handled differently below.
    ''' </summary>
    Private Sub PDAOrderSend()
        Try
            ' 
            ' Meldung bei Senden einer Bestellung von PDA-Context
            ' Documentation.txt Abschnitt [PDAClientContext]
            clsSB = New clsSendOrder
            clsSB.Start()

        Catch exSock As System.Net.Sockets.SocketException
            Select Case exSock.ErrorCode
                ' 10061 is the Winsock code for a refused connection, logged here as the main till
                ' not running.
                Case 10061
                    GlobaleVars.Protokoll("STATION.PDAOrderSend:  Die Hauptkasse ist nicht in Betrieb", True)
                Case Else
                    GlobaleVars.Protokoll("STATION.PDAOrderSend:  Socket-Fehler " & exSock.Message & vbCrLf & exSock.ErrorCode, True)
            End Select

            If Not GlobaleVars.PDAOrder Is Nothing Then
                GlobaleVars.PDAOrder.Abort()
                GlobaleVars.PDAOrder = Nothing
            End If

        Catch ex As Exception
            ' On any other error the sender is disposed and cleared before the thread ends itself.
            If Not clsSB Is Nothing Then
                clsSB.Dispose()
                clsSB = Nothing
            End If

            ' This is the PDAOrder thread: its reference is cleared before it aborts itself.
            If Not GlobaleVars.PDAOrder Is Nothing Then
                GlobaleVars.PDAOrder = Nothing
                Thread.CurrentThread.Abort()
            End If

        End Try
    End Sub

    Private Sub CreateServerOrderThread()
        GlobaleVars.ServerOrder = New Thread(AddressOf ServerOrderSend)
        With GlobaleVars.ServerOrder
            .Name = "ServerOrder"
            .Priority = ThreadPriority.Normal
            .IsBackground = True

            .Start()
            If GlobaleVars.cLogLevel.LogORDERS Then
                GlobaleVars.Protokoll("- - - " & .Name & " THREAD zum Laden von Bestellungen gestartet  " & Now & " - - - ", False)
            End If
        End With
    End Sub

    ' i.Z. führt der Server noch nicht  
    Private Sub ServerOrderSend()
        Try
        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.ServerOrderSend: " & ex.Message)

        End Try
    End Sub

    'Rechnungen werden als asychrone Prozedur in Betrieb genommen
    Private Sub CreateSendeREThread()
        ' This thread runs at Highest priority, unlike the two order threads, which run at Normal.
        GlobaleVars.SendeRE = New Thread(AddressOf SendeRechnungen)
        With GlobaleVars.SendeRE
            .Name = "SendeRechnung"
            .Priority = ThreadPriority.Highest
            .IsBackground = True

            .Start()
            If GlobaleVars.cLogLevel.LogORDERS Then
                GlobaleVars.Protokoll("- - - " & .Name & " THREAD Senden von Abrechnungen gestartet  " & Now & " - - - ", False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs on the SendeRE thread. It creates the invoice sender, passes this form to Start, and
    ''' then subscribes SendRechnungComplete to its Complete event.
    ''' </summary>
    Private Sub SendeRechnungen()

        Try
            GlobaleVars.clsSR = New clsSendRechnungen
            With GlobaleVars.clsSR
                .Start(Me)
                AddHandler GlobaleVars.clsSR.Complete, AddressOf SendRechnungComplete
            End With

        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.SendeRechnungen " & ex.Message & " => Thread-Abbruch")
            If Not GlobaleVars.SendeRE Is Nothing Then
                GlobaleVars.SendeRE.Abort()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reports the outcome of an invoice. A success is shown only when WLAN.ShowInfos is set; a
    ''' failure is always shown.
    ''' </summary>
    Private Sub SendRechnungComplete(ByVal sender As Object, ByVal bComplete As Boolean)
        Dim Antwort As String = "", MSGB() As MsgBoxStyle = New MsgBoxStyle() {CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, MsgBoxStyle), CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Information, MsgBoxStyle)}

        Try
            With GlobaleVars.clsSR
                If bComplete Then
                    Antwort = "Erfolgreiche Abrechnung " & vbCrLf & vbCrLf & _
                        "  RE-Nr.  " & .RechnungsID & "  " & vbCrLf & vbCrLf & _
                        "  Tisch: " & .Tisch & vbCrLf & _
                        "  Station: " & .Station

                    If GlobaleVars.WLAN.ShowInfos Then
                        ' The style is picked by index: in VB, CInt(True) is -1, so Abs gives 1
                        ' and the Information style. False gives index 0 and the Exclamation
                        ' style.
                        MsgBox(Antwort, MSGB(Math.Abs(CInt(bComplete))), " Abrechnung ")
                    End If
                Else
                    Antwort = "Abrechnung für Tisch " & .Tisch & " (" & .Station & ") konnte  n i c h t  erstellt werden."
                    MsgBox(Antwort, MSGB(Math.Abs(CInt(bComplete))), " Abrechnung ")
                End If
            End With

        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.SendRechnungComplete " & ex.Message)
        End Try
    End Sub

    Private Sub OldOrderTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles OldOrderTimer.Tick
        PruefeOldOrders()
    End Sub

    ''' <summary>
    ''' Lists orders with IsSending = 2 whose Datum is more than OOInterval minutes old. For
    ''' example, with OOInterval 20, an order placed 25 minutes ago is listed with "(25 min)".
    ''' </summary>
    Private Sub PruefeOldOrders()
        Dim szUeberfaellige As String = "", fOOrd As frmOldOrders, dtOrd As DataTable, rIO As DataRow

        Try
            dtOrd = GlobaleVars.DB.ExecSQL("SELECT Datum, Anzahl, Datediff(mi, Datum, GETDATE()) as Diff, Name, Tisch, StationName " & _
                                "FROM bestellung WHERE IsSending = 2 AND " & _
                                    "Datediff(mi, Datum, GETDATE()) > " & GlobaleVars.g_Kasse.OOInterval & ";", "STATION.PruefeOldOrders  ")

            For Each rIO In dtOrd.Rows
                szUeberfaellige &= vbCrLf & rIO("Datum").ToString & " (" & rIO("Diff").ToString & " min)   " & _
                                    rIO("Anzahl").ToString & "*" & rIO("Name").ToString & " an Tisch " & _
                                    rIO("Tisch").ToString & " - " & rIO("StationName").ToString
            Next

            ' With nothing overdue, the method returns early and the timer stays enabled.
            If Len(szUeberfaellige) = 0 Then
                Return
            End If
            GlobaleVars.Protokoll(vbCrLf & "Timer-Zeit " & GlobaleVars.g_Kasse.OOTimer & _
                                    " ms und Prüfung im Interval von " & GlobaleVars.g_Kasse.OOInterval & " ms " & vbCrLf & _
                                  " ! ! ! überfällige Bestellungen - überpüft am " & Now & " ! ! ! " & vbCrLf & szUeberfaellige & vbCrLf, False)

            ' The timer is off while the dialog is open, so further ticks cannot open more
            ' dialogs. If ShowDialog throws, the Catch leaves the timer disabled.
            OldOrderTimer.Enabled = False

            fOOrd = New frmOldOrders
            fOOrd.Details = szUeberfaellige
            fOOrd.ShowDialog()

            OldOrderTimer.Enabled = True

        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.PruefeOldOrders " & ex.Message)
        Finally
            dtOrd = Nothing
        End Try
    End Sub


    ' ############################################################################################
    ' ============================================================================================

    Private Sub TischStatusAnfrage()
        ' Sends the status request for the current station: code 797, machine and station ID
        ' separated by "{#}", ending with "\R". In VB "\R" is two literal characters, the same
        ' marker the receivers search for.
        Try
            If GlobaleVars.g_App.Demo Then
                MsgBox("In der Demo-Version wird keine PDA-Server genutzt", CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Information, MsgBoxStyle), "Demo-Version")
                Return
            End If
            With TCP_TischStatus
                .Start(Me)

                ' In test mode the server name in GlobaleVars is overwritten and stays changed for
                ' later connections.
                If GlobaleVars.bActiveSyncTest Then
                    GlobaleVars.Server.Name = GlobaleVars.TestServerIP
                End If

                .Connect(GlobaleVars.Server.Name, GlobaleVars.Server.Port)
                .Send("797{#}" & GlobaleVars.g_Kasse.Maschine & "{#}" & GlobaleVars.g_Kasse.StationID & "\R", "A")

            End With
        Catch ex As Exception
            ' Errors from connecting or sending are not logged here; they only trigger the
            ' optional memory test.
            If GlobaleVars.bShowAllMemoryTests Then
                GlobaleVars.MemoryTest(True, "TISCHSTATUS.Anfrage.Ende :  ")
            End If
        Finally
            Application.DoEvents()
        End Try
    End Sub


    ' --------------------------------------------------------------------------------------
    Private Sub TCP_TischStatus_Exception(ByVal sender As Object, ByVal _ex As Exception) Handles TCP_TischStatus.Exception
        ' Fehleranzeige für TCP TischStatus --------------------------------------------
        '   Fehlerbehandlung zentral in Prozedur
        GlobaleVars.Protokoll("TISCHSTATUS.TCP_TischStatus.Exeption : " & _ex.Message & " Nummer " & _ex.GetHashCode, True)

        '########################################################################
        ' Mögliche Fehlerbehandlungen: 
        '       Muss die PDA-Synchronisation  a b g e s e t z t  werden ?
        '########################################################################
    End Sub

    ' --------------------------------------------------------------------------------------
    Private Sub TCP_TischStatus_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles TCP_TischStatus.ReceiveData
        ' Auswertung der ankommenden Meldungen ---------------------------------
        Dim szAntwortCode As String = "", pos As Integer = 0
        ' Each complete message in the buffer is a 3-character code, a payload, and "\R". Text
        ' after the last marker stays in _szBuffer for the next call. Codes other than 100, 101
        ' and 798 are consumed and ignored.
        Const cLTS As String = "TISCHSTATUS"

        If Len(_receiveData) <= 0 Then
            Return
        End If
        Try
            _szBuffer &= _receiveData
            Do While _szBuffer.Length > 0
                ' CompareMethod.Text makes the search case-insensitive, so "\r" also ends a
                ' message.
                pos = InStr(_szBuffer, "\R", CompareMethod.Text)
                If pos <= 0 Then
                    Exit Do
                End If

                szAntwortCode = Mid(_szBuffer, 1, 3)
                ' For the buffer "798T1|2|7{#}T2|0|0\R", pos is 19. The payload becomes
                ' Mid(buffer, 4, 15) = "T1|2|7{#}T2|0|0", and Right keeps 20 - 19 - 1 = 0
                ' characters.
                _szDataStream = Mid(_szBuffer, 4, pos - 4)
                _szBuffer = Strings.Right(_szBuffer, Len(_szBuffer) - pos - 1)

                Select Case szAntwortCode
                    Case "100"
                        GlobaleVars.Protokoll(cLTS & " : Bei der Bearbeitung Ihrer TischStatus-Anfrage löste der Server einen Fehler aus." & Now, False)
                        TCP_TischStatus.Close()
                    Case "101"
                        If GlobaleVars.cLogLevel.LogEXTRAS Then
                            GlobaleVars.Protokoll(Space(50) & cLTS & ": Anfrage wird vom Server verarbeitet. Bitte haben Sie einen Moment Geduld...", False)
                        End If

                    Case "798"
                        TCP_TischStatus.Close()
                        ' The server has answered with the status: a ringing table can now be reset.
                        pBSynchron.Tag = GlobaleVars.g_Kasse.StationID
                        ' False means the owner ID in each record is written to the database as
                        ' well as the status.
                        SaveTischStatus(False)
                        If GlobaleVars.cLogLevel.LogEXTRAS Then
                            GlobaleVars.Protokoll(Space(50) & cLTS & ": erledigt. " & Now & vbCrLf, False)
                        End If
                End Select

            Loop
        Catch ex As Exception
            GlobaleVars.Protokoll("STATIONTISCHSTATUS.TCP_TischStatus.ReceiveDate: " & ex.Message)
        End Try

    End Sub

#Region "TischStatus Load und Save"
    ''' <summary>
    ''' Copies TischStatus and PersonalID from stationsdetails onto the matching controls in
    ''' pTische. A database NULL owner becomes 0.
    ''' </summary>
    Private Sub LoadTischStatus()
        Dim t As Tisch, PersonalID As Long = 0

        Dim dtOrd As DataTable, rIO As DataRow

        Try
            dtOrd = GlobaleVars.DB.ExecSQL("SELECT TischStatus, TischName, PersonalID " & _
                                "FROM stationsdetails WHERE StationID=" & GlobaleVars.g_Kasse.StationID & ";", "STATIONLoadTischStatus")

            For Each rIO In dtOrd.Rows
                PersonalID = 0
                If Not IsDBNull(rIO("PersonalID")) Then
                    PersonalID = CLng(rIO("PersonalID"))
                End If

                ' Every control in pTische is cast to Tisch, and matching is by control Name. The
                ' inner loop stops at the first control with that name.
                For Each t In pTische.Controls
                    With t
                        If .Name = rIO("TischName").ToString Then
                            .Bediener = PersonalID
                            .TischStatus = CInt(rIO("TischStatus"))
                            Exit For
                        End If
                    End With
                Next
            Next

        Catch ex As Exception
            GlobaleVars.Protokoll("STATIONTISCHSTATUS.LoadTischStatus" & ex.Message)

        Finally
            dtOrd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Applies the reply payload in _szDataStream to the database and to the controls. bReset True
    ''' comes from a 779 reply and False from a 798 reply.
    ''' </summary>
    Private Sub SaveTischStatus(Optional ByVal bReset As Boolean = False)
        Dim SQL As String = "", s As Integer = 0, t As Tisch
        Dim szFelder() As String = Nothing, szSaetze() As String = Nothing

        Try
            ' Records are split by "{#}" and fields by "|" in the order table name, status,
            ' personal ID. Example: "T1|2|7{#}T2|0|0" sets T1 to status 2 owned by 7 and T2 to
            ' status 0 with owner 0. Empty or blank records are skipped; a record without the
            ' personal ID leaves the table's owner as it is.
            szSaetze = Split(_szDataStream, "{#}", -1, CompareMethod.Text)
            For s = 0 To UBound(szSaetze)
                If Len(Trim(szSaetze(s))) > 0 Then
                    szFelder = Split(szSaetze(s), "|", -1, CompareMethod.Text)
                    If UBound(szFelder) > 0 Then
                        ' Val takes the leading number of a field, so a non-numeric status is
                        ' written as 0. The control update below uses CInt, which raises on the
                        ' same text, so the remaining records are skipped.
                        SQL = "UPDATE stationsdetails SET TischStatus = " & CLng(Val(szFelder(1)))
                        ' With bReset the database owner stays untouched, but the control's
                        ' Bediener is still set below whenever a third field is present.
                        If Not bReset AndAlso UBound(szFelder) > 1 Then
                            SQL &= ", PersonalID = " & CLng(Val(szFelder(2)))
                        End If

                        ' Single quotes in the table name are doubled to keep the SQL string
                        ' literal intact.
                        SQL &= " WHERE TischName = '" & Replace(szFelder(0), "'", "''") & "' AND StationID = " & GlobaleVars.g_Kasse.StationID & ";"
                        GlobaleVars.DB.ExecSQLNonQuery(SQL, "STATIONSaveTischStatus(Reset)")

                        For Each t In pTische.Controls
                            With t
                                If .Name = szFelder(0) Then
                                    If UBound(szFelder) > 1 Then .Bediener = CLng(szFelder(2))
                                    .TischStatus = CInt(szFelder(1))
                                    Exit For
                                End If
                            End With
                        Next
                    End If
                End If
            Next

        Catch ex As Exception

            GlobaleVars.Protokoll("STATIONTISCHSTATUS.SaveTischStatus(Reset) " & ex.Message)

        Finally
            SQL = Nothing
            szFelder = Nothing : szSaetze = Nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Status 1 marks a load as running, so the completion flag goes back to False.
    ''' </summary>
    Private Sub LoadPDaOrderWorkingStatus(ByVal sender As Object, ByVal nStatus As Integer)
        If nStatus = 1 Then bLoadPDAOrderComplete = False
    End Sub

    ''' <summary>
    ''' Only the completion flag is recorded; the station, table and other arguments are not used.
    ''' </summary>
    Private Sub LoadPDAOrderComplete(ByVal sender As Object, ByVal bComplete As Boolean, ByVal mStationID As Long, ByVal mTischName As String, ByVal mDS As Short)
        bLoadPDAOrderComplete = True
    End Sub
    ' ############################################################################################
    ' ============================================================================================

    Private Sub Tisch_StatusReset(ByVal sender As Object)
        Dim CSD As String = "{#}"

        Try
            ' Zu überprüfende Tische einsammeln
            GlobaleVars.g_Kasse.Tisch = CType(sender, Control).Name

            If pBSynchron.Tag IsNot Nothing Then
                If GlobaleVars.g_App.Demo Then
                    MsgBox("In der Demo-Version wird keine PDA-Server genutzt", CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Information, MsgBoxStyle), "Demo-Version")
                    Return
                End If

                With Tcp_StatusReset
                    .Start(Me)

                    If GlobaleVars.bActiveSyncTest Then
                        GlobaleVars.Server.Name = GlobaleVars.TestServerIP
                    End If
                    .Connect(GlobaleVars.Server.Name, GlobaleVars.Server.Port)

                    .Send("777" & CSD & GlobaleVars.g_Kasse.Maschine & CSD & GlobaleVars.g_Kasse.StationID & CSD & GlobaleVars.g_Kasse.Tisch & "\R", "A")
                End With
            End If
        Catch ex As Exception
            GlobaleVars.Protokoll("STATIONTISCHSTATUS.TischStatusReset " & ex.Message, True)
        End Try

    End Sub

    Private Sub Tcp_StatusReset_Exception(ByVal sender As Object, ByVal _ex As Exception) Handles Tcp_StatusReset.Exception
        GlobaleVars.Protokoll("STATIONTISCHSTATUS.Tcp_StatusReset_Exception " & _ex.Message & " Nummer " & _ex.GetHashCode, True)
    End Sub

    ''' <summary>
    ''' Uses the same framing as TCP_TischStatus_ReceiveData and the same _szBuffer and
    ''' _szDataStream. Code 779 closes the connection and applies its payload with bReset True.
    ''' </summary>
    Private Sub Tcp_StatusReset_ReceiveData(ByVal sender As Object, ByVal _receiveData As String) Handles Tcp_StatusReset.ReceiveData
        ' Auswertung der ankommenden Meldungen
        Dim szAntwortCode As String = "", pos As Integer = 0

        If Len(_receiveData) <= 0 Then
            Return
        End If

        Try
            _szBuffer &= _receiveData


            Do While _szBuffer.Length > 0
                pos = InStr(_szBuffer, "\R", CompareMethod.Text)
                If pos <= 0 Then
                    Exit Do
                End If

                szAntwortCode = Mid(_szBuffer, 1, 3)
                _szDataStream = Mid(_szBuffer, 4, pos - 4)
                _szBuffer = Strings.Right(_szBuffer, Len(_szBuffer) - pos - 1)

                Select Case szAntwortCode
                    Case "100"
                        GlobaleVars.Protokoll("TISCHSTATUS: Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus." & Now, False)
                        Tcp_StatusReset.Close()
                    Case "101"
                        If GlobaleVars.cLogLevel.LogEXTRAS Then
                            GlobaleVars.Protokoll("TISCHSTATUS: Anfrage wird vom Server verarbeitet. Bitte haben Sie einen Moment Geduld...", False)
                        End If
                    Case "779"
                        If GlobaleVars.cLogLevel.LogEXTRAS Then
                            GlobaleVars.Protokoll("TISCHSTATUS: 779 zurück =  TischStatusReset erfolgreich  => Tcp_StatusReset.Close", False)
                        End If
                        Tcp_StatusReset.Close()
                        SaveTischStatus(True)
                        If GlobaleVars.cLogLevel.LogEXTRAS Then
                            GlobaleVars.Protokoll("TISCHSTATUSRESET: erledigt. " & Now & vbCrLf, False)
                        End If
                End Select

            Loop
        Catch ex As Exception
            GlobaleVars.Protokoll("STATIONTISCHSTATUS.Tcp_StatusReset_ReceiveData" & ex.Message)
        End Try

    End Sub

#Region "PDA-Server - Netzaktivität - Synchronisation"

    Private Sub TimerSynchron_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerSynchron.Tick
        GlobaleVars.ImagesWlanControl(pbNetwork, pBServer)
        ' A True PDAServer_KomplettOkay picks image 1 and False picks image 0, since
        ' Abs(CInt(True)) is 1.
        pBSynchron.Image = GlobaleVars.aSynchronImages(Math.Abs(CInt(GlobaleVars.WLAN.PDAServer_KomplettOkay)))
    End Sub

    Private Sub pBNetwork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbNetwork.Click
        GlobaleVars.WLAN.ShowMessage(False)
    End Sub

    Private Sub pBServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBServer.Click
        GlobaleVars.WLAN.ShowMessage(True)
    End Sub

    Private Sub pBSynchron_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBSynchron.Click
        ' Clicking the sync icon repeats the status request for the current station.
        TischStatusAnfrage()
    End Sub

#End Region
End Class

Partial Class frmStation
    ''' <summary>
    ''' The worker is built with the form, and its DoWork and RunWorkerCompleted handlers are
    ''' attached here. StartPreLoad calls this again when Disposed has cleared the worker.
    ''' </summary>
    Private Sub InitBWPreLoad()
        bwPreLoad = New OpenNETCF.ComponentModel.BackgroundWorker(Me)
        bwPreLoad.WorkerSupportsCancellation = True

        ' Hook up the events
        AddHandler bwPreLoad.DoWork, AddressOf bwPreLoad_DoWork
        AddHandler bwPreLoad.RunWorkerCompleted, AddressOf bwPreLoad_RunWorkerCompleted
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. It fills GlobaleVars.aGang with names from Speisefolge and caches
    ''' the side-dish rows, the side-dish product groups, and all dishes in GlobaleVars tables.
    ''' </summary>
    Private Sub bwPreLoad_DoWork(ByVal sender As Object, _
     ByVal e As OpenNETCF.ComponentModel.DoWorkEventArgs)

        Dim i As Integer = 0
        Dim dtP As DataTable

        Try
            ' Slots 0 to 32 are cleared first. Names then go into slots 1 and up in Sort order.
            While i <= 32
                GlobaleVars.aGang(i) = ""
                i += 1
            End While

            i = 1
            dtP = GlobaleVars.DB.ExecSQL("SELECT Name FROM Speisefolge ORDER BY Sort;", "STATION.LoadGaenge")
            For Each rP As DataRow In dtP.Rows
                GlobaleVars.aGang(i) = rP("Name").ToString
                i += 1
            Next
            ' Slot 0 receives one more than the number of names. With four rows, i ends at 5 and
            ' aGang(0) = "5".
            GlobaleVars.aGang(0) = i.ToString()

            ' Load and Buffer DataTable "Beilagen"
            GlobaleVars.dtBeilagen = Nothing
            GlobaleVars.dtBeilagen = GlobaleVars.DB.ExecSQL("SELECT PLU, WarenGruppe, Name, ArtikelBeilage, ArtikelOption FROM gerichte " & _
                                                            "WHERE ArtikelBeilage LIKE 'TRUE';", "STATION.bwPreLoad .Beilagen")
            Try
                ' PLU becomes the lookup key. If setting it fails, for example because of
                ' duplicate PLUs, the error is logged and the table is kept without a key.
                GlobaleVars.dtBeilagen.PrimaryKey = New DataColumn() {GlobaleVars.dtBeilagen.Columns("PLU")}
            Catch ex As Exception
                GlobaleVars.Protokoll("STATION.bwPreLoad  : " & ex.Message)
            End Try
            GlobaleVars.Protokoll(vbCrLf & vbCrLf & " # # # # # # # #  " & _
                                       "frmStation.bwPreLoad Beilagenanzahl " & _
                                       GlobaleVars.dtBeilagen.Rows.Count & "   # # # # # # # # " & _
                                       vbCrLf & vbCrLf, False)

            ' Loading of Tables with Addititional Info
            With GlobaleVars.dtBeilagenWG
                ' With keeps the old table, so Clear empties the previous instance before the
                ' variable is replaced. If the old reference is Nothing, Clear raises and the
                ' outer Catch skips the dish load.
                .Clear()
                GlobaleVars.dtBeilagenWG = GlobaleVars.DB.ExecSQL("SELECT WarenGruppe FROM gerichte " & _
                                                    "WHERE ArtikelBeilage LIKE 'TRUE' GROUP BY Warengruppe " & _
                                                    "ORDER BY Warengruppe ASC;", "STATION.bwPreLoad .BeilagenWarengruppen")
            End With

            With GlobaleVars.dtGerichte
                ' As with dtBeilagenWG, the columns of the old instance are cleared before
                ' dtGerichte is replaced by the new query result.
                .Columns.Clear()
                GlobaleVars.dtGerichte = GlobaleVars.DB.ExecSQL("SELECT PLU, WarenGruppe, Name, ArtikelBeilage, ArtikelOption, " & _
                                                            "BeilagenZwang, Gang " & _
                                                            "FROM gerichte;", "STATION.bwPreLoad .Gerichte")
                Try
                    GlobaleVars.dtGerichte.PrimaryKey = New DataColumn() {GlobaleVars.dtGerichte.Columns("PLU")}
                Catch ex As Exception
                    GlobaleVars.Protokoll("STATION.bwPreLoad  : " & ex.Message)
                End Try
            End With
        Catch ex As Exception
            GlobaleVars.Protokoll("STATION.bwPreLoad  : " & ex.Message)
        End Try

    End Sub

    Private Sub bwPreLoad_RunWorkerCompleted(ByVal sender As Object, _
     ByVal e As OpenNETCF.ComponentModel.RunWorkerCompletedEventArgs)

    End Sub
End Class
