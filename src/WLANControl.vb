' Monitors the device's wireless adapter and a TCP link to a PDA server program, and turns the
' results into a status image index and two German status texts for the host application. A check
' pass runs in a fixed chain. CheckWLANPower requests Wi-Fi power and reads the battery. Only when
' power is reported on does CheckAdapterBinding look for the wireless adapter and force its
' association to WLANName, and only a correct association leads on to CheckSignalStaerke grading
' the signal and CheckPDAServer pinging, connecting and sending a greeting. Passes start from
' CheckTimer ticks and once from StartWLANControl on a background thread, while NDIS adapter
' notifications and cTCP events write the same fields between passes. m_nWLANStatusImageIndex,
' m_bServerPingOk and m_bPDAServerProgrammEnable are the shared state from which
' WLANStatusChangedImage and ServerStatusChanged rebuild szStatusMess, szStatusServerMess and
' m_bCanSendOrReceive, which ShowMessage and the public properties expose.
Option Strict On
Option Explicit On

Imports OpenNETCF.Net
Imports OpenNETCF.Net.NetworkInformation
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class WLANControl
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' Both Wi-Fi helpers below go through this import with the same device name and flags value,
    ''' and they compare its result against 0.
    ''' </summary>
    <DllImport("coredll.dll")> _
    Private Shared Function DevicePowerNotify( _
    ByVal [name] As String, _
    ByVal state As GlobaleVars.CEDEVICE_POWER_STATE, _
    ByVal flags As Integer) _
    As Integer
    End Function
    ''' <summary>
    ''' Windows CE fills the structure and returns the number of bytes it wrote. With fUpdate False
    ''' it may return cached battery values instead of querying the driver again.
    ''' </summary>
    Private Declare Function GetSystemPowerStatusEx2 Lib "coredll.dll" (ByVal lpSystemPowerStatus As SYSTEM_POWER_STATUS_EX2, ByVal dwLen As UInt32, ByVal fUpdate As Boolean) As UInt32

    ''' <summary>
    ''' D0 requests full power and D4 switches the device off; both functions use the same device
    ''' name. DevicePowerNotify returns ERROR_SUCCESS (0) when the request succeeds.
    ''' </summary>
    Public Shared Function EnableWifi() As Boolean
        Return DevicePowerNotify("WLP1:", GlobaleVars.CEDEVICE_POWER_STATE.D0, 1) = 0
    End Function

    Public Shared Function DisableWifi() As Boolean
        Return DevicePowerNotify("WLP1:", _
                                  GlobaleVars.CEDEVICE_POWER_STATE.D4, _
                                  1) = 0
    End Function

#Region "private und public Deklarationen"
    ''' <summary>
    ''' The values are single bits, so one flags word from GetSystemPowerState can carry several of
    ''' them; test each with And.
    ''' </summary>
    <FlagsAttribute()> _
    Public Enum PowerState
        [On] = &H10000
        Off = &H20000
        Critical = &H40000
        Boot = &H80000
        Idle = &H100000
        Suspend = &H200000
        Unattended = &H400000
        Reset = &H800000
        [UserIdle] = &H1000000
        BackLightOn = &H2000000
        Password = &H10000000
    End Enum

    ''' <summary>
    ''' The shared NDIS monitor raises AdapterNotification, which asm_AdapterNotification handles.
    ''' StartWLANControl starts monitoring and Stopp stops it.
    ''' </summary>
    Public WithEvents asm As OpenNETCF.Net.AdapterStatusMonitor = OpenNETCF.Net.AdapterStatusMonitor.NDISMonitor

    ''' <summary>
    ''' Every verbose trace call in this class is guarded by this flag, while error paths log
    ''' through Protokoll regardless of it.
    ''' </summary>
    Private _bShowTestAusschriften As Boolean = False
    Private Const _cW As String = "WLANCONTROL "

    ''' <summary>
    ''' Only CheckAdapterBinding sets this, when the adapter's association already equals WLANName.
    ''' While it is Nothing, CheckSignalStaerke returns 0.
    ''' </summary>
    Dim mWlanAdapter As OpenNETCF.Net.Adapter = Nothing
    ' WLANSTATUSIMAGEINDEX zeigt den Verbindungsstatus 
    'Wifi aus => -2, keine Verbindung => -1, WLANName falsch = 0, WLAN L I N K    steht =1, 
    'gültige Verbindung  inkl. der Sendestärke = 2,3,4,5 (max.)
    Private m_WLANSendeStrength As Integer = 0          'SendeStrength Übergabe an aufrufendes Programm als Public ShadowProperty 
    Private m_bServerPingOk As Boolean = False          'Status Verbindung zum PDA_Server über IP und Port
    Private m_bCanSendOrReceive As Boolean = False      'Senden und Empfangen zum PDA-Rechner möglich => Ergebnis aus Ping und Meldung WLAN zu 1. bis 5.
    Private m_bPDAServerProgrammEnable As Boolean = False    'Antwortmeldung des PDA-Servers nach dem Senden der Systemzeit vom PDA => Anzeige Status

    ''' <summary>
    ''' CheckAdapterBinding and asm_AdapterNotification write -2, -1, 0 or 1 here.
    ''' WLANStatusChangedImage then replaces any value from 1 to 4 with the signal grade (0 to 4),
    ''' so the grades come only from that method.
    ''' </summary>
    Private m_nWLANStatusImageIndex As Integer = -2 'Image Index  => Default => Anzeige im picWlanStatus 
    Private m_strWLANName As String = ""             'als Shadow-Property WLANNAME an WLANCONTROL als Methode übergeben

    Private mbConnect As Boolean = False            'per Property als Link-Info übergeben
    Private mbCorrectWLANName As Boolean = False           ' als Shadow-Property CORRECTWLANName an WLANCONTROL als Methode übergeben
    ''' <summary>
    ''' CheckWLANPower seeds this from EnableWifi, and CheckAdapterBinding overwrites it for each
    ''' adapter it inspects.
    ''' </summary>
    Private mBWLANPower As Boolean = False
    Private mSortArtikel As Integer = 0



    Private mShowInfos As Boolean = True

    Private mTabFontSize As Integer
    Private mButtonFontSize As Long
    Private mSaveOnlyOnePlu As Boolean = False
    Private mActiveForm As String = ""

    ''' <summary>
    ''' Counts every check that finds the battery at or below 25 %. The warning box is shown only at
    ''' chosen counts of it.
    ''' </summary>
    Private nAkkuWarnungen As Integer = 0

    ''' <summary>
    ''' nShow counts warning boxes actually shown, and CheckWLANPower compares it with nMaxShow
    ''' before logging.
    ''' </summary>
    Private nMaxShow As Integer = 10
    Private nShow As Integer = 0

    Private szStatusMess As String = ""
    Private szStatusServerMess As String = ""
    ''' <summary>
    ''' Index map: 0 and 1 form the power-off text, 2 to 6 the WLAN texts, 7 to 9 the server texts,
    ''' 10 the demo text and 11 the text shown before any status text has been built.
    ''' </summary>
    Private szStatusM As String() = New String(11) { _
    "WLAN-Stromversorgung " & vbCrLf & _
                                " a u s g e s c ha l t e t  oder" & vbCrLf & _
                                " A k k u  an der" & vbCrLf & _
                                "k r i t i s c h e  Grenze", _
                    "K e i n e  WLAN-Verbindung zum Router vorhanden", _
                    "WLAN-Verbindung zum Router wird derzeit hergestellt", _
                    "WLAN kann sich nicht mit den Router verbinden", _
                    "WLAN mit dem korrekten Netz verbunden", _
                    "WLAN-Verbindung zum Router vorhanden", _
                    "WLAN-Signal-Stärke ", _
                    "PDA-Server-Programm  i s t  erreichbar", _
                    "PDA-Server-Programm ist  n i c h t  gestartet oder antwortet nicht", _
                    "PC mit dem PDA-Server-Programm ist  n i c h t  erreichbar", _
                    "Im Demo-Modus wird keine WLAN-Verbindung zum Server hergestellt", _
                    "Die WLAN-Verbindung  bzw. die Server-Erreichbarkeit wird derzeit überprüft"}
    ''' <summary>
    ''' Indexed directly by the 0..4 result of CheckSignalStaerke. Entry 0 is empty, so a missing
    ''' adapter appends no grade word.
    ''' </summary>
    Private szStaerke As String() = New String(4) {"", "schlecht", "ausreichend", "gut", "sehr gut"}
    Private frmTcpOwner As New frmWait
    ''' <summary>
    ''' Created at most once by CreateThreadWLAN and aborted by Stopp.
    ''' </summary>
    Private ThrWLAN As Thread = Nothing

    Private _IP As String = "255.255.255.0"
    Private mStartStation As String
    Private mStationHeight As Single

    Private mShowKarte As Boolean

    Private mShowShortCut As Boolean

    Private mListFontSize As Integer
    Private mChangeOne As Boolean

#End Region

#Region "Deklarationen  => Get und Set aller Variablen der BasisKonfig für Klassen WLANCONTROL und MobilControl"
    'Startstation  , Höhe der Stationcombo, Anzeige der Startstation, Routenkarte, ShortCut
    Private mWLan As String
    Private mLastServerCall As String
    ''' <summary>
    ''' Overwritten on each CheckAdapterBinding with the wireless adapter's current address, so a
    ''' value set through the IP property lasts only until the next check.
    ''' </summary>
    Private mIP As String

#End Region

    Private mszCardStatus As String = "Strom-Versorgung "
    Private mszConnectionStatus As String

#Region "Get und Set-Eigenschaften"


    ''' <summary>
    ''' Fills pBuffer with the name of the current system power state, up to Length characters, and
    ''' pFlags with the matching PowerState bits. It returns 0 on success.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("coredll.dll")> _
    Public Shared Function GetSystemPowerState( _
        ByVal pBuffer As System.Text.StringBuilder, _
        ByVal Length As Integer, _
        ByRef pFlags As PowerState) _
        As Integer
    End Function

    ''' <summary>
    ''' Reflects the last ServerStatusChanged run: True only if the WLAN index was positive, the
    ''' last ping succeeded and the server program had answered.
    ''' </summary>
    Public ReadOnly Property PDAServer_KomplettOkay() As Boolean
        Get
            Return m_bCanSendOrReceive
        End Get
    End Property

    ''' <summary>
    ''' Ranges from -2 (power off or low battery) to 4 (best signal grade), as described at
    ''' m_nWLANStatusImageIndex.
    ''' </summary>
    Public ReadOnly Property WLANStatusImageIndex() As Integer
        Get
            Return m_nWLANStatusImageIndex
        End Get
    End Property

    Public Property ShowInfos() As Boolean
        Get
            Return mShowInfos
        End Get
        Set(ByVal value As Boolean)
            mShowInfos = value
        End Set
    End Property
    Public Property WLANName() As String
        Get
            Return Me.m_strWLANName
        End Get
        Set(ByVal value As String)
            Me.m_strWLANName = value
        End Set
    End Property


    Public ReadOnly Property WLANCardIP() As String
        Get
            Return _IP
        End Get
    End Property

    ''' <summary>
    ''' Grade 0..4 from the most recent CheckSignalStaerke call, made either in StartAllChecks or in
    ''' WLANStatusChangedImage.
    ''' </summary>
    Public ReadOnly Property WLANStrength() As Integer
        Get
            Return Me.m_WLANSendeStrength

        End Get
    End Property

    ''' <summary>
    ''' True for any grade from 1 to 4. StartAllChecks does not reset the grade when power or
    ''' binding fail, so this keeps the last value seen.
    ''' </summary>
    Public ReadOnly Property WLANConnected() As Boolean
        Get

            Return Me.m_WLANSendeStrength <> 0

        End Get
    End Property

    ''' <summary>
    ''' This and the following configuration properties only store values. StartWLANControl resets
    ''' most of them to defaults when the worker starts (empty station, height 10, font sizes 10,
    ''' map and shortcut shown, ChangeOne True, SortArtikel 0), so values assigned before that point
    ''' are overwritten.
    ''' </summary>
    Public Property StartStation() As String
        Get
            Return mStartStation
        End Get
        Set(ByVal value As String)
            Me.mStartStation = value
        End Set
    End Property

    Public Property StationHeight() As Single
        Get
            Return mStationHeight
        End Get
        Set(ByVal value As Single)
            mStationHeight = value
        End Set
    End Property


    Public Property ShowKarte() As Boolean
        Get
            Return mShowKarte
        End Get
        Set(ByVal value As Boolean)
            mShowKarte = value
        End Set
    End Property


    Public Property ShowShortCut() As Boolean
        Get
            Return mShowShortCut
        End Get

        Set(ByVal value As Boolean)
            mShowShortCut = value
        End Set
    End Property


    Public Property SortArtikel() As Integer
        Get
            Return Me.mSortArtikel
        End Get
        Set(ByVal value As Integer)
            mSortArtikel = value
        End Set
    End Property

    Public Property ListFontSize() As Integer
        Get
            Return mListFontSize
        End Get
        Set(ByVal value As Integer)
            mListFontSize = value
        End Set
    End Property

    Public Property TabFontSize() As Integer
        Get
            Return mTabFontSize
        End Get
        Set(ByVal value As Integer)
            mTabFontSize = value
        End Set
    End Property

    Public Property ButtonFontSize() As Long
        Get
            Return mButtonFontSize
        End Get
        Set(ByVal value As Long)
            mButtonFontSize = value
        End Set
    End Property


    Public Property ChangeOne() As Boolean
        Get
            Return mChangeOne
        End Get
        Set(ByVal value As Boolean)
            mChangeOne = value
        End Set
    End Property
    Public Property SaveOnlyOnePlu() As Boolean
        Get
            Return Me.mSaveOnlyOnePlu
        End Get
        Set(ByVal value As Boolean)
            Me.mSaveOnlyOnePlu = value
        End Set
    End Property

    ''' <summary>
    ''' The setter's value is replaced by the adapter address on the next CheckAdapterBinding.
    ''' </summary>
    Public Property IP() As String
        Get
            Return mIP
        End Get
        Set(ByVal value As String)
            mIP = value
        End Set
    End Property

    Public Property ActiveForm() As String
        Get
            Return mActiveForm
        End Get
        Set(ByVal value As String)
            mActiveForm = value
        End Set
    End Property
#End Region

    '**************************************************************************
    '* Sub CreateThreadWLAN
    '* für die Überwachung der Checks UND der aktuellen Zustandsanzeige
    '**************************************************************************

    Private Sub CreateThreadWLAN()

        Try
            ' The Nothing test keeps to one worker. Stopp aborts the thread but does not clear
            ' ThrWLAN, so a later call does not start a new one.
            If ThrWLAN Is Nothing Then
                ThrWLAN = New System.Threading.Thread(AddressOf StartWLANControl)
                With ThrWLAN
                    .Name = "WLANControl_HGThread"
                    ' A background thread does not keep the process alive when the application
                    ' exits.
                    .IsBackground = True
                    ' Below-normal priority lets the UI thread win when both are ready to run.
                    .Priority = Threading.ThreadPriority.BelowNormal
                    .Start()
                End With
            End If
        Catch ex As System.Threading.ThreadAbortException
            GlobaleVars.Protokoll("WLANCONTROL -Überwachung gestoppt " & CStr(Now()) & vbCrLf)
        Catch ex As System.Exception
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(" ! ! ! " & _cW & " Fehler in CreateThreadWLAN " & ex.Message)
            If _bShowTestAusschriften Then GlobaleVars.Protokoll("        W L A N -Überwachung gestoppt " & CStr(Now()) & vbCrLf)
        End Try
    End Sub
    ''' <summary>
    ''' Thread body that runs exactly one check pass and then returns. Later passes come only from
    ''' CheckTimer ticks and adapter events.
    ''' </summary>
    Private Sub StartWLANControl()
        Try
            mStartStation = ""
            mStationHeight = 10
            mShowKarte = True
            mShowShortCut = True
            mListFontSize = 10
            mTabFontSize = 10
            mChangeOne = True
            mWLan = ""
            mLastServerCall = ""
            mIP = ""
            mSortArtikel = 0

            Try
                ' A new TCP client is created and started before the first check, because
                ' CheckPDAServer skips the whole server test while cTCP is Nothing. A failure here
                ' is only logged, and the checks still run.
                cTCP = New clsTCP
                With cTCP
                    .LineMode = False
                    .Start(frmTcpOwner)
                End With
            Catch fehler As Exception
                GlobaleVars.Protokoll(" ! ! ! " & _cW & "  " & fehler.Message)
            End Try
            ' Started before the first pass so that adapter connects and disconnects update the
            ' status index between timer ticks.
            asm.StartStatusMonitoring()
            ' The first pass reads GlobaleVars.Server.Name and Port, so configuration loading
            ' comes before it.
            GlobaleVars.LoadKonfig()
            System.Threading.Thread.Sleep(250)

            ' Calls the tick handler directly; it ignores its sender and event arguments, so
            ' Nothing is acceptable.
            CheckTimer_Tick(Nothing, Nothing)
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".StartControl " & ex.Message, True)
        End Try

    End Sub

    Public Sub Stopp()

        ' Each shutdown step has its own Try, so a failing TCP close still lets monitoring stop
        ' and the thread abort.
        Try


            Try
                If Not cTCP Is Nothing Then
                    cTCP.Close()
                    cTCP.Dispose()
                    cTCP = Nothing
                End If
            Catch fehler As Exception
                GlobaleVars.Protokoll(" ! ! ! " & _cW & " STOP WLANControl - Fehler beim cTCP.Close: " & fehler.Message)
            End Try
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(" # # # # # # # #   TimerStartChecks gestoppt " & CStr(Now()))
            asm.StopStatusMonitoring()
            Try
                If Not ThrWLAN Is Nothing Then
                    ' Reached with cTCP still set only when Close in the first block threw before
                    ' cTCP was cleared; this second Dispose covers that case.
                    If Not cTCP Is Nothing Then
                        cTCP.Dispose()
                        cTCP = Nothing
                    End If
                    ' Abort raises ThreadAbortException in the worker if it is still running its
                    ' single pass.
                    ThrWLAN.Abort()
                End If


            Catch ex As System.Exception
                GlobaleVars.Protokoll(_cW & ".STOPP - Fehler beim Beenden des Threads " & ex.Message, True)
            End Try
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & " STOP WLANControl " & ex.Message, True)
        Finally
            If _bShowTestAusschriften Then GlobaleVars.Protokoll("        W L A N -Überwachung gestoppt " & CStr(Now()) & vbCrLf)

        End Try
    End Sub

    ''' <summary>
    ''' Only the TCP link is closed on disposal; monitoring and the worker thread are stopped by
    ''' Stopp.
    ''' </summary>
    Private Sub WLANCtl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        If Not cTCP Is Nothing Then
            cTCP.Close()
            cTCP = Nothing
        End If
        System.Threading.Thread.Sleep(100)
    End Sub

    '****************************************************************************
    '*  EventHandling für CheckTimer-Tick, der Aufruf von STARTALLCHECKS vornimmt
    '****************************************************************************
    Private Sub CheckTimer_Tick(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles CheckTimer.Tick
        ' Runs a full pass synchronously on whichever thread raised the tick; StartWLANControl
        ' also calls this directly once.
        If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & CStr(Now()) & _
        "  CheckTimer_Tick" & " => StartAllChecks ", False)
        ' All Checks
        StartAllChecks()
    End Sub
    Private Sub CheckTimer_Disposed(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles CheckTimer.Disposed
        If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & CStr(Now()) & _
        "  CheckTimer.Disposed ", True)

    End Sub
    '********************************************************************************
    '* Kontrollruf
    '********************************************************************************
    Private Sub StartAllChecks()
        ' Start tick used only to report the pass duration in the trace below.
        Dim nTick As Long = System.Environment.TickCount
        Dim bRet As Boolean

        Dim szF As String = ""
        '(1) Kontrolle der Stromversorgung beider Adapter,  des eigenen und des WLAN-Adapters




        '(1) Erster Check
        '   Die Variable m_bWLANPower wird alle Kontrollen einschalten, wenn die 
        '   Stromzufuhr gewährleistet ist ,wenn nicht , wird nur ein Ereignis protokolliert
        '   und keine weiteren Kontrollen durchgeführt
        Try
            'check memory
            If GlobaleVars.bShowAllMemoryTests Then
                GlobaleVars.MemoryTest(True, "WLAN-Control.StartAllChecks.Anfang ")
            End If
            szF = " - - - - - - -  " & _cW & "startet die Prüfungen  - - - - - - - - - - - -  " & CStr(Now()) & vbCrLf
            ' The power check gates every other check. When it fails, strength and server flags
            ' keep their previous values and only the log text records the result.
            If CheckWLANPower() Then
                szF = szF & Space(25) & "  => WLANPOWER = ON " & vbCrLf
                ' der n ä c h s t e Check überprüft => ist der WLAN-Adapter  E i n g e s c h a l t e t ,
                '                                   ist der Versorgungsstrom vorhanden und die Stärke im grünen Bereich
                '                                   UND ist die Bindung des Adapters zum Router  A K T I V

                If CheckAdapterBinding() Then   ' Status und Anzeige: Verbindung ist vorhanden
                    'dritter Test ist PDA-Server      erreichbar ?
                    szF = szF & Space(25) & CStr(Now()) & "  => CHECKADAPTERBINDING = ON" & vbCrLf
                    ' zweiter Test Signalstärke => wird im Info-Bereich angezeigt
                    m_WLANSendeStrength = CheckSignalStaerke()
                    szF = szF & Space(25) & CStr(Now()) & "  => CHECKSIGNALSTÄRKE  = " & CStr(m_WLANSendeStrength) & vbCrLf

                    ' aber auch ohne Funktion des Servers soll der Status des Servers und WLAN überprüft werden
                    bRet = CheckPDAServer() ' checkt den PDA_Server
                    ' bRet feeds only this trace; the server result that matters stays in
                    ' m_bServerPingOk and m_bCanSendOrReceive.
                    szF = szF & Space(25) & CStr(Now()) & "  => CHECKSERVER = " & CStr(bRet)
                Else
                    szF = szF & Space(25) & CStr(Now()) & "  => CHECKADAPTERBINDING = OFF "

                End If
            Else
                szF = szF & Space(25) & CStr(Now()) & "  => WLANPOWER = OFF"
            End If
            ' Processes pending window messages of the calling thread before the pass ends.
            Application.DoEvents()
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".StartAllChecks: " & ex.Message, True)
        Finally
            ' Elapsed time is the difference of two TickCount readings, e.g. start 10120 and end
            ' 10500 gives "380 ms".
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(szF & vbCrLf & "  - - - - - - -  " & _cW & " hat Prüfungen nach " & CStr(Environment.TickCount - nTick) & " " & " ms beendet  - - - - - - -  " & CStr(Now()) & vbCrLf, False)
            nTick = 0

        End Try
    End Sub

    ''' <summary>
    ''' Maps each NDIS notification to a status index, then rebuilds the WLAN text. For example,
    ''' MediaConnect sets 1, and WLANStatusChangedImage immediately turns that 1 into the current
    ''' signal grade.
    ''' </summary>
    Private Sub asm_AdapterNotification(ByVal sender As Object, ByVal e As OpenNETCF.Net.AdapterNotificationArgs) Handles asm.AdapterNotification
        Dim szInfo As String = ""
        ' 3 Aspekte gilt es zu überprüfen

        Try
            Try
                If GlobaleVars.cLogLevel.LogWLAN Then
                    GlobaleVars.Protokoll(" ! ! !  asm AdapterNotification verändert  ! ! !   " & e.NotificationType.ToString())
                End If


                ' 1. Wird die Verbindung zum Router durch das WLAN-Adapter hergestellt
                'Wenn nicht, wird nur ein Ereignis protokolliert


                Select Case e.NotificationType
                    ' Losing the medium and losing the adapter binding both map to -1, the "no
                    ' connection" display.
                    Case NdisNotificationType.NdisMediaDisconnect
                        szInfo = "Verbindung wurde getrennt, PDA befindet sich ausserhalb des WLAN-Bereiches oder der Router funktioniert nicht korrekt"
                        m_nWLANStatusImageIndex = -1 'Kein WLAN vorhanden=> orangerote Lampe
                    Case NdisNotificationType.NdisUnbind
                        szInfo = "Adapter-Trennung "
                        m_nWLANStatusImageIndex = -1 'Kein WLAN vorhanden => orangerote Lampe
                    ' These reset and media-specific notifications leave the index unchanged, but
                    ' the status text below is still rebuilt from the current index.
                    Case NdisNotificationType.NdisMediaSpecific, NdisNotificationType.NdisResetEnd, NdisNotificationType.NdisResetStart
                        szInfo = "Adapter: NDIS MediaSpecific / NdisResetEnd / NdisResetStart"
                    ' A new binding sets 0, and WLANStatusChangedImage then picks its text from
                    ' mbCorrectWLANName left by the last CheckAdapterBinding.
                    Case NdisNotificationType.NdisBind
                        szInfo = "Neuanbindung des Adapters erfolgt derzeit"
                        m_nWLANStatusImageIndex = 0 ' nur Server sichtbar
                    Case NdisNotificationType.NdisMediaConnect
                        szInfo = "e i n e  Verbindung zum Router ist hergestellt => prüfen, ob es die korrekte Verbindung ist"
                        ' Im 1. Check wird geprüft, welche Verbindung hergestellt ist.
                        If _bShowTestAusschriften Then GlobaleVars.Protokoll(" # # # # # # # #   TimerStartChecks gestartet " & CStr(Now()))
                        m_nWLANStatusImageIndex = 1 ' WLAN sichtbar

                End Select
                'write text in statusbar , if adapter change
                WLANStatusChangedImage()
                '(3) Protokollierung des Ereignisses der Adapter-Umbindung

                ' nach jeder Verbindungsänderung der Netz-Bindung zwischen der Netzwerkkarte und dem Router soll das zugehörige Ereignis protokolliert werden.
                If GlobaleVars.cLogLevel.LogWLAN Then GlobaleVars.Protokoll(Space(30) & " W L A N - Verbindung  " & szInfo & "  " & CStr(Now()))
            Catch ex As System.Exception
                GlobaleVars.Protokoll(_cW & " Verbindung Adapter-Binding " & ex.Message, True)
            End Try
        Finally
            szInfo = Nothing
        End Try
    End Sub
    '# # # # ## # # # # # # # # # # # # # # # # # # # # # # #
    '#   1. Wird die Verbindung zum Router durch das WLAN-Adapter hergestellt?
    '#  Stimmt der Name des Routers nicht mit WLANNAME überein,
    '#  wird der Adapter auf das korrekte Netz umgestellt
    '#
    '#  2. Die IP-Adresse muss gesetzt sein
    '#
    '# # # # ## # # # # # # # # # # # # # # # # # #
    Public Function CheckAdapterBinding() As Boolean
        ' bRet ends up in mbConnect, while the function's own value is mbCorrectWLANName, assigned
        ' in Finally. Any early exit or exception therefore returns False unless a match was
        ' recorded first.
        Dim bRet As Boolean = False

        Try
            ' Cleared first so that a pass finding no wireless adapter, or ending in an exception,
            ' reports a wrong network.
            mbCorrectWLANName = False
            ' Adapters are visited in the order GetAdapters returns them, and only a decision on a
            ' wireless adapter stops the loop. With an empty WLANName the loop continues, so a
            ' later non-wireless adapter sets power False and index -2 again.
            Dim myEnumerator As System.Collections.IEnumerator = OpenNETCF.Net.Networking.GetAdapters().GetEnumerator
            While myEnumerator.MoveNext
                Dim ad As OpenNETCF.Net.Adapter = CType(myEnumerator.Current, OpenNETCF.Net.Adapter)

                'Wenn die Stromversorgung des WLAN-Adapters   e i n g e s c h a l t e t    ist,
                'Wenn die Bindung des WLAN-Adapters           K o r r e k t    ist
                If ad.IsWireless Then
                    ' Finding a wireless adapter counts as WLAN power, and index 0 stays as the
                    ' result unless a later branch raises or lowers it.
                    mBWLANPower = True
                    m_nWLANStatusImageIndex = 0
                    mIP = ad.CurrentIpAddress
                    ' An all-zero address means the adapter has no address yet. The loop stops
                    ' with index 0 and mbCorrectWLANName False, so the "cannot connect" text
                    ' (szStatusM(3)) is shown.
                    If mIP = "0.0.0.0" Then
                        mbCorrectWLANName = False
                        Exit While
                    End If

                    ' Len returns 0 for Nothing, so both an empty and a missing WLANName skip
                    ' network correction. And evaluates both sides.
                    If Len(Me.m_strWLANName) > 0 And Not Me.m_strWLANName Is Nothing Then
                        If ad.AssociatedAccessPoint <> (Me.m_strWLANName) Then
                            mbCorrectWLANName = False
                            ' Reassociation sequence: drop the adapter's current wireless
                            ' settings, make WLANName its network and rebind the adapter so the
                            ' change takes effect.
                            ad.RemoveWirelessSettings(ad.Name)
                            ad.SetWirelessSettings(Me.m_strWLANName)
                            ad.RebindAdapter()
                            ' After rebinding, the association is read again only 150 ms later. If
                            ' joining takes longer, this pass reports failure with index -1, and a
                            ' later pass sees the match in the Else branch.
                            System.Threading.Thread.Sleep(150)
                            If ad.AssociatedAccessPoint = m_strWLANName Then
                                mbCorrectWLANName = True
                                bRet = True
                                Exit While
                            Else
                                mbCorrectWLANName = False
                                bRet = False
                                m_nWLANStatusImageIndex = -1
                                Exit While
                            End If
                        Else
                            mbCorrectWLANName = True

                            m_nWLANStatusImageIndex = 1
                            ' mWlanAdapter is assigned only when the association already matches, so
                            ' CheckSignalStaerke reads the adapter found by the last check that
                            ' matched.
                            mWlanAdapter = ad
                            bRet = True
                            Exit While
                        End If
                    Else
                        mbCorrectWLANName = False
                    End If
                Else
                    ' A non-wireless adapter resets power and index to the power-off display (-2).
                    ' A wireless adapter visited later overwrites both again.
                    mBWLANPower = False
                    m_nWLANStatusImageIndex = -2

                End If
            End While
        Catch ane As OpenNETCF.Net.AdapterException
            ' AdapterException is caught before the general handler because it is the more
            ' specific type. Both paths log the full exception text.
            GlobaleVars.Protokoll(_cW & " WLAN-Adapter: CheckAdapterBinding " & ane.Message & vbCrLf & ane.ToString(), True)
            bRet = False
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & " WLAN-Adapter: CheckAdapterBinding " & ex.Message & vbCrLf & ex.ToString(), True)
            bRet = False
        Finally
            ' Zeige neuen Zustand
            CheckAdapterBinding = mbCorrectWLANName
            WLANStatusChangedImage()

            ' Stores the success flag of this pass, kept alongside mbCorrectWLANName.
            mbConnect = bRet

            If _bShowTestAusschriften Then GlobaleVars.Protokoll(" => WLAN-Verbindungs-Test zum Netz namens " & Me.m_strWLANName & " abgeschlossen mit dem Verbindungs-Ergebnis " & CStr(bRet), False)
        End Try
    End Function

    '###########################################################################
    '# Funktion zur Überprüfung des WLANPOWERS
    '#   => kritischer Wert = 25 %
    '#   dann erfolgt ein Event der Meldung und der AKKU-Zustand wird angzeigt.
    '#   Nach dem 1. bis 5. Meldung des Akkustandes, wird kontinuierlich jede Minute 
    '#   der Akkustand überprüft und angezeigt
    '#
    '#   1. nAkkuWarnungen = Anzahl der Events 
    '    2. nMaxShow = 10
    '###########################################################################
    Private Function CheckWLANPower() As Boolean
        Dim szF As String = ""
        Dim n As Double = 0

        Try
            ' Full power is requested on every pass, so a switched-off adapter is turned on again.
            ' The request's success becomes the starting value of the function's result.
            mBWLANPower = EnableWifi()

            Dim status As New SYSTEM_POWER_STATUS_EX2()

            ' A match between returned byte count and structure size only triggers a trace of the
            ' still-empty szF. The battery fields below are read either way.
            If System.Convert.ToInt32(GetSystemPowerStatusEx2(status, _
                       System.Convert.ToUInt32(Marshal.SizeOf(status)), False) _
               ) = Marshal.SizeOf(status) Then
                If _bShowTestAusschriften Then GlobaleVars.Protokoll(szF)
            End If
            ' The threshold is inclusive: 25 % enters the warning path, 26 % does not.
            If status.BatteryLifePercent <= 25 Then
                m_nWLANStatusImageIndex = -2
                WLANStatusChangedImage()


                nAkkuWarnungen += 1
                ' With the 5000 ms timer, nAkkuWarnungen / 12 is a whole number once a minute. The
                ' warning box appears on the first low reading and again at readings 12, 24, 36,
                ' 48 and 60, about one to five minutes later.
                n = nAkkuWarnungen / 12
                ' nShow starts at 0 against a limit of 10, so logging continues while nShow is at
                ' most 10. Otherwise power is reported False and Exit Function still passes
                ' through Finally.
                If nMaxShow >= nShow Then
                    GlobaleVars.Protokoll(CStr(Now()) & Space(10) & " ! ! !         A K K U - Stromversorgung ist unter den kritischen Wert von 25 % gesunken  ! ! !  ")
                Else
                    mBWLANPower = False
                    Exit Function
                End If

                ' The count 1 gives the first box, and n of 1 to 5 gives the boxes at counts 12 to
                ' 60, six boxes in all. Or evaluates every comparison.
                If (nAkkuWarnungen = 1) Or (n = 1) Or (n = 2) Or (n = 3) Or (n = 4) Or (n = 5) Then

                    ' MsgBox is modal and blocks the calling thread until the user closes it; the
                    ' OK/Cancel answer is not used.
                    MsgBox("A C H T U N G,  Ihre " & vbCrLf & _
                            "Akku - Stromversorgung ist" & vbCrLf & _
                            "unter den kritischen" & vbCrLf & _
                            "Wert von 25 % gesunken !" & vbCrLf & vbCrLf & _
                            "Die Datenübertragung per WLAN kann demnächst nicht mehr aufrechterhalten werden.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel Or MsgBoxStyle.MsgBoxSetForeground, " Akku - Stromversorgung ")
                    nShow += 1
                    If _bShowTestAusschriften Then GlobaleVars.Protokoll("Meldung zur  A K K U - Stromversorgung bereits " & CStr(nShow) & " * angezeigt  " & CStr(Now()))

                End If
            End If
            status = Nothing
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & "CheckWLANPower " & ex.ToString, True)
        Finally
            ' The result is the EnableWifi outcome unless the warning limit cleared it; a low
            ' battery alone does not make it False.
            CheckWLANPower = mBWLANPower
        End Try
    End Function


    ''' <summary>
    ''' Converts seconds to "h:mm" and drops leftover seconds. For example, 3725 gives std 1 and a
    ''' remainder of 125, so min is 2 and the result is "1:02".
    ''' </summary>
    Private Function FormatTime(ByVal nSek As Long) As String
        Dim szRet As String

        Dim std As Long
        Dim min As Long

        std = CType((Int(nSek / 3600)), Long)
        nSek -= std * 3600
        min = CType((Int(nSek / 60)), Long)

        szRet = CType(std, String) & ":" & Format(min, "00")
        Return szRet
    End Function

    '***************************************************
    ' CheckSignalStaerke zeigt mit einer ganzen Einheit von 0 bis 4, wie
    '       rot,  orange, grün bzw. "in Ordnung" das WLAN-Signal ist
    '***************************************************
    Private Function CheckSignalStaerke() As Integer
        ' 0 is returned when no matching adapter has been remembered yet or when reading the
        ' strength throws.
        Dim nRet As Integer = 0
        Try
            If Not mWlanAdapter Is Nothing Then
                ' Maps the library's strength class to grades 4 (excellent or very good), 3 (good
                ' or low), 2 (very low) and 1 for any other class.
                Select Case mWlanAdapter.SignalStrength.Strength
                    Case StrengthType.Excellent, StrengthType.VeryGood
                        nRet = 4
                    Case StrengthType.Low, StrengthType.Good
                        nRet = 3
                    Case StrengthType.VeryLow
                        nRet = 2
                    Case Else
                        nRet = 1
                End Select
            End If
        Catch ex As System.Exception
            GlobaleVars.Protokoll(" CheckSignalStaerke: " & ex.Message, True)
        Finally
            CheckSignalStaerke = nRet
        End Try
    End Function

    '****************************************************************
    '* CheckPDAServer kontrolliert die PDA-Server-Verbindung
    '*   (1) Check, ob der Server erreichbar ist
    '*   (2) Bit 1 ist PingStatus OK
    '*   (3) Bit 2 ist der Clientempfang OK  - der PDAServerEmpfangStatus
    '****************************************************************
    '#
    '# Für die Sende und Empfangsaktionen, werden beide Konfigurationsbits 
    '# benötigt, die Reihung wird anhand der Dringlichkeit vorgenommen
    '#
    Private Function CheckPDAServer() As Boolean
        ' Every Exit Function below leaves bRet False, and Finally returns it, so any early
        ' failure yields False.
        Dim bRet As Boolean = False
        Dim objPing As OpenNETCF.Net.NetworkInformation.Ping = New OpenNETCF.Net.NetworkInformation.Ping
        Dim objPingStatus As OpenNETCF.Net.NetworkInformation.PingReply = Nothing

        ' Set when the first greeting send throws a SocketException. It triggers one reconnect and
        ' resend, and it also forces the return value to False.
        Dim bConnectionLost As Boolean = False
        Dim szF As String = ""

        Try

            If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & CStr(Now) & "  " & "CheckPDAServer" & " wird gestartet ")

            ' Without a TCP client no ping or connect is attempted, but Finally still rebuilds the
            ' server status text.
            If Not cTCP Is Nothing Then
                With cTCP
                    ' In ActiveSync test mode the global server name is replaced by the test
                    ' address, and this change stays in GlobaleVars for later calls.
                    If GlobaleVars.bActiveSyncTest = True Then
                        GlobaleVars.Server.Name = GlobaleVars.TestServerIP
                    End If
                    Try
                        If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & "CheckPDAServer" & " Server-Name " & GlobaleVars.Server.Name)
                        If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & _
                        " cTCP is connected ? " & CStr(.IsConnected))
                        'Erster-Schritt => Ping-Test
                        'prüfen,  ob die IP des PDA-Servers im lokalen Netz erreichbar ist, sonst abbrechen
                        If Not .IsConnected Then
                            Try
                                If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(35) & " => Ping-Versuch zu " & GlobaleVars.Server.Name)
                                ' The ping runs only while not connected, with a one-second
                                ' timeout, and decides whether a TCP connect is attempted at all.
                                objPingStatus = objPing.Send(GlobaleVars.Server.Name, 1000)
                                'Wenn nicht=> Abbruch + Protokoll + Statusbar

                                Select Case objPingStatus.Status
                                    Case OpenNETCF.Net.NetworkInformation.IPStatus.Success
                                        m_bServerPingOk = True
                                        Exit Select

                                    ' Any status other than Success ends the check with the ping
                                    ' flag False and no connect attempt.
                                    Case Else
                                        szF = szF & vbCrLf & " ! ! ! (1) " & _cW & " # Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & objPingStatus.Status.ToString()
                                        GlobaleVars.Protokoll(_cW & " .PingException 1 : der Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & CStr(Now()), False)
                                        m_bServerPingOk = False
                                        Exit Function
                                End Select
                            Catch ex_ping As OpenNETCF.Net.NetworkInformation.PingException
                                m_bServerPingOk = False
                                szF = szF & vbCrLf & " ! ! ! (2) " & _cW & " # Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & If(objPingStatus Is Nothing, "", objPingStatus.Status.ToString()) & vbCrLf & "   " & ex_ping.Message
                                GlobaleVars.Protokoll(_cW & " .PingException 2 : der Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & CStr(Now()), False)
                                Exit Function
                            End Try
                            'wenn doch, => weiter zu connect
                            Application.DoEvents()
                            ' Connects only after a successful ping, using the configured port.
                            .Connect(GlobaleVars.Server.Name, GlobaleVars.Server.Port)
                        End If

                    Catch ex As System.Exception
                        ' Any other exception from the ping path or Connect lands here, so a
                        ' refused connection ends the check without retries.
                        m_bServerPingOk = False

                        szF = szF & _cW & ".CheckPDAServer:  1. Verbindung zur IP  " _
                        & GlobaleVars.Server.Name & "  über den Router kann  n i c h  t  hergestellt werden  " _
                        & CStr(Now()) & " => Ping senden unnötig, d.h. Abbruch"
                        Exit Function

                    End Try

                    szF = szF & _
                          "          Verbindung zu  " & _
                          GlobaleVars.Server.Name & _
                          "  ist hergestellt, also sollte PingStatus Wahr sein =?= " & _
                          CStr(m_bServerPingOk) & "  " & _
                          CStr(Now())


                    ' erst 1 Meldung mit Ping, dann connect
                    '                              und dann senden (sonst geht kein Senden !) 
                    '(2) Nach dem Connect muss nun auch  E i n  PDA-Server PASSEND (!, sonst nur ein Socket belegt)
                    '    sich bei der zum PDA gehörigen WLAN-Base angemeldet haben 
                    Application.DoEvents()
                    ' IsConnected is read again because the block above may just have connected.
                    ' Without a connection only a message is recorded and bRet stays False.
                    If .IsConnected Then
                        Try
                            ' A second ping, made even when the connection already existed,
                            ' refreshes m_bServerPingOk for ServerStatusChanged.
                            objPingStatus = objPing.Send(GlobaleVars.Server.Name, 1000)

                            Select Case objPingStatus.Status

                                Case OpenNETCF.Net.NetworkInformation.IPStatus.Success
                                    m_bServerPingOk = True
                                    Exit Select

                                Case Else
                                    szF = szF & vbCrLf & " ! ! ! (1) " & _cW & " # Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & objPingStatus.Status.ToString()
                                    GlobaleVars.Protokoll(_cW & ".PingException 3: der Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & CStr(Now()), False)
                                    m_bServerPingOk = False
                                    Exit Function
                            End Select
                        Catch ex_ping As OpenNETCF.Net.NetworkInformation.PingException
                            GlobaleVars.Protokoll("CheckPDAServer: cTCP verbunden => beim 1. Ping-Versuch gescheitert " & CStr(Now()))
                            m_bServerPingOk = False
                            szF = szF & vbCrLf & " ! ! ! (2) " & _cW & " # Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & If(objPingStatus Is Nothing, "", objPingStatus.Status.ToString()) & vbCrLf & "   " & ex_ping.Message
                            GlobaleVars.Protokoll(_cW & ".PingException 4 : der Rechner " & GlobaleVars.Server.Name & " mit dem PDA-Server per Ping nicht erreichbar " & CStr(Now()), False)
                            Exit Function

                        End Try

                        Try
                            ' Greeting fields are separated by "~" and end with the literal two
                            ' characters backslash and R. A reply beginning with "201" is handled
                            ' in cTCP_ReceiveData.
                            .Send("200~" & GlobaleVars.g_Kasse.Maschine & "~" & GlobaleVars.WLAN.IP & "~\R", "A")
                            'Antwort:   "201+Datum-Zeit\R"

                        Catch exSock As System.Net.Sockets.SocketException
                            'Connection lost, sonst bestünde nach dem zweiten Einschalten keine Verbindung
                            bConnectionLost = True
                        End Try
                        ' Exactly one reconnect and resend follows a lost connection. A failure of
                        ' the second send only clears the ping flag.
                        If bConnectionLost Then

                            Try
                                .Connect(GlobaleVars.Server.Name, GlobaleVars.Server.Port)
                            Catch ex As System.Exception
                                m_bServerPingOk = False
                                szF = szF & vbCrLf & _cW & ".CheckPDAServer: " & " 2. Verbindung zum Router kann  n i c h  t  hergestellt werden  " & CStr(Now())
                                Exit Function
                            End Try

                            Application.DoEvents()

                            Try
                                .Send("200~" & GlobaleVars.g_Kasse.Maschine & "~" & GlobaleVars.WLAN.IP & "~\R", "A")

                                'Antwort:   "201+Datum-Zeit\R"
                            Catch exSock As System.Net.Sockets.SocketException
                                m_bServerPingOk = False
                                ' => CONNECTION LOST  schon verbunden, also nur PDAClient oder PDAServer-Socket
                            End Try

                        End If
                        Application.DoEvents()

                        ' After a reconnect the function returns False even if the resend
                        ' succeeded, because the result depends only on whether the first send
                        ' failed.
                        bRet = Not bConnectionLost
                    Else
                        ' keine Verbindung zum Server trotz WLAN-Connection vorhanden
                        ' nur eine Anzeige, dass keine Daten gesendet werden können, da kein PC erreichbar ist
                        szF = szF & vbCrLf & _cW & " CheckPDAServer: " & "Verbindung zum Router besteht, aber PDA-Server nicht erreichbar => Daten können nicht gesendet werden  " & CStr(Now())
                    End If

                End With
            Else
                If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(40) & "CheckPDAServer" & " cTcp is nothing", False)
            End If

        Catch ex As Exception
            GlobaleVars.Protokoll(_cW & ".CheckPDAServer " & ex.Message, True)
            bRet = False
        Finally
            ' nach jedem Check soll die Zustandsanzeige des Servers aktualisiert werden

            ServerStatusChanged()

            ' This Finally runs on every path, including the Exit Function branches, so the server
            ' text is rebuilt after each check.
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(szF, False)

            objPing = Nothing
            szF = Nothing
            objPingStatus = Nothing

            If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & "CheckPDAServer" & " Ende erreicht mit dem Rückgabewert = " & CStr(bRet), False)
            ' Early exits reach this assignment with bRet still False.
            CheckPDAServer = bRet
            bRet = False

        End Try
    End Function


    '***********************************************************************
    '*  Nach jedem WLAN-Check soll der Infobereich mit dem Zustandsbereich aktualisiert werden
    '***********************************************************************
    Private Sub WLANStatusChangedImage()
        Try

            ' The WLAN text is rebuilt from scratch on each call and depends only on the index and
            ' mbCorrectWLANName.
            szStatusMess = ""
            Select Case m_nWLANStatusImageIndex
                ' -2 combines the power-off and no-router texts, separated by a blank line.
                Case -2
                    szStatusMess = szStatusMess & szStatusM(0) & vbCrLf & vbCrLf & szStatusM(1)
                Case -1
                    szStatusMess = szStatusMess & szStatusM(2)
                ' At index 0 the text depends on the network name check. Demo mode replaces it
                ' completely with the demo text.
                Case 0
                    If mbCorrectWLANName Then
                        szStatusMess = szStatusMess & szStatusM(4)
                    Else
                        szStatusMess = szStatusMess & szStatusM(3)
                    End If
                    If GlobaleVars.g_App.Demo Then
                        szStatusMess = szStatusM(10)
                    End If

                ' Any positive index is treated as connected. The grade is read again here, so the
                ' image follows the current signal rather than the value from the check pass.
                Case 1, 2, 3, 4
                    szStatusMess = szStatusMess & szStatusM(5)
                    szStatusMess = szStatusMess & vbCrLf & vbCrLf & szStatusM(4)
                    'CheckSignalStaerke
                    m_WLANSendeStrength = CheckSignalStaerke()
                    ' The index is overwritten with the grade. For example, a VeryGood signal
                    ' gives grade 4, index 4 and the suffix "sehr gut", whereas no remembered
                    ' adapter gives grade 0, and a later call then takes the index-0 branch.
                    m_nWLANStatusImageIndex = m_WLANSendeStrength
                    szStatusMess = szStatusMess & vbCrLf & vbCrLf & szStatusM(6) & " " & szStaerke(m_WLANSendeStrength)
            End Select

        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".WLANStatusChangedImage " & ex.Message, True)
        Finally
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(30) & " Textinhalt der Anzeige zum WLAN-Netz " & szStatusMess)
        End Try
    End Sub

    '***********************************************************************
    ' Nach jedem Server-Check - oder Receive-Ereignis soll der Status des Servers
    'aktualisiert und angezeigt werden.
    ' Diese Sub wird aufgerufen nach: 
    '(1)                CheckPDAServer
    '(2) Event:    cTCP_Connected 
    '(3) Event:    cTCP_ReceiveData
    '***********************************************************************
    Private Sub ServerStatusChanged()
        ' The default of 7 is used only if no branch below assigns another index.
        Dim nIndex As Integer = 7

        Try
            'm_bPDAServerProgrammEnable ist die Meldung, dass derzeit der Server 
            ' e r r e i c h b a r ist
            m_bCanSendOrReceive = m_nWLANStatusImageIndex > 0 And m_bServerPingOk And m_bPDAServerProgrammEnable
            If m_bCanSendOrReceive Then
                nIndex = 7 'True 'Server ist erreichbar
            Else
                nIndex = 9 'Kein PC antwortet
                ' Separates two failures: 9 when even the ping failed and 8 when the PC answers
                ' ping but the server program does not.
                If m_bServerPingOk Then nIndex = 8
            End If
            ' Demo mode always shows the demo text, whatever the checks found.
            If GlobaleVars.g_App.Demo Then nIndex = 10 'Kein Server in der Demo
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".ServerStatusChanged " & ex.ToString, True)
            ' On an error the text index returns to 7, but send and receive are marked impossible.
            nIndex = 7 'Default
            m_bCanSendOrReceive = False
        Finally

            ' The server name is appended to every server text. For example, with ping OK and no
            ' program reply the text is szStatusM(8) followed by the server name in brackets.
            szStatusServerMess = szStatusM(nIndex) & " (" & GlobaleVars.Server.Name & ") "
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(35) & " Textinhalt der Anzeige zum Server  " & szStatusServerMess)
            nIndex = 0
        End Try
    End Sub


    '***************************************************************************************************
    '*  Die folgenden Events von  cTCP  sind für die TCP-Kontrolle von Bedeutung. Wenn eine Verbindung 
    '*  hergestellt ist, wird   
    '*               cTCP_Connected 
    '*  aufgeworfen. Wenn Daten empfangen werden, dann erfolgt 
    '*               cTCP_ReceiveData 
    '*  In cTCP_Exception wird der Server-Status zurückgesetzt.
    '***************************************************************************************************
    Private Sub cTCP_Connected(ByVal sender As System.Object, ByVal _connected As Boolean) Handles cTCP.Connected
        Try
            'bPDAServerProgrammEnable ist die Rückmeldung
            'Status über die  Erreichbarkeit des PDA-Server-Programmes

            Me.m_bPDAServerProgrammEnable = _connected
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(20) & CStr(Now()) & "   " & _
                               "cTCP_Connected => " & "m_bPDAServerProgrammEnable wurde " & _
                               " n e u   gesetzt " & CStr(m_bPDAServerProgrammEnable) & _
                               "  ServerStatusChanged wird aufgerufen ")
            ' The connected flag from the event becomes the server program flag at once, and the
            ' server text is rebuilt from it.
            ServerStatusChanged()
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".cTCP.Connected " & ex.Message, True)
        End Try

    End Sub

    ' ## # cTCP_ReceiveData
    Private Sub cTCP_ReceiveData(ByVal sender As System.Object, ByVal _receiveData As String) Handles cTCP.ReceiveData
        Dim szDateTime As String = ""
        Dim nPos As Integer = 0
        Dim s As GlobaleVars.SYSTEMTIME = Nothing
        Try
            ' Only data ending in the literal backslash-R pair is considered. Any other data
            ' leaves the server flag unchanged but still rebuilds the status.
            If Len(_receiveData) > 0 And Right(_receiveData, 2) = ("\R") Then
                ' A "201" prefix marks the server's answer to the greeting. Any other terminated
                ' message clears the server program flag.
                If Mid(_receiveData, 1, 3) = "201" Then
                    ' For "201" followed by 19 date characters and "\R", InStr finds the pair at
                    ' 23, so Mid takes 19 characters starting at position 4.
                    nPos = InStr(_receiveData, "\R", CompareMethod.Text)
                    szDateTime = Mid(_receiveData, 4, nPos - 4)
                    ' Any "201" reply counts as a live server program, even before its date is
                    ' checked.
                    Me.m_bPDAServerProgrammEnable = True
                    Dim dT As Date
                    ' Only text that IsDate accepts is converted to a date.
                    If IsDate(szDateTime) Then
                        dT = CDate(szDateTime)
                    End If
                    ' The parsed date is copied field by field into the SYSTEMTIME structure, each
                    ' field narrowed to Short, and the device clock is then set from it.
                    s.Year = CShort(dT.Year)
                    s.Month = CShort(dT.Month)
                    s.DayOfWeek = CShort(dT.DayOfWeek)
                    s.Day = CShort(dT.Day)
                    s.Hour = CShort(dT.Hour)
                    s.Minute = CShort(dT.Minute)
                    s.Second = CShort(dT.Second)
                    GlobaleVars.SetLocalTime(s)
                Else
                    Me.m_bPDAServerProgrammEnable = False
                End If
            End If
            If _bShowTestAusschriften Then GlobaleVars.Protokoll(Space(40) & "cTCP_ReceiveData" & " => ServerStatusChanged wird aufgerufen")
            ' Called on every receive so the server text follows the flag just set.
            ServerStatusChanged()

        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".cTCP_ReceiveData " & _
             ex.Message, True)
        End Try

    End Sub

    Private Sub cTCP_Exception(ByVal sender As System.Object, ByVal _ex As System.Exception) Handles cTCP.Exception

        Try
            ' es muss  k e i n  throw-Aufruf erfolgen, da der Server aufgehalten wird
            m_bPDAServerProgrammEnable = False
            GlobaleVars.Protokoll(vbCrLf & "* * * " & _cW & "intern - Event cTCP_Exception: " & "CheckPDAServer" & " TCP-Connection mit Ergebnis " & _ex.Message, False)
            GlobaleVars.Protokoll(Space(40) & "cTCP_Exception" & " => ServerStatusChangedwird aufgerufen")
            ' The server text is rebuilt before closing, so it already shows the program as not
            ' answering.
            ServerStatusChanged()

            ' The link is closed here, and the next CheckPDAServer pass finds it disconnected and
            ' pings and connects again.
            cTCP.Close()
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".cTCP_Exception " & _
             ex.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Shows either the WLAN text or, with bServerMsg set, the server text in a message box titled
    ''' to match.
    ''' </summary>
    Public Sub ShowMessage(Optional ByVal bServerMsg As Boolean = False)
        Dim nCase As Int16 = 11
        Dim szT As String = " Aktueller Zustand WLAN "
        Dim szMeldung As String = Me.szStatusMess

        Try
            ' Both assignments sit on one line after Then, so both apply only to server messages.
            If bServerMsg Then szT = " Erreichbarkeit PDA-Server " : szMeldung = szStatusServerMess

            ' In demo mode a fixed notice is shown instead of any built status text.
            If GlobaleVars.g_App.Demo Then
                MsgBox("In der Demo-Version wird keine PDA-Server genutzt", MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, "Demo-Version")
            ElseIf Len(szMeldung) = 0 Then
                ' This branch is reached only when Demo was just False, so index 11 is chosen and
                ' the default text is shown for a status not yet built.
                If GlobaleVars.g_App.Demo Then nCase = 10 Else nCase = 11
                MsgBox(Me.szStatusM(nCase), MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, szT)
                Exit Sub
            Else
                MsgBox(szMeldung, MsgBoxStyle.Information Or MsgBoxStyle.OkCancel, szT)
            End If
        Catch ex As System.Exception
            GlobaleVars.Protokoll(_cW & ".ShowMessage : " & ex.Message, True)
        End Try
    End Sub

End Class
