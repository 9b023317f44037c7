' Warns about orders with IsSending = 2 that were recorded more than g_Kasse.OOInterval minutes
' ago, and lets the user view them or delete them. Loading fills the labels, the link shows the
' Details text, and the delete button removes the matching side-dish rows before their orders and
' then closes the form.
Option Explicit On
Imports System

Public Class frmOldOrders

    Private Sub frmOldOrders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try


            'Steuerelemente der Form initialisieren
            lblHead.Text = "Überfällige Bestellungen"
            pBClose.Image = My.Resources.cmdClose_Text
            StationPanel.BackColor = Color.FromArgb(75, 91, 151)

            ' This is the same interval threshold cmdDelete uses, so the message describes exactly
            ' what would be deleted.
            lblMsg.Text = "Es wurden Bestellungen gefunden, die vor mehr als " & g_Kasse.OOInterval & " Minuten erfasst und nicht zur Hauptkasse gesendet wurden."


            lblHinweis.Text = "Bitte prüfen Sie, ob diese Bestellungen eventuell aufgrund einer schlechten WLAN-Verbindung nicht gesendet werden konnten." & vbCrLf & _
                "Sollten diese Bestellungen keine Relevanz mehr haben, haben Sie hier die Möglichkeit diese Bestellungen zu löschen." & vbCrLf & _
                "Ansonsten begeben Sie sich bitte in den Bereich Ihres WLANs zum Senden dieser Bestellungen."

        Catch ex As Exception
            ' On an error only a message box appears, and the form still opens.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>The overdue orders as PruefeOldOrders lists them, shown by the details link.</summary>
    Friend Details As String = ""

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LinkLabel1.Click
        ' Details stays empty unless it is set before the form is shown.
        MsgBox(Details, MsgBoxStyle.Information, lblHead.Text)
    End Sub

    ''' <summary>Deletes the orders PruefeOldOrders found overdue, with their side dishes.</summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        ' The comparison is strict, so with OOInterval 30, an order 31 minutes old matches and one
        ' 30 minutes old does not.
        Dim wo As String = "FROM bestellung WHERE IsSending = 2 AND Datediff(mi, Datum, GETDATE()) > " & g_Kasse.OOInterval
        ' Side dishes go first because the subquery finds them through their orders, and once the
        ' orders are deleted nothing would match them.
        DB.ExecSQLNonQuery("DELETE FROM bestellungbeilagen WHERE BeilageZurOrderID IN (SELECT ID " & wo & ");", "frmOldOrders.cmdDelete")
        DB.ExecSQLNonQuery("DELETE " & wo & ";", "frmOldOrders.cmdDelete")
        Me.Close()
    End Sub

    Private Sub pBClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBClose.Click
        Me.Close()
    End Sub
End Class
