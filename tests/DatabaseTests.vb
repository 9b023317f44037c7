''' <summary>
''' Checks the program's local database from outside: the schema upgrade run at start, PIN login
''' against the staff table, the demo start, and how the program's SQL behaves. Three tests prepare
''' the folder, run the program in-process through RunProgram and query through the program's DB
''' object. The demo test instead writes to the database file with the sqlite3 tool and starts the
''' executable under mono as a process of its own, since that mode ends the program. After the runs,
''' PDA.log is read to check which statements the program did or did not execute.
''' </summary>
Public Class DatabaseTests
    ''' <summary>Runs SQL on the program's database file before the program starts.</summary>
    Private Shared Sub Sqlite(ByVal sql As String)
        ' The sqlite3 tool runs in the program folder with the database file name and the SQL as
        ' one quoted argument; waiting for exit puts the change on disk before the program opens
        ' the file.
        Dim p As Process = Process.Start(New ProcessStartInfo("sqlite3", "GKMobile.sdf """ & sql & """") With {.WorkingDirectory = AppDir, .UseShellExecute = False})
        p.WaitForExit()
    End Sub

    Private Shared Function Versions() As String()
        ' One row per applied upgrade step, in the order their IDs were given.
        Return DB.ExecSQL("SELECT Version FROM DBupdate ORDER BY ID").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub FreshDatabaseIsUpgradedOnceAtStart()
        FreshFolder(Konfig(13999))
        RunProgram(Sub(main)
                       ' A fresh database goes through exactly these six steps, in this order.
                       Assert.Equal({"3.6.57", "3.6.76", "3.7", "3.7.2", "3.7.5", "3.8.015"}, Versions())
                       ' The shipped Gerichte.artikeloption is nvarchar; the 3.6.76 step makes it ntext.
                       Assert.Equal("ntext", DB.ExecSQL("SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'GERICHTE' AND COLUMN_NAME = 'ArtikelOption'").Rows(0)(0))
                   End Sub)
        ' The first run's log may hold no error marker; it is then deleted so the second log holds
        ' only the second run, which must find all six versions and log no ALTER, so no step runs
        ' twice.
        Dim log As String = File.ReadAllText(Path.Combine(AppDir, "PDA.log"))
        Assert.DoesNotContain("F E H L E R", log)
        File.Delete(Path.Combine(AppDir, "PDA.log"))
        RunProgram(Sub(main) Assert.Equal(6, Versions().Length))
        Assert.DoesNotContain("ALTER", File.ReadAllText(Path.Combine(AppDir, "PDA.log")))
    End Sub

    <Fact>
    Public Sub PinLogsInOnlyWithAKnownPin()
        FreshFolder(Konfig(13999))
        RunProgram(Sub(main)
                       ' PIN 7 before any staff row exists: the station callback must not run.
                       Login(main, "7", Sub(st) Assert.Fail("logged in without staff"))
                       Assert.Contains("keine Personaldaten", Messages.Last())
                       ' The rows are inserted while the program runs; the next login finds them
                       ' without a restart.
                       DB.ExecSQLNonQuery("INSERT INTO personal (ID, Name, PIN, RK, RS, RTZ, RR) VALUES (4, 'Eva', '4711', 1, 0, 1, 0)")
                       DB.ExecSQLNonQuery("INSERT INTO stationen (StationID, StationName, BGColor) VALUES (1, 'Saal', '255{#}255{#}255')")
                       ' A PIN one digit off the stored one is refused.
                       Login(main, "4712", Sub(st) Assert.Fail("logged in with a wrong PIN"))
                       Assert.Equal("Ihre Anmeldung war nicht korrekt.", Messages.Last())
                       Dim opened As Boolean = False
                       Login(main, "4711", Sub(st) opened = st.Visible)
                       Assert.True(opened)
                       Assert.Equal("Eva", g_Kasse.PersonalName)
                       ' The rights follow the inserted 1/0 values: RK and RTZ set, RS and RR not.
                       Assert.True(g_Kasse.P_RK AndAlso g_Kasse.P_RTZ AndAlso Not g_Kasse.P_RS AndAlso Not g_Kasse.P_RR)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DemoFileStartsInDemoModeAndLogsInWithPin1()
        FreshFolder()
        Sqlite("INSERT INTO personal (ID, Name, PIN, RK, RS, RTZ) VALUES (1, 'Demo', '1', 1, 1, 1)")
        ' The empty .liz file is deleted at the end, so later tests in the same folder do not
        ' start with it.
        File.WriteAllText(Path.Combine(AppDir, "pvgkmobile.liz"), "")
        ' Demo mode ends the program when the station screen closes: it runs as a program of its own.
        Dim logFile As String = Path.Combine(AppDir, "PDA.log")
        Using p As Process = Process.Start(New ProcessStartInfo("mono", "ZenvaVio.exe") With {.WorkingDirectory = AppDir, .UseShellExecute = False})
            ' The separate process is watched through its log: up to 60 s for a query on
            ' stationen, which shows it got past the PIN login.
            Dim loggedIn As Boolean = WaitFor(Function() File.Exists(logFile) AndAlso File.ReadAllText(logFile).Contains("FROM stationen"), 60)
            ' Killed before the assertion, so a failed wait does not leave the process running.
            p.Kill()
            Assert.True(loggedIn)
        End Using
        Dim log As String = File.ReadAllText(logFile)
        Assert.Contains("Demo-Version", log)
        Assert.Contains("WHERE PIN = '1'", log)
        File.Delete(Path.Combine(AppDir, "pvgkmobile.liz"))
    End Sub

    <Fact>
    Public Sub ProgramSqlRunsAsSqlServerCeReadsIt()
        FreshFolder(Konfig(13999))
        RunProgram(Sub(main)
                       ' IDENTITY column of a table the program creates.
                       Dim ids = DB.ExecSQL("SELECT ID FROM DBupdate ORDER BY ID").Rows.Cast(Of DataRow).Select(Function(r) CLng(r(0))).ToArray()
                       ' Distinct IDs show the IDENTITY column gave each row its own value.
                       Assert.Equal(ids.Distinct().Count(), ids.Length)
                       ' Text compares without case.
                       DB.ExecSQLNonQuery("INSERT INTO personal (ID, Name, PIN) VALUES (5, 'Müller', '5')")
                       ' The upper-case name finds the row stored in mixed case, umlaut included.
                       Assert.Equal(1, DB.ExecSQL("SELECT ID FROM personal WHERE Name = 'MÜLLER'").Rows.Count)
                       ' Datediff(mi, ...) over a date as DBDatum() writes it, without zero padding.
                       DB.ExecSQLNonQuery("INSERT INTO bestellung (PLU, Name, Anzahl, Datum) VALUES ('1', 'x', 1, '2026-1-5 9:3:7')")
                       ' Seconds are dropped from the start because a minute difference counts
                       ' minute boundaries crossed; the range allows one minute of slack between
                       ' computing Now and running the query.
                       Dim expected As Long = DateDiff(DateInterval.Minute, New Date(2026, 1, 5, 9, 3, 0), Now)
                       Assert.InRange(CLng(DB.ExecSQL("SELECT Datediff(mi, Datum, GETDATE()) AS Diff FROM bestellung").Rows(0)(0)), expected - 1, expected)
                       ' One connection shared by the UI thread and a worker.
                       Dim worker As New Threading.Thread(Sub()
                                                              For i As Integer = 1 To 100
                                                                  DB.ExecSQLNonQuery("INSERT INTO TextButton (KurzText, LangText) VALUES ('w', 'worker')")
                                                              Next
                                                          End Sub)
                       ' The worker inserts while the UI loop inserts and counts on the same DB
                       ' object, so statements from both threads interleave.
                       worker.Start()
                       For i As Integer = 1 To 100
                           DB.ExecSQLNonQuery("INSERT INTO TextButton (KurzText, LangText) VALUES ('u', 'ui')")
                           DB.ExecSQL("SELECT COUNT(*) FROM TextButton")
                       Next
                       ' After Join each side must count exactly 100 rows, so no statement was
                       ' lost or run twice.
                       worker.Join()
                       ' Each statement runs once, whichever thread gives it.
                       Assert.Equal({100L, 100L}, {"ui", "worker"}.Select(Function(x) CLng(DB.ExecSQL("SELECT COUNT(*) FROM TextButton WHERE LangText = '" & x & "'").Rows(0)(0))))
                   End Sub)
        ' The log of the whole run may hold no error marker from any of these statements.
        Assert.DoesNotContain("F E H L E R", File.ReadAllText(Path.Combine(AppDir, "PDA.log")))
    End Sub
End Class
