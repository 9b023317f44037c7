' PIN login screen of the mobile till. The digit buttons build the PIN in txtPIN through
' NumberClick, and Enter runs Anmelden. Anmelden checks the local personal table, copies the
' matching staff row's rights into g_Kasse, calls Login("IN"), loads station and table data behind
' a progress form, and shows frmStation modally until it returns. Exit goes through Verlassen,
' which sends a logout over TCP before closing; the Closed handler then calls FreigabeVariablen.
' The sync button runs frmSync as a dialog, and a timer keeps the network and server icons
' current.
Option Strict Off
Public Class frmMain

    ''' <summary>
    ''' Used as the prefix of every log message in this class and as the caller tag passed to
    ''' DB.ExecSQL.
    ''' </summary>
    Const cM As String = "frmMain"
    Dim _TestAusschriften As Boolean = False
    Dim pT As New Panel
    Dim frmC As frmKonfig = Nothing

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If GlobaleVars.bShowAllMemoryTests Then
                GlobaleVars.MemoryTest(True, cM & "_Load  ")
            End If

            ButtonPanel.BackColor = Color.FromArgb(75, 91, 151)
            pButton.BackColor = ButtonPanel.BackColor
            lblVersion.BackColor = ButtonPanel.BackColor
            pBSynchron.BackColor = ButtonPanel.BackColor

            HGLogin.Image = My.Resources.startbild4
            pBExit.Image = My.Resources.cmdExit
            pBSynchron.Image = My.Resources.cmdSync
            pBSending.Image = My.Resources.pBleer
            pBMenue.Image = My.Resources.cmdMenu


            ' In demo mode the PIN is preset to "1" and the whole login runs inside Load. Anmelden
            ' ends with Verlassen in demo mode, so the form closes again once the station dialog
            ' returns.
            If g_App.Demo = False Then
                lblVersion.Text = "Version " & AppVersion
                If g_App.bLizenz = True Then
                    lblVersion.Text = lblVersion.Text & " Liz."
                End If
                txtPIN.Focus()
            Else
                txtPIN.Text = "1"

                Protokoll(cM & "_Load" & " => " & "Anmelden ")

                Anmelden()
            End If

            '----- Button-Koordinaten gemän Auflösung berichtigen -----
            g_App.nHeight = Me.Height
            g_App.nWidth = Me.Width

            With ButtonPanel
                ' The division 640 / _nF binds before the subtraction. With _nM = 1 and _nF = 1, a
                ' height of 640 gives Top 74, and a height of 700 gives 74 + 60 = 134, so the
                ' panel moves down by the extra height.
                .Top = CInt(74 * GlobaleVars._nM + (g_App.nHeight - 640 / GlobaleVars._nF) / GlobaleVars._nM)              ' Puffer unten 92 Pixel
                ' Keeps pButton directly below ButtonPanel with a scaled gap. With _nF = 1 and a
                ' panel at Top 74 with height 200, pButton lands at 294.
                pButton.Top = CInt(.Top + .Height + 20 / GlobaleVars._nF)
            End With

            ' Same formula as the panel with 68 instead of 74, so the version label always sits 6
            ' * _nM above ButtonPanel.
            lblVersion.Top = CInt(68 * GlobaleVars._nM + (g_App.nHeight - 640 / GlobaleVars._nF) / GlobaleVars._nM)
            '----- Button-Koordinaten gemän Auflösung berichtigen -----

            Me.Refresh()

        Catch eAus As ArgumentNullException
            Protokoll(cM & ".Load " & eAus.Message, True)
        Catch eSock As Sockets.SocketException
            Protokoll(cM & ".Load " & eSock.Message, True)
        Catch eA As Exception
            Protokoll(cM & ".Load " & eA.Message, True)
        Finally
        End Try
    End Sub

    Private Sub pBExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBExit.Click
        Verlassen()
    End Sub

    ''' <summary>
    ''' Logs out before closing because Close raises frmMain_Closed, and that releases the shared
    ''' variables through FreigabeVariablen.
    ''' </summary>
    Private Sub Verlassen()

        Try
            Cursor.Current = Cursors.WaitCursor

            Call Login("OUT")

            Application.DoEvents()

            Me.Close()

        Catch eA As Exception
            Protokoll(" ! ! ! FEHLER beim Schließen der Hauptform " & eA.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub


    Private Sub frmMain_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            Cursor.Current = Cursors.WaitCursor
            If cLogLevel.LogWLAN Then
                Protokoll(Now & " Handles MyBase.Closed =>  WLAN.STOPP, weil frmMain geschlossen wird => TimerSymbole beendet")
            End If

            Application.DoEvents()


            Call FreigabeVariablen()

        Catch eA As Exception
            Protokoll(cM & ".Close " & eA.Message, True)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub pBSynchron_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBSynchron.Click
        Try
            If GlobaleVars.bShowAllMemoryTests Then
                GlobaleVars.MemoryTest(True, cM & ".cmdSync.Beginn ")
            End If

            ' The button stays disabled while the dialog is open; Finally re-enables it even if
            ' the sync throws.
            pBSynchron.Enabled = False
            GlobaleVars.fSync = New frmSync()

            ' OK reports success and restarts the station preload only when a station form already
            ' exists. Cancel closes silently, and every other result is reported as a failed sync.
            Select Case GlobaleVars.fSync.ShowDialog()
                Case DialogResult.OK
                    MsgBox("Die Synchronisation wurde erfolgreich beendet. " & vbCrLf & "Sie arbeiten mit den aktuellen Daten der Hauptkasse.", MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, "Systemmeldung GKMobil")
                    If Not GlobaleVars.fStation Is Nothing Then ' am Tag der Synchronisation noch nicht angemeldet (kein Benutzer)
                        GlobaleVars.fStation.StartPreLoad()
                    End If
                Case DialogResult.Cancel
                Case Else
                    MsgBox("Ihr PDA konnte sich nicht mit der Hauptkasse synchronisieren. " & vbCrLf & "Sie arbeiten derzeit ausschließlich mit den PDA-Daten.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "Systemmeldung GKMobil")
            End Select

        Catch eA As Exception
            Protokoll(cM & ".pBSynchron.click " & eA.Message, True)
        Finally
            ' The dialog is disposed and the shared reference cleared, so each click starts with a
            ' fresh frmSync.
            If Not GlobaleVars.fSync Is Nothing Then
                GlobaleVars.fSync.Dispose()

                GlobaleVars.fSync = Nothing
            End If
            pBSynchron.Enabled = True
            If GlobaleVars.bShowAllMemoryTests Then
                GlobaleVars.MemoryTest(True, cM & ".cmdSync.Ende ")
            End If
        End Try
    End Sub

    Private Sub cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click
        NumberClick("1")
    End Sub

    Private Sub cmd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2.Click
        NumberClick("2")
    End Sub

    Private Sub cmd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd3.Click
        NumberClick("3")
    End Sub

    Private Sub cmd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4.Click
        NumberClick("4")
    End Sub

    Private Sub cmd5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd5.Click
        NumberClick("5")
    End Sub

    Private Sub cmd6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd6.Click
        NumberClick("6")
    End Sub

    Private Sub cmd7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd7.Click
        NumberClick("7")
    End Sub

    Private Sub cmd8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd8.Click
        NumberClick("8")
    End Sub

    Private Sub cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd9.Click
        NumberClick("9")
    End Sub

    Private Sub cmd0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd0.Click
        NumberClick("0")
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        NumberClick("")
    End Sub

    ''' <summary>
    ''' An empty argument, as sent by cmdClear, clears the PIN; any other argument is appended.
    ''' DoEvents lets the text box repaint right after each tap.
    ''' </summary>
    Private Sub NumberClick(ByVal szZahl As String)

        If Len(szZahl) = 0 Then
            txtPIN.Text = ""
            txtPIN.Focus()
        Else
            txtPIN.Text &= szZahl
        End If

        Application.DoEvents()
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        Anmelden()
    End Sub
    Private Sub Anmelden()

        Dim rowPersonal As DataRow = Nothing
        Dim dTbl As DataTable
        Dim Meldung1 As String = "Es sind keine Personaldaten am PDA vorhanden." & vbCrLf & vbCrLf & _
                                    "Sie müssen den PDA erst mit dem Server synchronisieren, bevor Sie sich anmelden können."
        Dim Meldung2 As String = "Ihre Anmeldung war nicht korrekt."

        Try
            Cursor.Current = Cursors.WaitCursor

            ' A count query normally returns one row; the empty-result case is treated the same as
            ' having no staff data.
            dTbl = DB.ExecSQL("SELECT COUNT(*) AS Anzahl FROM personal;", cM & ".Anmelden ")

            If dTbl.Rows.Count = 0 Then
                MsgBox(Meldung1, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Systemmeldung GKMobil")
                Exit Sub

            ElseIf CInt(dTbl.Rows(0)("Anzahl")) = 0 And g_App.Demo = False Then
                MsgBox(Meldung1, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "Systemmeldung GKMobil")
                Exit Sub
            Else
                ' Single quotes in the PIN are doubled so they stay inside the SQL string literal.
                dTbl = DB.ExecSQL("SELECT ID, Name, PIN, RS, RK, RTZ, RR FROM personal WHERE PIN = '" & txtPIN.Text.Replace("'", "''") & "';", 3)
            End If

            ' Only the first matching row is used if several staff rows share the same PIN.
            If dTbl.Rows.Count > 0 Then
                rowPersonal = dTbl.Rows(0)
            End If

            If Not rowPersonal Is Nothing Then
                ' Option Strict Off lets these Object column values be converted implicitly to the
                ' g_Kasse member types.
                g_Kasse.PersonalID = rowPersonal("ID")
                g_Kasse.PersonalName = rowPersonal("Name").ToString
                g_Kasse.P_RS = rowPersonal("RS")
                g_Kasse.P_RTZ = rowPersonal("RTZ")
                g_Kasse.P_RK = rowPersonal("RK")
                g_Kasse.P_RR = rowPersonal("RR")

                rowPersonal = Nothing

                If Not dTbl Is Nothing Then
                    dTbl = Nothing
                End If

                ' The PIN is cleared before the station dialog opens, so the next user starts with
                ' an empty field.
                txtPIN.Text = ""

                Call Login("IN")

                Application.DoEvents()

                Cursor.Current = Cursors.Default


                '[2010-08-06 Puffer 61 - 95 % für das Laden der Stationendaten

                If fWait Is Nothing Then
                    ' fWait is shown only if it does not exist yet; the lines below make it
                    ' visible and raise it in either case before progress is set.
                    fWait = New frmWait
                    fWait.Show()
                End If

                ' fWait may already exist; it is made visible and raised either way before progress
                ' is set.
                fWait.Visible = True
                fWait.BringToFront()

                ' Progress runs from 61 to 95 across loading the station data and preparing the
                ' station form.
                fWait.Fortschritt = 61

                Dim dTStation As DataTable
                Dim dTStationsDetails As DataTable

                fWait.Fortschritt = 69

                dTStation = DB.ExecSQL("SELECT StationID, StationName, BGColor FROM stationen ORDER BY StationName ASC;", 3)

                fWait.Fortschritt = 75

                dTStationsDetails = DB.ExecSQL("SELECT StationID, TischName, Oben, Links, Breite, Hoehe, Form, BorderColor, HGColor, FGColor, TischStatus FROM stationsdetails ORDER BY TischName;", 3)

                fWait.Fortschritt = 81

                Application.DoEvents()
                If GlobaleVars.fStation Is Nothing Then
                    GlobaleVars.fStation = New frmStation
                End If


                fWait.Fortschritt = 85   ' klappt irgendwie heute nicht mehr.
                Cursor.Current = Cursors.Default

                ' The station form receives both tables before ShowDialog, which blocks here until
                ' the user leaves the station view.
                With GlobaleVars.fStation
                    .Stationen = dTStation
                    .Tische = dTStationsDetails
                    fWait.Fortschritt = 95
                    .ShowDialog()
                    If Not fWait Is Nothing Then
                        ' Clearing fWait makes the next login create a new wait form.
                        fWait = Nothing
                    End If
                    .Dispose()
                    ' The station form is disposed and the shared reference cleared after each
                    ' session, so the next login builds a new one.
                    GlobaleVars.fStation = Nothing
                End With

                dTStation = Nothing
                dTStationsDetails = Nothing

                If GlobaleVars.g_App.Demo = True Then
                    Call Verlassen()
                End If
            Else
                ' A wrong PIN is cleared before the message so the user can retype it at once.
                txtPIN.Text = ""

                MsgBox(Meldung2, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "Systemmeldung GKMobil")
            End If

        Catch eA As Exception
            ' The full exception text, including the stack trace, is logged instead of just the
            ' message.
            Protokoll(cM & ".Anmelden " & eA.ToString, True)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    Private Sub pBMenue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBMenue.Click

        Cursor.Current = Cursors.WaitCursor

        ' Using disposes the configuration dialog, and a Retry result returns focus to the PIN
        ' field.
        Using dlg As New frmKonfig
            If dlg.ShowDialog() = DialogResult.Retry Then
                txtPIN.Focus()
            End If
        End Using

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' For "IN" this method only checks the configuration and logs the WLAN state; a message to the
    ''' server is sent only for "OUT".
    ''' </summary>
    Public Sub Login(ByVal Aktion As String)

        Try
            If g_App.Demo = False Then
                ' Outside demo mode, an empty server name stops here with a message, so no logout
                ' is attempted either.
                If Len(Server.Name) = 0 Then
                    MsgBox("In Ihre PDA-Konfiguration wurde kein Servername bzw. Server-IP hinterlegt.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, " Konfiguration unvollständig ")
                    Exit Sub
                End If
            End If

            ' The WLAN state is only logged; it does not stop the code below from trying to
            ' connect.
            If WLAN.WLANConnected Then
                If cLogLevel.LogWLAN Then
                    Protokoll("   LOGIN/LOGOUT-Versuch am Server " & Server.Name & " Port " & Server.Port)
                End If
            Else
                If cLogLevel.LogWLAN Then
                    Protokoll("  ! ! ! WLAN: keine Verbindung zum Pref-Netzwerk => LOGIN-Versuch übergangen")
                End If
            End If

            If Aktion = "OUT" Then
                Try
                    If Not WLAN Is Nothing Then
                        With WLAN.cTCP
                            Try
                                ' A failed connect is swallowed, and the send below is then
                                ' skipped because IsConnected stays false.
                                If Not .IsConnected Then
                                    .Connect(Server.Name, Server.Port)
                                End If
                            Catch eCon As Exception
                            End Try

                            If .IsConnected Then
                                Try
                                    ' The logout message is code 300 followed by the machine
                                    ' identifier. Visual Basic does not process escapes, so it
                                    ' ends in the two literal characters backslash and R.
                                    .Send("300" & g_Kasse.Maschine & "\R", "A")    'OUT-Logout
                                Catch eSock As Sockets.SocketException
                                End Try
                            End If

                        End With
                    End If
                Catch eA As Exception
                Finally
                End Try
            End If

        Catch eA As Exception
            ' Errors are shown only during login, so closing the application is never held up by a
            ' message box.
            If Aktion <> "OUT" Then

                MsgBox(" !!! Anmeldung Server derzeit nicht möglich." & vbCrLf & "Sie arbeiten nur lokal am PDA")

            End If

        Finally
        End Try

    End Sub

    Private Sub TimerSymbole_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerSymbole.Tick

        ' Each tick refreshes both status icons from the shared WLAN and server state.
        GlobaleVars.ImagesWlanControl(pBNetwork, pBServer)

    End Sub

    ''' <summary>
    ''' Both status icons open the same message and differ only in the flag passed.
    ''' </summary>
    Private Sub pBNetwork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBNetwork.Click
        WLAN.ShowMessage(False)
    End Sub

    Private Sub pBServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBServer.Click
        WLAN.ShowMessage(True)
    End Sub

End Class
