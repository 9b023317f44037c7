''' <summary>
''' Shows load progress as a form. Setting Fortschritt stores the value, copies it to the progress
''' bar and repaints the bar at once. A value above 60 also switches the label to a please-wait
''' text. On load the form resets the bar and sets the title. It tries one image and logs any
''' failure, then shows a second image and pauses the thread for 250 milliseconds.
''' </summary>
Public Class frmWait

    Dim _Fortschritt As Integer = 0

    Public Property Fortschritt() As Integer
        Get
            Return _Fortschritt
        End Get
        Set(ByVal Value As Integer)
            _Fortschritt = Value
            If _Fortschritt > 60 Then
                lStart.Text = "Die Daten werden geladen, bitte gedulden Sie sich noch einen Moment ..."
            End If
            pBar.Value = _Fortschritt
            pBar.Refresh()
        End Set
    End Property

    Private Sub frmWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTitel.Text = "Lanterix Gastrokasse Mobil"
        pBar.Value = 0
        Try
            picB.Image = My.Resources.wlan_on_1
        Catch ex As Exception
            Protokoll(" ! ! !  F E H L E R:  frmWait_Load " & ex.Message, False, 0)
        End Try

        picB.Image = My.Resources.pda_write
        System.Threading.Thread.Sleep(250)
    End Sub
End Class
