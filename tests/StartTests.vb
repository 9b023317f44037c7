Public Class StartTests
    <Fact>
    Public Sub StartWritesLogReadsSettingsAndReachesPinScreen()
        FreshFolder(Konfig(13999))
        RunProgram(Sub(main)
                       Assert.Equal("127.0.0.1", Server.Name)
                       Assert.Equal(13999, Server.Port)
                       Assert.True(main.Visible)
                   End Sub)
        Assert.Contains("Umgebungsvariablen", File.ReadAllText(Path.Combine(AppDir, "PDA.log")))
    End Sub
End Class

Public Class KonfigTests
    <Fact>
    Public Sub SettingsEnteredAtFirstStartAreKeptForTheNextStart()
        FreshFolder()
        ' The first start finds no settings, so the question about assigning the server is
        ' answered OK, which leads to frmKonfig.
        OnForm(Function(f) AnswerMessage(f, "Gastrokassen-Server zuordnen", DialogResult.OK))
        OnForm(Function(f)
                   If Not TypeOf f Is frmKonfig Then Return False
                   Dim k As frmKonfig = CType(f, frmKonfig)
                   k.txtServer.Text = "127.0.0.2"
                   k.txtPort.Text = "14000"
                   k.txtWLAN.Text = "Saal"
                   k.cmdOK.PerformClick()
                   Return True
               End Function)
        RunProgram()
        ' The first run writes the entered server into KonfigPDA.ini.
        Assert.Contains("SERVER{#}127.0.0.2{#}", File.ReadAllText(Path.Combine(AppDir, "KonfigPDA.ini")))
        RunProgram(Sub(main)
                       WhileShown(Of frmKonfig)(Sub() Tap(main.pBMenue),
                                                Sub(k)
                                                    Assert.Equal({"127.0.0.2", "14000", "Saal"}, {k.txtServer.Text, k.txtPort.Text, k.txtWLAN.Text})
                                                    k.txtPort.Text = "15000"
                                                    ' Cancel discards the edited port 15000, so the port
                                                    ' read at start, 14000, stays in effect.
                                                    k.cmdCancel.PerformClick()
                                                End Sub)
                       Assert.Equal(14000, Server.Port)
                   End Sub)
    End Sub
End Class
