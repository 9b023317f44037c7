''' <summary>
''' Settings dialog: the PDA server's address and port and the name of the WLAN network. OK stores
''' them in KonfigPDA.ini through SaveKonfig; Abbrechen changes nothing.
''' </summary>
Public Class frmKonfig

    Private Sub frmKonfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtServer.Text = Server.Name
        txtPort.Text = CStr(Server.Port)
        txtWLAN.Text = WLAN.WLANName
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Not IPAddress.TryParse(txtServer.Text.Trim, Nothing) OrElse Not IsNumeric(txtPort.Text) Then
            MsgBox("Bitte eine IP-Adresse und eine Port-Nummer eingeben.", MsgBoxStyle.Exclamation, MsgSys)
            Exit Sub
        End If
        Server.Name = txtServer.Text.Trim
        Server.Port = CInt(txtPort.Text)
        WLAN.WLANName = txtWLAN.Text.Trim
        SaveKonfig()
        DialogResult = DialogResult.OK
    End Sub

End Class
