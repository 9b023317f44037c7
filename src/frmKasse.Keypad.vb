' Builds the order-entry form's layout in the constructor and handles the on-screen numeric
' keypad. The constructor loads the configuration and sizes rows and fonts from the main form's
' height. It starts a background preload and shows or hides the menu and shortcut tabs according
' to the WLAN settings. It also fills those tabs, rebuilds the order list columns and subscribes
' to events from fStation.clslb. Keypad buttons route through NumberClick, which writes either to
' the PLU field or to the guest field depending on bNoGastClick. A "*" in the PLU field turns the
' digits typed so far into the quantity, and Enter submits through SaveOrder.
#Region " Imports "

Imports System.Math

Imports System.Net.Sockets
Imports System.Data.SqlServerCe
Imports OpenNETCF.ComponentModel

Imports ZenvaVio.GlobaleVars
Imports ZenvaVio.GlobaleEnums

#End Region

Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form

#Region " Variables Declarations "

    Private szInMess As String = ""
    Private _IDOkay As Long = 0

    Private bTabRefresh As Boolean = False
    ''' <summary>
    ''' Defaults to True, so keypad digits go to txtPLU rather than txtGuest until this flag is
    ''' cleared.
    ''' </summary>
    Private bNoGastClick As Boolean = True

    Private nServerOrderStatus As Integer = 0
    Private nWithOutServerID As Integer = 0

    Private bCalculate As Boolean = False
    Private bRechteSperreTischZugriff As Boolean = False
    ''' <summary>
    ''' Field initializers run before the constructor body, so these use the form's height before
    ''' InitializeComponent; the constructor later reassigns nX, but nZ keeps this value.
    ''' </summary>
    Private nX As Integer = Me.Height - 6
    Private nZ As Integer = Me.Height - 3

    Private nHeightShortCutArtikel As Integer = 69

    Private nKorrektHeightLvwOrder As Long = 0
    Private nKorrektTopGastPanel As Single = 0
    Private bChangedBeilagen As Boolean = False
    Private bChangedOptionen As Boolean = False

    Private cShortCutOrders As New Collection
    Private cListViewItems As New Collection
    ''' <summary>
    ''' Converting the Integer count to Short throws an OverflowException above 32767 items under
    ''' VB's default overflow checking.
    ''' </summary>
    Public ReadOnly Property OffeneBestellungen() As Short
        Get
            Return CType(lvwOrder.Items.Count, Short)
        End Get
    End Property

    Private bNoReload As Boolean = False
    Private bReloadWorking As Boolean = False
    Private nCountServerOrders As Integer = 0
    Private nCountNewOrders As Integer = 0
    Private nCountNoSend As Integer = 0

#End Region


    ' --- Load Speisekarten und Datenbindung BELTAREX-CE 3.6 ---
    Dim dtB As New DataTable
    Dim dtBB As New DataTable
    Dim szSQl As String = ""
#Region " Variables "

    ''' <summary>
    ''' Eight column x-positions spaced 80 apart and eight row y-positions spaced 74 apart; the
    ''' constructor may overwrite _GY with evenly spaced rows.
    ''' </summary>
    Private _AX() As Single = {2, 82, 162, 242, 322, 402, 482, 562}
    Private _GY() As Single = {2, 76, 150, 224, 298, 372, 446, 520}
    Private szSortArtikel() As String = {"PLU ASC", "PLU DESC", "Name ASC", "Name DESC"}
    ''' <summary>
    ''' A VB upper bound of 31 gives 32 elements, indices 0 to 31.
    ''' </summary>
    Private Artikel(31) As ShortCut

#End Region

#Region " Controls "
    Private lblPage As New Label
    Private lGroup As New Label
#End Region

#Region " Properties "
    Private colorGuest As Color = Color.FromArgb(239, 229, 206)
    Private colorTasten As Color = Color.FromArgb(201, 227, 233)

#End Region

#Region " Event Declarations "

#End Region

#Region " Constructor "
    Private colorNormal As Color = Color.FromArgb(255, 255, 255)
    Private colorWait As Color = Color.FromArgb(255, 255, 189)
    Private SelOrder As New clsOrder

    Private nW(3) As Integer


    ''' <summary>
    ''' Steps run in order, and any exception skips the rest of the setup; it is logged in Catch,
    ''' and Finally always logs the elapsed time.
    ''' </summary>
    Public Sub New()
        Dim oStoppuhr As New OpenNETCF.Diagnostics.Stopwatch
        Dim nWL As WLANControl
        Dim f As Font
        Dim i As Integer
        Dim nHeight As Integer
        Dim tp As TabControl.TabPageCollection

        Try
            '  This call is required by the Windows Form Designer. 
            InitializeComponent()

            ' The stopwatch starts after InitializeComponent, so the logged time excludes designer
            ' setup.
            oStoppuhr.Start()
            If bShowAllMemoryTests Then GlobaleVars.MemoryTest(True, "KASSE.NEW")

            GlobaleVars.LoadKonfig()

            If frmMain.Height > 660 Then
                bCalculate = True
            End If

            TabControl1.Height = Me.Height - 30

            ' When bCalculate is set, _GY is replaced by eight equal rows; for example, nX = 600
            ' gives nHeight = 75 and rows at 2, 77, 152 … 527.
            nHeight = CInt(nX / 8)
            For i = 0 To 7
                If bCalculate Then
                    _GY(i) = 2 + nHeight * i
                End If
            Next
            nX = Me.Height - 6

            ' The worker must be initialized before RunWorkerAsync; the preload then runs in the
            ' background while the constructor continues.
            Me.InitBWPreLoad()
            bwPreLoad.RunWorkerAsync()

            frmBO = New frmKasseBeilagen
            AddHandler frmBO.ChangedBeilagen, AddressOf Me.ChangedBeilagen

            ' --- Controls initialisieren ---
            nWL = GlobaleVars.WLAN

            ' A size of 0 means unset, so a default is chosen: 8 when _nF is 2, otherwise 10,
            ' raised to 11 on a main form taller than 660.
            If nWL.ListFontSize = 0 Then
                If _nF = 2 Then
                    nWL.ListFontSize = 8
                Else
                    nWL.ListFontSize = 10
                    If frmMain.Height > 660 Then nWL.ListFontSize = 11
                End If
            End If

            If nWL.TabFontSize = 0 Then
                If _nF = 2 Then
                    nWL.TabFontSize = 9
                Else
                    nWL.TabFontSize = 11
                    If frmMain.Height > 660 Then nWL.TabFontSize = 13
                End If
            End If

            f = New Font("Tahoma", nWL.ListFontSize, FontStyle.Regular)
            lvwOrder.Font = f
            If nWL.ShowKarte Then
                GEGruppe.Font = f
                GEGericht.Font = f
            End If

            With TabControl1
                tp = .TabPages
                ' The Contains checks keep a tab from being added twice or removed when absent, so
                ' the result matches the flags whatever the designer left.
                If GlobaleVars.WLAN.ShowKarte Then
                    If Not tp.Contains(Me.Karte) Then tp.Add(Me.Karte)
                Else
                    If tp.Contains(Me.Karte) Then tp.RemoveAt(tp.IndexOf(Me.Karte))
                End If
                If GlobaleVars.WLAN.ShowShortCut Then
                    If Not tp.Contains(Me.ShortCuts) Then tp.Add(Me.ShortCuts)
                Else
                    If tp.Contains(Me.ShortCuts) Then tp.RemoveAt(tp.IndexOf(Me.ShortCuts))
                End If
                tp = Nothing

                .Font = New Font("Tahoma", GlobaleVars.WLAN.TabFontSize, FontStyle.Regular)
                .Top = 0
                .Height = Me.Height - 30

                ' Above size 10 a caption longer than 7 characters is cut to 7 plus "..".
                ' "Speisekarte" becomes "Speisek.." and "Karte" stays "Karte".
                If GlobaleVars.WLAN.TabFontSize > 10 Then
                    Dim tpNextPage As TabPage
                    For Each tpNextPage In .TabPages
                        tpNextPage.Top = 0
                        If Len(tpNextPage.Text) > 7 Then tpNextPage.Text = Strings.Left(tpNextPage.Text, 7) & ".."
                        tpNextPage.Height = .Height
                    Next
                End If

                CountPanel.BringToFront()
            End With

            nWL = Nothing

            ' --- Farben und Bilder initalisieren ---
            cmdSet.BackColor = colorGuest
            cmdOther.BackColor = colorGuest

            KassePanel.BackColor = Color.FromArgb(75, 91, 151)
            pBClose.Image = My.Resources.cmdClose
            With pExtraButton
                .Top = 0
                .Height = (lvwOrder.Height)
                Protokoll("NEW ausgelöst => ExtraButton-H.: " & pExtraButton.Height, False, 0)
            End With

            lblTisch.Text = (g_Kasse.Tisch)
            Application.DoEvents()


            ' The page and group counters are reset before loading, because LoadShortCuts reads
            ' GroupIndex and nShortCutPageNumber; the labels then show 1-based numbers, so page 0
            ' displays "1".
            If GlobaleVars.WLAN.ShowShortCut Then

                ShortCuts.Height = (nZ)
                pGroups.Height = nZ
                cmdPageGroups.Height = nZ
                pcmdArtikel.Height = nZ
                pcmdPage.Height = nZ
                ' nX is recomputed for the menu lists; for example, nZ = 300 and _nF = 2 give (300
                ' - 6) * 2 = 588. Without the shortcut tab, nX keeps the value set earlier.
                nX = (nZ - 6) * _nF

                nShortCutPageNumber = 0
                nGroupPageNumber = 0
                GroupIndex = 0

                LoadShortCutsGroup()
                LoadShortCutsButton()
                LoadPfeile()
                LoadGruppen(0)
                LoadShortCuts(GroupIndex, nShortCutPageNumber)

                With lblPage
                    .Text = (CType((nShortCutPageNumber + 1), String))
                    .Refresh()
                End With
                With lGroup
                    .ForeColor = Color.Black
                    .Text = nGroupPageNumber + 1
                    .Refresh()
                End With

            End If



            If GlobaleVars.WLAN.ShowKarte Then

                Karte.Height = nZ - 2

                GEGericht.Height = nX
                GEGruppe.Height = nX

                Splitter.Height = nZ
                Splitter.BackColor = KassePanel.BackColor

                Call Datenbindung_Speisekarte()
            End If

            ' The columns are rebuilt from scratch; "Beilage" gets width 0, so it stays in the
            ' list as a fourth column without being visible.
            With lvwOrder.Columns
                .Clear()
                .Add("", 16, HorizontalAlignment.Right)
                .Add("Gericht", nW(0), HorizontalAlignment.Left)
                .Add("Preis", nW(1), HorizontalAlignment.Right)
                .Add("Beilage", 0, HorizontalAlignment.Center)
            End With

            ' Any earlier frmKO is disposed before a new one replaces it, so two option forms
            ' never coexist through this variable.
            If Not (frmKO Is Nothing) Then
                frmKO.Dispose()
                frmKO = Nothing
            End If
            frmKO = New frmKasseOptionen()

            If fStation Is Nothing Then Protokoll(Space(50) & "FSTATION is NOTHING", False, 0)
            If fStation.clslb Is Nothing Then Protokoll(Space(50) & "CLSLB is NOTHING", False, 0)

            ' These handlers are added on every construction of this form, so each instance
            ' receives clslb's status and completion events.
            AddHandler fStation.clslb.WorkingStatus, AddressOf Me.ServerOrdersWorkingsStatus
            AddHandler fStation.clslb.Complete, AddressOf Me.ServerOrdersComplete

        Catch ex As Exception
            Protokoll("KASSE.New " & ex.Message, True, 0)
        Finally
            ' Space(150) only indents the log line so the timing entry stands out.
            Protokoll(Space(150) & " # # #    New frmKasse nach  " & oStoppuhr.ElapsedMilliseconds & "  ms beendet", False, 0)
            oStoppuhr.Stop()
            oStoppuhr = Nothing
        End Try

    End Sub

#End Region

#Region " Windows Forms Designer generated code "

#End Region

#Region " OneClick "

#End Region

#Region " Eingabefeld Panel "
    Private Sub cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click
        NumberClick("1")
    End Sub
    Private Sub cmd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2.Click
        NumberClick("2")
    End Sub

    Private Sub cmd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd3.Click
        NumberClick("3")
    End Sub

    Private Sub cmd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4.Click
        NumberClick("4")
    End Sub

    Private Sub cmd5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd5.Click
        NumberClick("5")
    End Sub
    Private Sub cmd6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd6.Click
        NumberClick("6")
    End Sub

    Private Sub cmd7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd7.Click
        NumberClick("7")
    End Sub
    Private Sub cmd8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd8.Click
        NumberClick("8")
    End Sub
    Private Sub cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd9.Click
        NumberClick("9")
    End Sub


    Private Sub cmd0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd0.Click
        NumberClick("0")
    End Sub
    ''' <summary>
    ''' An empty string means Clear. In PLU mode it empties txtPLU first, and txtAnzahl only once
    ''' txtPLU is already empty; for example, PLU "12" with quantity "3" needs two presses to clear
    ''' both. Any other string is appended to the active field.
    ''' </summary>
    Private Sub NumberClick(ByVal szZahl As String)
        If Len(szZahl) = 0 Then
            If bNoGastClick Then
                If txtPLU.Text = "" Then
                    txtAnzahl.Text = ""
                Else
                    txtPLU.Text = ""
                End If
            Else
                txtGuest.Text = ""
            End If
        Else
            If bNoGastClick Then txtPLU.Text &= szZahl Else txtGuest.Text &= szZahl
        End If
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        NumberClick("")
    End Sub

    ''' <summary>
    ''' Plus, minus, multiply and comma always edit txtPLU, even while bNoGastClick routes digits to
    ''' the guest field.
    ''' </summary>
    Private Sub cmdPlus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlus.Click
        txtPLU.Text &= "+"
    End Sub

    Private Sub cmdMinus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMinus.Click
        ' Minus is put in front of the current text, not appended.
        txtPLU.Text = "-" & txtPLU.Text
    End Sub
    Private Sub cmdMal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMal.Click
        ' Appending "*" fires TextChanged, which moves the text into txtAnzahl and empties txtPLU,
        ' so SelectAll then acts on an empty field; for example, "3" becomes quantity "3".
        txtPLU.Text &= "*"
        txtPLU.SelectAll()
    End Sub
    Private Sub cmdKomma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKomma.Click
        txtPLU.Text &= ","
        txtPLU.SelectAll()
    End Sub

    Private Sub txtPLU_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPLU.TextChanged
        ' falls man sowas eingibt "123*"
        If InStr(1, txtPLU.Text, "*") > 0 Then
            ' Replace strips every "*", not only the last one. Clearing txtPLU raises TextChanged
            ' again, but the empty text has no "*", so it does not loop.
            txtAnzahl.Text = Replace(txtPLU.Text, "*", "") : txtPLU.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Resets both input fields and restores the default cursor once an entry is finished.
    ''' </summary>
    Private Sub EingabeExit()
        txtAnzahl.Text = ""
        txtPLU.Text = ""
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub cmdEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnter.Click
        ' A PLU field that is empty or holds only spaces is ignored, so nothing is saved.
        If Len(txtPLU.Text.Trim) = 0 Then Exit Sub
        SaveOrder("", 1)
    End Sub



#End Region

End Class
