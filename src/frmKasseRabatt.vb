''' <summary>
''' Discount keypad dialog. After OK, Preis holds the value and Art says how to read it: 1 for an
''' amount typed on the keypad (or the one set, if none was typed), 0 for a percentage taken from a
''' preset button's Tag ("10" to "50").
''' </summary>
Public Class frmKasseRabatt
    Private _Plu As String = ""
    Private _Preis As Double = 0
    Private _Art As Integer = 0

    Public WriteOnly Property Gericht() As String
        Set(ByVal value As String)
            txtGericht.Text = value
        End Set
    End Property

    Public Property Preis() As Double
        Get
            Return _Preis
        End Get
        Set(ByVal value As Double)
            _Preis = value
            ' The Double is turned into text with the current culture. Enter without a key keeps this
            ' value as the amount.
            txtPreis.Text = value
        End Set
    End Property

    Public ReadOnly Property Art() As Integer
        Get
            Return _Art
        End Get
    End Property

    Private Sub cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "1"
        ' Any keypad entry switches the result to an amount; the first one replaces the preset or
        ' percentage shown.
        _Art = 1
    End Sub
    Private Sub cmd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "2"
        _Art = 1
    End Sub
    Private Sub cmd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd3.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "3"
        _Art = 1
    End Sub
    Private Sub cmd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "4"
        _Art = 1
    End Sub
    Private Sub cmd5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd5.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "5"
        _Art = 1
    End Sub
    Private Sub cmd6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd6.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "6"
        _Art = 1
    End Sub
    Private Sub cmd7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd7.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "7"
        _Art = 1
    End Sub
    Private Sub cmd8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd8.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "8"
        _Art = 1
    End Sub
    Private Sub cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd9.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "9"
        _Art = 1
    End Sub
    Private Sub cmd0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd0.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & "0"
        _Art = 1
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        ' Tag is kept, so a percentage picked earlier still applies after Clear; without one,
        ' Preis stays as set.
        txtPreis.Text = ""
        _Art = 0
    End Sub

    Private Sub cmdKomma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKomma.Click
        txtPreis.Text = If(_Art = 1, txtPreis.Text, "") & ","
        _Art = 1
    End Sub

#Region "Prozente"
    Private Sub cmdProz1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProz1.Click
        ' Tag keeps the bare number, so the " %" added for display never reaches the conversion on
        ' Enter.
        txtPreis.Tag = cmdProz1.Tag
        txtPreis.Text = txtPreis.Tag & " %"
        _Art = 0

    End Sub

    Private Sub cmdProz2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProz2.Click
        txtPreis.Tag = cmdProz2.Tag
        txtPreis.Text = txtPreis.Tag & " %"
        _Art = 0

    End Sub

    Private Sub cmdProz3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProz3.Click
        txtPreis.Tag = cmdProz3.Tag
        txtPreis.Text = txtPreis.Tag & " %"
        _Art = 0

    End Sub

    Private Sub cmdProz4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProz4.Click
        txtPreis.Tag = cmdProz4.Tag
        txtPreis.Text = txtPreis.Tag & " %"
        _Art = 0

    End Sub

    Private Sub cmdProz5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProz5.Click
        txtPreis.Tag = cmdProz5.Tag
        txtPreis.Text = txtPreis.Tag & " %"
        _Art = 0

    End Sub
#End Region

    Private Sub frmKasseRabatt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        KassePanel.BackColor = System.Drawing.Color.FromArgb(75, 91, 151)
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        If _Art = 1 AndAlso IsNumeric(txtPreis.Text) Then ' Preis
            ' Implicit conversion uses the current culture, so the comma key only gives a decimal
            ' separator where that culture uses a comma. Text that is no number (a comma typed
            ' twice) counts as no amount typed.
            _Preis = txtPreis.Text
        ElseIf txtPreis.Tag IsNot Nothing Then
            _Preis = txtPreis.Tag
        Else
            ' No percentage and no amount typed: Preis stays as set.
            _Art = 1
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub pBClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
