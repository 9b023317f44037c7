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
