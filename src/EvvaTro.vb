' Starts the mobile ordering app. It shows a progress form and sets the log switches and the file
' paths under the executable's folder. It copies a default KonfigPDA.ini when none is present,
' then brings the local database schema up to date: ControlDBVersion reads the versions already
' recorded in DBupdate into dtDBVersionen, Main maps each one to a flag, and only the DBAdd_*
' steps whose version is missing run, each ending with SetDBVersion so it is skipped on later
' starts. Outside demo mode it makes sure a server is configured or offers a sync, then shows
' frmMain modally and, once that form closes, stops the worker threads and the WLAN object and
' exits. clsGroup is a plain holder of a number, a name and a color string.
Option Explicit On 
Imports System.IO
Imports System.Threading
Imports System.Net

Module EvvaTro

    Const _cPV As String = "EvvaTro"
    Const szMessDBAnpassung As String = "Die Datenbank-Anpassung ist leider gescheitert."
    Friend WithEvents lblLizenz As Windows.Forms.Label

    Private _Ergebnis As Boolean = False
    ''' <summary>
    ''' Kept at module level so Main can raise its Fortschritt and toggle TopMost across all startup
    ''' stages, and dispose it at the end.
    ''' </summary>
    Friend fWait As frmWait
    ''' <summary>
    ''' Filled by ControlDBVersion with one row per recorded version and read by Main, which is why
    ''' it lives at module level. Main disposes it once the update steps have run.
    ''' </summary>
    Private dtDBVersionen As New DataTable

    ''' <summary>
    ''' Runs the whole app lifetime. The outer Finally calls Application.Exit whether startup, the
    ''' main form or shutdown throws, and an exception caught there is only shown in a message box.
    ''' </summary>
    Sub Main()
        ' Middle part of the start banner; the demo or licensed prefix and AppVersion are wrapped
        ' around it before it is logged.
        Dim szMelden As String = " der BELTAREXMobil "

        Dim rowDBVersion As DataRow

        Dim fKonfig As frmKonfig

        Dim graAppFormGraph As System.Drawing.Graphics

        Dim szKonfigSoft As String

        Try
            ' The wait form is shown first and pumped with DoEvents so it paints before the slow
            ' database and network work. Fortschritt is raised at each later stage: 10, 12, 15,
            ' 30, 40 and 60.
            fWait = New frmWait()
            fWait.BringToFront()
            fWait.Fortschritt = 5
            fWait.Activate()
            fWait.Show()
            Application.DoEvents()

            cLogLevel.LogWLAN = False
            cLogLevel.LogENVIR = True
            cLogLevel.LogORDERS = True
            cLogLevel.LogDBKONFIG = True
            cLogLevel.LogPDAKONFIG = True
            cLogLevel.LogEXTRAS = True
            ' Every file path below is built from Path, so it must be set before any of them.
            g_App.Path = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            g_App.KonfigFile = g_App.Path & "\KonfigPDA.ini"
            g_App.LogFile = g_App.Path & "\PDA.log"
            g_App.TLogFile = g_App.Path & "\Threads.log"
            g_App.SyncLogFile = g_App.Path & "\Synchron.log"
            g_App.bLizenz = False
            If cLogLevel.LogENVIR Then
                Protokoll(vbCrLf & "- - - - - - - - - -  Umgebungsvariablen auf " & _
                            "dem PDA namens " & OpenNETCF.Environment2.MachineName & _
                            vbCrLf & "MS Compact Framework-Version " & OpenNETCF.Environment2.SdfVersion.ToString & _
                            vbCrLf & "BetriebsSystem " & OpenNETCF.Environment2.OSVersion.ToString & _
                            vbCrLf & "Ausführungspfad " & g_App.Path & _
                            vbCrLf & "Common Language Version " & OpenNETCF.Environment2.Version.ToString)
            End If

            ' Demo mode depends only on whether the .liz file exists next to the executable. It
            ' changes the banner text and skips the server check and the sync prompt further down.
            g_App.Demo = File.Exists(g_App.Path & "\pvgkmobile.liz")
            If g_App.Demo Then
                szMelden = "Demo-Version" & szMelden & " VersionsNummer " & AppVersion
            Else
                szMelden = "Lizenzierte Version " & szMelden & " VersionsNummer " & AppVersion
            End If

            Protokoll(vbCrLf & "- - - " & szMelden & "  " & Now() & " - - - " & vbCrLf)

            fWait.Fortschritt = 10
            If bShowAllMemoryTests Then MemoryTest(False, "   EvvaTro.MAIN = Programmstart  ")

            ' die ini-Datei gibt es immer im AUSFÜHRUNGS-verzeichnis !
            If System.IO.File.Exists(g_App.KonfigFile) = False Then
                Protokoll("Keine Konfigurations-Datei im " & _
                "aktuellen Pfad gefunden.")

                ' Fallback install folder. If neither this copy nor the local file exists, nothing
                ' is copied and startup goes on without a configuration file. File.Copy cannot
                ' collide here, because the target was just found missing.
                szKonfigSoft = "\Programme\Lanterix Software\Gastrokasse PDA\"

                If System.IO.File.Exists(szKonfigSoft & "\KonfigPDA.ini") _
                            Then
                    System.IO.File.Copy(szKonfigSoft & "\KonfigPDA.ini", g_App.KonfigFile)
                    Protokoll("Konfiguration aus der Installation im Pfad " & szKonfigSoft & _
                    " erfolgreich übernommen.")
                End If
            End If

            '  Beginne die Datenbankzuweisung hier.... 
            fWait.Fortschritt = 12
            ' DB and WLAN must exist before the version check, since ControlDBVersion and every
            ' DBAdd_* step run their queries through DB.
            DB = New ksDB()

            ' Objekt des WLAN erstellen
            WLAN = New WLANControl()
            fWait.Fortschritt = 15

            ' One flag per update step, in ascending version order; True means the step still has
            ' to run. Index n matches the nth Case below and the nth DBAdd_* call.
            Dim bDBAnpassungOffen() As Boolean = {True, True, True, True, True, True}
            ' die vorhandenen DBVersionen
            dtDBVersionen = New DataTable("DBVersionen")
            With dtDBVersionen.Columns
                .Clear()
                .Add("Version", GetType(System.String))
            End With
            ' On a fresh database without a DBupdate table, no rows are added and every flag stays
            ' True, so all six steps run.
            ControlDBVersion()
            For Each rowDBVersion In dtDBVersionen.Rows
                ' Versions are matched as exact strings, so "3.7" clears only index 2 and not
                ' "3.7.2"; unknown versions and duplicates change nothing. Example: rows "3.6.57"
                ' and "3.7" clear indexes 0 and 2, leaving V3676, V372, V375 and V38015 to run.
                Select Case rowDBVersion.Item(0).ToString()
                    Case "3.6.57" : bDBAnpassungOffen(0) = False
                    Case "3.6.76" : bDBAnpassungOffen(1) = False
                    Case "3.7" : bDBAnpassungOffen(2) = False
                    Case "3.7.2" : bDBAnpassungOffen(3) = False
                    Case "3.7.5" : bDBAnpassungOffen(4) = False
                    Case "3.8.015" : bDBAnpassungOffen(5) = False
                End Select
            Next

            ' The steps run in version order because later ones build on earlier ones; for
            ' example, V372 adds a column to TextButton, which V37 creates.
            If bDBAnpassungOffen(0) Then DBAdd_V3657()
            If bDBAnpassungOffen(1) Then DBAdd_V3676()
            If bDBAnpassungOffen(2) Then DBAdd_V37()
            If bDBAnpassungOffen(3) Then DBAdd_V372()
            If bDBAnpassungOffen(4) Then DBAdd_V375()
            If bDBAnpassungOffen(5) Then DBAdd_V38015()


            ' The version list is only needed for the decision above, so it is released before the
            ' main form opens.
            If dtDBVersionen IsNot Nothing Then
                dtDBVersionen.Dispose()
                dtDBVersionen = Nothing
            End If
            bDBAnpassungOffen = Nothing
            Application.DoEvents()

            g_Kasse.Maschine = Dns.GetHostName()

            fWait.Fortschritt = 30
            ' Created here, ahead of the server check, but shown only at the end after the wait
            ' form is hidden.
            Dim frmMain As New frmMain
            ' Outside demo mode the device needs a server name. If the name is empty, LoadKonfig
            ' is tried once, and only if it is still empty is the user offered the configuration
            ' form; otherwise a restart sync is offered.
            If g_App.Demo = False Then
                Thread.Sleep(500)
                Application.DoEvents()
                If Len(Server.Name) = 0 Then
                    LoadKonfig()
                    Thread.Sleep(250)
                    Application.DoEvents()
                End If
                If Len(Server.Name) = 0 Then
                    Protokoll(" ! ! !   nach NEW FrmMain ist angeblich kein Server" & _
                                "-Name bekannt " & Len(Server.Name))
                    If MsgBox("Sie müssen dem PDA " & vbCrLf & "über das Konfigurations" & _
                    "-Menü noch" & vbCrLf & "einen Gastrokassen-Server zuordnen bzw. den " & _
                      "Namens des WLAN-Netzes festlegen.", _
                      MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Systemmeldung GKMobil") = MsgBoxResult.Ok Then
                        Try
                            ' Cleared so the configuration dialog can appear above the wait form.
                            ' On this path TopMost is not set back, because only the sync branch
                            ' and the demo check restore it.
                            fWait.TopMost = False
                            fKonfig = New frmKonfig
                            Using fKonfig
                                fKonfig.ShowDialog()
                                fKonfig.Dispose()
                            End Using
                        Catch ex As Exception
                            Protokoll(" ! ! ! F E H L E R  beim Aufruf der frm" & _
                                                "KONFIG " & ex.Message)
                        End Try
                    End If
                Else
                    ' Cleared so the question and the sync dialog appear above the wait form; it
                    ' is set again after the sync.
                    fWait.TopMost = False

                    If MsgBox("Soll Ihr PDA aufgrund des Neustartes mit dem Server synchronisier" & _
                    "t werden?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Systemmeldung GKMobil") = MsgBoxResult.Yes _
                        Then

                        fSync = New frmSync
                        Try

                            ' OK reports success and No reports an unreachable server, while
                            ' Cancel and any other result pass silently.
                            Select Case fSync.ShowDialog()
                                Case Windows.Forms.DialogResult.OK
                                    MsgBox("Die Synchronisation wurde erfolgreich be" & _
                                    "endet. " & vbCrLf & "Sie arbeiten mit den aktue" & _
                                    "llen Daten der Hauptkasse.", _
                                    MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Systemmeldung GKMobil")
                                Case Windows.Forms.DialogResult.Cancel
                                Case Windows.Forms.DialogResult.No
                                    MsgBox("Keine Verbindung zum PDA-Server vorhande" & _
                                    "n." & vbCrLf & "Bitte prüfen Sie, ob der Server g" & _
                                    "estartet ist.", _
                                    MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, "Systemmeldung GKMobil")
                                Case Else
                            End Select

                        Catch ex As Exception
                            Protokoll(" ! ! ! F E H L E R  BELTAREXMobil.Main " & _
                            ex.Message)
                        Finally
                            ' fSync is disposed and cleared in Finally, so a ShowDialog that
                            ' throws does not leave the form alive.
                            If fSync IsNot Nothing Then
                                fSync.Dispose()
                                fSync = Nothing
                            End If
                        End Try
                    End If
                    fWait.TopMost = True
                End If
            End If

            If g_App.Demo Then fWait.TopMost = True

            fWait.Fortschritt = 40
            LogFileKuerzen()


            fWait.Fortschritt = 60
            graAppFormGraph = frmMain.CreateGraphics()
            ' A horizontal DPI of exactly 192 selects _nF = 1 and _nM = 2; any other value, for
            ' example 96, swaps them to _nF = 2 and _nM = 1. The Graphics object is used only for
            ' this test.
            If graAppFormGraph.DpiX = 192 Then
                _DPI = True
                _nF = 1 : _nM = 2
            Else
                _DPI = False
                _nF = 2 : _nM = 1
            End If

            ' The wait form is hidden rather than closed; it is disposed only after frmMain
            ' returns.
            fWait.Visible = False
            Try
                ' An exception from the main form is shown here, and Main then carries on with the
                ' shutdown steps below instead of jumping to the outer handler.
                frmMain.ShowDialog()
            Catch ex As Exception
                MsgBox("frmMain(): Es ist ein schwerer Ausnahmefehler aufgetreten. " & _
                    vbCrLf & "Das Programm wird sofort beendet." & vbCrLf & ex.Message & _
                    vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, "Systemmeldung GKMobil")
            End Try
            frmMain.Dispose()

            If fWait IsNot Nothing Then
                fWait.Dispose()
                fWait = Nothing
            End If
            ' Each thread abort has its own Try with an empty Catch, so a failure stopping
            ' PDAOrder still lets SendeRE be aborted and WLAN be stopped.
            Try
                If PDAOrder IsNot Nothing Then
                    PDAOrder.Abort()
                End If
            Catch ex As Exception

            End Try
            Try
                If SendeRE IsNot Nothing Then
                    SendeRE.Abort()
                End If
            Catch ex As Exception

            End Try

            If WLAN IsNot Nothing Then WLAN.Stopp()
        Catch ex As Exception
            MsgBox("EvvaTro.Main(): Es ist ein schwerer Ausnahmefehler aufgetreten. " & _
            vbCrLf & "Das Programm wird sofort beendet." & vbCrLf & ex.Message & _
            vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, "Systemmeldung GKMobil")
        Finally
            Application.Exit()
        End Try
    End Sub
    ' # # # # # # # # # # # # # # DATENBANK - UPDATE  D A T A B A S E - U P D A T E  # # # # # #
    Friend Sub DBAdd_V3657()
        ' ExecSQLNonQuery catches its own errors and never throws, so SetDBVersion runs even when
        ' the ALTER fails, and the step is not attempted again on the next start.
        Try

            ' Datum is added without the INFORMATION_SCHEMA existence test that several later
            ' steps use.
            DB.ExecSQLNonQuery("ALTER Table Bestellung ADD Datum datetime;", "EvvaTro.DBAdd_V3657 ")
            SetDBVersion("3.6.57")

        Catch ex As Exception
            Protokoll("EvvaTro.DBAdd_V3657 " & szMessDBAnpassung & vbCrLf & vbCrLf & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Converts the artikeloption and artikelbeilage columns of Gerichte from nvarchar to ntext,
    ''' then fills their NULLs with empty strings.
    ''' </summary>
    Friend Sub DBAdd_V3676()
        Dim ds As DataTable
        Try
            ' The type test lets each conversion run only while the column is still nvarchar, so a
            ' repeated run finds no row and does nothing. An exception anywhere skips
            ' SetDBVersion, which leaves 3.6.76 unrecorded for the next start.
            ds = DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Gerichte' AND (COLUMN_NAME = 'artikeloption') AND (DATA_TYPE = 'nvarchar')", "EvvaTroDBAdd_V3676 ")
            If ds.Rows.Count > 0 Then
                DB.ExecSQLNonQuery("ALTER TABLE Gerichte ALTER COLUMN artikeloption ntext;", "EvvaTroDBAdd_V3676 ")
                DB.ExecSQLNonQuery("UPDATE Gerichte SET artikeloption = '' WHERE artikeloption IS NULL;", "EvvaTroDBAdd_V3676 ")
            End If
            ds = DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Gerichte' AND (COLUMN_NAME = 'artikelbeilage') AND (DATA_TYPE = 'nvarchar')", "EvvaTroDBAdd_V3676 ")
            If ds.Rows.Count > 0 Then
                DB.ExecSQLNonQuery("ALTER TABLE Gerichte ALTER COLUMN artikelbeilage ntext;", "EvvaTroDBAdd_V3676 ")
                DB.ExecSQLNonQuery("UPDATE Gerichte SET artikelbeilage = '' WHERE artikelbeilage IS NULL;", "EvvaTroDBAdd_V3676 ")
            End If
            SetDBVersion("3.6.76")

        Catch ex As Exception
            Protokoll("EvvaTroDBAdd_V3676 " & szMessDBAnpassung & vbCrLf & ex.Message, True)
        Finally
            ds = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Creates TextButton when INFORMATION_SCHEMA lists no columns for it, then records 3.7 whether
    ''' or not the table had to be created.
    ''' </summary>
    Friend Sub DBAdd_V37()
        Dim ds As DataTable
        Try
            ds = DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TextButton'", "EvvaTroDBAdd_V37 ")
            If ds.Rows.Count = 0 Then
                ' ADD Table TextButton
                DB.ExecSQLNonQuery("CREATE TABLE TextButton(ID bigint IDENTITY(0,1) PRIMARY KEY, KurzText nvarchar(50), LangText nvarchar(255))", "EvvaTroDBAdd_V37 ")

            End If
            SetDBVersion("3.7")
        Catch ex As Exception
            Protokoll("EvvaTroDBAdd_V37 " & szMessDBAnpassung & ex.Message, True)
        Finally
            ds = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds NoPrint with default 0 to bestellung, then records 3.7.5; an exception skips the record
    ''' and is logged.
    ''' </summary>
    Friend Sub DBAdd_V375()
        Try
            DB.ExecSQLNonQuery("ALTER Table bestellung ADD NoPrint bit DEFAULT 0;", "EvvaTroDBAdd_V375 ")
            SetDBVersion("3.7.5")
        Catch ex As Exception
            Protokoll("EvvaTroDBAdd_V375 " & szMessDBAnpassung & ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Adds Gang and Gast columns, ServerID on TextButton, and the Speisefolge and GastChange
    ''' tables. The work is split over two Try blocks, so an exception in the first is only logged,
    ''' and the GastChange part and SetDBVersion still run.
    ''' </summary>
    Friend Sub DBAdd_V372()
        Dim ds As DataTable
        Try
            ' ADD gerichte beilagenzwang
            DB.ExecSQLNonQuery("ALTER Table gerichte ADD BeilagenZwang bit Default 0;", "EvvaTroDBAdd_V3723 ")
            'ADD gerichte Gangfolge 
            DB.ExecSQLNonQuery("ALTER Table gerichte ADD Gang nvarchar(30);", "EvvaTroDBAdd_V3723 ")
            'ADD textbutton serverid
            DB.ExecSQLNonQuery("ALTER Table TextButton ADD ServerID bigint;", "EvvaTroDBAdd_V3723 ")
            DB.ExecSQLNonQuery("ALTER Table bestellung ADD Gang nvarchar(30);", "EvvaTroDBAdd_V3723 ")
            DB.ExecSQLNonQuery("ALTER Table bestellung ADD Gast int;", "EvvaTroDBAdd_V3723 ")
            DB.ExecSQLNonQuery("ALTER Table bestellungbeilagen ADD Gast int;", "EvvaTroDBAdd_V3723 ")

            ' Speisefolge is created only when INFORMATION_SCHEMA lists no columns for it, the
            ' same existence test used for TextButton and GastChange.
            ds = DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Speisefolge'", "EvvaTroDBAdd_V3723 ")
            If ds.Rows.Count = 0 Then
                ' ADD Table Speisefolge
                DB.ExecSQLNonQuery("CREATE TABLE Speisefolge(ID bigint IDENTITY(0,1) PRIMARY KEY, SID bigint , Name nvarchar(30), Sort int )", "EvvaTroDBAdd_V3723 ")

            End If
        Catch ex As Exception
            Protokoll("Die Datenbank-Anpassung ist leider gescheitert." & vbCrLf & vbCrLf & ex.Message, False)
        End Try
        ' ExecSQL and ExecSQLNonQuery catch their own errors and never throw, so 3.7.2 is
        ' recorded even when an ALTER or CREATE in this Sub fails.
        Try
            ds = DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'GastChange'", "EvvaTroDBAdd_V3723 ")
            If ds.Rows.Count = 0 Then
                ' ADD Table GastChange
                DB.ExecSQLNonQuery("CREATE TABLE GastChange (ID bigint IDENTITY(0,1) PRIMARY KEY, SID bigint , PID bigint, StationID bigint, Tisch nvarchar(50),  OldGast int, NewGast int, IsSending bit)", "EvvaTroDBAdd_V3723 ")

            End If
            ' Recorded only from the second block; an exception there skips it, and the empty
            ' Catch writes no log entry.
            SetDBVersion("3.7.2")
        Catch ex As Exception
        Finally
            ds = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' ExecSQLNonQuery catches its own errors and never throws, so 3.8.015 is recorded even when
    ''' one of the four ALTERs fails, and the step is not attempted again on the next start.
    ''' </summary>
    Friend Sub DBAdd_V38015()
        Try
            ' Adds PersonalID to bestellung, bestellungbeilagen and stationsdetails, and RR with
            ' default 0 to personal.
            DB.ExecSQLNonQuery("ALTER Table bestellung ADD PersonalID bigint;", "EvvaTroDBAdd_V38015 ")
            DB.ExecSQLNonQuery("ALTER Table bestellungbeilagen ADD PersonalID bigint;", "EvvaTroDBAdd_V38015 ")
            DB.ExecSQLNonQuery("ALTER Table personal ADD RR bit DEFAULT 0;", "EvvaTroDBAdd_V38015 ")
            DB.ExecSQLNonQuery("ALTER Table stationsdetails ADD PersonalID bigint;", "EvvaTroDBAdd_V38015 ")
            SetDBVersion("3.8.015")
        Catch ex As Exception
            Protokoll("EvvaTroDBAdd_V38015 " & szMessDBAnpassung & ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Copies the Version value of every DBupdate row into dtDBVersionen, which Main must first
    ''' create with its single Version column. DBupdate is read only when INFORMATION_SCHEMA lists
    ''' columns for it, so a database without that table yields an empty list. An exception is
    ''' logged and keeps any rows already copied.
    ''' </summary>
    Private Sub ControlDBVersion()
        Dim dRow As DataRow = Nothing
        Dim dTable As DataTable
        Dim row As DataRow
        Try
            dTable = DB.ExecSQL( _
                "SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'DBupdate'", 3)
            If dTable.Rows.Count > 0 Then
                dTable = DB.ExecSQL("SELECT Version, UpdateDatum  FROM DBupdate;", 3)
                If dTable.Rows.Count > 0 Then
                    For Each row In dTable.Rows
                        dRow = dtDBVersionen.NewRow()
                        dRow.Item(0) = row.Item(0)
                        dtDBVersionen.Rows.Add(dRow)
                    Next
                End If
            End If
        Catch ex As Exception
            Protokoll("ControlDBVersion " & ex.Message, True)
        Finally
            dRow = Nothing
            dTable = Nothing
            Application.DoEvents()
        End Try
    End Sub
    ''' <summary>
    ''' Appends one DBupdate row with the given version and the timestamp from GlobaleVars.DBDatum.
    ''' It creates DBupdate first if the table is missing, so the first step on a fresh database
    ''' also creates it. Rows are only ever added, so ControlDBVersion sees every version recorded
    ''' so far.
    ''' </summary>
    Private Sub SetDBVersion(ByVal szVersion As String)
        Dim ds As DataTable
        Try
            ds = DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'DBupdate'", "EvvaTro.SetDBVersion ")
            If ds.Rows.Count = 0 Then
                ' ADD Table DBupdate
                DB.ExecSQLNonQuery("CREATE TABLE DBupdate(ID bigint IDENTITY(0,1) PRIMARY KEY, Version nvarchar(20), UpdateDatum datetime)", "EvvaTro.SetDBVersion ")
            End If
            DB.ExecSQLNonQuery("INSERT INTO DBupdate (Version, UpdateDatum) " _
                            & "VALUES ('" & szVersion & "', '" & GlobaleVars.DBDatum() & "');", _
                            "EvvaTro.SetDBVersion ")
        Catch ex As Exception
            Protokoll("EvvaTro.SetDBVersion " & ex.Message, True)
        Finally
            ds = Nothing
        End Try

    End Sub
End Module

''' <summary>
''' Plain holder of a number, a name and a color string; the color is stored in szHG.
''' </summary>
Public Class clsGroup
    Private nNr As Long
    Private szHG As String
    Private szName As String

    Property Nr() As Long
        Get
            Return nNr
        End Get
        Set(ByVal Value As Long)
            nNr = Value
        End Set
    End Property

    Property Name() As String
        Get
            Return szName
        End Get
        Set(ByVal Value As String)
            szName = Value
        End Set
    End Property

    Property Color() As String
        Get
            ' Returns by assigning to the property name, which has the same effect as Return szHG.
            Color = szHG
        End Get
        Set(ByVal value As String)
            szHG = value
        End Set
    End Property

    ''' <summary>
    ''' Starts with empty strings and zero, so a fresh instance never returns Nothing from Name or
    ''' Color.
    ''' </summary>
    Public Sub New()
        szName = ""
        nNr = 0
        szHG = ""
    End Sub

End Class
