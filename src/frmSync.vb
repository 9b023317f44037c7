' Runs a dialog that downloads master data from the main register over TCP and rewrites the
' matching SQL Server CE tables, one table group per step. Load and SetTexte show three status
' lines, and they enable cmdConnect only when all three lines report success. cmdConnect_Click
' sends a "500" request. Each reply reaches TCP_ReceiveData as a code-prefixed message: a "501" is
' answered with the request for the first step not yet done, and a data message is passed to its
' Synchron_ routine, which deletes the table and inserts every record. After each data message the
' dialog sends "500" again, and once all six bChecked flags are set, the OK and close buttons
' return OK instead of Cancel.
Imports System.Runtime.InteropServices.Marshal
Imports System.Data.SqlServerCe
Imports ZenvaVio.clsTCP
Imports ZenvaVio.GlobaleVars

Public Class frmSync

    ''' <summary>
    ''' Prefix for log messages and for the context text passed with every DB.ExecSQLNonQuery call.
    ''' </summary>
    Private Const _cS As String = "Sync"
    ''' <summary>
    ''' Enables the extra trace lines in Synchron_Personal and the total duration log. Nothing in
    ''' this form changes it.
    ''' </summary>
    Dim bTestausschriften As Boolean = True
    ''' <summary>
    ''' Only Mess is used here; it keeps the unprocessed text that ReceiveData carries from one
    ''' chunk to the next.
    ''' </summary>
    Private _Empfang As EmpfangsPuffer
    ''' <summary>
    ''' nY is the top of the next row that ZeigeOK adds, and nLabels numbers those rows so each
    ''' label gets its own name.
    ''' </summary>
    Dim nY As Single = 100, nLabels As Integer = 0
    ''' <summary>
    ''' One flag per sync step, in request order: 0 staff (502), 1 stations (505), 2 dishes (503), 3
    ''' station details (506), 4 configuration (508), 5 short texts (507).
    ''' </summary>
    Dim bChecked() As Boolean = {False, False, False, False, False, False}

    'Tcp
    Dim szMessT2 As String = "~" & g_Kasse.Maschine & "~" & "\R"

    ''' <summary>
    ''' Text pieces that ViewSynchron and SetTexte join into the status lines; for example szM2
    ''' &amp; szMNo gives the "(2) ..." line with the spaced-out negation.
    ''' </summary>
    Dim szM22 As String = " synchronisiert"
    Dim szM1 As String = "Datenbank auf dem PDA"
    Dim szM2 As String = "(2) WLAN-Verbindung besteht "
    Dim szM3 As String = "Verbindung zum PDA-Server"
    Dim szM4 As String = " vorhanden"
    Dim szMNo As String = " n i c h t "
    Dim szMNot As String = "K e i n e  "


    ''' <summary>
    ''' colorLabel is a working value: each status line resets it to colorNormal, switches it to
    ''' colorFehler when that line's flag is False, and then applies it.
    ''' </summary>
    Dim colorNormal As Color = Color.WhiteSmoke
    Dim colorFehler As Color = Color.Red
    Dim colorLabel As Color = Color.White
    Dim colorOkay As Color = Color.GreenYellow

    ''' <summary>
    ''' nProzente is the progress percentage shared by all Synchron_ routines; nBeginn holds the
    ''' tick count at connect time, used to log the total duration.
    ''' </summary>
    Dim nProzente As Double = 0
    Dim nBeginn As Long = 0

#Region "-- Struktur --"
    ''' <summary>
    ''' Receive buffer; of its fields only Mess is read or written in this form.
    ''' </summary>
    Private Structure EmpfangsPuffer
        Dim Mess As String
        Dim Data() As Byte
        Dim Bytes As Int32
    End Structure
#End Region
    ''' <summary>
    ''' DPI detection runs only while the shared _DPI is False. At 192 dpi _nF becomes 1, otherwise
    ''' 2, and ZeigeOK divides its layout constants by _nF, so rows are full size at 192 dpi and
    ''' half size otherwise. Because _DPI stays False on other screens, each Load measures again.
    ''' </summary>
    Private Sub frmSync_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Not _DPI Then
                Dim objGraphix As Graphics = Me.CreateGraphics
                If objGraphix.DpiX = 192 Then
                    _DPI = True
                    _nF = 1
                Else
                    _DPI = False
                    _nF = 2
                End If
                objGraphix.Dispose()
            End If
            ViewSynchron()
        Catch ex As Exception
            Protokoll("Sync.Load" & ex.Message, True, 0)
        End Try
    End Sub


    ''' <summary>
    ''' Resets the icons and the three status lines, fills line (1), then lets SetTexte fill lines
    ''' (2) and (3) and set cmdConnect.
    ''' </summary>
    Private Sub ViewSynchron()
        Dim bT As Boolean = False
        Try
            'Bildschirm anpassen
            Me.BackColor = Color.FromArgb(75, 91, 151)
            Me.HeadPanel.BackColor = Color.FromArgb(75, 91, 151)
            Me.pBClose.Image = My.Resources.Resources.cmdClose_Text
            Me.pBNetwork.Image = My.Resources.Resources.pda_funkanzeige_off
            Me.pBServer.Image = My.Resources.Resources.ServerChecking
            Me.pBOK.Image = My.Resources.Resources.pda_syncronisation1
            Me.lblStatSync1.Text = ""
            Me.lblStatSync2.Text = ""
            Me.lblStatSync3.Text = ""
            Me.lblStatSync1.Tag = Nothing
            Me.lblStatSync2.Tag = Nothing
            Me.lblStatSync3.Tag = Nothing

            'Testroutine für "Platz" für eine bessere Sicht auf die Datenbank und Konfig-Daten
            Try
                ' Line (1) takes its flag from this inner Try: bT is True once the text has been
                ' extended, and False only if the Catch runs.
                bT = False
                colorLabel = colorNormal
                ' szM1 is a field, so each call extends it again; in this form ViewSynchron is
                ' called only from Load.
                szM1 = szM1 & szM4
                bT = True
            Catch ex As Exception
                szM1 = szMNot & szM1
                bT = False
            End Try

            Me.lblStatSync1.Text = "(1) " & szM1
            ' The Tag holds a Boolean that SetTexte reads with CBool to decide whether cmdConnect
            ' is enabled.
            Me.lblStatSync1.Tag = bT
            If Not bT Then

                colorLabel = colorFehler
            End If
            Me.lblStatSync1.ForeColor = colorLabel
            Call SetTexte()

            ' DoEvents lets the new texts and colours paint before layout values are read.
            System.Windows.Forms.Application.DoEvents()
            ' The OK rows from ZeigeOK start where cmdConnect sits, because cmdConnect_Click hides
            ' that button.
            nY = Me.cmdConnect.Top

        Catch Ex As ArgumentNullException
            Protokoll("Sync.ViewSync " & Ex.ToString, True, 0)
        Catch ex As Net.Sockets.SocketException
            Protokoll("Sync.ViewSync " & Ex.ToString, True, 0)
        Catch ex As Exception
            Protokoll("Sync.ViewSync " & Ex.ToString, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Called from ViewSynchron and from every TimerSymbole tick, so lines (2) and (3) and the
    ''' enabled state of cmdConnect keep following the WLAN object.
    ''' </summary>
    Private Sub SetTexte()
        Dim bK As Boolean = False, szServerText As String = szM3, szWlanText As String = szM2
        Try
            Me.lblStatSync2.Text = ""
            Me.lblStatSync3.Text = ""
            Me.lblStatSync2.Tag = Nothing
            Me.lblStatSync3.Tag = Nothing
            colorLabel = colorNormal

            ' SetText lblStatSync2 (1) WLAN Verbindung
            If Not WLAN Is Nothing Then
                ' Line (2) is OK only when the WLAN object exists, has a network name and has a
                ' status image index of at least 1. The index check runs second, so with an empty
                ' name and index 0 the text shown is the "not" text and bK is False.
                bK = True
                If Len(WLAN.WLANName) = 0 Then
                    szWlanText = "K e i n  festes WLAN-Netz benannt !"
                    bK = False
                End If
                If WLAN.WLANStatusImageIndex < 1 Then
                    szWlanText = szM2 & szMNo
                    bK = False
                End If
            Else
                szWlanText = szM2 & szMNo
            End If
            Me.lblStatSync2.Text = szWlanText
            Me.lblStatSync2.Tag = bK
            If Not bK Then
                colorLabel = colorFehler
            End If
            Me.lblStatSync2.ForeColor = colorLabel


            ' SetText lblStatSync3 (2) PDA-Datenaustausch
            bK = False
            colorLabel = colorNormal
            If Not WLAN Is Nothing Then
                ' Line (3) comes only from PDAServer_KomplettOkay; without a WLAN object bK stays
                ' False and the plain server text is shown in the error colour.
                bK = WLAN.PDAServer_KomplettOkay
                If Not bK Then
                    szServerText = szMNot & szServerText
                Else
                    szServerText = szServerText & szM4
                End If
            End If
            ' The label was cleared at the start of this method, so appending gives just the "(3)
            ' ..." text.
            Me.lblStatSync3.Text = Me.lblStatSync3.Text & "(3) " & szServerText
            Me.lblStatSync3.Tag = bK
            If Not bK Then
                colorLabel = colorFehler
            End If
            Me.lblStatSync3.ForeColor = colorLabel

            ' Uses And, so all three Tags are evaluated. CBool(Nothing) is False, so a line whose
            ' Tag was never set keeps the button disabled.
            Me.cmdConnect.Enabled = CBool(Me.lblStatSync1.Tag) And CBool(Me.lblStatSync2.Tag) And CBool(Me.lblStatSync3.Tag)


        Catch ex As Exception
            Protokoll("Sync.SetTexte " & Ex.ToString(), True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as cmdOK_Click: OK only when all six steps are flagged; any missing step returns
    ''' Cancel.
    ''' </summary>
    Private Sub pBClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBClose.Click
        If Not bChecked(0) Or Not bChecked(1) Or Not bChecked(2) Or Not bChecked(3) Or Not bChecked(4) Or Not bChecked(5) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Releases the connection and the timer when the dialog closes; each is checked for Nothing
    ''' because ReceiveData may already have closed and cleared _TCP.
    ''' </summary>
    Private Sub frmSync_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            If _TCP IsNot Nothing Then
                _TCP.Close()
                _TCP.Dispose()
                _TCP = Nothing
            End If

            If TimerSymbole IsNot Nothing Then
                TimerSymbole.Dispose()
                TimerSymbole = Nothing
            End If
            ' Assigning Nothing to a Color or to the structure resets it to its default value,
            ' which clears the buffered text in _Empfang.Mess.
            colorNormal = Nothing
            colorFehler = Nothing
            colorLabel = Nothing
            colorOkay = Nothing
            _Empfang = Nothing
        Catch ex As Exception
            Protokoll("Sync.Closed - Variablenfreigabe : " & ex.Message, True, 0)
        End Try

    End Sub

    ''' <summary>
    ''' OK only when all six steps are flagged, otherwise Cancel; the dialog closes in both cases.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Not bChecked(0) Or Not bChecked(1) Or Not bChecked(2) Or Not bChecked(3) Or Not bChecked(4) Or Not bChecked(5) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        Me.Close()
    End Sub
    ''' <summary>
    ''' Starts the exchange: connect, then send the first "500" request. All further progress
    ''' happens in the _TCP event handlers after this method returns.
    ''' </summary>
    Private Sub cmdConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        Dim szAnfrageText As String = "Sende Anfrage nach Daten an die Hauptkasse ... "
        Try
            nBeginn = Environment.TickCount
            ' Hiding the button prevents a second request and frees the area where ZeigeOK stacks
            ' its rows.
            Me.cmdConnect.Visible = False
            Cursor.Current = Cursors.WaitCursor
            ' Turns on the logging gated by LogDBKONFIG, including the connect and exception logs
            ' in the handlers below, for the rest of the session.
            cLogLevel.LogDBKONFIG = True

            Call Status("Verbindung zur Hauptkasse wird hergestellt ...")
            If cLogLevel.LogDBKONFIG Then
                Call Protokoll("Verbindung zur Hauptkasse wird hergestellt ...", False, 0)
            End If
            If cLogLevel.LogDBKONFIG Then
                Call Protokoll("Sync.cmdConnect.Click :  Verbindungsversuch mit Server " & Server.Name & " am Port " & _
                            Server.Port & " und Server-IP " & Server.IP, False, 0)
            End If

            With _TCP
                .LineMode = False
                .Start(Me)
                ' In test mode Server.Name itself is overwritten with TestServerIP, so later code
                ' that reads Server.Name sees the test address too.
                If bActiveSyncTest Then
                    ' Setzt den ActiveSync-Server für die Testroutine
                    Server.Name = TestServerIP
                End If
                .Connect(Server.Name, Server.Port)
                ' The message is "500~<machine>~\R". The "\R" is a literal backslash and R, the
                ' same two-character terminator that TCP_ReceiveData searches for.
                .Send("500" & szMessT2, "A")
            End With

            Call Status(szAnfrageText)
            Protokoll("Sync.cmdConnect.Click : " & szAnfrageText & "500" & szMessT2, False, 0)

        Catch ex As OverflowException
            Protokoll("Sync.cmdConnect.Click : " & ex.ToString, True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Catch ex As ObjectDisposedException
            Protokoll("Sync.cmdConnect.Click : " & ex.ToString, True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Catch ex As ArgumentNullException
            Protokoll("Sync.cmdConnect.Click : " & ex.ToString, True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Catch ex As Exception
            Protokoll("Sync.cmdConnect.Click : " & ex.ToString, True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Finally
            ' Only the wait cursor is reset here; the connection itself goes on through the event
            ' handlers.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Refresh repaints at once, because the sync work runs on the UI thread and would otherwise
    ''' delay the paint.
    ''' </summary>
    Private Sub Status(ByVal szT As String)
        Me.lStatus.Text = szT
        Me.lStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Adds one result row at nY: an OK icon and a label. Example with _nF = 2: label at x = 45 +
    ''' 10 = 55, icon at x = 30, label height 15, next row 20 lower. With _nF = 1 these become 95,
    ''' 60, 30 and 40.
    ''' </summary>
    Private Sub ZeigeOK(ByVal mText As String)
        Try
            Dim txtLabelControl As New Label
            txtLabelControl.Name = "txtLabel" & nLabels
            With txtLabelControl
                .Location = New Point(CInt(90 / _nF) + (_nF * 5), CInt(nY))
                .Text = mText
                .Height = CInt(30 / _nF)
                .Width = Me.Width - CInt(120 / _nF)
                .ForeColor = Color.WhiteSmoke
                .Font = New Font("Verdana", 9, FontStyle.Regular)
            End With
            Me.Controls.Add(txtLabelControl)

            Dim pBControl As New PictureBox
            With pBControl
                .Image = My.Resources.Resources.Okay
                .Location = New Point(CInt(60 / _nF), CInt(nY))
                .Height = 24
                .Width = 24
                .Visible = True
            End With
            Me.Controls.Add(pBControl)
            Me.Refresh()

            nLabels += 1
            nY = nY + CInt(40 / _nF)

        Catch ex As Exception
            Protokoll("Sync.ZeigeOK " & ex.Message, True, 0)
        End Try
    End Sub

#Region "--- Synchronisation ---"
#Region "Synchronisation Personaldaten"
    ''' <summary>
    ''' Replaces the personal table. Each record is ID|Name|Ort|PIN followed by four rights fields,
    ''' where "Wahr" maps to 1 and anything else to 0.
    ''' </summary>
    Private Sub Synchron_Personal(ByVal szDataStream As String)
        Dim szSQL As String = "", szRecords() As String = Nothing, lAnzDS As Long = Nothing
        Dim Fields() As String = Nothing, i As Integer = 0

        Dim nRechte As Short() = {0, 0, 0, 0}

        Try

            Call Status("Synchronisation der Personal auf dem PDA erfolgt ... ")

            ' The table is emptied first; if a later record fails, the rows inserted before it
            ' remain and the rest are missing.
            DB.ExecSQLNonQuery("DELETE FROM personal;", _cS & " Synchron_Personal ")
            If bTestausschriften Then
                Protokoll(_cS & " Synchron_Personal DELETE personal erledigt", False, 0)
            End If

            ProgressBar.Visible = True
            ' CType of the two-character vbCrLf to Char takes only its first character, so records
            ' are split at carriage returns alone.
            szRecords = szDataStream.Split(CType(vbCrLf, Char))
            If bTestausschriften Then
                Protokoll(_cS & " Synchron_Personal RS gesplittet", False, 0)
            End If
            ' UBound is the record count minus one, so the loop runs lAnzDS + 1 times; three
            ' records give lAnzDS = 2 and i = 0, 1, 2.
            lAnzDS = UBound(szRecords)
            If bTestausschriften Then
                Protokoll(_cS & " Synchron_Personal " & lAnzDS & "  DS => Schleifendurchlauf folgt", False, 0)
            End If
            For i = 0 To lAnzDS

                nRechte(0) = 0 : nRechte(1) = 0 : nRechte(2) = 0 : nRechte(3) = 0
                ' A record with fewer than eight fields throws at Fields(4) or later, which ends
                ' in the Catch below with Abort.
                Fields = szRecords(i).Split(CType("|", Char))

                If Fields(4) = "Wahr" Then
                    nRechte(0) = 1
                End If
                If Fields(5) = "Wahr" Then
                    nRechte(1) = 1
                End If
                If Fields(6) = "Wahr" Then
                    nRechte(2) = 1
                End If
                If Fields(7) = "Wahr" Then
                    nRechte(3) = 1
                End If

                ' Single quotes in text fields are doubled so they stay inside the SQL literals. A
                ' non-numeric ID makes CLng throw before anything is executed for that record.
                szSQL = "INSERT INTO personal (ID, Name, Ort, PIN, RK, RS, RTZ, RR) VALUES (" & CLng(Fields(0)) & _
                        ", '" & Fields(1).Replace("'", "''") & "', '" & Fields(2).Replace("'", "''") & "', '" & Fields(3).Replace("'", "''") & "', " & nRechte(0) & ", " & nRechte(1) & ", " & _
                        nRechte(2) & ", " & nRechte(3) & ");"
                If bTestausschriften Then
                    Protokoll(_cS & " Synchron_Personal INSERT personal  mit ID " & Fields(0), False, 0)
                End If
                DB.ExecSQLNonQuery(szSQL, _cS & " Synchron_Personal ")
                If bTestausschriften Then
                    Protokoll(_cS & " Synchron_Personal INSERT personal erledigt", False, 0)
                End If

                ' Example with lAnzDS = 4: i = 0..4 gives 0, 25, 50, 75 and 100. Math.Max prevents
                ' division by zero when there is only one record (lAnzDS = 0), which gives 0.
                nProzente = (i * 100) / Math.Max(lAnzDS, 1)
                If nProzente > 100 Then nProzente = 100
                Me.ProgressBar.Value = CInt(nProzente)
            Next

            Call Status("Personaldaten auf dem PDA erfolgreich synchronisiert")

        Catch ex As OverflowException
            ' For an overflow the log also includes the last SQL text built.
            Protokoll(_cS & " Synchron_Personal " & ex.ToString() & vbCrLf & _
                                            " => bei aktueller SQL-Anweisung " & szSQL, True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Catch ex As Exception
            Protokoll(_cS & " Synchron_Personal " & ex.ToString(), True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Finally
            ProgressBar.Visible = False
            Fields = Nothing
            szRecords = Nothing
        End Try

    End Sub

#End Region

#Region "Synchronisation Stationen"
    ''' <summary>
    ''' Replaces stationen from records of the form StationID|StationName|BGColor, split and counted
    ''' as in Synchron_Personal.
    ''' </summary>
    Private Sub Synchron_Stationen(ByVal szDataStream As String)
        Dim szRecords() As String = Nothing, lAnzDS As Long = Nothing, Fields() As String = Nothing

        Try
            DB.ExecSQLNonQuery("DELETE FROM stationen;", _cS & " Synchron_Stationen ")
            ProgressBar.Visible = True
            szRecords = szDataStream.Split(CType(vbCrLf, Char))
            lAnzDS = UBound(szRecords)

            For lRecCount As Long = 0 To lAnzDS
                Fields = szRecords(lRecCount).Split(CType("|", Char))
                DB.ExecSQLNonQuery( _
                    "INSERT INTO stationen (StationID, StationName, BGColor) VALUES (" & CLng(Fields(0)) & ", '" & Fields(1).Replace("'", "''") & "', '" & Fields(2).Replace("'", "''") & "');", _
                    _cS & " Synchron_Stationen " _
                )
                nProzente = (lRecCount * 100) / Math.Max(lAnzDS, 1)
                If nProzente > 100 Then nProzente = 100
                Me.ProgressBar.Value = CInt(nProzente)
            Next lRecCount
            Call Status("Stationsdaten auf dem PDA erfolgreich synchronisiert")
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            Protokoll(_cS & " Synchron_Stationen " & ex.ToString(), True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort

        Finally
            ProgressBar.Visible = False
            szRecords = Nothing
            Fields = Nothing
        End Try

    End Sub
#End Region

#Region "Synchronisation Stationsdetails"
    ''' <summary>
    ''' Replaces stationsdetails. Each record has ten fields: ID, table name, five numeric layout
    ''' values (CLng), and border, background and foreground colours.
    ''' </summary>
    Private Sub Synchron_StationsDetails(ByVal szDataStream As String)
        Dim szRecords() As String = Nothing, lAnzDS As Long = Nothing, Fields() As String = Nothing

        Try
            DB.ExecSQLNonQuery("DELETE FROM stationsdetails;", _cS & " Synchron_StationsDetails ")
            ProgressBar.Visible = True
            szRecords = szDataStream.Split(CType(vbCrLf, Char))
            lAnzDS = UBound(szRecords)

            For lRecCount As Long = 0 To lAnzDS
                Fields = szRecords(lRecCount).Split(CType("|", Char))
                DB.ExecSQLNonQuery( _
                    "INSERT INTO stationsdetails (StationID,TischName, Oben, Links, Breite, Hoehe, Form, BorderColor, HGColor, FGColor) " & _
                    "VALUES (" & CLng(Fields(0)) & ", '" & Fields(1).Replace("'", "''") & "', " & CLng(Fields(2)) & _
                            ", " & CLng(Fields(3)) & ", " & CLng(Fields(4)) & ", " & CLng(Fields(5)) & ", " & CLng(Fields(6)) & ", '" & Fields(7).Replace("'", "''") & _
                            "', '" & Fields(8).Replace("'", "''") & "', '" & Fields(9).Replace("'", "''") & "');", _
                    _cS & " Synchron_StationsDetails " _
                )
                nProzente = (lRecCount * 100) / Math.Max(lAnzDS, 1)
                If nProzente > 100 Then nProzente = 100
                Me.ProgressBar.Value = CInt(nProzente)
            Next
            Call Status("Stationsdetails auf dem PDA erfolgreich synchronisiert")
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            Protokoll(_cS & " Synchron_StationsDetails " & ex.ToString(), True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort

        Finally
            ProgressBar.Visible = False
            szRecords = Nothing
            Fields = Nothing
        End Try

    End Sub
#End Region

#Region "Synchronisation Gerichte"

    ''' <summary>
    ''' Replaces three tables from one stream. Records are split at the full CRLF and fields at
    ''' "{#}". Marker records whose first field is "---" choose the target: dishes, shortcut groups
    ''' or shortcuts.
    ''' </summary>
    Private Sub Synchron_Artikel(ByVal szDataStream As String)
        Dim szRecords() As String = Nothing
        Dim szSQL As String = "", lAnzDS As Long = Nothing
        Dim Fields() As String = Nothing, iPhase As Integer = 1

        Try
            Call Status("Synchronisation der Gerichte auf dem PDA erfolgt jetzt")

            DB.ExecSQLNonQuery("DELETE FROM gerichte;", _cS & " Synchron_Artikel ")
            DB.ExecSQLNonQuery("DELETE FROM shortcutgroup;", _cS & " Synchron_Artikel ")
            DB.ExecSQLNonQuery("DELETE FROM shortcut;", _cS & " Synchron_Artikel ")

            Call Status("Gerichte auf dem PDA gelöscht")
            System.Windows.Forms.Application.DoEvents()

            ' Writes the whole incoming stream to the log every time, independent of the log
            ' level.
            Protokoll("##################################################################" & vbCrLf & _
                      szDataStream & vbCrLf & _
                      "##################################################################", False, 0)
            szRecords = Split(szDataStream, vbCrLf)
            lAnzDS = UBound(szRecords)

            If cLogLevel.LogDBKONFIG Then
                Protokoll("insgesamt sind " & lAnzDS & " Gerichte angekommen", False, 0)
            End If
            ProgressBar.Visible = True

            Call Status("Gerichte werden auf dem PDA gespeichert")

            For lRecCount As Long = 0 To lAnzDS

                ' The first field of each record is trimmed of line feeds before it is used as PLU
                ' or group number.
                Fields = Split(szRecords(lRecCount), "{#}", -1, vbTextCompare)

                ' Marker example: "---{#}SHORTCUTGROUP" sets phase 2, so a following
                ' "3{#}Drinks{#}Blue" goes into shortcutgroup. A marker with any other second
                ' field returns to phase 1, and marker records are never inserted.
                If Fields(0) <> "---" Then
                    Select Case iPhase
                        ' BeilagenZwang is stored through Math.Abs, so "-1" becomes 1 and "0"
                        ' stays 0; non-numeric text makes CInt throw.
                        Case 1
                            ' Sind Gerichte
                            szSQL = "INSERT INTO gerichte " & _
                                    "(PLU, WarenGruppe, Name, ArtikelBeilage, ArtikelOption, BeilagenZwang, Gang)" & _
                                    " VALUES " & _
                                    "('" & Fields(0).Trim(CType(vbLf, Char)).Replace("'", "''") & "', '" & Fields(1).Replace("'", "''") & _
                                    "', '" & Fields(2).Replace("'", "''") & _
                                    "', '" & Fields(3).Replace("'", "''") & _
                                    "', '" & Fields(4).Replace("'", "''") & "', " & Math.Abs(CInt(Fields(5))) & _
                                    ", '" & Fields(6).Replace("'", "''") & "');"
                        Case 2
                            ' Sind ShortCuts
                            szSQL = "INSERT INTO shortcutgroup " & _
                                      "(GroupNumber, GroupName, HGColor)" & _
                                      " VALUES " & _
                                      "(" & CLng(Fields(0).Trim(CType(vbLf, Char))) & ", '" & Fields(1).Replace("'", "''") & _
                                      "', '" & Fields(2).Replace("'", "''") & "');"
                        Case 3
                            ' Sind ShortCuts-Details
                            szSQL = "INSERT INTO shortcut " & _
                                      "(GroupNumber, Number, Name, PLU, HGColor)" & _
                                      " VALUES " & _
                                      "(" & CLng(Fields(0).Trim(CType(vbLf, Char))) & ", " & CLng(Fields(1)) & _
                                      ", '" & Fields(2).Replace("'", "''") & "', '" & Fields(3).Replace("'", "''") & _
                                      "', '" & Fields(4).Replace("'", "''") & "');"
                    End Select
                    DB.ExecSQLNonQuery(szSQL, _cS & " Synchron_Artikel ")
                Else
                    Select Case Fields(1)
                        Case "SHORTCUTGROUP"
                            iPhase = 2
                        Case "SHORTCUT"
                            iPhase = 3
                        Case Else
                            iPhase = 1
                    End Select
                End If
                nProzente = (lRecCount * 100) / Math.Max(lAnzDS, 1)
                If nProzente > 100 Then nProzente = 100
                Me.ProgressBar.Value = CInt(nProzente)
                ' DoEvents after every record keeps the form painting and lets queued messages,
                ' such as timer ticks, run during the loop.
                System.Windows.Forms.Application.DoEvents()

            Next

            Call Status("Gerichte und Schnellwahltasten auf dem PDA erfolgreich synchronisiert")

        Catch ex As Exception
            Protokoll(_cS & " Synchron_Artikel " & ex.ToString(), True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort

        Finally
            ProgressBar.Visible = False
            szRecords = Nothing
            Fields = Nothing
        End Try

    End Sub

#End Region

#Region "Download des Konfig-Teiles der Kasse"

    ''' <summary>
    ''' Applies one '|'-separated configuration record to g_Kasse. Each setting is first reset to
    ''' its default and then overwritten only by an accepted value, and the result is stored with
    ''' SaveKonfig(True). With fewer than ten fields the routine throws before SaveKonfig, leaving
    ''' g_Kasse partly changed.
    ''' </summary>
    Private Sub Synchron_Konfig(ByVal szDataStream As String)
        Dim Fields() As String = Nothing
        Try
            Call Status("Synchronisation der Konfigurations-Einstellungen auf dem PDA erfolgt jetzt")
            ProgressBar.Visible = True

            ' LoadKonfig runs only when the WLAN object exists.
            If Not WLAN Is Nothing Then
                LoadKonfig()
            End If

            Fields = Split(szDataStream, "|", -1, vbTextCompare)

            If cLogLevel.LogDBKONFIG Then
                Protokoll("Synchron_Konfig " & szDataStream & vbCrLf & _
                          Fields.Length & "  Teile kommen an", False, 0)
            End If

            g_Kasse.WahlPrinterRe = False

            ' Only field 0 is compared in upper case; fields 6 to 9 must match exactly, so "true"
            ' in field 7 leaves CardView False.
            If Fields(0).ToUpper = "ON" Or Fields(0).ToUpper = "TRUE" Then
                g_Kasse.WahlPrinterRe = True
            End If

            ' IsNumeric guards each CInt, so a non-numeric field keeps the default (19 for Ust, 20
            ' for TimeOut).
            g_Kasse.Ust = 19
            If IsNumeric(Fields(1)) Then g_Kasse.Ust = CInt(Fields(1))

            g_Kasse.TimeOut = 20
            If IsNumeric(Fields(2)) Then
                g_Kasse.TimeOut = CInt(Fields(2))
            End If

            g_Kasse.UseFreeExtras = False
            ' "-1" and "1" both give True through Math.Abs, and "0" gives False.
            If IsNumeric(Fields(3)) Then g_Kasse.UseFreeExtras = CBool(Math.Abs(CInt(Fields(3))))

            ' Any value other than exactly "RIGHT" leaves "LEFT".
            g_Kasse.TotalView = "LEFT"
            If Fields(4) = "RIGHT" Then g_Kasse.TotalView = Fields(4)

            g_Kasse.CountGuest = False
            If IsNumeric(Fields(5)) Then g_Kasse.CountGuest = CBool(Math.Abs(CInt(Fields(5))))

            g_Kasse.UseSFolge = False
            If Fields(6) = "ON" Then g_Kasse.UseSFolge = True
            Protokoll("Teil 6 - Speisefolgen " & Fields(6) & "    gespeicherter Wert " & g_Kasse.UseSFolge, False, 0)

            g_Kasse.CardView = False
            If Fields(7) = "TRUE" Then g_Kasse.CardView = True

            g_Kasse.DebitorView = False
            If Fields(8) = "TRUE" Then g_Kasse.DebitorView = True

            ' Defaults to True; only the exact text "FALSE" turns it off.
            g_Kasse.PrintSumPlu = True
            If Fields(9) = "FALSE" Then g_Kasse.PrintSumPlu = False

            SaveKonfig(True)
            Call Status("Konfigurations-Einstellungen auf dem PDA erfolgreich gespeichert")

        Catch ex As Exception
            Protokoll(_cS & " Synchron_Konfig " & ex.ToString(), True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort

        Finally
            ProgressBar.Visible = False
            Fields = Nothing
        End Try

    End Sub
#End Region

#Region "Synchronisation KurzTexte"
    ''' <summary>
    ''' Records are separated by the literal text "{vbCrLf}", not by line breaks. Rows before the
    ''' "***GAENGE***" marker go to TextButton as KurzText|LangText|ServerID; rows after it go to
    ''' Speisefolge as Name|SID|Sort.
    ''' </summary>
    Private Sub Synchron_KurzTexte(ByVal szDataStream As String)
        Dim szRecords() As String = Nothing, lAnzDS As Long = Nothing, Fields() As String = Nothing
        Dim bOn As Boolean = True, bGangMarker As Boolean = False, sSQL As String = ""
        Try

            DB.ExecSQLNonQuery("DELETE FROM TextButton;", _cS & " Synchron_KurzTexte ")
            DB.ExecSQLNonQuery("DELETE FROM Speisefolge;", _cS & " Synchron_KurzTexte ")

            ProgressBar.Visible = True
            szRecords = Split(szDataStream, "{vbCrLf}", -1, vbTextCompare)
            lAnzDS = UBound(szRecords)

            For lRecCount As Long = 0 To lAnzDS
                Fields = Split(szRecords(lRecCount), "|", -1, vbTextCompare)
                ' Once the marker is seen, bOn stays False for the rest of the stream, and
                ' bGangMarker makes the next block skip the marker row itself.
                If Fields(0) = "***GAENGE***" Then
                    bOn = False
                    bGangMarker = True
                End If
                If bGangMarker Then
                    bGangMarker = False
                Else
                    ' Sind Texte oder Speisefolgen
                    If bOn Then
                        ' Sind Texte
                        sSQL = "INSERT INTO TextButton " & _
                            "(KurzText, LangText, ServerID) VALUES " & _
                            "('" & Fields(0).Replace("'", "''") & _
                            "', '" & Fields(1).Replace("'", "''") & "', " & CLng(Fields(2)) & ");"
                    Else
                        ' sind Speisefolgen
                        sSQL = "INSERT INTO Speisefolge " & _
                            "(Name, SID, Sort) VALUES " & _
                            "('" & Fields(0).Replace("'", "''") & _
                            "', " & CLng(Fields(1)) & _
                            ", " & CLng(Fields(2)) & ");"
                    End If
                    DB.ExecSQLNonQuery(sSQL, _cS & " Synchron_KurzTexte ")
                End If

                nProzente = (lRecCount * 100) / Math.Max(lAnzDS, 1)
                If nProzente > 100 Then nProzente = 100
                Me.ProgressBar.Value = CInt(nProzente)
            Next

            Call Status("KurzTexte auf dem PDA erfolgreich synchronisiert")
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            Protokoll(_cS & " Synchron_KurzTexte " & ex.ToString(), True, 0)
            Me.DialogResult = Windows.Forms.DialogResult.Abort

        Finally
            ProgressBar.Visible = False
            szRecords = Nothing
            Fields = Nothing
        End Try

    End Sub
#End Region

#Region "TCP-Event-Routinen"
    ''' <summary>
    ''' A lost or failed connection ends the dialog with No (the callers' "no connection" result),
    ''' unless the sync is already complete (its own Close) or the dialog is already ending.
    ''' </summary>
    Private Sub _TCP_Connected(ByVal sender As Object, ByVal _connected As Boolean) Handles _TCP.Connected
        If Not _connected Then
            ' cmdOK becomes visible only after the final cleanup in TCP_ReceiveData.
            If Me.cmdOK.Visible Or Me.DialogResult <> Windows.Forms.DialogResult.None Then Exit Sub
            Call Status("Keine Verbindung zur Hauptkasse möglich ... ")
            Me.DialogResult = Windows.Forms.DialogResult.No
            Exit Sub
        End If
        Call Status("Verbindung zur Hauptkasse erfolgreich hergestellt ... ")
        If cLogLevel.LogDBKONFIG Then
            Call Protokoll("Verbindung zur Hauptkasse erfolgreich hergestellt ... ", False, 0)
        End If

    End Sub

    ''' <summary>
    ''' Exceptions from the connection are only logged, and only when LogDBKONFIG is on; the dialog
    ''' result is not changed here.
    ''' </summary>
    Private Sub _TCP_Exception(ByVal sender As Object, ByVal _ex As System.Exception) Handles _TCP.Exception
        If cLogLevel.LogDBKONFIG Then
            Protokoll("Sync.TCP-Exeption " & _ex.Message & " Nummer " & _ex.GetHashCode, True, 0)
        End If
    End Sub

    ''' <summary>
    ''' Messages have the form &lt;3-digit code&gt;&lt;body&gt;"\R". A chunk may hold part of a
    ''' message or several messages, so the loop handles every complete message and leaves any
    ''' partial tail in _Empfang.Mess.
    ''' </summary>
    Private Sub TCP_ReceiveData(ByVal sender As Object, ByVal receiveData As String) Handles _TCP.ReceiveData
        Dim szDaten As String = "", nEndePos As Integer = Nothing, szVorsilbe As String = Nothing

        Try
            Call Status("Antwort von der Hauptkasse erhalten, wird vom WLAN verarbeitet ...")

            ' _Empfang.Mess starts as Nothing. The VB & operator treats Nothing as empty text, so the
            ' first chunk needs no special case.
            _Empfang.Mess = _Empfang.Mess & receiveData

            ' Each pass takes one complete message off the front of the buffer; the loop stops
            ' when no terminator is left.
            While _Empfang.Mess.Length > 0
                ' CompareMethod.Text compares without case, so "\r" is also accepted as a
                ' terminator.
                nEndePos = InStr(_Empfang.Mess, "\R", CompareMethod.Text)
                If nEndePos <= 0 Then Exit While
                szVorsilbe = Mid(_Empfang.Mess, 1, 3)
                ' Example: "502abc\R" gives nEndePos = 7, code "502" and body "abc". If "\R" appears
                ' before position 4, the length becomes negative and Mid throws, which leaves the
                ' buffer as it is.
                szDaten = Mid(_Empfang.Mess, 4, nEndePos - 4)
                ' Drops the message and its two-character terminator. Example: "502abc\R503x" has
                ' 12 characters and nEndePos = 7, so 12 - 7 - 1 = 4 characters "503x" remain.
                _Empfang.Mess = Strings.Right(_Empfang.Mess, Len(_Empfang.Mess) - nEndePos - 1)


                If cLogLevel.LogDBKONFIG Then
                    Protokoll("Sync._TCPSync.ReceiveData  ankommendes Protokoll " & szVorsilbe, False, 0)
                End If
                Select Case szVorsilbe

                    Case "100" ' = Fehlermeldung Gerät
                        Call Status("Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus ...")
                        ' Abort is set, but the loop goes on with any further messages still in
                        ' the buffer.
                        Me.DialogResult = Windows.Forms.DialogResult.Abort

                    Case "101"
                        Call Status("Anfrage wird von der Hauptkasse verarbeitet. Bitte haben Sie einen Moment Geduld ...")
                        System.Windows.Forms.Application.DoEvents()
                        ' Sleep blocks the UI thread for half a second after the status has been
                        ' painted.
                        System.Threading.Thread.Sleep(500)

                    Case "501" ' eine Anfrage von der Hauptkasse. Diese Anfrage dient als SIGNAL für Ablauf der Synchronisation
                        ' The first unset flag picks the request, so steps are requested in index
                        ' order 0 to 5 with codes 551, 554, 553, 555, 558 and 557. The flag set in
                        ' the data branch below moves the next "501" on to the following step.
                        If Not bChecked(0) Then
                            _TCP.Send("551" & szMessT2, "A")
                        ElseIf Not bChecked(1) Then
                            _TCP.Send("554" & szMessT2, "A")
                        ElseIf Not bChecked(2) Then
                            _TCP.Send("553" & szMessT2, "A")
                        ElseIf Not bChecked(3) Then
                            _TCP.Send("555" & szMessT2, "A")
                        ElseIf Not bChecked(4) Then
                            _TCP.Send("558" & szMessT2, "A")
                        ElseIf Not bChecked(5) Then
                            _TCP.Send("557" & szMessT2, "A")
                        Else
                            ' alle Synchronisationsschritte sind schon durch
                            ' hier die redundanten Struktur-Informationen löschen
                            DB.ExecSQLNonQuery("DELETE FROM bestellung WHERE IsSending > 2;", _cS & "._TCPSync.ReceiveData")
                            DB.ExecSQLNonQuery("DELETE FROM bestellungbeilagen WHERE IsSending > 2;", _cS & "._TCPSync.ReceiveData")

                            Call Status("Synchronisation vollständig abgeschlossen.")
                            lStatus.ForeColor = colorOkay
                            If bTestausschriften Then
                                Protokoll("Die Synchronisation dauert insgesamt " & (Environment.TickCount - nBeginn) & " ms", False, 0)
                            End If
                            Me.cmdOK.Visible = True
                            Application.DoEvents()

                            ' The connection is closed here. Exit Sub leaves anything still in
                            ' _Empfang.Mess unprocessed.
                            If _TCP IsNot Nothing Then
                                _TCP.Close()
                                _TCP = Nothing
                            End If

                            Exit Sub
                        End If
                        Call Status("Nachrichten korrekt von der Hauptkasse empfangen ... ")

                    Case "502", "503", "505", "506", "507", "508"
                        ' entweder Personen- oder Stationen- oder Artikel- oder Stationsdetail- oder KurzText-Informationen angekommen
                        ' Synchronisierung in die mobile Datenbank erfolgt umgehend

                        If cLogLevel.LogDBKONFIG Then
                            Protokoll("Sync._TCPSync.ReceiveData Protokoll-Nummer " & szVorsilbe, False, 0)
                        End If

                        ' Each Synchron_ routine logs and catches its own errors and then ends the
                        ' dialog with Abort, so a step whose rows were not all stored never counts
                        ' towards OK; the flag and the check mark are set once the routine returns.
                        Select Case szVorsilbe
                            Case "502"
                                Call Synchron_Personal(szDaten)
                                bChecked(0) = True
                                ZeigeOK("Personaldaten" & szM22)
                            Case "505"
                                Call Synchron_Stationen(szDaten)
                                bChecked(1) = True
                                ZeigeOK("Stationen" & szM22)
                            Case "503"
                                Call Synchron_Artikel(szDaten)
                                bChecked(2) = True
                                ZeigeOK("Gerichte" & szM22)
                            Case "506"
                                Call Synchron_StationsDetails(szDaten)
                                bChecked(3) = True
                                ZeigeOK("Stations-Details" & szM22)
                            Case "507"
                                Call Synchron_KurzTexte(szDaten)
                                bChecked(5) = True
                                ZeigeOK("KurzTexte" & szM22)
                            Case "508"
                                Call Synchron_Konfig(szDaten)
                                bChecked(4) = True
                                ZeigeOK("Konfiguration" & szM22)
                        End Select
                        ' Sends the same "500" request as cmdConnect_Click, so the exchange
                        ' continues with the next step.
                        _TCP.Send("500~" & g_Kasse.Maschine & "~" & "\R", "A")

                    Case "999"
                        ' Abmeldung, weil Lizenz abgelaufen ist
                        LizenzExit(" Daten-Synchronisation ")
                        ' After LizenzExit the dialog also ends with Abort.
                        Me.DialogResult = Windows.Forms.DialogResult.Abort
                    Case Else
                        Protokoll("Sync._TCPSync.ReceiveData  falsche Protokoll-Nummer angekommen. Bitte wiederholen Sie diesen Vorgang.", True, 0)
                        ' An unknown code ends the dialog with Abort; Exit Sub leaves the rest of
                        ' the buffer in _Empfang.Mess.
                        Me.DialogResult = Windows.Forms.DialogResult.Abort
                        Exit Sub
                End Select

            End While

        Catch ex As Exception
            ' Errors are only logged here; the dialog result stays as it was, and the unprocessed
            ' remainder stays in the buffer for the next chunk.
            Protokoll("Sync._TCPSync.ReceiveData  Synchronisation" & ex.Message, True, 0)
        End Try
    End Sub

#End Region
#End Region

#Region "Zeit und Wlan-Funknetzwerk-Verbindungsstatus anzeigen"
    Private Sub TimerSymbole_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSymbole.Tick
        ' Each tick refreshes the WLAN and server icons and re-runs SetTexte.
        ImagesWlanControl(pBNetwork, pBServer)
        Call SetTexte()
    End Sub
    Private Sub pBServer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBServer.Click
        ' The server icon passes True and the network icon passes False to the same
        ' WLAN.ShowMessage call.
        If WLAN IsNot Nothing Then WLAN.ShowMessage(True)
    End Sub
    Private Sub pBNetwork_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBNetwork.Click
        If WLAN IsNot Nothing Then WLAN.ShowMessage(False)
    End Sub
#End Region

End Class
