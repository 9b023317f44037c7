Option Explicit On
Imports System

Public Class frmOldOrders

    Private Sub frmOldOrders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try


            'Steuerelemente der Form initialisieren
            lblHead.Text = "Überfällige Bestellungen"
            StationPanel.BackColor = Color.FromArgb(75, 91, 151)

            ' The minute count is read from g_Kasse.OOInterval at load time.
            lblMsg.Text = "Es wurden Bestellungen gefunden, die vor mehr als " & g_Kasse.OOInterval & " Minuten erfasst und nicht zur Hauptkasse gesendet wurden."


            lblHinweis.Text = "Bitte prüfen Sie, ob diese Bestellungen eventuell aufgrund einer schlechten WLAN-Verbindung nicht gesendet werden konnten." & vbCrLf & _
                "Sollten diese Bestellungen keine Relevanz mehr haben, haben Sie hier die Möglichkeit diese Bestellungen zu löschen." & vbCrLf & _
                "Ansonsten begeben Sie sich bitte in den Bereich Ihres WLANs zum Senden dieser Bestellungen."

        Catch ex As Exception
            ' A failure while setting the texts is only shown to the user; the form still opens.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The designer turns ControlBox off, so this header image acts as the close button.
    ''' </summary>
    Private Sub pBClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBClose.Click
        Me.Close()
    End Sub
End Class
