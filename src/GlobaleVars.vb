' Holds the process-wide state of a Windows CE handheld client and the helpers that act on it:
' settings structures, the server endpoint, shared sockets, threads and data tables, status
' images, and message constants. LoadKonfig fills g_Kasse, Server, WLAN and cLogLevel from a text
' file of "KEY{#}value{#}" lines, and SaveKonfig writes the same format back. WLAN must already be
' assigned for the file to be read or written in full. Protokoll appends lines to g_App.LogFile,
' and every other helper reports its caught exceptions through it instead of rethrowing. Kurven
' builds polygon outlines scaled by _nF, FillViewOrder turns a clsOrder into a ListViewItem,
' ImagesWlanControl picks status pictures from the image arrays, and FreigabeVariablen drops all
' shared references at the end.
Imports System.Threading
Imports System.Net.Sockets
Imports ZenvaVio.clsOrder
Imports ZenvaVio.WLANControl
Imports System.Data
Imports System.IO
Imports System.Text
Imports OpenNETCF
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports OpenNETCF.WindowsCE

Module GlobaleVars

    '#########################################################################################
    Declare Function SetSystemTime Lib "coredll.dll" _
    (ByRef time As SYSTEMTIME) As Boolean

    Declare Function SetLocalTime Lib "coredll.dll" _
    (ByRef time As SYSTEMTIME) As Boolean

    ''' <summary>
    ''' The field order and the 16-bit Short width must match the native SYSTEMTIME layout, because
    ''' the structure is marshalled by reference to the native calls above; reordering or widening a
    ''' field would misplace every later value.
    ''' </summary>
    Structure SYSTEMTIME
        Dim Year As Short
        Dim Month As Short
        Dim DayOfWeek As Short
        Dim Day As Short
        Dim Hour As Short
        Dim Minute As Short
        Dim Second As Short
        Dim Milliseconds As Short
    End Structure
    '#########################################################################################

    Structure AppSettings
        ''' <summary>
        ''' Path is the folder that LogFileKuerzen and MemoryTest scan, KonfigFile is the file read
        ''' by LoadKonfig and rewritten by SaveKonfig, and LogFile is the file Protokoll appends to.
        ''' </summary>
        Public Path As String
        Public KonfigFile As String
        Public LogFile As String
        Public LizFile As String
        Public bLizenz As Boolean
        Public AnzLogFiles As Int32
        Public WLAN_ID As String
        Public Demo As Boolean
        Public TLogFile As String
        Public SyncLogFile As String
        Public nHeight As Int32
        Public nWidth As Int32
        Public nDPI As Int32
        Public nF As Integer
    End Structure
    ''' <summary>
    ''' g_App is a structure, so copying it into a local variable and changing the copy leaves the
    ''' global untouched; assign through g_App itself.
    ''' </summary>
    Public g_App As AppSettings

    '################################################################
    Public Enum System_Printers As Integer

        ''' <summary>
        ''' Values follow declaration order from 0, so inserting a member shifts the number of every
        ''' later member, which matters wherever these are stored as plain integers.
        ''' </summary>
        spNothing ' 0
        spStation ' 1
        spKueche  ' 2
        spTresen  ' 3
        spA5      ' 4 
        spA4      ' 5

    End Enum

    'Geändert 7.6.2010
    Public Enum CEDEVICE_POWER_STATE As Integer

        ''' <summary>
        ''' Members after the explicit -1 count upward from it, so D0 = 0 through D4 = 4 and
        ''' PwrDeviceMaximum = 5.
        ''' </summary>
        PwrDeviceUnspecified = -1 'Does not indicate a valid device state 
        D0                   'On 
        D1 ' Standby 
        D2 ' Sleep 
        D3 ' Off 
        D4 ' Shutoff 
        PwrDeviceMaximum ' Not a valid device state; indicates the count of valid device states 

    End Enum
    '################################################################

    Structure DLG_Tisch
        ''' <summary>
        ''' Position and size use different types (Single for Oben and Links, Int64 for Breite and
        ''' Hoehe), and the three colours are held as strings, so callers convert them when drawing.
        ''' </summary>
        Dim Name As String
        Dim Oben As Single
        Dim Links As Single
        Dim Breite As Int64
        Dim Hoehe As Int64
        Dim StationID As Int64
        Dim Form As Integer
        Dim BorderColor As String
        Dim BGColor As String
        Dim FGColor As String
    End Structure
    Public g_Tisch As DLG_Tisch

    Structure DLG_Kasse

        ''' <summary>
        ''' Of these fields, LoadKonfig sets only WahlPrinterRe, WGBreite, Ust, TimeOut, OOTimer,
        ''' OOInterval, UseFreeExtras, TotalView, CardView, DebitorView, CountGuest, UseSFolge and
        ''' PrintSumPlu; the personnel, station and table fields are not touched by this module.
        ''' </summary>
        Dim Maschine As String
        Dim PersonalID As Long
        Dim PersonalName As String
        Dim P_RS As Boolean
        Dim P_RK As Boolean
        Dim P_RTZ As Boolean
        Dim P_RR As Boolean

        Dim StationName As String
        Dim StationID As Long
        Dim StationHGColor As String

        Dim Tisch As String
        Dim Gast As Integer
        Dim KundenNummer As String
        Dim Rabatt As Integer
        Dim WahlPrinterRe As Boolean
        ''' <summary>
        ''' The nine K/L string pairs of ZusatzTexte, declared below.
        ''' </summary>
        Dim ZTexte As ZusatzTexte
        Dim WGBreite As Integer
        Dim Ust As Integer
        Dim TimeOut As Integer
        Dim OOTimer As Long
        Dim OOInterval As Long
        Dim UseFreeExtras As Boolean
        Dim TotalView As String
        Dim CountGuest As Boolean
        Dim UseSFolge As Boolean
        Dim CardView As Boolean
        Dim DebitorView As Boolean
        Dim ShowInfos As Boolean
        Dim PrintSumPlu As Boolean

    End Structure
    Public g_Kasse As DLG_Kasse

    Structure ZusatzTexte
        ''' <summary>
        ''' The pairs are separate named fields rather than an array, so code has to address each
        ''' one by its own name (K1 to K9, L1 to L9).
        ''' </summary>
        Dim K1 As String
        Dim L1 As String

        Dim K2 As String
        Dim L2 As String

        Dim K3 As String
        Dim L3 As String

        Dim K4 As String
        Dim L4 As String

        Dim K5 As String
        Dim L5 As String

        Dim K6 As String
        Dim L6 As String

        Dim K7 As String
        Dim L7 As String

        Dim K8 As String
        Dim L8 As String

        Dim K9 As String
        Dim L9 As String
    End Structure

    ''' <summary>
    ''' Status of a table as stationsdetails.TischStatus and the server's 798/779 replies hold it.
    ''' </summary>
    Enum TischStatus
        ''' <summary>
        ''' Values are given explicitly so that each status keeps its number even if members are
        ''' reordered; the numbers are compared with stored and received values.
        ''' </summary>
        frei = 0
        abgerechnet = 1
        offen = 2
        klingeltGericht = 3
        klingeltRechnung = 4
    End Enum

    Structure GKServer
        ''' <summary>
        ''' LoadKonfig resets Name to an empty string and Port to 13000 before reading the SERVER
        ''' and PORT lines; IP is not set anywhere in this module.
        ''' </summary>
        Dim Port As Int32
        Dim Name As String
        Dim IP As String
    End Structure
    Public Server As GKServer

    '###################### 	Meldungen, Nachrichten    

    Public Const MsgSys As String = "Systemmeldung GKMobil"
    ''' <summary>
    ''' Two line breaks, used to separate paragraphs inside message texts.
    ''' </summary>
    Public Const U2 As String = vbCrLf & vbCrLf
    Public Const MsgGKVersuch As String = "Verbindung zur Hauptkasse wird hergestellt ..."
    Public Const MsgGKOkay As String = "Verbindung zur Hauptkasse erfolgreich hergestellt ... "
    Public Const MsgGKAntwort As String = "Antwort von der Hauptkasse erhalten, wird vom WLAN verarbeitet ..."
    Public Const MsgGKFehler As String = "Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus ..."
    Public Const MsgGKWorking As String = "Anfrage wird von der Hauptkasse verarbeitet. Bitte haben Sie einen Moment Geduld ..."
    Public Const MsgSyncOKay As String = "Die Synchronisation wurde erfolgreich beendet. "
    Public Const MsgSyncOKay2 As String = "Sie arbeiten mit den aktuellen Daten der Hauptkasse."
    Public Const MsgPDAEmpfangen As String = "Nachrichten korrekt von der Hauptkasse empfangen ... "
    Public Const MsgPDAonly As String = "Sie arbeiten derzeit ausschließlich mit den PDA-Daten."

    ''' <summary>
    ''' MsgBoxStyle values are bit flags, so adding an icon flag to a button flag yields a single
    ''' combined style.
    ''' </summary>
    Public Const MBoxError As MsgBoxStyle = vbExclamation + vbOKCancel
    Public Const MBoxInfo As MsgBoxStyle = vbInformation + vbOKCancel
    Public Const MBoxQuest As MsgBoxStyle = vbQuestion + vbYesNo
    '###################### Ende   

    '###################################### Klassen
    Public WLAN As WLANControl = Nothing
    '###################################### Klassen
    Public DB As ksDB = Nothing
    ''' <summary>
    ''' This module never opens or closes the connection; FreigabeVariablen only clears the
    ''' reference.
    ''' </summary>
    Public ConnSQL As System.Data.SqlServerCe.SqlCeConnection = Nothing
    Public clsSR As clsSendRechnungen


    '###################### Threads
    Public CL_Login As TcpClient

    ''' <summary>
    ''' These sockets and threads are only held here; apart from FreigabeVariablen setting them to
    ''' Nothing, nothing in this module starts, stops or closes them.
    ''' </summary>
    Public CL_Lizenz As TcpClient
    Public PDAOrder As System.Threading.Thread
    Public ServerOrder As System.Threading.Thread
    Public SendeRE As System.Threading.Thread


    '##############################################   

    Friend nTimeArtikelKlick As Int64 = 0
    Friend nTischKlickZeit As Int64
    ''' <summary>
    ''' State carried between MemoryTest calls in small mode. nOld holds the available physical
    ''' memory from the previous call and starts at 0, so the first small call yields a negative
    ''' difference and is always logged.
    ''' </summary>
    Private nOld As Int32 = 0
    Private nNew As Int32 = 0

    Friend bActiveSyncTest As Boolean = False
    Friend TestServerIP As String = "169.254.2.2"
    Friend bShowAllMemoryTests As Boolean = False
    Friend AppVersion As String = "3.8.038"
    Public _DPI As Boolean = False
    ''' <summary>
    ''' _nF is the divisor Kurven uses to scale widths, for example a 10-pixel arrow unit at 1 and 5
    ''' at 2. A value of 0 makes Kurven's CInt overflow, and Kurven then returns an empty array.
    ''' </summary>
    Public _nF As Integer = 1
    Public _nM As Integer = 2
    Friend nFontSizeLvw As Single = 9.0F
    Friend nFontSizeTxt As Single = 7.0F
    Friend encPWWLAN As String = "<WLAN_KEY_PLACEHOLDER>"

    '##########################  Haupt-Variablen       
    Public cKurzTexte As Collection = Nothing
    ''' <summary>
    ''' Created when the module is first used, so the form exists before any code that reads
    ''' fStation runs.
    ''' </summary>
    Public fStation As New frmStation
    ''' <summary>
    ''' Slots for outlines built by Kurven; this module does not fill them itself.
    ''' </summary>
    Public ShortCutPoints As System.Drawing.Point() = Nothing
    Public ShortCutGroupPoints As System.Drawing.Point() = Nothing
    Public PfeilDownPoints As System.Drawing.Point() = Nothing
    Public PfeilUpPoints As System.Drawing.Point() = Nothing
    ''' <summary>
    ''' ImagesWlanControl indexes this array directly with WLAN.WLANStatusImageIndex, so valid
    ''' indices are 0 to 4: index 0 is the "off" picture and 1 to 4 are the "on" variants.
    ''' </summary>
    Public aWLANImages As System.Drawing.Image() _
    = New System.Drawing.Image() {My.Resources.pda_funkanzeige_off, My.Resources.pda_funkanzeige_on, _
                                  My.Resources.pda_funkanzeige_on1, My.Resources.pda_funkanzeige_on2, _
                                  My.Resources.pda_funkanzeige_on3}
    ''' <summary>
    ''' Index 0 is the not-OK picture and 1 is the OK picture, which matches the 0/1 that
    ''' ImagesWlanControl derives from a Boolean.
    ''' </summary>
    Public aPDAServerImages As System.Drawing.Image() = New System.Drawing.Image() {My.Resources.ServerNotOK, My.Resources.ServerOK}
    Public aSynchronImages As System.Drawing.Image() = New System.Drawing.Image() {My.Resources.pdaNOsyncronisation, My.Resources.pda_syncronisation1}
    Public colStation As System.Drawing.Color = System.Drawing.Color.FromArgb(0, 0, 0)
    Public colSelectedStation As System.Drawing.Color = System.Drawing.Color.FromArgb(51, 127, 58)
    Public dtBeilagen As New DataTable
    Public dtBeilagenWG As New DataTable
    Public dtGerichte As New DataTable
    ''' <summary>
    ''' VB array bounds are upper bounds, so New String(32) gives 33 elements, indices 0 through 32.
    ''' </summary>
    Public aGang As String() = New String(32) {}
    ''' <summary>
    ''' The flags are filled from the LogLevel0 to LogLevel5 lines in LoadKonfig and written back by
    ''' SaveKonfig.
    ''' </summary>
    Public cLogLevel As New clsLogLevel
    Public fSync As frmSync = Nothing
    Public bBlockSending As Boolean = False
    '##################################################################################################
    Public Sub Protokoll(ByVal txt As String, Optional ByVal bError As Boolean = False, Optional ByVal nStufe As Int16 = 0)

        ' The file is opened anew on every call and closed before returning, so nothing stays
        ' locked between log lines. Any exception, including a missing folder or an unset LogFile,
        ' is swallowed, so a logging failure never reaches the caller.
        Try
            Using fs As New FileStream(g_App.LogFile, FileMode.OpenOrCreate, _
                    FileAccess.Write)
                Using sw As StreamWriter = New StreamWriter(fs)
                    ' Set the stream position to the end of the file.
                    sw.BaseStream.Seek(0, SeekOrigin.End)

                    ' The error marker is added first and the indentation second, so with bError
                    ' True and nStufe 1 the line starts with 30 spaces, then 15 more before the
                    ' marker.
                    If bError Then
                        txt = Space(15) & " ! ! !  F E H L E R  " & Now() & "  ! ! ! " & txt
                    End If


                    If nStufe > 0 Then
                        ' Each level indents by 30 spaces, so nStufe 3, as SaveKonfig uses, gives
                        ' 90 leading spaces.
                        txt = Space(nStufe * 30) & txt
                    End If

                    sw.WriteLine(txt)
                    sw.Close()
                End Using
                fs.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub

    '##################################################################################################
    Public Sub LoadKonfig()
        ' sl is declared outside the Try so that the Catch can name the key of the line that
        ' failed.
        Dim sl() As String
        Dim sr As System.IO.StreamReader = Nothing
        Dim strZeile As String = ""
        Try
            ' Defaults are set before reading, so any key missing from the file keeps these
            ' values.
            Server.Name = ""
            Server.Port = 13000
            'Neue DEF
            g_Kasse.OOInterval = 15
            g_Kasse.OOTimer = 300000
            '##################################################################################################
            If Not WLAN Is Nothing Then
                ' The WLAN defaults and the whole file read sit inside this check, so with WLAN
                ' still Nothing only the Server and old-order defaults are applied and the file is
                ' not read.
                WLAN.StationHeight = 2
                WLAN.ChangeOne = True
                WLAN.SaveOnlyOnePlu = False
                WLAN.ShowKarte = True
                WLAN.ShowShortCut = True
                WLAN.ListFontSize = 9
                WLAN.TabFontSize = 10
                WLAN.ButtonFontSize = 7
                WLAN.WLANName = ""
                WLAN.ShowInfos = True
                '##################################################################################################
                If System.IO.File.Exists(g_App.KonfigFile) Then
                    sr = New System.IO.StreamReader(g_App.KonfigFile, System.Text.Encoding.Default)
                    ' SaveKonfig writes lines as KEY{#}value{#}, so after the split sl(0) is the
                    ' key, sl(1) the value and sl(2) an empty trailing part. A line with a known
                    ' key but no separator makes sl(1) throw; the Catch then stops reading, and
                    ' the remaining lines are ignored.
                    Do While sr.Peek <> -1
                        strZeile = sr.ReadLine
                        sl = Split(strZeile, "{#}")

                        ' Keys are matched exactly and case-sensitively ("WGWeite" is mixed case).
                        ' Most values are assigned through VB's implicit string conversion, so
                        ' booleans must read "True" or "False" and numbers must parse. A value
                        ' that fails to convert throws and ends reading at that line.
                        Select Case sl(0)
                            Case "SERVER"
                                Server.Name = sl(1)
                            Case "PORT"
                                Server.Port = sl(1)
                            Case "WAHLPRINTERRE"
                                ' If the conversion on the next line throws, the field is left at
                                ' the False just assigned rather than at an earlier value.
                                g_Kasse.WahlPrinterRe = False
                                g_Kasse.WahlPrinterRe = sl(1)
                            Case "SORTARTIKEL"
                                ' SortArtikel becomes the number only when it is numeric and
                                ' non-zero, because "If sl(1)" converts the string to Boolean: "3"
                                ' gives 3, while "0" or "abc" leave 0.
                                WLAN.SortArtikel = 0
                                If IsNumeric(sl(1)) Then
                                    If sl(1) Then WLAN.SortArtikel = sl(1)
                                End If
                            Case "WGWeite"
                                g_Kasse.WGBreite = sl(1)
                            Case "USTNORMAL"
                                g_Kasse.Ust = sl(1)
                            Case "TIMEOUT"
                                g_Kasse.TimeOut = sl(1)
                            Case "OLDORDERTIMER"
                                g_Kasse.OOTimer = CLng(sl(1))
                            Case "OLDORDERINTERVAL"
                                g_Kasse.OOInterval = CLng(sl(1))
                            ' SERVERCALL lines are recognised but change nothing; the same holds
                            ' for LogLevel3 below.
                            Case "SERVERCALL"
                            Case "USEFREEEXTRAS"
                                g_Kasse.UseFreeExtras = sl(1)
                            Case "TOTALVIEW"
                                g_Kasse.TotalView = sl(1)
                            Case "CARDVIEW"
                                g_Kasse.CardView = sl(1)
                            Case "DEBITORVIEW"
                                g_Kasse.DebitorView = sl(1)
                            Case "COUNTGUEST"
                                g_Kasse.CountGuest = sl(1)
                            Case "USESFOLGE"
                                g_Kasse.UseSFolge = sl(1)
                            Case "PRINTSUMPLU"
                                g_Kasse.PrintSumPlu = sl(1)
                            Case "LogLevel0", "LogLevel1", "LogLevel2", "LogLevel3", "LogLevel4", "LogLevel5"

                                ' "LogLevel" is 8 characters long, so Mid from position 9 yields
                                ' the digit, for example "LogLevel2" gives "2".
                                Select Case Mid(sl(0), 9)
                                    Case "0"
                                        cLogLevel.LogENVIR = CBool(sl(1))
                                    Case "1"
                                        cLogLevel.LogWLAN = CBool(sl(1))
                                    Case "2"
                                        cLogLevel.LogORDERS = CBool(sl(1))
                                    Case "3"
                                    Case "4"
                                        cLogLevel.LogDBKONFIG = CBool(sl(1))
                                    Case "5"
                                        cLogLevel.LogEXTRAS = CBool(sl(1))
                                End Select
                            Case "STATION_HEIGHT"
                                If Not WLAN Is Nothing Then
                                    WLAN.StationHeight = CSng(sl(1))
                                End If
                            Case "START_STATION"
                                If Not WLAN Is Nothing Then
                                    WLAN.StartStation = sl(1)
                                End If

                            Case "AAPWLAN"

                                If Not WLAN Is Nothing Then
                                    WLAN.WLANName = sl(1)
                                End If

                            Case "CHANGEONE"
                                If Not WLAN Is Nothing Then
                                    WLAN.ChangeOne = sl(1)
                                End If
                            Case "SAVEONLYONEPLU"
                                If Not WLAN Is Nothing Then
                                    WLAN.SaveOnlyOnePlu = sl(1)
                                End If
                            Case "SHOWKARTE"
                                If Not WLAN Is Nothing Then
                                    WLAN.ShowKarte = sl(1)
                                End If
                            Case "SHOWINFOS"
                                If Not WLAN Is Nothing Then
                                    WLAN.ShowInfos = sl(1)
                                End If
                            Case "SHOWSHORTCUT"
                                If Not WLAN Is Nothing Then
                                    WLAN.ShowShortCut = sl(1)
                                End If
                            Case "LISTFONTSIZE"
                                If Not WLAN Is Nothing Then
                                    WLAN.ListFontSize = sl(1)
                                End If
                            Case "TABFONTSIZE"
                                If Not WLAN Is Nothing Then
                                    WLAN.TabFontSize = sl(1)
                                End If
                            Case "BUTTONFONTSIZE"
                                If Not WLAN Is Nothing Then
                                    WLAN.ButtonFontSize = sl(1)
                                End If


                        End Select
                    Loop
                Else
                    Protokoll("Konfig.ini existiert nicht " & g_App.KonfigFile)
                End If
            End If
        Catch ex As Exception
            ' sl is Nothing only if the failure happened before the first line was split;
            ' otherwise the message carries the key being processed.
            Protokoll(" !!! LOADKONFIG: bei " & If(sl Is Nothing, "", sl(0)) & " " & ex.Message)
        Finally
            ' The Finally block closes the reader even when reading stopped on an exception, so
            ' the configuration file is not left open.
            If Not sr Is Nothing Then
                sr.Close()
                sr = Nothing
            End If
            sl = Nothing
            strZeile = Nothing
        End Try
    End Sub

    '##################################################################################################
    Public Sub SaveKonfig(Optional ByVal bGKData As Boolean = False)
        Dim s As System.IO.StreamWriter = Nothing
        Dim sSplit As String = "{#}"
        Try
            ' The False argument overwrites rather than appends, and Encoding.Default matches the
            ' encoding LoadKonfig reads with. Booleans concatenated with & become "True" or
            ' "False", which LoadKonfig converts back. WLAN must be set; otherwise the first WLAN
            ' line throws, and the file keeps only the lines written before it.
            s = New System.IO.StreamWriter(g_App.KonfigFile, False, System.Text.Encoding.Default)
            s.WriteLine("WAHLPRINTERRE" & sSplit & g_Kasse.WahlPrinterRe & sSplit)
            s.WriteLine("USTNORMAL" & sSplit & g_Kasse.Ust & sSplit)
            s.WriteLine("TIMEOUT" & sSplit & g_Kasse.TimeOut & sSplit)
            s.WriteLine("USEFREEEXTRAS" & sSplit & g_Kasse.UseFreeExtras & sSplit)
            s.WriteLine("TOTALVIEW" & sSplit & g_Kasse.TotalView & sSplit)
            s.WriteLine("CARDVIEW" & sSplit & g_Kasse.CardView & sSplit)
            s.WriteLine("DEBITORVIEW" & sSplit & g_Kasse.DebitorView & sSplit)
            s.WriteLine("COUNTGUEST" & sSplit & g_Kasse.CountGuest & sSplit)
            ' Logged at indentation level 3, that is 90 leading spaces.
            Protokoll("SAVEKONFIG zähle die Gäste " & g_Kasse.CountGuest, False, 3)
            s.WriteLine("USESFOLGE" & sSplit & g_Kasse.UseSFolge & sSplit)
            s.WriteLine("PRINTSUMPLU" & sSplit & g_Kasse.PrintSumPlu & sSplit)
            s.WriteLine("OLDORDERTIMER" & sSplit & g_Kasse.OOTimer & sSplit)
            s.WriteLine("OLDORDERINTERVAL" & sSplit & g_Kasse.OOInterval & sSplit)
            s.WriteLine("SERVER" & sSplit & Server.Name & sSplit)
            s.WriteLine("PORT" & sSplit & Server.Port & sSplit)
            'DISPLAY########################################################################
            s.WriteLine("STATION_HEIGHT" & sSplit & WLAN.StationHeight & sSplit)
            s.WriteLine("START_STATION" & sSplit & WLAN.StartStation & sSplit)
            s.WriteLine("AAPWLAN" & sSplit & WLAN.WLANName & sSplit)
            s.WriteLine("SORTARTIKEL" & sSplit & WLAN.SortArtikel & sSplit)
            s.WriteLine("CHANGEONE" & sSplit & WLAN.ChangeOne & sSplit)
            s.WriteLine("SAVEONLYONEPLU" & sSplit & WLAN.SaveOnlyOnePlu & sSplit)
            s.WriteLine("SHOWKARTE" & sSplit & WLAN.ShowKarte & sSplit)
            s.WriteLine("SHOWSHORTCUT" & sSplit & WLAN.ShowShortCut & sSplit)
            s.WriteLine("LISTFONTSIZE" & sSplit & WLAN.ListFontSize & sSplit)
            s.WriteLine("TABFONTSIZE" & sSplit & WLAN.TabFontSize & sSplit)
            s.WriteLine("BUTTONFONTSIZE" & sSplit & WLAN.ButtonFontSize & sSplit)
            s.WriteLine("SHOWINFOS" & sSplit & WLAN.ShowInfos & sSplit)
            'LOGLEVEL   ####################################################################
            With cLogLevel
                ' The digit-to-flag mapping must stay identical to LoadKonfig's inner Select Case.
                ' No LogLevel3 line is written, matching LoadKonfig ignoring that level.
                s.WriteLine("LogLevel0" & sSplit & .LogENVIR & sSplit)
                s.WriteLine("LogLevel1" & sSplit & .LogWLAN & sSplit)
                s.WriteLine("LogLevel2" & sSplit & .LogORDERS & sSplit)
                s.WriteLine("LogLevel4" & sSplit & .LogDBKONFIG & sSplit)
                s.WriteLine("LogLevel5" & sSplit & .LogEXTRAS & sSplit)
            End With

        Catch ex As Exception
            Protokoll("SAVEKONFIG: " & ex.Message, True, 0)
        Finally
            If Not s Is Nothing Then
                s.Close()
                s = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scans g_App.Path for a file named exactly "PDA.log" and, when it exceeds 1,000,000 bytes,
    ''' truncates g_App.LogFile to zero length by opening it with append False. The first log line
    ''' afterwards is the recreation notice.
    ''' </summary>
    Public Sub LogFileKuerzen()
        Dim di As DirectoryInfo
        Dim fi As FileInfo = Nothing
        Dim afi As FileInfo()
        Dim sw As StreamWriter
        Try

            di = New DirectoryInfo(g_App.Path)
            afi = di.GetFiles

            For n As Int32 = 0 To afi.Length - 1
                fi = afi(n)
                If fi.Name = "PDA.log" Then
                    If fi.Length > 1000000 Then
                        sw = Nothing
                        Try
                            sw = New System.IO.StreamWriter(g_App.LogFile, False, System.Text.Encoding.Default)
                            ' The writer must be closed before calling Protokoll, since Protokoll
                            ' opens the same file with its own stream.
                            sw.Close() ' Protokoll opens the file itself
                            Protokoll(" - - - - - - LOG-File-Datei wurde neu erstellt  " & Now() & " - - - - - - ")
                        Catch ex As Exception
                            Protokoll(" ! ! !  FileInfo-Fehler beim Leeren der Log-Datei: " & ex.Message)
                            ' On failure the routine leaves at once, so no further files in the
                            ' folder are examined.
                            Exit Sub
                        Finally
                            ' Closing a writer that is already closed has no effect, so this is
                            ' harmless after the Close above.
                            If Not sw Is Nothing Then
                                sw.Close()
                            End If
                        End Try
                    End If
                End If
            Next
            If fi IsNot Nothing Then fi = Nothing
            If afi IsNot Nothing Then afi = Nothing
            If di IsNot Nothing Then di = Nothing
        Catch ex As Exception
            Protokoll(" ! ! !  FileInfo-Fehler : " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Liest den derzeitig verfügbaren Speicher und den Verbrauch seit der letzten Messung
    ''' Nur wenn deutlit über 250 kB anzeigen
    ''' </summary>
    Public Sub MemoryTest(Optional ByVal bSmall As Boolean = False, Optional ByVal strFormName As String = "")

        Dim FileSize As Int64 = 0
        Dim nT As Int32
        Dim strText As String = ""

        Try

            Dim di As DirectoryInfo
            Dim fi As FileInfo
            Dim afi As FileInfo()
            di = New DirectoryInfo(g_App.Path)
            afi = di.GetFiles

            ' The log size is reported in kB by dividing by 1000 and rounding with CLng, for
            ' example 1,234,567 bytes becomes 1235.
            For n As Int32 = 0 To afi.Length - 1
                fi = afi(n)
                If fi.Name = "PDA.log" Then
                    FileSize = CLng(fi.Length / 1000)
                    Exit For
                End If
            Next

            fi = Nothing
            afi = Nothing
            di = Nothing

            ' Reset on every call, so if reading the memory fails below, the difference falls back
            ' to nOld minus 0.
            nNew = 0

            strText = vbCrLf & "# # #  " & Now() & " Speicher " & strFormName & "  "

            ' Full mode logs virtual and physical memory, load and log size on every call and
            ' leaves nOld unchanged. Small mode logs only notable changes since the previous small
            ' call.
            If Not bSmall Then
                strText = strText & vbCrLf & " Virtueller Speicher: noch verfügbar " & Format(OpenNETCF.WindowsCE.MemoryManagement.AvailableVirtualMemory / 1000000, "##,##0.00") & " MB von komplett " & Format(OpenNETCF.WindowsCE.MemoryManagement.TotalVirtualMemory / 1000000, "##,##0.00") & " MB" & vbCrLf & " Physical Speicher : noch verfügbarer " & Format(OpenNETCF.WindowsCE.MemoryManagement.AvailablePhysicalMemory / 1000000, "##,##0.00") & " MB von komplett " & Format(OpenNETCF.WindowsCE.MemoryManagement.TotalPhysicalMemory / 1000000, "##,##0.00") & " MB" & vbCrLf & " Speicherauslastung " & Format(OpenNETCF.WindowsCE.MemoryManagement.MemoryLoad, "##0") & " %" & vbCrLf & " Dateigröße Log-File " & Format(FileSize, "##,##0.00") & " kB" & vbCrLf & "# # # # # # # # # # # # # # # # # # # # # # # # # # # # # # # #"
            Else
                Try
                    nNew = OpenNETCF.WindowsCE.MemoryManagement.AvailablePhysicalMemory
                Catch ex As Exception

                End Try

                ' nT is the drop in available physical memory in bytes. It is logged when memory
                ' grew (negative) or fell by more than 250,000 bytes. With nOld 20,000,000, a
                ' reading of 19,800,000 gives 200,000 and is not logged, while 19,700,000 gives
                ' 300,000 and is logged as 0.3000.
                nT = nOld - nNew

                If nT < 0 Or nT > 250000 Then
                    strText = strText & " Auslastung " & Format(OpenNETCF.WindowsCE.MemoryManagement.MemoryLoad, "##0") & " %  Diff: = " & Format(nT / 1000000, "##,##0.0000")
                Else
                    strText = ""
                End If

                ' nOld is updated even when nothing was logged, so the comparison is always
                ' against the last reading; a series of small drops never adds up to a logged one.
                nOld = nNew

            End If

            ' An empty strText, which small mode sets when the change is unremarkable, writes
            ' nothing; otherwise the line is indented by 50 spaces.
            If Len(strText) > 0 Then Protokoll(Space(50) & strText & "  # # # ")
        Catch ex As Exception

            Protokoll(" SpeicherTest : " & ex.ToString, True, 0)
        End Try

    End Sub


    Public Function DBDatum() As String
        Dim sRet As String = "", jetzt As Date = Now ' one reading for all parts
        Try
            ' Parts are not zero-padded, so month 3, day 5, 9 hours, 7 minutes and 3 seconds
            ' render as "-3-5 9:7:3" after the year, and the text length varies.
            sRet = jetzt.Year & "-" & jetzt.Month & "-" & jetzt.Day & " " & jetzt.Hour & ":" & jetzt.Minute & ":" & jetzt.Second

        Catch ex As Exception
            Protokoll(" Umwandlung in SQl-Datum " & ex.Message, True, 0)
        Finally
            ' Returned from the Finally block, so a failed conversion yields an empty string
            ' rather than an exception.
            DBDatum = sRet
        End Try
    End Function
    ''' <summary>
    ''' Builds polygon outlines. "P" is a 7-point arrow and "S" is a 20-point rectangle with
    ''' chamfered corners; any other Art returns an empty array. A Richtung other than 0 or 2 for
    ''' "P" leaves all seven points at (0,0). An exception, for example from _nF = 0 overflowing
    ''' CInt, is logged and an empty array is returned.
    ''' </summary>
    Public Function Kurven(ByVal Art As String, Optional ByVal Group As Boolean = False, Optional ByVal Richtung As Integer = 0, Optional ByVal VariableHeight As Integer = 69) As System.Drawing.Point()
        Dim PA1 As New System.Drawing.Point
        Dim PA2 As New System.Drawing.Point
        Dim PA3 As New System.Drawing.Point
        Dim PA4 As New System.Drawing.Point
        Dim PA5 As New System.Drawing.Point
        Dim PA6 As New System.Drawing.Point
        Dim PA7 As New System.Drawing.Point
        Dim PA8 As New System.Drawing.Point
        Dim PA9 As New System.Drawing.Point
        Dim PA10 As New System.Drawing.Point
        Dim PA11 As New System.Drawing.Point
        Dim PA12 As New System.Drawing.Point
        Dim PA13 As New System.Drawing.Point
        Dim PA14 As New System.Drawing.Point
        Dim PA15 As New System.Drawing.Point
        Dim PA16 As New System.Drawing.Point
        Dim PA17 As New System.Drawing.Point
        Dim PA18 As New System.Drawing.Point
        Dim PA19 As New System.Drawing.Point
        Dim PA20 As New System.Drawing.Point
        Dim aPunkte As System.Drawing.Point() = New System.Drawing.Point() {}
        Dim nW As Integer
        Dim nH As Integer
        Try
            Select Case Art
                Case "P"
                    ' The arrow is laid out on a grid of nW units, 4 units wide and 6 high; with
                    ' _nF = 1 this gives 40 by 60 pixels.
                    nW = CInt(10 / _nF)
                    Select Case Richtung
                        Case 0
                            ' Richtung 0 points upward: the tip is at the top centre (2·nW, 0),
                            ' the head spans the full width at height 2·nW, and the shaft runs
                            ' from nW to 3·nW down to 6·nW.
                            PA1 = New System.Drawing.Point(2 * nW, 0)
                            PA2 = New System.Drawing.Point(4 * nW, 2 * nW)
                            PA3 = New System.Drawing.Point(3 * nW, 2 * nW)
                            PA4 = New System.Drawing.Point(3 * nW, 6 * nW)
                            PA5 = New System.Drawing.Point(nW, 6 * nW)
                            PA6 = New System.Drawing.Point(nW, 2 * nW)
                            PA7 = New System.Drawing.Point(0, 2 * nW)
                        Case 2
                            ' Richtung 2 is the same shape mirrored vertically: the shaft is at
                            ' the top and the tip is at the bottom centre (2·nW, 6·nW).
                            PA1 = New System.Drawing.Point(nW, 0)
                            PA2 = New System.Drawing.Point(3 * nW, 0)
                            PA3 = New System.Drawing.Point(3 * nW, 4 * nW)
                            PA4 = New System.Drawing.Point(4 * nW, 4 * nW)
                            PA5 = New System.Drawing.Point(2 * nW, 6 * nW)
                            PA6 = New System.Drawing.Point(0, 4 * nW)
                            PA7 = New System.Drawing.Point(nW, 4 * nW)
                    End Select

                    aPunkte = New System.Drawing.Point() {PA1, PA2, PA3, PA4, PA5, PA6, PA7}

                Case "S"

                    nH = VariableHeight

                    ' CInt rounds half to even, so with _nF = 4 the width 74/4 = 18.5 becomes 18,
                    ' and for a group 70/4 = 17.5 becomes 18 too; with _nF = 2 they are 37 and 35.
                    nW = CInt(74 / _nF) ' nF=4 für 30,1, nF=2 für 100,16
                    If Group Then nW = CInt(70 / _nF)

                    ' Points run clockwise from the top edge. Each corner is cut by three
                    ' single-pixel diagonal steps between points inset 4 pixels, so the shape
                    ' needs nW and nH of at least 8 to stay convex.
                    PA1 = New System.Drawing.Point(4, 0)
                    PA2 = New System.Drawing.Point(nW - 4, 0)

                    PA3 = New System.Drawing.Point(nW - 3, 1)
                    PA4 = New System.Drawing.Point(nW - 2, 2)
                    PA5 = New System.Drawing.Point(nW - 1, 3)

                    PA6 = New System.Drawing.Point(nW, 4)
                    PA7 = New System.Drawing.Point(nW, nH - 4)

                    PA8 = New System.Drawing.Point(nW - 1, nH - 3)
                    PA9 = New System.Drawing.Point(nW - 2, nH - 2)
                    PA10 = New System.Drawing.Point(nW - 3, nH - 1)

                    PA11 = New System.Drawing.Point(nW - 4, nH)
                    PA12 = New System.Drawing.Point(4, nH)

                    PA13 = New System.Drawing.Point(3, nH - 1)
                    PA14 = New System.Drawing.Point(2, nH - 2)
                    PA15 = New System.Drawing.Point(1, nH - 3)

                    PA16 = New System.Drawing.Point(0, nH - 4)
                    PA17 = New System.Drawing.Point(0, 4)

                    PA18 = New System.Drawing.Point(1, 3)
                    PA19 = New System.Drawing.Point(2, 2)
                    PA20 = New System.Drawing.Point(3, 1)


                    aPunkte = New System.Drawing.Point() {PA1, PA2, PA3, PA4, PA5, PA6, PA7, PA8, PA9, _
                    PA10, PA11, PA12, PA13, PA14, PA15, PA16, PA17, PA18, PA19, PA20}


            End Select

        Catch ex As Exception
            Protokoll("Kurven " & ex.Message, True, 0)
        Finally
            ' Assigned in the Finally block so the function always returns aPunkte, which is the
            ' empty array when Art was unrecognised or an exception occurred.
            Kurven = aPunkte
        End Try
    End Function

    Public Sub LizenzExit(ByVal szT As String)
        Try
            ' MsgBox blocks until the user closes it, so the log entry, the pause and the exit
            ' happen only after that.
            MsgBox("Die maximal zulässige Anzahl von angemeldeten WLANs wurde am Server überschritten." & vbCrLf & vbCrLf & _
                        "Das Programm wird beendet.", vbOKOnly + vbCritical, "Lanterix Gastrokasse Mobil")
            Protokoll(vbCrLf & szT & " misslungen wegen fehlender Lizenzen " & CStr(Now) & vbCrLf)
            Thread.Sleep(1500)
            ' Application.Exit is reached only after the 1.5-second pause following the log write.
            Application.Exit()
        Catch ex As Exception

        End Try
    End Sub

    '20.9.10
    Public Sub ImagesWlanControl(ByVal pBNetwork As PictureBox, ByVal pBServer As PictureBox)
        Try

            ' With WLAN still Nothing, both picture boxes keep whatever images they had.
            If WLAN IsNot Nothing Then

                ' -2 and -1 are special states. Any other index must lie within 0 to 4 of
                ' aWLANImages; otherwise the Catch logs the error and pBNetwork keeps its old image.
                Select Case WLAN.WLANStatusImageIndex
                    Case -2
                        pBNetwork.Image = My.Resources.battery_warning
                    Case -1
                        pBNetwork.Image = My.Resources.pda_funkanzeige_off
                    Case Else
                        pBNetwork.Image = aWLANImages(WLAN.WLANStatusImageIndex)
                End Select

                ' For a Boolean value, CInt gives -1 for True and 0 for False; Math.Abs turns
                ' these into indices 1 and 0 of aPDAServerImages.
                pBServer.Image = GlobaleVars.aPDAServerImages(Math.Abs(CInt(WLAN.PDAServer_KomplettOkay)))

            End If

            ' Lets pending window messages run so the changed pictures repaint immediately.
            Application.DoEvents()
        Catch ex As Exception
            Protokoll("Global.ImagesWlanControl " & ex.ToString, True, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Drops references so the garbage collector can reclaim them; nothing is closed, disposed or
    ''' stopped here. Structures and colours set to Nothing revert to their default values, so after
    ''' this call g_App.LogFile is Nothing and Protokoll can no longer write. Call it last.
    ''' </summary>
    Public Sub FreigabeVariablen()
        Try
            WLAN = Nothing
            DB = Nothing
            ConnSQL = Nothing
            cKurzTexte = Nothing
            CL_Login = Nothing
            CL_Lizenz = Nothing

            fStation = Nothing
            PDAOrder = Nothing
            ServerOrder = Nothing
            SendeRE = Nothing

            ShortCutPoints = Nothing
            ShortCutGroupPoints = Nothing
            PfeilDownPoints = Nothing
            PfeilUpPoints = Nothing

            aWLANImages = Nothing
            aPDAServerImages = Nothing
            aSynchronImages = Nothing
            ' Setting a structure to Nothing resets every field to its default, so Server.Port
            ' becomes 0 and Name becomes Nothing.
            Server = Nothing
            colStation = Nothing
            colSelectedStation = Nothing
            dtBeilagen = Nothing
            dtBeilagenWG = Nothing
            dtGerichte = Nothing
            aGang = Nothing
            g_App = Nothing
            g_Kasse = Nothing
            g_Tisch = Nothing
            cLogLevel = Nothing
            clsSR = Nothing
            fSync = Nothing
            Application.DoEvents()
        Catch ex As Exception
            Protokoll("Global.FreigabeVariablen " & ex.ToString, True, 0)
        End Try
    End Sub


    ''' <summary>
    ''' Builds one list row per order: the item's own text stays empty, subitem 1 is "Menge*Name",
    ''' subitem 2 the formatted line sum, and side dishes get a third subitem "True". The order
    ''' object is kept in Tag for later lookup. On an exception, Nothing is returned.
    ''' </summary>
    Public Function FillViewOrder(ByVal cO As clsOrder) As System.Windows.Forms.ListViewItem
        Dim LVITEM As New System.Windows.Forms.ListViewItem
        Dim nImageIndex As Integer
        Dim Zeile2 As String
        Dim dOrderSum As Double
        Try
            nImageIndex = 9 'äöü sind Großbuchstaben zweistellig
            With LVITEM
                .Tag = cO

                With .SubItems
                    Zeile2 = cO.Menge & "*" & cO.Name
                    ' For a side dish the sum is multiplied again by MengeOrderID: Menge 2, Preis
                    ' 1.50 and MengeOrderID 3 give 2 × 1.50 × 3 = 9.00, shown as "+je 2*Name".
                    dOrderSum = cO.Menge * cO.Preis

                    If cO.IsBeilage Then
                        Zeile2 = "+je " & Zeile2
                        dOrderSum = cO.MengeOrderID * dOrderSum
                    End If

                    .Add(Zeile2)
                    .Add(Format(dOrderSum, "##,##0.00"))
                End With

                ' SendeKZ 3 and 5 colour side dishes differently from main items; any value
                ' outside 0 to 5 keeps the default text colour.
                Select Case cO.SendeKZ
                    Case 0, 1, 2, 4
                        .ForeColor = Color.Black
                    Case 3
                        If cO.IsBeilage Then
                            .ForeColor = Color.LightBlue
                        Else
                            .ForeColor = Color.Gray
                        End If

                    Case 5
                        If cO.IsBeilage Then
                            .ForeColor = Color.YellowGreen
                        Else
                            .ForeColor = Color.Red
                        End If
                End Select


                If cO.IsBeilage Then .SubItems.Add(CStr(cO.IsBeilage))
                ' The image index defaults to 9 and becomes 0 only when Druck is set.
                If cO.Druck Then nImageIndex = 0 'soll der Einfachheit nicht erst an neune?
                .ImageIndex = nImageIndex
            End With

        Catch ex As Exception
            Protokoll("FillViewOrder " & ex.Message, True, 0)
            LVITEM = Nothing
        Finally
            FillViewOrder = LVITEM
            ' Clearing the local after the function value was assigned does not affect the item
            ' returned to the caller.
            LVITEM = Nothing
        End Try

    End Function

End Module
