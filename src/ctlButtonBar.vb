''' <summary>
''' Raises one Button_Click event for its three buttons, passing 1, 2 or 3 to say which was clicked.
''' ButtonTexte assigns the first three array elements to the captions in order. An array shorter
''' than three raises an error that is shown in a message box, and captions already assigned stay
''' changed.
''' </summary>
Public Class ctlButtonBar


    Public Event Button_Click(ByVal Index As Integer)
    Public WriteOnly Property ButtonTexte() As String()
        Set(ByVal Value As String())
            Try
                Button1.Text = Value(0)
                Button2.Text = Value(1)
                Button3.Text = Value(2)
            Catch ex As Exception
                MsgBox("Textzuweisungen fehlerhaft " & ex.Message)
            End Try
        End Set
    End Property

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        RaiseEvent Button_Click(1)
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        RaiseEvent Button_Click(2)
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        RaiseEvent Button_Click(3)
    End Sub
End Class
