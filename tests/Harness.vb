Imports System.Reflection

''' <summary>
''' Starts the program through EvvaTro.Main in the test's folder (the program folder) and runs the
''' test body while frmMain is up; answers the message boxes and dialogs it opens on the way.
''' </summary>
Friend Module Harness
    Friend ReadOnly AppDir As String = Path.GetDirectoryName(GetType(frmMain).Assembly.Location)
    Friend ReadOnly Messages As New List(Of String)
    Private _handlers As New List(Of Func(Of Form, Boolean))
    Private ReadOnly _seen As New HashSet(Of Form)
    Private WithEvents _timer As New Timer With {.Interval = 50}
    Private _deadline As Date = Date.MaxValue
    Private _stuck As String
    Private ReadOnly _shownRaised As FieldInfo = GetType(Form).GetField("shown_raised", BindingFlags.NonPublic Or BindingFlags.Instance)

    ''' <summary>A fresh program folder: empty database from the shipped schema, settings as given.</summary>
    Friend Sub FreshFolder(Optional ByVal konfig As String = Nothing)
        For Each f As String In {"GKMobile.sdf", "PDA.log", "KonfigPDA.ini", "pvgkmobile.liz"}
            File.Delete(Path.Combine(AppDir, f))
        Next
        Dim p As Process = Process.Start(New ProcessStartInfo("sh", "-c 'sqlite3 GKMobile.sdf < ../../../../src/GKMobile.sql'") With {.WorkingDirectory = AppDir, .UseShellExecute = False})
        p.WaitForExit()
        If konfig IsNot Nothing Then File.WriteAllText(Path.Combine(AppDir, "KonfigPDA.ini"), konfig)
    End Sub

    ''' <summary>Settings that point the program at a server on this machine.</summary>
    Friend Function Konfig(ByVal port As Integer) As String
        Return "SERVER{#}127.0.0.1{#}" & vbCrLf & "PORT{#}" & port & "{#}" & vbCrLf & "AAPWLAN{#}TestNetz{#}" & vbCrLf
    End Function

    ''' <summary>
    ''' Runs EvvaTro.Main as a fresh start (module state as at process start); body runs once frmMain
    ''' shows, then frmMain is closed unless body closed it. The start's sync question is answered No.
    ''' Without a body, the program may end before frmMain shows.
    ''' </summary>
    Friend Sub RunProgram(Optional ByVal body As Action(Of frmMain) = Nothing)
        ' GlobaleVars makes a frmStation of its own at start; its timers tick even if it never shows.
        Dim made As New List(Of Form) From {GlobaleVars.fStation}
        For Each m As Type In {GetType(GlobaleVars), GetType(EvvaTro)}
            m.TypeInitializer.Invoke(Nothing, Nothing)
        Next
        made.Add(GlobaleVars.fStation)
        Messages.Clear()
        _seen.Clear()
        Dim ran As Boolean = False
        Dim err As Exception = Nothing
        Dim wlan As WLANControl = Nothing
        OnForm(Function(f) AnswerMessage(f, "synchronisiert", DialogResult.No))
        OnForm(Function(f)
                   If Not TypeOf f Is frmMain OrElse ran Then Return False
                   ran = True
                   wlan = GlobaleVars.WLAN
                   Try
                       If body IsNot Nothing Then body(CType(f, frmMain))
                   Catch ex As Exception
                       err = ex
                   End Try
                   If Not f.IsDisposed Then f.Close()
                   Return True
               End Function)
        _deadline = Now.AddSeconds(120)
        _stuck = Nothing
        _timer.Start()
        Try
            EvvaTro.Main()
        Finally
            _timer.Stop()
            _handlers.Clear()
            ' Timers outside a form's components (frmStation's) and the WLAN check's would tick on
            ' into the next test.
            For Each f As Form In _seen.Concat(made).Where(Function(x) x IsNot Nothing)
                For Each t In f.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(Timer))
                    CType(t.GetValue(f), Timer)?.Stop()
                Next
            Next
            If wlan IsNot Nothing Then wlan.Stopp() : wlan.CheckTimer.Dispose()
        End Try
        If _stuck IsNot Nothing Then Throw New Exception("timed out with " & _stuck & " open", err)
        If err IsNot Nothing Then Throw New Exception("test body failed", err)
        Assert.True(ran OrElse body Is Nothing, "frmMain was not reached: " & String.Join(" | ", Messages))
    End Sub

    ''' <summary>Registers a handler for forms that show from now on; True means it dealt with the form.</summary>
    Friend Sub OnForm(ByVal handler As Func(Of Form, Boolean))
        _handlers.Add(handler)
    End Sub

    ''' <summary>Closes a message box whose text contains the given words with the given answer.</summary>
    Friend Function AnswerMessage(ByVal f As Form, ByVal words As String, ByVal answer As DialogResult) As Boolean
        If Not IsMessage(f) OrElse Not MessageText(f).Contains(words) Then Return False
        f.DialogResult = answer
        Return True
    End Function

    Friend Function IsMessage(ByVal f As Form) As Boolean
        Return f.GetType().Name = "MessageBoxForm"
    End Function

    Friend Function MessageText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>Pumps the message loop until the condition holds or the seconds run out.</summary>
    Friend Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Double = 10) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>Shows a modal dialog and runs body while it is up; body closes it or it is closed after.</summary>
    Friend Function WhileShown(Of T As Form)(ByVal open As Action, ByVal body As Action(Of T)) As T
        Dim shown As T = Nothing
        Dim err As Exception = Nothing
        Dim handler As Func(Of Form, Boolean) =
            Function(f)
                If Not TypeOf f Is T OrElse shown IsNot Nothing Then Return False
                shown = CType(f, T)
                Try
                    body(shown)
                Catch ex As Exception
                    err = ex
                End Try
                If Not shown.IsDisposed AndAlso shown.Visible Then shown.Close()
                Return True
            End Function
        OnForm(handler)
        _seen.RemoveWhere(Function(f) TypeOf f Is T) ' a dialog shown again (the program keeps some) counts anew
        Try
            open()
        Finally
            _handlers.Remove(handler)
        End Try
        If err IsNot Nothing Then Throw New Exception(GetType(T).Name & ": " & err.Message, err)
        Return shown
    End Function

    ''' <summary>A tap on a control: raises its Click as the device's touch would.</summary>
    Friend Sub Tap(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Syncs with the server through frmMain's sync picture and "Verbindung herstellen".</summary>
    Friend Sub Sync(ByVal main As frmMain)
        Dim result As DialogResult = DialogResult.None
        ' frmSync offers the connection only once the check every 5 s has found the server.
        Assert.True(WaitFor(Function() WLAN.PDAServer_KomplettOkay, 30), "server not reachable")
        WhileShown(Of frmSync)(Sub() Tap(main.pBSynchron),
                               Sub(f)
                                   f.cmdConnect.PerformClick()
                                   WaitFor(Function() f.DialogResult <> DialogResult.None OrElse f.cmdOK.Visible, 20)
                                   If f.DialogResult = DialogResult.None Then f.cmdOK.PerformClick()
                                   result = f.DialogResult
                               End Sub)
        Assert.Equal(DialogResult.OK, result)
    End Sub

    ''' <summary>Types the PIN on frmMain's pad and presses OK; body runs while the station screen is up.</summary>
    Friend Sub Login(ByVal main As frmMain, ByVal pin As String, ByVal body As Action(Of frmStation))
        main.cmdClear.PerformClick()
        For Each c As Char In pin
            CType(main.ButtonPanel.Controls("cmd" & c), Button).PerformClick()
        Next
        WhileShown(Of frmStation)(Sub() main.cmdEnter.PerformClick(), body)
    End Sub

    ''' <summary>Taps a table on the station screen; body runs while its order screen is up.</summary>
    Friend Sub OpenTable(ByVal station As frmStation, ByVal tisch As String, ByVal body As Action(Of frmKasse))
        ' The station screen builds its tables after it shows.
        Dim t As Control = Nothing
        WaitFor(Function()
                    t = station.pTische.Controls(tisch)
                    Return t IsNot Nothing
                End Function)
        WhileShown(Of frmKasse)(Sub() Tap(t), body)
    End Sub

    ' Each handler runs with a timer of its own, since a timer does not tick again while its own
    ' Tick runs: the dialogs that the handler opens are driven by the new one.
    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        If Now > _deadline Then
            ' A dialog nobody answers: close everything so that the run ends and the test fails.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                If _stuck Is Nothing Then _stuck = f.GetType().Name
                f.Close()
            Next
            Return
        End If
        If InProgramDoEvents() Then Return
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' A form is offered once its Load is over and it has shown (frmMain logs in from Load in demo mode).
            If Not f.Visible OrElse Not CBool(_shownRaised.GetValue(f)) OrElse Not _seen.Add(f) Then Continue For
            If IsMessage(f) Then Messages.Add(MessageText(f))
            Dim handled As Boolean = False
            Dim nested As New Timer With {.Interval = 50}
            AddHandler nested.Tick, AddressOf Tick
            nested.Start()
            Try
                For Each h In _handlers.ToList()
                    handled = h(f)
                    If handled Then Exit For
                Next
            Finally
                nested.Dispose()
            End Try
            If IsMessage(f) AndAlso Not handled Then f.DialogResult = DialogResult.OK
        Next
    End Sub

    ' True while the program pumps messages in the middle of its own work (Application.DoEvents in a
    ' form's Load, or while it stores a reply): a test body run there would stall that work.
    Private Function InProgramDoEvents() As Boolean
        Dim st As New StackTrace()
        For i As Integer = 0 To st.FrameCount - 2
            Dim m As MethodBase = st.GetFrame(i).GetMethod()
            If m.DeclaringType IsNot GetType(Application) Then Continue For
            If m.Name = "DoEvents" Then Return st.GetFrame(i + 1).GetMethod().DeclaringType.Assembly Is GetType(frmMain).Assembly
            If m.Name = "RunLoop" Then Return False
        Next
        Return False
    End Function
End Module

''' <summary>The PDA server stand-in, started on a free port of this machine; its log lines are kept.</summary>
Friend Class PdaServer
    Implements IDisposable
    Friend ReadOnly Port As Integer
    Private ReadOnly _log As New List(Of String)
    Private ReadOnly _p As Process

    Friend Sub New()
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim exe As String = Path.Combine(AppDir, "../../../../stubs/PdaServer/bin/Release/net48/PdaServer.exe")
        _p = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler _p.OutputDataReceived, Sub(s, e)
                                              If e.Data Is Nothing Then Return
                                              SyncLock _log
                                                  _log.Add(e.Data)
                                              End SyncLock
                                          End Sub
        _p.BeginOutputReadLine()
        Assert.True(WaitFor(Function() Lines().Any(Function(x) x.Contains("listening"))), "server stand-in did not start")
    End Sub

    ''' <summary>The log lines so far: "<- " a request received, "-> " a reply sent.</summary>
    Friend Function Lines() As List(Of String)
        SyncLock _log
            Return _log.ToList()
        End SyncLock
    End Function

    ''' <summary>Waits until the server has received a request that starts with the given text.</summary>
    Friend Function Received(ByVal start As String, Optional ByVal seconds As Double = 15) As Boolean
        Return WaitFor(Function() Lines().Any(Function(x) x.Contains("<- " & start)), seconds)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _p.HasExited Then _p.Kill()
        _p.WaitForExit()
    End Sub
End Class
