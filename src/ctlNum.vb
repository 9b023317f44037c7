''' <summary>
''' A numeric keypad user control. The digit buttons append characters to txtNum, the clear button
''' empties it, and Enter validates the text. After validating, Enter passes the number to the host
''' through InputClose and then hides the control. Cancel only hides the control and leaves any
''' typed text in place. InputNum reads and writes the same text box, so the host can preset or read
''' the value directly.
''' </summary>
Public Class ctlNum

    Public Event InputClose(ByVal nInput As Integer)

    Public Property InputNum() As Integer
        Get
            Return CInt(txtNum.Text)
        End Get
        Set(ByVal Value As Integer)
            txtNum.Text = Value
        End Set
    End Property

  
    ''' <summary>
    ''' Passes focus on to the text box so that keyboard input goes straight into txtNum.
    ''' </summary>
    Private Sub ctlNum_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        txtNum.Focus()
    End Sub

    Private Sub cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click
        Call NumberClick("1")
    End Sub

    Private Sub cmd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2.Click
        Call NumberClick("2")
    End Sub

    Private Sub cmd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd3.Click
        Call NumberClick("3")
    End Sub

    Private Sub cmd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4.Click
        Call NumberClick("4")
    End Sub

    Private Sub cmd5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd5.Click
        Call NumberClick("5")
    End Sub

    Private Sub cmd6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd6.Click
        Call NumberClick("6")
    End Sub

    Private Sub cmd7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd7.Click
        Call NumberClick("7")
    End Sub

    Private Sub cmd8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd8.Click
        Call NumberClick("8")
    End Sub

    Private Sub cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd9.Click
        Call NumberClick("9")
    End Sub

    Private Sub cmd0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd0.Click
        Call NumberClick("0")
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Call NumberClick("")
    End Sub
    ''' <summary>
    ''' An empty argument means clear: it wipes the text and refocuses the box. Any other string is
    ''' appended, so pressing 4 then 2 gives "42".
    ''' </summary>
    Private Sub NumberClick(ByVal szZahl As String)
        With txtNum
            If Len(szZahl) = 0 Then
                .Text = ""
                .Focus()
            Else
                .Text = .Text + szZahl
            End If
        End With
    End Sub
 
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        CountPanel.BackColor = Me.BackColor

        txtNum.Text = ""

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Visible = False
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        ' IsNumeric is False for empty or non-numeric text, which is replaced by "1", so pressing
        ' Enter with nothing typed reports 1.
        If Not IsNumeric(txtNum.Text) Then
            txtNum.Text = "1"
        ElseIf Len(txtNum.Text) > 3 Then
            MsgBox("Es sind maximal 999 Gäste möglich.", MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "Systemmeldung GKMobil")
            txtNum.Text = Mid(txtNum.Text, 1, 3)
            txtNum.Focus()
            Return
        End If
        ' The event is raised before the text is cleared, so InputClose handlers that read
        ' InputNum still see the entered value.
        RaiseEvent InputClose(CInt(txtNum.Text))
        txtNum.Text = ""
        Me.Visible = False
    End Sub
End Class
