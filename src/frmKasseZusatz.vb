' A dialog for writing an extra text for an order item, either by typing or by tapping short-text
' buttons that each append their long text. The short texts are read from the TextButton table
' only while the shared collection cKurzTexte is Nothing. They are shown nine at a time in a 3x3
' grid and paged by two arrow controls. The caller sets WLANokay, PrintStatus and ArtikelOption
' before showing the form and reads ZText, BonNoPrint and NextOrder after it closes.
Option Explicit On 
Option Strict On

Imports System.Data
Imports System.Data.SqlServerCe

Public Class frmKasseZusatz
    Inherits System.Windows.Forms.Form
    ' #########################################
    ' Hiermit können "Ankreuz" Texte an den 
    ' Drucker geschickt werden
    ' #########################################

    ' gibt im Text an bzgl. der Eingabe von Zuzusätzlichen Texten beim Essen. (zB Extra Salat)
#Region "MEINE VARIABLEN"
    Private Const _cZ As String = "ZusatzTexte"

    ''' <summary>
    ''' Declared with upper bound 9, but only indices 1 to 9 are filled, so index 0 stays Nothing; a
    ''' button's grid position follows from its index.
    ''' </summary>
    Private cmdTxt(9) As Button ' Enthält den Text NAmen der 9 Texte auf dem Formular
    ''' <summary>
    ''' Hold the 1-based collection positions of the first and last text currently shown;
    ''' UpDownClick derives the next page from them, and LoadButton overwrites both on every page
    ''' load.
    ''' </summary>
    Private nMinButtonNr As Integer = 1 ' gibt an welche Texte aus der Liste der Gesamttexte auf dem Bildschirm angzeigt werden.
    Private nMaxButtonNr As Integer = 8
    ''' <summary>
    ''' Load resets this to False, and only cmdNoPrint sets it; bSendNextOrder is not reset in Load.
    ''' </summary>
    Private bNoPrint As Boolean = False
    Private bSendNextOrder As Boolean = False
    ''' <summary>
    ''' Read only in Load, so WLANokay, PrintStatus and ArtikelOption take effect only if set before
    ''' the form is shown.
    ''' </summary>
    Private bWLANokay As Boolean = False
    Private bPrintStatus As Boolean = False
    Private strArtikelOption As String = ""
#End Region

#Region "EIGENSCHAFTEN"
    ''' <summary>
    ''' Lets the caller preset the text and read the finished text back after the dialog closes.
    ''' </summary>
    Public Property ZText() As String
        Get
            Return txtZusatz.Text
        End Get
        Set(ByVal Value As String)
            txtZusatz.Text = Value
        End Set
    End Property

    Public ReadOnly Property BonNoPrint() As Boolean
        Get
            Return bNoPrint
        End Get
    End Property

    Public ReadOnly Property NextOrder() As Boolean
        Get
            Return bSendNextOrder
        End Get
    End Property

    Public WriteOnly Property WLANokay() As Boolean
        Set(ByVal Value As Boolean)
            bWLANokay = Value
        End Set
    End Property

    Public WriteOnly Property PrintStatus() As Boolean
        Set(ByVal Value As Boolean)
            bPrintStatus = Value
        End Set
    End Property

    Public WriteOnly Property ArtikelOption() As String
        Set(ByVal value As String)
            strArtikelOption = value
        End Set
    End Property

#End Region


#Region "MEINE EVENTS"
    Private Sub frmKasseZusatz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myFont As Font
        Dim i As Int16
        Dim y As Single
        Dim x As Single
        ' Row and column positions in unscaled pixels, with index 0 unused; each is divided by
        ' _nF. For example, at _nF = 1 button 5 sits at left 156, top 432; at _nF = 2 it sits at
        ' 78, 216 and measures 60 by 30.
        Dim zeile() As Single = {0, 360, 432, 504}
        Dim spalte() As Single = {0, 24, 156, 288}

        myFont = New Font("Tahoma", 8, FontStyle.Regular)
        Try
            KonfigPanel.BackColor = Color.FromArgb(75, 91, 151)
            bNoPrint = False
            pBClose.Image = My.Resources.cmdClose_Text
            pBDelete.Image = My.Resources.DELETE2
            pBSIP.Image = My.Resources.cmdSIP

            nMinButtonNr = 1
            nMaxButtonNr = nMinButtonNr + 8

            Me.SuspendLayout()
            For i = 1 To 9 'Buttons  erzeugen und anordnen
                cmdTxt(i) = New Button()
                With cmdTxt(i)
                    .Width = CInt((120 / GlobaleVars._nF))
                    .Height = CInt((60 / GlobaleVars._nF))
                    .BackColor = Color.FromArgb(231, 227, 214)
                    .Font = myFont
                    ' Reihenfolge so:
                    'cmdF1  cmdF2   cmdF3
                    'cmdF4  cmdF5   cmdF6
                    'cmdF7  cmdF8   cmdF9
                    Select Case i
                        Case 1, 2, 3
                            y = zeile(1) / GlobaleVars._nF
                        Case 4, 5, 6
                            y = zeile(2) / GlobaleVars._nF
                        Case 7, 8, 9
                            y = zeile(3) / GlobaleVars._nF
                    End Select

                    Select Case i
                        Case 1, 4, 7
                            x = spalte(1) / GlobaleVars._nF
                        Case 2, 5, 8
                            x = spalte(2) / GlobaleVars._nF
                        Case 3, 6, 9
                            x = spalte(3) / GlobaleVars._nF
                    End Select

                    .Top = CInt(y)
                    .Left = CInt(x)
                End With

                Me.Controls.Add(cmdTxt(i))
                AddHandler cmdTxt(i).Click, AddressOf KurzTextClick

            Next
            Me.ResumeLayout()

            ' The texts come from the database only while the collection is Nothing, so later
            ' openings reuse whatever is already in memory.
            If cKurzTexte Is Nothing Then
                cKurzTexte = New Collection
                LoadTexteFromDB()
            End If

            LoadButton(1) ' Erstes Laden aller Kurztexte als Buttons
            LoadPfeile()

            ' The next-order button appears only when the register uses sequence sending and the
            ' WLAN state passed in is true.
            cmdNext.Visible = (g_Kasse.UseSFolge And bWLANokay)
            ' While a print status is set, the text can still be built by tapping buttons but
            ' cannot be typed in.
            txtZusatz.Enabled = Not bPrintStatus
            txtOption.Text = strArtikelOption
        Catch ex As Exception
            Protokoll("ZusatzTexte " & ex.ToString, True, 0)
        End Try

    End Sub

#End Region

#Region "MEINE METHODEN"


    ' lädt und zeigt auf dem Form die Textbuttons
    ' an, die in einer Collection gespeichert sind.
    Private Sub LoadButton(ByVal nMin As Short)
        Dim KT As KurzText
        Try
            Dim nIndex As Integer
            Dim nOffset As Integer
            Dim nHigh As Integer
            Dim j As Integer

            For j = 1 To 9
                cmdTxt(j).Visible = False
            Next

            ' The window is min(nMin+8, Count). With 20 texts, nMin = 10 shows items 10 to 18, and
            ' nMin = 19 shows items 19 and 20 on buttons 1 and 2 with the rest hidden.
            nOffset = nMin - 1
            nHigh = nMin + 8
            ' With an empty collection nHigh becomes 0 and every button stays hidden.
            If cKurzTexte.Count < nHigh Then nHigh = cKurzTexte.Count
            nMinButtonNr = nMin
            nMaxButtonNr = nHigh

            For j = 1 To 9
                nIndex = j + nOffset
                If nIndex <= cKurzTexte.Count And nIndex >= 1 Then
                    With cmdTxt(j)
                        KT = CType(cKurzTexte.Item(nIndex), KurzText)
                        ' The Tag keeps the KurzText object so that KurzTextClick can reach its
                        ' long text.
                        .Tag = KT
                        .Text = KT.KTexte
                        .Visible = True
                    End With
                End If
            Next

        Catch ex As Exception
            Protokoll("! ! !  F E H L E R  frmKasseZusatz. LoadButton " & ex.Message, False, 0)
        Finally
            KT = Nothing
        End Try
    End Sub

#Region "Kopfzeile"
    Private Sub pBClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBClose.Click
        ' Turns off the soft input panel before closing so it does not stay open over the calling
        ' form.
        InputPanel.Enabled = False
        ' The caller therefore cannot tell a cancel from a confirm by the result; it must read
        ' ZText and the flag properties instead.
        Me.DialogResult = Windows.Forms.DialogResult.OK ' Rückgabe wenn immer OK
        Me.Close()
    End Sub

    Private Sub pBSIP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBSIP.Click
        InputPanel.Enabled = Not InputPanel.Enabled
    End Sub

    Private Sub pBDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBDelete.Click
        txtZusatz.Text = ""
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the two arrow controls inside pScroll; UpDownClick tells them apart only by the
    ''' Name given here.
    ''' </summary>
    Private Sub LoadPfeile()
        Dim pUp As Pfeil
        Dim pDown As Pfeil

        Try
            pScroll.SuspendLayout()
            pScroll.Controls.Clear()
            pUp = New Pfeil
            With pUp
                .Name = "UP"
                .Left = 2
                .Top = 3
                .Kurve = PfeilUpPoints
                .Height = 80
                .Width = 40
            End With
            pScroll.Controls.Add(pUp)
            AddHandler pUp.Click, AddressOf UpDownClick

            pDown = New Pfeil
            With pDown
                .Name = "Down"
                .Left = 2
                ' Measured from the panel's height so the down arrow stays at the bottom whatever
                ' size pScroll has.
                .Top = pScroll.Height - 63
                .Kurve = PfeilDownPoints
                .Height = 80
                .Width = 40
            End With
            pScroll.Controls.Add(pDown)
            AddHandler pDown.Click, AddressOf UpDownClick
        Catch ex As Exception
            Protokoll(" ! ! ! F E H L E R  beim Laden der Pfeiltasten " & ex.ToString, False, 0)
        Finally
            pScroll.ResumeLayout()
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub UpDownClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nNewMin As Long
        Try
            ' Only the exact name "UP" pages backward; any other sender is treated as the down
            ' arrow.
            If CType(sender, Control).Name = "UP" Then
                ' Going up steps back a page of 9 and stops at 1, so from 10 the page starts at 1.
                nNewMin = nMinButtonNr - 9
                If nNewMin < 1 Then nNewMin = 1
                LoadButton(CShort(nNewMin))
            Else
                ' Down starts after the last shown item. With 20 texts on page 10 to 18 this gives
                ' 19, but from page 19 to 20 it gives 21, which exceeds Count, so the same page is
                ' reloaded.
                nNewMin = nMaxButtonNr + 1
                If nNewMin > cKurzTexte.Count Then
                    nNewMin = nMinButtonNr
                End If
                LoadButton(CShort(nNewMin))
            End If
        Catch ex As Exception
            Protokoll(ex.Message, False, 0)
        End Try
    End Sub

    Private Sub LoadTexteFromDB()
        Dim dTable As New DataTable
        Dim DRow As DataRow
        Dim KT As KurzText
        Try
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            ' Column 0 becomes the button caption, column 1 the text that is appended, and column
            ' 2 the ID; ORDER BY ID fixes the order in which the texts are paged.
            dTable = DB.ExecSQL("SELECT KurzText, LangText, ID FROM TextButton ORDER BY ID;", "ZusatzTexte.LoadKurzTexteFromDB  ")
            For Each DRow In dTable.Rows
                KT = New KurzText
                KT.ID = CType(DRow(2), Long)
                KT.KTexte = DRow.Item(0).ToString
                KT.LTexte = DRow.Item(1).ToString
                cKurzTexte.Add(KT)
            Next
        Catch ex As Exception
            Protokoll("ZusatzTexte .LoadKurzTexteFromDB " & ex.Message, True, 0)
        Finally
            dTable = Nothing
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub KurzTextClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim KT As KurzText
        KT = CType(CType(sender, Button).Tag, KurzText)
        ' Each tap appends a space and then the long text, so "Pizza" plus "Extra Salat" gives
        ' "Pizza Extra Salat". On an empty box the result starts with a space.
        txtZusatz.Text &= " " & KT.LTexte
    End Sub

    Private Sub cmdNoPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNoPrint.Click
        ' Only sets the flag and leaves the form open; the caller reads it through BonNoPrint
        ' after closing.
        bNoPrint = True
    End Sub

    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' Like cmdNoPrint, this only records the choice for NextOrder and does not close the
        ' dialog.
        bSendNextOrder = True
    End Sub

#End Region

End Class
