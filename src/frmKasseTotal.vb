' Manages the bill for one table. Order lines are moved between an open-order list (InRechnung =
' 0, lvwBestellung) and a bill list (InRechnung = 1, lvwAbrechnung) in the local Bestellung table,
' and then the bill is settled. Load lays out the columns and sets the starting InRechnung flags.
' Activated fills both lists through LoadBestellung and LoadRechnung, which add rows via FillView.
' Billing runs from a billing button through StartTotal, an optional guest count (cNUm),
' StartTotalSend and an optional printer choice to Abrechnung. Abrechnung builds a "652" message,
' deletes the billed rows locally and hands the message to clsSR. Splitting sends a "697" message
' over TCP_Split and reloads the orders when the reply arrives; g_cash and g_Split carry the
' chosen billing data and split candidate between these handlers.
Option Explicit On

Public Class frmKasseTotal
    ' z  Bestellungs- und Abrechnungsverwaltung-Fenster
    '************************************************************************************************************************************
    ' d     > Buchung abrechnen
    '*********************************************************** Option *****************************************************************
    ' i  V1.2.0
    '              1. Dieses Modul wird für die Abrechnung einer Bestellung/Besellungsgruppe vewendet.
    '************************************************************************************************************************************
    Dim _Testausschriften As Boolean = False

    ''' <summary>
    ''' Prefixes that tag this form's Protokoll entries; _cS is added for messages about the split
    ''' connection.
    ''' </summary>
    Const _cT As String = "TOTAL "
    Const _cS As String = "SPLIT "

    ''' <summary>
    ''' Running totals of the price column (index 3) of the bill list and the order list, rebuilt
    ''' from zero by ShowGesamtSummeR and ShowGesamtSummeB.
    ''' </summary>
    Dim curReSumme As Double = 0
    Dim curBeSumme As Double = 0

    ''' <summary>
    ''' Billing choice shared between the billing buttons, cNUm_InputClose, StartTotalSend and
    ''' Abrechnung.
    ''' </summary>
    Public g_cash As CashInfos

    ''' <summary>
    ''' Current split candidate, written by SplitDatenBereitstellen and read by cmdSplit_Click and
    ''' TotalButtonShow.
    ''' </summary>
    Public g_Split As DLG_Split

    ''' <summary>
    ''' AbrechnungsArt is "B", "R" or "O" as set by cmdBon, cmdRechnung and cmdWithOutBon;
    ''' MsgTxtIndex (0, 1 or 2) picks the matching text in szM; nGuests becomes the last header
    ''' field of the 652 message.
    ''' </summary>
    Structure CashInfos
        Public AbrechnungsArt As String
        Public nGuests As Integer
        Public MsgTxtIndex As Integer
    End Structure

    ''' <summary>
    ''' nCurRow is the list index of the candidate and -1 after clearing, which makes cmdSplit_Click
    ''' stop; SKey holds the ServerID column and is the key sent to the server; Anzahl holds the
    ''' quantity; OldCount receives the main-row count from LoadBestellung.
    ''' </summary>
    Structure DLG_Split
        Public nCurRow As Integer
        Public PDAKey As Long
        Public SKey As Long
        Public Anzahl As Integer
        Public OldCount As Integer
        Public NewCount As Integer
    End Structure

    ''' <summary>
    ''' Re-entry guard: Markierung sets Checked on many rows, and each change fires ItemCheck again;
    ''' while this flag is True, both ItemCheck handlers return at once instead of recursing.
    ''' </summary>
    Dim bMarkierung As Boolean = False

    ''' <summary>
    ''' messRE and messWLAN form the message shown when billing is refused for lack of a server
    ''' connection; messWLAN is also appended to the split refusal.
    ''' </summary>
    Const messRE As String = "Außerhalb des WLAN-Bereiches können Sie keine Buchungen abrechnen." & vbCrLf & vbCrLf
    Const messWLAN As String = "Begeben Sie sich dazu in den WLAN-Bereich."
    ''' <summary>
    ''' Indexed by g_cash.MsgTxtIndex for the MsgBox title in StartTotalSend, so the index must stay
    ''' within 0 to 2.
    ''' </summary>
    Dim szM() As String = {"per Kassen-Bon", "per Rechnungs-Bon", "ohne Bon"}

    Dim bShowTotalButton As Boolean = False

    ''' <summary>
    ''' Receive buffer for TCP_Split; an incomplete message stays here across ReceiveData calls
    ''' until its "\R" end marker arrives.
    ''' </summary>
    Dim szInMess As String = ""

    ''' <summary>
    ''' Payload of the last complete message: the text between the 3-character code and "\R".
    ''' </summary>
    Private _szDataStream As String

    ''' <summary>
    ''' Order loader started after a finished split; Load wires its Complete event to OrdersComplete
    ''' once per form instance.
    ''' </summary>
    Dim clsLB_Total As New clsLoadOrders

    '........................................................Bearbeitungsteil..................................................
    Public ReadOnly Property VorhandeneBestellungen() As Int16        ' Gesamtzahl aller InRechnung- und InBestellung-Positionen
        Get
            ' Counts every row of both lists, Beilage rows included; the conversion to Int16
            ' throws once the sum exceeds 32767.
            Return CType(lvwAbrechnung.Items.Count + lvwBestellung.Items.Count, Int16)
        End Get
    End Property

    '........................................................Form..............................................................................
    Private Sub frmKasseTotal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Sets the list fonts and column widths, resets g_cash, sets the payment options and
        ' prepares the starting InRechnung flags of this table. Any exception is logged, and the
        ' form keeps whatever setup had finished by then.
        Dim t1 As Long
        Dim nTabIndex As Integer = 0
        Dim fntX As Font = New Font("Tahoma", WLAN.ListFontSize, FontStyle.Regular)
        Dim nW(3) As Integer
        Dim szSQL As String

        Dim nAltInRechnung As Int16
        Dim nNeuInRechnung As Int16
        Dim bNurGast As Boolean

        t1 = Environment.TickCount
        Try
            If _Testausschriften Then Protokoll(" # # #    frmKasseTotal_Load ", False, 5)

            KassePanel.BackColor = Color.FromArgb(75, 91, 151)

            pBClose.Image = My.Resources.cmdClose_Text                 'Tisch-Label nicht setzen, muß bleiben
            pBSending.Image = My.Resources.pBleer
            Application.DoEvents()

            lvwBestellung.Font = fntX
            lvwAbrechnung.Font = fntX

            ' Column widths depend on the list font size and are divided by _nF. For example, at
            ' size 10 with _nF = 2, the widths are CInt(132.5) = 132 (banker's rounding), 50 and
            ' 20. For a size outside 8 to 12, nW stays 0 and these columns are hidden.
            Select Case WLAN.ListFontSize
                Case 8
                    nW(0) = CInt((275 / _nF))
                    nW(1) = CInt((95 / _nF))
                    nW(2) = CInt((35 / _nF))
                Case 9, 10
                    nW(0) = CInt((265 / _nF))
                    nW(1) = CInt((100 / _nF))
                    nW(2) = CInt((40 / _nF))
                Case 11, 12
                    nW(0) = CInt((255 / _nF))
                    nW(1) = CInt((105 / _nF))
                    nW(2) = CInt((45 / _nF))
            End Select

            ' Default: "ohne Bon" with one guest until a billing button or the guest input changes
            ' it.
            With g_cash
                .AbrechnungsArt = "O"
                .MsgTxtIndex = 2
                .nGuests = 1
            End With
            If _Testausschriften Then Protokoll(_cT & " Berechnung Spaltenbreiten dauert" & "  " & CStr(Environment.TickCount - t1) & "  ms ", False, 4)

            ' Column order is a contract with FillView and the handlers: 1 ID, 2 dish text, 3
            ' price, 4 Beilage flag "TRUE", 5 quantity, 6 ServerID, 7 parent ID of a Beilage row,
            ' 8 guest. Zero-width columns only hold data that the code reads back by index.
            With lvwBestellung.Columns
                .Clear()
                .Add("", 35, HorizontalAlignment.Center)
                .Add("ID", 0, HorizontalAlignment.Center)

                .Add("Gericht", nW(0), HorizontalAlignment.Left)
                .Add("Preis", nW(1), HorizontalAlignment.Right)
                .Add("Beilage", 0, HorizontalAlignment.Left)
                .Add("Anzahl", 0, HorizontalAlignment.Center)
                .Add("ServerID", 0, HorizontalAlignment.Center)
                .Add("BOID", 0, HorizontalAlignment.Center)
                .Add("G.", nW(2), HorizontalAlignment.Center)
            End With

            With lvwAbrechnung.Columns
                .Clear()
                .Add("", 35, HorizontalAlignment.Center)
                .Add("ID", 0, HorizontalAlignment.Center)

                .Add("Gericht", nW(0), HorizontalAlignment.Left)
                .Add("Preis  ", nW(1), HorizontalAlignment.Right)
                .Add("Beilage", 0, HorizontalAlignment.Left)
                .Add("Anzahl", 0, HorizontalAlignment.Center)

                .Add("ServerID", 0, HorizontalAlignment.Center)
                .Add("BOID", 0, HorizontalAlignment.Center)
                .Add("G.", nW(2), HorizontalAlignment.Center)
            End With
            If _Testausschriften Then Protokoll(_cT & " Setzen Spaltenbreiten dauert" & "  " & CStr(Environment.TickCount - t1) & "  ms ", False, 4)

            ' With a tab font larger than 10, each tab caption is cut to 7 characters plus ".." so
            ' the tabs still fit.
            tbAbrechnung.Font = New Font("Tahoma", WLAN.TabFontSize, FontStyle.Regular)
            If WLAN.TabFontSize > 10 Then
                For Each tabP As TabPage In tbAbrechnung.TabPages
                    tabP.Top = 0
                    tabP.Text = Microsoft.VisualBasic.Left(tabP.Text, 7) & ".."
                Next
            End If

            ' Cash is preselected; the card and debitor options stay usable only when the matching
            ' g_Kasse view flag is set.
            optZABar.Checked = True

            If Not g_Kasse.CardView Then optZAKarte.Enabled = False
            If Not g_Kasse.DebitorView Then optZADeb.Enabled = False

            ' The three printer-choice buttons stay hidden until StartTotalSend shows them for an
            ' invoice.
            cmdP0.Visible = False
            cmdP1.Visible = False
            cmdP2.Visible = False

            ' Added here and not in Activated, so OrdersComplete is bound only once however often
            ' the form is activated.
            AddHandler clsLB_Total.Complete, AddressOf OrdersComplete
            If _Testausschriften Then Protokoll(_cT & " Sichtbarkeit der Tabs einstellen dauert" & "  " & CStr(Environment.TickCount - t1) & "  ms ", False, 4)

            '+++++++++++++++++++++ Abrechnung! Total ++++++++++++++++++++++++++++++
            nAltInRechnung = 0
            ' nNeuInRechnung and nAltInRechnung become the new and old flag values in the UPDATE
            ' below.
            nNeuInRechnung = 1
            bNurGast = False

            ' With "LEFT", rows already marked for the bill (1) are reset to 0, so everything
            ' starts in the order list on tab 0. Otherwise, the current guest's open rows (0) move
            ' to the bill, and tab 1 is shown if any row changed.
            If g_Kasse.TotalView = "LEFT" Then
                nTabIndex = 0
                nNeuInRechnung = 0
                nAltInRechnung = 1
            Else
                nTabIndex = 1
                nNeuInRechnung = 1
                nAltInRechnung = 0
                bNurGast = True
            End If

            ' Single quotes in the table name are doubled so the name stays a valid SQL string
            ' literal.
            szSQL = "UPDATE Bestellung SET InRechnung = " & CStr(nNeuInRechnung) & " WHERE InRechnung = " & CStr(nAltInRechnung) & " AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "'"

            ' Only the right-hand mode limits the move to one guest; the Gast value is appended
            ' unquoted.
            If bNurGast Then szSQL += " AND Gast = " & g_Kasse.Gast
            ' If the update touched no rows, nTabIndex drops to 0 and the order tab is shown. The
            ' value is used directly as the tab index: 0 for orders, 1 for the bill.
            If DB.ExecSQLNonQuery(szSQL & ";", _cT & ".Load  ") = 0 Then nTabIndex = 0
            '+++++++++++++++++++++ Abrechnung! Total ++++++++++++++++++++++++++++++

            tbAbrechnung.SelectedIndex = nTabIndex
            If _Testausschriften Then Protokoll(_cT & "KZ setzen für InRechnung dauert" & "  " & CStr(Environment.TickCount - t1) & "  ms ", False, 4)

            ' Lists fill the tab page above the button row, and the four buttons and the order sum
            ' label share the same top edge.
            lvwBestellung.Height = CInt(PgBestellung.Height - cmdAllR.Height - 14 / _nF)
            lvwAbrechnung.Height = lvwBestellung.Height

            cmdAllR.Top = CInt(PgBestellung.Height - 60 / _nF)
            cmdSplit.Top = cmdAllR.Top
            cmdAllB.Top = cmdAllR.Top
            cmdTotal.Top = cmdAllR.Top
            lblBSumme.Top = CInt(cmdAllR.Top + 4 / _nF)
        Catch ex As Exception
            Protokoll(_cT & ".Load : " & ex.Message, True)
        Finally
            fntX = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every activation, so both lists are reread each time the form regains focus. The
    ''' timer gets one immediate tick so the icons and button states are correct before the first
    ''' interval passes.
    ''' </summary>
    Private Sub frmKasseTotal_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            If _Testausschriften Then Protokoll(" # # #   frmKasseTotal_Activated", False, 5)

            If WLAN IsNot Nothing Then WLAN.ActiveForm = "Total"             ' Eigenes Tabfenster-Handling ist aktiv
            If Not TimerSymbole.Enabled Then
                TimerSymbole_Tick(Nothing, Nothing)
                TimerSymbole.Enabled = True
            End If

            ' OldCount receives the number of main order rows; Beilage rows are not counted.
            g_Split.OldCount = LoadBestellung()
            LoadRechnung()

            TotalButtonShow()

        Catch ex As Exception
            Protokoll(_cT & ".Activated : " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Stopping the timer here ends the periodic TotalButtonShow calls while another form is
    ''' active.
    ''' </summary>
    Private Sub frmKasseTotal_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        WLAN.ActiveForm = ""
        If TimerSymbole.Enabled Then TimerSymbole.Enabled = False
    End Sub

    '........................................................Buttons und PictureBoxes.............................................
    Private Sub pBClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBClose.Click    ' RESET InRechnung auf False 
        '++++++++++++++++++ RESET InRechnung auf 0 ++++++++++++++++++++++++++++++++++
        DB.ExecSQLNonQuery("UPDATE Bestellung SET InRechnung = 0 WHERE InRechnung = 1 AND StationID = " & CStr(g_Kasse.StationID) & " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "';", "")
        '++++++++++++++++++ RESET InRechnung auf 0 ++++++++++++++++++++++++++++++++++
        Protokoll(_cT & " Close-Button Total-Fenster ", False, 4)
        ' This runs after the table's bill flags are reset, so unbilled positions reappear in the
        ' order list next time; the dialog still returns OK.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    '........................................................Bildung der Listen.................................................
    Private Function LoadBestellung() As Integer            ' Holt alle Bestellungen des aktuellen Tisches
        ' Rebuilds the order list from open, non-cancelled rows of this station and table. Each
        ' main row is followed by its Beilage rows, so a dish and its side dishes sit together.
        ' Returns the number of main rows, or 0 after an error.
        Dim mdtR As New DataTable
        Dim mdR As DataRow
        Dim nCounter As Integer = 0
        Dim t1 As Long = Environment.TickCount
        Dim szSQL As String

        Try
            Cursor.Current = Cursors.WaitCursor

            ' _________________ Bestellungsliste laden _________________________________
            With lvwBestellung
                .Items.Clear()
                .SuspendLayout()
                .BeginUpdate()

                ' FillView reads this row by position, so the column order ID, Name, Anzahl,
                ' Beilage, Preis, SOrderID, Gast must be kept.
                szSQL = "SELECT ID, Name, Anzahl, Beilage, Preis, SOrderID, Gast FROM Bestellung WHERE InRechnung = 0 AND InStorno = 0 AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' ORDER BY Name ASC;"
                mdtR = DB.ExecSQL(szSQL, _cT & ".LoadBestellung ")

                ' Beilage rows are fetched only when the Beilage field is neither null nor empty.
                For Each mdR In mdtR.Rows
                    FillView(mdR, False, "B")
                    If Not IsDBNull(mdR.Item(3)) Then
                        If Len(mdR.Item(3)) > 0 Then
                            '+++++++++ Beilagen dazu ++++++++++++++++++
                            LoadBeilagen(CLng(mdR.Item(0)), "B")
                        End If
                    End If
                    nCounter += 1
                Next
                .EndUpdate()
                .ResumeLayout()
            End With
            ShowGesamtSummeB()
            ' Split is re-enabled after every load, even after an error (Finally);
            ' SplitDatenBereitstellen and TotalButtonShow narrow it again afterwards.
            cmdSplit.Enabled = True

        Catch ex As Exception
            Protokoll(_cT & ".LoadBestellung " & ex.ToString & vbCrLf & ex.InnerException?.ToString, True)
            nCounter = 0
        Finally
            cmdSplit.Enabled = True

            Cursor.Current = Cursors.Default

            ' If the query threw, mdtR is still the empty DataTable from its declaration, so the
            ' logged count is 0 and not an exception.
            If _Testausschriften Then Protokoll(_cT & "Laden Bestellungen dauert" & "  " & CStr(Environment.TickCount - t1) & "  ms bei" & "  " & CStr(mdtR.Rows.Count) & "  DS", False, 5)

            LoadBestellung = nCounter
            mdtR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the Beilage rows whose BeilageZurOrderID equals BOID, in name order, directly after the
    ''' current row. Through FillView they go to the order list for "B" and to the bill list for any
    ''' other kzBR.
    ''' </summary>
    Private Sub LoadBeilagen(ByVal BOID As Long, ByVal kzBR As String)        ' Holt alle Beilagen der Aktuellen BestellID
        Dim mdtR As DataTable
        Dim mdR As DataRow
        Dim szSQL As String

        Try
            With lvwBestellung
                .SuspendLayout()
                .BeginUpdate()
                ' Position matters here too: index 3 (BeilageZurOrderID) becomes the parent-ID
                ' column, and index 6 (MengeOrderID) is the price multiplier in FillView.
                szSQL = "SELECT ID, Name, Anzahl, BeilageZurOrderID, Preis, SOrderID, MengeOrderID FROM BestellungBeilagen WHERE StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' AND BeilageZurOrderID=" & CStr(BOID) & " ORDER BY Name ASC;"
                mdtR = DB.ExecSQL(szSQL, _cT & ".LoadBeilagen ")
                For Each mdR In mdtR.Rows
                    Select Case kzBR
                        Case "B"
                            FillView(mdR, True, "B")
                        Case Else
                            FillView(mdR, True, "R")
                    End Select
                Next
                .ResumeLayout()
                .EndUpdate()
            End With

        Catch ex As Exception
            Protokoll(_cT & ".LoadBeilagen " & ex.ToString, True)
        Finally
            mdtR = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same as LoadBestellung for rows flagged InRechnung = 1, ending with the bill total; returns
    ''' the main-row count, or 0 after an error.
    ''' </summary>
    Private Function LoadRechnung() As Integer                  ' Holt alle Positionen der aktuellen Rechnung
        Dim strSQL As String
        Dim mdtR As New DataTable
        Dim mdR As DataRow
        Dim nCounter As Integer = 0
        Dim t1 As Long = Environment.TickCount

        Try
            Cursor.Current = Cursors.WaitCursor

            With lvwAbrechnung

                .Items.Clear()
                .SuspendLayout()
                .BeginUpdate()

                strSQL = "SELECT ID, Name, Anzahl, Beilage, Preis, SorderID, Gast FROM Bestellung WHERE InRechnung = 1 AND InStorno = 0 AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' ORDER BY Name ASC;"
                mdtR = DB.ExecSQL(strSQL, _cT & ".LoadRechnung ")

                For Each mdR In mdtR.Rows                               ' Hier beginnt Rechnungsdetail
                    FillView(mdR, False, "R")
                    If Not IsDBNull(mdR.Item(3)) Then
                        If Len(mdR.Item(3)) > 0 Then
                            LoadBeilagen(CLng(mdR.Item(0)), "R")
                        End If
                    End If
                    ' After the 21st main row (nCounter 20), updates end so the first part of a
                    ' long bill is painted. The 22nd row is then added live, and updates are
                    ' suspended again until the final EndUpdate.
                    If nCounter = 20 Then
                        .EndUpdate()
                        .ResumeLayout()
                    End If
                    If nCounter = 21 Then
                        .SuspendLayout()
                        .BeginUpdate()
                    End If
                    nCounter += 1
                Next                                                'Ende Rechnungspositionen
                .EndUpdate()
                .ResumeLayout()
            End With
            ShowGesamtSummeR()
        Catch ex As Exception
            Protokoll(_cT & ".LoadRechnung " & ex.ToString, True)
            nCounter = 0
        Finally
            Cursor.Current = Cursors.Default

            LoadRechnung = nCounter
            If _Testausschriften Then Protokoll("Laden Rechnungen dauert" & "  " & CStr(Environment.TickCount - t1) & "  ms bei" & "  " & CStr(mdtR.Rows.Count) & "  DS", False, 5)
            mdtR = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one list row from a Bestellung or BestellungBeilagen row. The Tag holds the row ID,
    ''' which the move buttons use in their UPDATEs. Beilage rows are blue, carry "TRUE" in column 4
    ''' and their parent ID in column 7.
    ''' </summary>
    Private Sub FillView(ByVal mdR As DataRow, ByVal bBeilage As Boolean, ByVal strArt As String)
        Dim lvi As New ListViewItem
        Dim szB As String = ""
        Dim szBID As String = ""

        Try
            With lvi
                .Tag = (mdR.Item(0))
                .Checked = False
                If bBeilage = True Then
                    .ForeColor = Color.Blue
                    szB = "TRUE"
                    szBID = CStr(CLng(mdR.Item(3)))
                End If
                With .SubItems
                    .Add(mdR.Item(0).ToString)     ' LokalBestellID
                    If bBeilage Then
                        .Add("+je " & mdR.Item(2).ToString & "*" & mdR.Item(1).ToString)              'Gericht (Beilage)
                        ' The Beilage price is MengeOrderID × Anzahl × Preis. For example, 3 × 2 ×
                        ' 1.50 gives 9.00, shown with the current culture's separators.
                        .Add(Format((CInt(mdR.Item(6)) * CInt(mdR.Item(2))) * CDbl(mdR.Item(4)), "##,##0.00"))
                    Else
                        .Add(mdR.Item(2).ToString & "*" & mdR.Item(1).ToString)                      'Menge und Name des Gerichtes
                        ' The main row price is quantity × unit price. For example, 3 × 4.20 gives
                        ' 12.60 beside the text "3*Pizza".
                        .Add(Format(CInt(mdR.Item(2)) * CDbl(mdR.Item(4)), "##,##0.00"))         'Preis des Gerichtes
                    End If
                    .Add(szB)
                    .Add(CStr(CInt(mdR.Item(2))))                'Anzahl
                    .Add(CStr(CLng(mdR.Item(5))))               ' ServerID
                    .Add(szBID)                                   ' BesteillungsID
                    ' Only main rows get the guest column, so a Beilage row has no SubItems index
                    ' 8.
                    If Not bBeilage Then .Add(mdR.Item(6).ToString)               'Gästekennzeichen
                End With
            End With
            If strArt = "B" Then
                lvwBestellung.Items.Add(lvi)
            Else
                lvwAbrechnung.Items.Add(lvi)
            End If

        Catch ex As Exception
            Protokoll(_cT & ".FillViewAbrechnung " & ex.Message, True)
        Finally
            lvi = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sums the price texts of all rows, Beilage rows included; CDbl parses with the same culture
    ''' that Format used to write them. For example, 12.60 + 9.00 shows "21,60 €" under a German
    ''' culture.
    ''' </summary>
    Private Sub ShowGesamtSummeB()
        Dim lvi As ListViewItem
        curBeSumme = 0

        If lvwBestellung.Items.Count > 0 Then
            For Each lvi In lvwBestellung.Items
                curBeSumme += CDbl(lvi.SubItems.Item(3).Text)
            Next
        End If
        lblBSumme.Text = Format(curBeSumme, "##,##0.00") & " €"
    End Sub

    ''' <summary>
    ''' Same sum for the bill list, written to both bill total labels.
    ''' </summary>
    Private Sub ShowGesamtSummeR()
        Dim lvi As ListViewItem
        curReSumme = 0

        If lvwAbrechnung.Items.Count > 0 Then
            For Each lvi In lvwAbrechnung.Items
                curReSumme += CDbl(lvi.SubItems.Item(3).Text)
            Next
        End If
        lblRSumme.Text = Format(curReSumme, "##,##0.00") & " €"
        lblSumme2.Text = Format(curReSumme, "##,##0.00") & " €"
    End Sub

    '........................................................ListViews.............................................
    Private Sub lvwAbrechnung_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lvwAbrechnung.ItemCheck
        ' Checks or unchecks a whole group. A Beilage row uses its parent ID (column 7) as the key
        ' and a main row uses its own ID (column 1), so a dish and all its Beilage rows change
        ' together. NewValue Unchecked maps to False, and any other state to True.
        Dim nIndex As Integer = -1

        Try
            If bMarkierung Then Exit Sub

            nIndex = e.Index
            With lvwAbrechnung
                If .Items.Item(nIndex).SubItems.Item(4).Text = "TRUE" Then     ' Beilage -> Haupttext ist suchbar
                    Markierung(lvwAbrechnung, CBool(e.NewValue), .Items(nIndex).SubItems.Item(7).Text, True)
                Else
                    Markierung(lvwAbrechnung, CBool(e.NewValue), .Items(nIndex).SubItems.Item(1).Text, False)
                End If
            End With

        Catch ex As Exception
            Protokoll("lvwAbrechnung_ItemCheck " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a row toggles its check mark; that fires ItemCheck and so marks the whole group.
    ''' </summary>
    Private Sub lvwAbrechnung_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvwAbrechnung.SelectedIndexChanged
        Dim nIndex As Integer

        For Each nIndex In lvwAbrechnung.SelectedIndices
            lvwAbrechnung.Items(nIndex).Checked = Not lvwAbrechnung.Items(nIndex).Checked
        Next
    End Sub

    ''' <summary>
    ''' Like the bill handler; a checked or unchecked main row also becomes the split candidate,
    ''' whereas a Beilage row only changes the group's marks.
    ''' </summary>
    Private Sub lvwBestellung_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lvwBestellung.ItemCheck
        Dim lvi As ListViewItem

        Try
            If bMarkierung Then Exit Sub

            ' Written for every user-driven check change, independent of _Testausschriften.
            Protokoll("lvwBestellung_ItemCheck beim Index = " & CStr(e.Index))
            lvi = lvwBestellung.Items.Item(e.Index)
            If lvi.SubItems.Item(4).Text = "TRUE" Then
                Markierung(lvwBestellung, CBool(e.NewValue), lvi.SubItems.Item(7).Text, True)
            Else
                SplitDatenBereitstellen(True, lvwBestellung.Items.Item(e.Index))
                Markierung(lvwBestellung, CBool(e.NewValue), lvi.SubItems.Item(1).Text, False)
            End If
        Catch ex As Exception
            Protokoll("lvwBestellung_ItemCheck " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the selected rows, then makes the first selected row the split candidate. An empty
    ''' selection clears g_Split and disables Split.
    ''' </summary>
    Private Sub lvwBestellung_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwBestellung.SelectedIndexChanged
        Dim nIndex As Integer = -1

        Try
            With lvwBestellung
                For Each nIndex In .SelectedIndices
                    .Items.Item(nIndex).Checked = Not .Items.Item(nIndex).Checked
                Next
                If .SelectedIndices.Count > 0 Then
                    SplitDatenBereitstellen(True, .Items.Item(.SelectedIndices.Item(0)))
                Else
                    SplitDatenBereitstellen(False)
                End If
            End With

        Catch ex As Exception
            Protokoll(_cT & ".cmdSplit " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Checked on every row whose own ID or parent ID equals aID. For example, with dish ID 17
    ''' and two Beilage rows whose column 7 is "17", all three rows get Wert. Finally always clears
    ''' the guard, even after an exception.
    ''' </summary>
    Private Sub Markierung(ByVal lView As ListView, ByVal Wert As Boolean, ByVal aID As String, ByVal kzBeilage As Boolean)
        Dim LviP As ListViewItem

        Try
            bMarkierung = True
            For Each LviP In lView.Items
                If LviP.SubItems.Item(1).Text = aID Then
                    LviP.Checked = Wert
                Else
                    If LviP.SubItems.Item(7).Text = aID Then
                        LviP.Checked = Wert
                    End If
                End If
            Next
        Catch ex As Exception
            Protokoll(_cT & ".Markierung " & ex.Message, True)
        Finally
            bMarkierung = False
        End Try
    End Sub

    ''' <summary>
    ''' Moves checked main rows to the bill by their Tag ID; Beilage rows are skipped because they
    ''' stay linked to the parent through BeilageZurOrderID. With two rows checked, two UPDATEs run;
    ''' with none checked, one UPDATE moves every non-cancelled row of the table.
    ''' </summary>
    Private Sub cmdAllR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllR.Click
        Dim LviP As ListViewItem
        Dim nMarkiert As Integer = 0
        Dim t1 As Long = Environment.TickCount

        Try
            If lvwBestellung.Items.Count = 0 Then Exit Sub
            If _Testausschriften Then Protokoll(_cT & " von BestellListe in InRechnung übernehmen ", False, 4)

            Cursor.Current = Cursors.WaitCursor

            For Each LviP In lvwBestellung.Items
                If LviP.Checked = True And LviP.SubItems.Item(4).Text <> "TRUE" Then
                    nMarkiert += 1
                    DB.ExecSQLNonQuery("UPDATE Bestellung SET InRechnung = 1 WHERE InStorno = 0 AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' AND ID = " & LviP.Tag & ";", _cT & ".cmdAllR ")
                End If
            Next
            If _Testausschriften Then Protokoll(_cT & " Zählen dauert ", False, 4)

            If nMarkiert = 0 Then
                DB.ExecSQLNonQuery("UPDATE Bestellung SET InRechnung = 1 WHERE InStorno = 0 AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "';", _cT & ".cmdAllR ")
            End If

            g_Split.OldCount = LoadBestellung()
            LoadRechnung()
            ' Both lists are reloaded from the table before the bill tab is shown, so the display
            ' matches the stored flags.
            tbAbrechnung.SelectedIndex = 1

        Catch ex As Exception
            Protokoll(_cT & ".cmdAllR " & ex.Message, True)
        Finally
            If _Testausschriften Then Protokoll(_cT & " von BestellListe in InRechnung übernehmen, dauert insgesamt " & CStr(Environment.TickCount - t1) & "  ms", False, 4)

            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of cmdAllR: checked main rows, or all rows if none are checked, go back to the order
    ''' list, and tab 0 is shown.
    ''' </summary>
    Private Sub cmdAllB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllB.Click
        Dim LviP As ListViewItem
        Dim nMarkiert As Integer = 0
        Dim t1 As Long = Environment.TickCount

        Try
            If lvwAbrechnung.Items.Count = 0 Then Exit Sub
            If _Testausschriften Then Protokoll(_cT & " von InRechnung in BestellListe übernehmen ", False, 4)

            Cursor.Current = Cursors.WaitCursor

            For Each LviP In lvwAbrechnung.Items
                If LviP.Checked = True And LviP.SubItems.Item(4).Text <> "TRUE" Then
                    nMarkiert += 1
                    DB.ExecSQLNonQuery("UPDATE Bestellung SET InRechnung = 0 WHERE InStorno = 0 AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' AND ID = " & LviP.Tag & ";", _cT & ".cmdAllB ")
                End If
            Next
            If _Testausschriften Then Protokoll(_cT & " Zählen dauert ", False, 4)

            If nMarkiert = 0 Then
                DB.ExecSQLNonQuery("UPDATE Bestellung SET InRechnung = 0 WHERE InStorno = 0 AND StationID=" & CStr(g_Kasse.StationID) & " AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "';", _cT & ".cmdAllB ")
            End If

            g_Split.OldCount = LoadBestellung()
            LoadRechnung()
            tbAbrechnung.SelectedIndex = 0

        Catch ex As Exception
            Protokoll(_cT & ".cmdAllB " & ex.Message, True)
        Finally
            If _Testausschriften Then Protokoll(_cT & " von InRechnung in BestellListe übernehmen, dauert insgesamt " & CStr(Environment.TickCount - t1) & "  ms", False, 4)
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs on Activated and every timer tick, so the button states follow the server connection.
    ''' Without WLAN, bServerOkay stays False and all four buttons are disabled; nCase marks how far
    ''' the code got for the log.
    ''' </summary>
    Private Sub TotalButtonShow()
        Dim bServerOkay As Boolean = False
        Dim nCase As Int16 = 0

        Try
            If WLAN IsNot Nothing Then
                nCase = 1
                bServerOkay = WLAN.PDAServer_KomplettOkay
            End If
            ' A pending printer choice keeps the billing buttons off (StartTotalSend), and a split
            ' candidate of one portion keeps Split off (SplitDatenBereitstellen).
            cmdBon.Enabled = bServerOkay AndAlso Not cmdP0.Visible
            cmdRechnung.Enabled = bServerOkay AndAlso Not cmdP0.Visible
            cmdWithOutBon.Enabled = bServerOkay AndAlso Not cmdP0.Visible
            cmdSplit.Enabled = bServerOkay AndAlso g_Split.Anzahl > 1
        Catch ex As Exception
            Protokoll(_cT & ".TotalButtonShow bei Schritt " & CStr(nCase) & " => " & ex.ToString, True)
        Finally
            bServerOkay = False
            nCase = 0
        End Try
    End Sub

    ''' <summary>
    ''' Receipt billing ("B", text index 0); users without P_RK get only a message, and the
    ''' OK/Cancel answer is ignored.
    ''' </summary>
    Private Sub cmdBon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBon.Click ' Muss mindestens "Rechte P_RK und P_KA" amit die Datasets aktualisiert werden
        If Not g_Kasse.P_RK Then
            MsgBox(" S i e  dürfen keine Gäste abrechnen.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "  Fehlende Rechte ...  ")
            Exit Sub
        End If
        With g_cash
            .AbrechnungsArt = "B"
            .MsgTxtIndex = 0
        End With
        StartTotal()
    End Sub

    ''' <summary>
    ''' Invoice billing ("R", text index 1), the only type for which StartTotalSend can offer a
    ''' printer choice.
    ''' </summary>
    Private Sub cmdRechnung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRechnung.Click ' Muss mindestens "Rechte P_RK und P_KA" amit die Datasets aktualisiert werden
        If Not g_Kasse.P_RK Then
            MsgBox(" S i e  dürfen keine Gäste abrechnen.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "  Fehlende Rechte ...  ")
            Exit Sub
        End If
        With g_cash
            .AbrechnungsArt = "R"
            .MsgTxtIndex = 1
        End With
        StartTotal()
    End Sub

    ''' <summary>
    ''' Billing without a receipt ("O", text index 2), after the same P_RK check.
    ''' </summary>
    Private Sub cmdWithOutBon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWithOutBon.Click ' Muss mindestens "Rechte P_RK und P_KA" amit die Datasets aktualisiert werden
        If Not g_Kasse.P_RK Then
            MsgBox(" S i e  dürfen keine Gäste abrechnen.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "  Fehlende Rechte ...  ")
            Exit Sub
        End If
        With g_cash
            .AbrechnungsArt = "O"
            .MsgTxtIndex = 2
        End With
        StartTotal()
    End Sub

    ''' <summary>
    ''' An empty bill ends here. With CountGuest, the cNUm input opens and billing continues in
    ''' cNUm_InputClose. Otherwise g_cash.nGuests keeps its last value, which is 1 from Load if
    ''' nothing was entered.
    ''' </summary>
    Private Sub StartTotal()                                        ' Vor dem Abrechnen wird die Gästezahl abgerufen
        Try
            If lvwAbrechnung.Items.Count = 0 Then Exit Sub

            If g_Kasse.CountGuest Then
                cNUm.Visible = True
            Else
                StartTotalSend()
            End If

        Catch ex As Exception
            Protokoll(_cT & ".StartTotal " & ex.Message, True)
        End Try
    End Sub

    Private Sub StartTotalSend()                                    ' Starten der Abrechnung 
        Try
            ' The server check is skipped in demo mode.
            If Not g_App.Demo Then                                  ' Einstellungen in der Anmeldung
                If Not WLAN.PDAServer_KomplettOkay Then
                    MsgBox(messRE & messWLAN, MsgBoxStyle.Critical, "Abrechnung " & szM(g_cash.MsgTxtIndex))
                    Exit Sub
                End If
            End If

            SetAbrechnungsButtons(False, False)                    ' Läßt dieses Tab auf dem Screen
            ' For an invoice with a selectable printer, billing stops here, with the billing
            ' buttons off, until cmdP0, cmdP1 or cmdP2 calls Abrechnung with BON, A5 or A4.
            If g_cash.AbrechnungsArt = "R" And g_Kasse.WahlPrinterRe Then '  Drucker wählbar
                cmdP0.Visible = True
                cmdP1.Visible = True
                cmdP2.Visible = True
            Else
                Abrechnung(g_cash.AbrechnungsArt, "BON")                'Drucker-Typ

                SetAbrechnungsButtons(True, False)
            End If

        Catch ex As Exception
            Protokoll(_cT & ".StartTotalSend " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Settles every row flagged InRechnung = 1 for this table. It builds the 652 message, deletes
    ''' the linked Beilage rows and the billed rows, passes the message to clsSR, and reloads both
    ''' lists. When no open orders remain, it marks the table and closes the form.
    ''' </summary>
    Private Sub Abrechnung(ByVal szBonArt As String, Optional ByVal szPrinter As String = "BON")
        Dim strData As String = ""
        Dim dTR As DataTable

        Dim szZahlArt As String = "B"                           ' Bar
        Dim nOffeneGerichte As Integer = 0

        Try
            Cursor.Current = Cursors.WaitCursor

            ' Payment type: "B" (cash) unless the card option ("K") or the debitor option ("D") is
            ' checked.
            If optZAKarte.Checked = True Then szZahlArt = "K" Else If optZADeb.Checked = True Then szZahlArt = "D"
            ' Header fields in order: code 652, Maschine, PersonalID, StationID, Tisch, payment
            ' type, bill type, printer, guests. For example: "652{#}…{#}B{#}B{#}BON{#}1" for a
            ' cash receipt with one guest.
            strData = "652{#}" & g_Kasse.Maschine & "{#}" & CStr(g_Kasse.PersonalID) & "{#}" & CStr(g_Kasse.StationID) & "{#}" & g_Kasse.Tisch & "{#}" & szZahlArt & "{#}" & szBonArt & "{#}" & szPrinter & "{#}" & CStr(g_cash.nGuests)

            ' Without clsSR the bill cannot be sent (outside demo mode), so nothing is deleted.
            If clsSR Is Nothing AndAlso Not g_App.Demo Then
                MsgBox("Aufgrund eines Fehlers können keine Rechnungen an den Server gesendet werden." & vbCrLf & vbCrLf & "Bitte starten Sie das Programm neu.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, " Abrechnung ")
                Exit Sub
            End If

            ' SOrderID, Beilage and ID are read before anything is deleted; each row adds a line
            ' "SOrderID{#}" to the message.
            dTR = DB.ExecSQL("SELECT SOrderID, Beilage, ID FROM bestellung WHERE InRechnung = 1 AND StationID = " & CStr(g_Kasse.StationID) & " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "';", _cT & ".Abrechnung ")

            For Each mdr As DataRow In dTR.Rows
                strData &= vbNewLine
                strData &= mdr("SOrderID") & "{#}"

                ' Beilage rows are removed through their parent's local ID, so they do not remain
                ' orphaned after the parent row is deleted below.
                If Len(mdr(1)) > 0 Then                                                             ' Beilage vorhanden
                    DB.ExecSQLNonQuery("DELETE FROM BestellungBeilagen WHERE StationID=" & CStr(g_Kasse.StationID) & " " & "AND Tisch='" & Replace(g_Kasse.Tisch, "'", "''") & "' AND BeilageZurOrderID=" & mdr("ID") & ";", _cT & ".Abrechnung ")
                End If
            Next
            ' The message ends with the two characters backslash and R, the same end marker that
            ' TCP_Split_ReceiveData looks for.
            strData += "\R"

            ' The billed rows are deleted locally before the message is handed to clsSR.
            DB.ExecSQLNonQuery("DELETE FROM bestellung WHERE InRechnung = 1 AND StationID = " & CStr(g_Kasse.StationID) & " AND Tisch = '" & Replace(g_Kasse.Tisch, "'", "''") & "';", _cT & ".Abrechnung ")

            If Not clsSR Is Nothing Then
                clsSR.OutgoingData = strData
            End If

            LoadRechnung()
            nOffeneGerichte = LoadBestellung()

            ' With no open main rows left, the table gets TischStatus = 1 and the form closes with
            ' OK. Otherwise the order tab is shown for the remaining rows.
            If nOffeneGerichte = 0 Then                    ' Tisch abrechnen
                DB.ExecSQLNonQuery("UPDATE stationsdetails SET TischStatus = 1 WHERE StationID=" & CStr(g_Kasse.StationID) & " AND TischName = '" & Replace(g_Kasse.Tisch, "'", "''") & "';", _cT & ".Abrechnung ")
                DialogResult = DialogResult.OK
                Me.Close()
            Else
                tbAbrechnung.SelectedIndex = 0
            End If
            ' In demo mode, the confirmation appears even when the form has just been closed.
            If g_App.Demo Then MsgBox("Erfolgreiche Abrechnung " & vbCrLf & vbCrLf & "  Tisch: " & g_Kasse.Tisch & vbCrLf & "  Station: " & g_Kasse.StationName)
        Catch ex As Exception
            Protokoll(_cT & ".Abrechnung " & ex.Message, True)
        Finally
            Cursor.Current = Cursors.Default
            dTR = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the third tab (index 2).
    ''' </summary>
    Private Sub cmdTotal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTotal.Click
        tbAbrechnung.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Printer choice for an invoice: cmdP0 "BON", cmdP1 "A5", cmdP2 "A4"; each button then hides
    ''' the choice and re-enables the billing buttons.
    ''' </summary>
    Private Sub cmdP0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdP0.Click
        Abrechnung("R", "BON")                     ' Drucker-Typ
        SetAbrechnungsButtons(True, False)
    End Sub

    Private Sub cmdP1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdP1.Click
        Abrechnung("R", "A5")                     ' Drucker-Typ
        SetAbrechnungsButtons(True, False)
    End Sub

    Private Sub cmdP2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdP2.Click
        Abrechnung("R", "A4")                       ' Drucker-Typ
        SetAbrechnungsButtons(True, False)
    End Sub

    ''' <summary>
    ''' bAbrechnen enables the three billing buttons; bDruckerWahl shows the three printer buttons.
    ''' </summary>
    Private Sub SetAbrechnungsButtons(ByVal bAbrechnen As Boolean, ByVal bDruckerWahl As Boolean)
        cmdRechnung.Enabled = bAbrechnen
        cmdBon.Enabled = bAbrechnen
        cmdWithOutBon.Enabled = bAbrechnen

        cmdP0.Visible = bDruckerWahl
        cmdP1.Visible = bDruckerWahl
        cmdP2.Visible = bDruckerWahl
    End Sub

    ''' <summary>
    ''' Asks the server to split the selected order line. Demo mode or a missing server connection
    ''' give a message. With both, the WLAN prefix ends up in front: "Außerhalb des WLAN-Bereiches
    ''' Im DEMO-Modus können …". The server's reply is handled in TCP_Split_ReceiveData.
    ''' </summary>
    Private Sub cmdSplit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSplit.Click
        Dim szMessage As String = " können Sie keine Buchungen splitten."
        Dim strData As String = ""
        Dim bGesperrt As Boolean = False

        Try
            cmdSplit.Enabled = False

            If g_App.Demo Then
                bGesperrt = True
                szMessage = "Im DEMO-Modus" & szMessage
            End If

            If Not WLAN.PDAServer_KomplettOkay Then
                bGesperrt = True
                szMessage = "Außerhalb des WLAN-Bereiches" & szMessage
            End If
            If bGesperrt = True Then
                MsgBox(szMessage & vbNewLine & vbNewLine & messWLAN, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, "TOTAL Splitten von Buchungen")
                cmdSplit.Enabled = True
                Exit Sub
            End If
            ' Needs order rows, a recorded candidate row and a quantity above 1; Exit Sub inside
            ' Try still runs Finally, so Split is re-enabled.
            If lvwBestellung.Items.Count < 1 Then Exit Sub
            If g_Split.nCurRow < 0 Then Exit Sub
            If g_Split.Anzahl <= 1 Then Exit Sub

            Cursor.Current = Cursors.WaitCursor

            ' Message: code 697 with Maschine, PersonalID, StationID and Tisch, then a line with
            ' the candidate's ServerID, then the "\R" end marker.
            strData = "697{#}" & g_Kasse.Maschine & "{#}" & CStr(g_Kasse.PersonalID) & "{#}" & CStr(g_Kasse.StationID) & "{#}" & g_Kasse.Tisch
            strData &= vbNewLine
            strData &= CStr(g_Split.SKey) & "{#}"
            strData &= "\R"

            ' Start, Connect and Send run in this order, with a 50 ms pause between the steps.
            With TCP_Split
                .Start(Me)
                Threading.Thread.Sleep(50)
                .Connect(Server.Name, Server.Port)                   ' Verbindung zum Server aufbauen
                Threading.Thread.Sleep(50)
                .Send(strData, "A")                            ' Daten abschicken
            End With                                             ' Danach kommt die Antwort des Servers nach 
            '###################### Senden

        Catch ex As Exception
            Protokoll(_cT & "Splitten von Buchungen" & ex.Message, True)
        Finally
            cmdSplit.Enabled = True
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Connection errors during a split are only logged; the order list is not changed.
    ''' </summary>
    Private Sub TCP_Split_Exception(ByVal sender As System.Object, ByVal _ex As System.Exception) Handles TCP_Split.Exception
        Protokoll(_cT & _cS & " Fehlerhafte Daten-Verbindung beim Splitten " & _ex.ToString, True)
    End Sub

    ''' <summary>
    ''' Appends each chunk to szInMess and handles every complete message in it. The first three
    ''' characters are the code; the text up to "\R" is the payload. The match is case-insensitive,
    ''' so "\r" also ends a message. Unknown codes are removed from the buffer without any action.
    ''' </summary>
    Private Sub TCP_Split_ReceiveData(ByVal sender As System.Object, ByVal _receiveData As System.String) Handles TCP_Split.ReceiveData
        Dim szCode As String = ""                              ' Kontrollnummer der Message aus dem Buffer
        Dim nEndePos As Integer = 0                           ' Position der Ende-Kennung \R

        Try
            szInMess &= _receiveData
            Do While szInMess.Length > 0
                nEndePos = InStr(szInMess, "\R", CompareMethod.Text)
                If nEndePos <= 0 Then
                    Exit Do
                End If

                szCode = Mid(szInMess, 1, 3)
                _szDataStream = Mid(szInMess, 4, nEndePos - 4)        '  !! jetzt: Länge des Datagramms ohne Code und "\R"
                ' Worked example: for "679abc\R", nEndePos is 7, the code is "679", the payload is
                ' "abc", and 8 - 7 - 1 = 0 characters remain in the buffer.
                szInMess = Microsoft.VisualBasic.Right(szInMess, Microsoft.VisualBasic.Len(szInMess) - nEndePos - 1)

                ' "100" means the server reported an error: it is logged and the connection is
                ' closed. "101" is accepted without any action.
                Select Case szCode
                    Case "100", "101"
                        If szCode = "100" Then
                            Protokoll(" ! ! ! SERVER_SPLITT ANTWORT: Bei der Bearbeitung Ihrer Anfrage löste der Server einen Fehler aus.", False)
                            TCP_Split.Close()
                        End If
                    Case "679"                                                 ' Ende
                        ' The server has finished the split. The connection is closed and the
                        ' orders are fetched again through clsLB_Total, whose Complete event runs
                        ' OrdersComplete.
                        TCP_Split.Close()
                        clsLB_Total.Start(Me)
                End Select
            Loop
        Catch ex As Exception
            Protokoll(_cT & _cS & ".ReceiveData " & ex.Message, True)
        End Try
    End Sub

    Private Sub OrdersComplete(ByVal sender As Object, ByVal bComplete As Boolean, ByVal mStationID As Long, ByVal mTischName As String, ByVal mAnzahl As Short)
        ' Runs when clsLB_Total finishes after a split: it redraws the order list from the local table,
        ' then stops the loader.
        LoadBestellung()
        clsLB_Total.Stopp()
    End Sub

    ''' <summary>
    ''' The entered number becomes the guest count sent in the 652 header, and billing continues as
    ''' if CountGuest were off.
    ''' </summary>
    Private Sub cNUm_InputClose(ByVal nInput As Integer) Handles cNUm.InputClose
        g_cash.nGuests = nInput
        StartTotalSend()
    End Sub

    ''' <summary>
    ''' Refreshes the network and server icons and then TotalButtonShow, so the buttons follow the
    ''' connection state on each tick.
    ''' </summary>
    Private Sub TimerSymbole_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerSymbole.Tick
        Try
            If WLAN Is Nothing Then Exit Sub

            ImagesWlanControl(pbNetwork, pBServer)
            ' CInt(True) is -1 and CInt(False) is 0, so Abs picks image 1 when the server is
            ' reachable and image 0 otherwise.
            pBSynchron.Image = aSynchronImages(Math.Abs(CInt(WLAN.PDAServer_KomplettOkay)))
            TotalButtonShow()
        Catch ex As Exception
            Protokoll(_cT & ".TimerSymbole.Tick: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Network icon and server icon open WLAN.ShowMessage with False and True respectively.
    ''' </summary>
    Private Sub pbNetwork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbNetwork.Click
        WLAN.ShowMessage(False)
    End Sub

    Private Sub pBServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBServer.Click
        WLAN.ShowMessage(True)
    End Sub

    ''' <summary>
    ''' With bDoing and an item, records the row index, its ID (column 1), its ServerID (column 6)
    ''' and its quantity (column 5) in g_Split. Without bDoing, clears the fields and sets nCurRow
    ''' to -1.
    ''' </summary>
    Private Sub SplitDatenBereitstellen(ByVal bDoing As Boolean, Optional ByVal LvwItem As ListViewItem = Nothing)            ' Schaltet Split-Button an oder aus
        Try
            cmdSplit.Enabled = bDoing

            If bDoing Then
                If Not LvwItem Is Nothing Then
                    g_Split.nCurRow = LvwItem.Index
                    g_Split.PDAKey = CInt(LvwItem.SubItems(1).Text)
                    g_Split.SKey = CInt(LvwItem.SubItems(6).Text)
                    g_Split.Anzahl = CInt(LvwItem.SubItems(5).Text)
                    ' A Beilage row, or a quantity of 1 or less, keeps Split disabled; for
                    ' example, "3*Pizza" allows a split but "1*Salat" does not.
                    If LvwItem.SubItems(4).Text = "TRUE" Or CInt(LvwItem.SubItems(5).Text) <= 1 Then cmdSplit.Enabled = False
                End If
            Else
                g_Split.nCurRow = -1
                g_Split.PDAKey = 0
                g_Split.SKey = 0
                g_Split.Anzahl = 0
            End If
        Catch ex As Exception
            Protokoll(_cT & _cS & ".SplitDatenBereitstellen " & ex.Message, True)
        End Try
    End Sub

End Class
