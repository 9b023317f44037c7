''' <summary>
''' Shows a two-grid picker for the side dishes of one order item and returns the chosen dishes as a
''' string of "Anzahl*PLU" entries joined by "|". The caller sets the allowed PLUs, the incoming
''' choice and the flags before showing the form. Load then builds the left grid (dtLeft) of
''' choosable dishes from the shared dtBeilagen table and the right grid (dtRight) from the incoming
''' choice. Number buttons and double-clicks move dishes from left to right, merging quantities per
''' PLU. Closing rebuilds the outgoing string, and Deactivate raises ChangedBeilagen when it differs
''' from the value last reported.
''' </summary>
Public Class frmKasseBeilagen
  Private Const _cB As String = "Beilagen"

#Region "Declarations"
  ''' <summary>
  ''' When True, closing with an empty right grid is refused as long as some dish can be offered;
  ''' see pBClose_Click.
  ''' </summary>
  Public WriteOnly Property ForceUseOne() As Boolean
    Set(ByVal Value As Boolean)
      mForceUseOne = Value
    End Set
  End Property
  ''' <summary>
  ''' Expects PLUs separated by "|"; LoadBeilagenView looks each one up in dtBeilagen.
  ''' </summary>
  Public WriteOnly Property InOptionen() As String
    Set(ByVal Value As String)
      mErlaubteBeilagen = Value
    End Set
  End Property
  Public Property OutOption() As String
    Get
      Return mAuswahl
    End Get
    Set(ByVal Value As String)
      mAuswahl = Value
      ' Setting this also records the starting value. Deactivate raises ChangedBeilagen only when
      ' the rebuilt mAuswahl differs from it (or from the value it last reported), so callers must
      ' set OutOption before the form is shown.
      IncomingData = Value
    End Set
  End Property
  ''' <summary>
  ''' When False, pBClose_Click leaves the outgoing choice empty whatever the right grid holds.
  ''' </summary>
  Public WriteOnly Property bBeilage() As Boolean
    Set(ByVal Value As Boolean)
      mbBeilage = Value
    End Set
  End Property

  ''' <summary>
  ''' Raw "|"-separated PLU list of the dishes allowed for the current item.
  ''' </summary>
  Private mErlaubteBeilagen As String
  ''' <summary>
  ''' Current choice in "Anzahl*PLU|Anzahl*PLU" form: read by LoadSelectedBeilagen on load and
  ''' rebuilt from dtRight by pBClose_Click.
  ''' </summary>
  Private mAuswahl As String
  Private mbBeilage As Boolean
  Private mForceUseOne As Boolean = False
  Private IncomingData As String = "" 'Eingehende bzw ausgehende Optionen
  '----------------------------------------------------------------------
  Private nButton As Integer = 0
  Private cWG As Color = Color.FromArgb(239, 229, 206)
  Private OrderItem As ListViewItem
  Private nOrderIndex As Long
  Private bMustCalculate As Boolean = False
  ''' <summary>
  ''' Combined height of the title, button and group panels, subtracted from the form height to size
  ''' both grids.
  ''' </summary>
  Private nHeightAbzug As Integer = 0

  Private ArrWG() As Button = {cmdWG0, cmdWG1, cmdWG2, cmdWG3, cmdWG4, cmdWG5, cmdWG6}
  '----------------------------------------------------------------
  Private dtLeft As DataTable
  ''' <summary>
  ''' Backing table of the right grid, keyed on PLU so each dish appears once and repeated picks add
  ''' to its Anzahl.
  ''' </summary>
  Private dtRight As DataTable
  ''' <summary>
  ''' Raised from Deactivate with the rebuilt choice string, only when it differs from IncomingData.
  ''' </summary>
  Public Event ChangedBeilagen(ByVal StrBeilagen As String)
#End Region

#Region "Form Load"
  Public Sub New()
    MyBase.New()

    'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
    InitializeComponent()
    'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    Try
      StationPanel.BackColor = Color.FromArgb(75, 91, 151)
      pBClose.Image = My.Resources.cmdBeilagen
      LblHeadTitel.Text = "Beilagen auswählen ..."
      pButton.Visible = True
      pWG.Visible = True
      ' Both grids take the height left over after the three panels, so their height follows the
      ' form height.
      nHeightAbzug = StationPanel.Height + pButton.Height + pWG.Height
      If frmMain.Height > 660 Then
        bMustCalculate = True
      End If
      ' The left grid sits at x = 0 and the right grid directly beside it at the same width, both
      ' just below the button panel.
      With GEBeilagen
        .Top = pButton.Top + pButton.Height
        .Left = 0
        .Width = CInt(240 / _nF)
        .Height = Me.Height - nHeightAbzug
        .Font = New Font("Tahoma", WLAN.ListFontSize, FontStyle.Regular)
      End With
      With GEAuswahl
        .Top = GEBeilagen.Top
        .Left = CInt(240 / _nF)
        .Width = CInt(240 / _nF)
        .Height = Me.Height - nHeightAbzug
        .Font = GEBeilagen.Font
      End With

    Catch ex As Exception
      Protokoll("Beilagen.Load: " & ex.Message, True, 0)
    End Try

  End Sub

  Private Sub frmKasseBeilagen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim bEnabled As Boolean = False
    Dim i As Integer = 1

    ' Slot 0 is the "all groups" button; slots 1 to 6 receive group names, so any group after the
    ' sixth gets no button.
    Dim Buttons() As Button = {cmdWG0, cmdWG1, cmdWG2, cmdWG3, cmdWG4, cmdWG5, cmdWG6}
    Try
      If bShowAllMemoryTests Then Call MemoryTest(True, _cB)

      Call Datenbindung()

      Dim sg As String = ""
      For Each dr As DataRow In dtBeilagenWG.Rows
        If i <= 6 Then
          ' Text is cut to 15 characters for display, while Tag keeps the full name because
          ' BeilagenWGClick uses it as the exact Warengruppe filter.
          With Buttons(i)
            sg = dr.Item("Warengruppe").ToString
            .Text = Mid(sg, 1, 15)
            .Tag = sg
            .Visible = True
            .Refresh()
            i += 1
          End With
        End If
      Next      'For Each
      ' LoadBeilagenView marks offered rows in the Anzeige column, so the column must exist on the
      ' shared table before the first lookup.
      With dtBeilagen
        If .Columns.Contains("Anzeige") = False Then
          Using myC As DataColumn = New DataColumn("Anzeige")
            myC.DataType = GetType(Boolean)
            myC.DefaultValue = False
            .Columns.Add(myC)
          End Using
        End If
      End With
      ' Group buttons are only worth showing when there are at least two groups to choose between.
      If dtBeilagenWG.Rows.Count > 1 Then bEnabled = True

      cmdWG0.Visible = bEnabled
      pWG.Visible = bEnabled

      '-----------------------------------------------------------
      Try
        ' Rows.Find in LoadBeilagenView and LoadSelectedBeilagen needs PLU as the primary key; a
        ' failure here is logged and loading continues.
        dtBeilagen.PrimaryKey = New DataColumn() {dtBeilagen.Columns("PLU")}
      Catch ex As Exception
        Protokoll("Beilagen.Load: PrimaryKey setzen" & ex.Message, True, 0)
      End Try
      ' Datenbindung must run first because it creates dtLeft and dtRight, which these two calls
      ' fill.
      Call LoadBeilagenView("")
      Call LoadSelectedBeilagen()

    Catch ex As Exception
      Protokoll("Beilagen.Load: " & ex.Message, True, 0)
    End Try
  End Sub
#End Region

#Region "Form Deactivate"
  Private Sub frmKasseBeilagen_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
    Try
      ' Updating IncomingData after raising means a second Deactivate without further changes
      ' stays silent.
      If IncomingData <> mAuswahl Then
        Call Protokoll(Space(150) & " # # # Änderungen in den Beilagen erkannt => Event auslösen" & vbCrLf & "eingehend " & IncomingData & " =?=  ausgehend " & mAuswahl, False, 0)
        RaiseEvent ChangedBeilagen(mAuswahl)
        IncomingData = mAuswahl
      End If
      ' Drops the helper Anzeige column from the shared dtBeilagen so other code sees the table
      ' without it.
      Call dtBeilagenAddDelView(False)
      Call Protokoll(Space(150) & " # # # frmKasseBeilagen_Deactivate", False, 0)
    Catch ex As Exception
      MsgBox("frmKasseBeilagen_Deactivate  " & ex.ToString)
    End Try

  End Sub
#End Region

#Region "Main/1"
  Private Sub Datenbindung()
    Try
      '------------ALLE----------------------------------------------
      dtLeft = New DataTable("Erlaubt")
      With dtLeft
        With .Columns
          .Clear()
          .Add("Name", GetType(String))
          .Add("PLU", GetType(String))
        End With
        ' The PLU key lets LoadBeilagenView skip a dish that was already added, using
        ' dtLeft.Rows.Contains.
        .PrimaryKey = New DataColumn() {.Columns("PLU")}
      End With
      Dim myTableStyle = New DataGridTableStyle()
      With myTableStyle
        .MappingName = "Erlaubt"
        Dim Spalte1 = New DataGridTextBoxColumn()
        With Spalte1
          ' Only the Name column is visible; PLU has width 0 but still sits at cell index 1, where
          ' SelBeilageToAddOrder reads it.
          .Width = CInt(450 / _nF)
          .MappingName = "Name"
          ' The cell's edit TextBox swallows clicks, so it gets the same double-click handler as
          ' the grid itself and a double-click anywhere adds one portion.
          AddHandler .TextBox.DoubleClick, AddressOf GEBeilagen_DoubleClick
        End With
        Dim Spalte2 = New DataGridTextBoxColumn()
        With Spalte2
          .Width = 0
          .MappingName = "PLU"
        End With
        'Schreiben der Spalten in den Collectionpuffer
        With .GridColumnStyles
          .Add(Spalte1)
          .Add(Spalte2)
        End With
      End With

      With GEBeilagen
        .TableStyles.Clear()
        .TableStyles.Add(myTableStyle)
        .RowHeadersVisible = False
        .DataSource = dtLeft
        .Refresh()
      End With
      '**************************************************************

      'AUSWAHL der vorhandenen Beilagen
      '------------AUSWAHL----------------------------------------------
      dtRight = New DataTable("Auswahl")
      With dtRight
        With .Columns
          .Clear()
          .Add("Name", GetType(String))
          .Add("PLU", GetType(String))
          .Add("Anzahl", GetType(String))
          .Add("OriginalName", GetType(String))
        End With
        ' The resulting column order is Anzahl 0, Name 1, PLU 2, OriginalName 3; only Name is
        ' shown, and OriginalName keeps the bare dish name so Name can be rebuilt when the
        ' quantity changes.
        .Columns("Name").SetOrdinal(1)
        .Columns("PLU").SetOrdinal(2)
        .Columns("Anzahl").SetOrdinal(0)
        .Columns("OriginalName").SetOrdinal(3)
        ' The PLU key lets CheckExistBeilagenOrder find an existing entry, so a repeated pick
        ' raises its quantity and does not add a second row.
        .PrimaryKey = New DataColumn() {.Columns("PLU")}
      End With
      ' The style and its columns stay with the grid, which uses them as long as it shows.
      Dim myTableStyle2 As New DataGridTableStyle()
        With myTableStyle2
          .MappingName = "Auswahl"
          Dim Spalte21 As New DataGridTextBoxColumn()
            With Spalte21
              .Width = CInt(450 / _nF)
              .MappingName = "Name"
            End With
            Dim Spalte22 As New DataGridTextBoxColumn()
              With Spalte22
                .Width = 0
                .MappingName = "PLU"
              End With
              Dim Spalte23 As New DataGridTextBoxColumn()
                With Spalte23
                  .Width = 0
                  .MappingName = "Anzahl"
                End With
                Dim Spalte24 As New DataGridTextBoxColumn()
                  With Spalte24
                    .Width = 0
                    .MappingName = "OriginalName"
                  End With
                  'Schreiben der Spalten in den Collectionpuffer
                  With .GridColumnStyles
                    .Add(Spalte21)
                    .Add(Spalte22)
                    .Add(Spalte23)
                    .Add(Spalte24)
                  End With
        End With

        With GEAuswahl
          .TableStyles.Clear()
          .TableStyles.Add(myTableStyle2)
          .RowHeadersVisible = False
          .DataSource = dtRight
        End With

    Catch ex As Exception
      Protokoll("Beilagen.Datenbindung : " & ex.Message, True, 0)
    End Try
  End Sub

  ''' <summary>
  ''' Drops the form's references to its tables and helper objects when the form is disposed.
  ''' </summary>
  Private Sub frmKasseBeilagen_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    Try
      cWG = Nothing
      OrderItem = Nothing
      ArrWG = Nothing
      dtLeft = Nothing
      dtRight = Nothing
    Catch ex As Exception
      Protokoll("Beilagen.Disposed: " & ex.Message, True, 0)
    End Try
  End Sub
#End Region

#Region "Main/2"
  ''' <summary>
  ''' An empty szWGFilter lists every allowed dish; otherwise only dishes whose Warengruppe equals
  ''' the filter are listed.
  ''' </summary>
  Private Sub LoadBeilagenView(ByVal szWGFilter As String)
    Dim l As Long = Environment.TickCount
    Dim bFilter As Boolean = False
    Dim bAdd As Boolean

    Dim r1 As DataRow

    Dim freieBeilageFound As DataRow = Nothing
    Dim aErlaubtePLUs() As String
    Try
      Call Protokoll(Space(100) & " # # #  LoadBeilagenView  # # # " & dtBeilagen.Rows.Count, False, 0)

      ' Removing and re-adding the column resets every row's Anzeige to False, because the new
      ' column starts with its default; this clears the marks from a previous call.
      Call dtBeilagenAddDelView(False)
      Call dtBeilagenAddDelView(True)
      ' mErlaubteBeilagen holds the PLUs allowed for the dish, separated by "|".
      aErlaubtePLUs = Split(mErlaubteBeilagen, "|")
      If Len(szWGFilter) > 0 Then bFilter = True
      dtLeft.Rows.Clear()
      Dim im As Short
      ' Example: "10|12" with no filter finds PLUs 10 and 12, adds both to dtLeft and sets Anzeige
      ' True on each. A PLU not found in dtBeilagen is skipped.
      For im = 0 To CType(UBound(aErlaubtePLUs), Short)
        r1 = dtBeilagen.Rows.Find(aErlaubtePLUs(im))
        Try
          If r1 IsNot Nothing Then
            bAdd = True
            If bFilter AndAlso r1.Item("Warengruppe").ToString <> szWGFilter Then
              bAdd = False
            End If
            If bAdd Then
              With dtLeft.Rows
                ' Guards against a PLU listed twice in mErlaubteBeilagen, which would otherwise break
                ' the PLU primary key.
                If Not .Contains(r1.Item("PLU")) Then
                  .Add(New Object() {r1.Item("Name"), _
                                     r1.Item("PLU")})
                End If
              End With
              ' The mark keeps the free-extras query below from listing the same dish a second
              ' time.
              r1.Item("Anzeige") = True 'gehört zum Gericht => später dem Empfänger zuordnen !!!!
            End If
          End If
        Catch ex As Exception
          Protokoll("Beilagen.LoadBeilagenView -2 : " & ex.Message, True, 0)
        End Try
      Next im
      Call Protokoll(Space(100) & " # # #  zugeordnete Beilagen-Anzahl = " & CStr(dtLeft.Rows.Count) & _
                     "   Freie Beilagen verwenden ? " & CStr(g_Kasse.UseFreeExtras), False, 0)
      Call Protokoll(Space(100) & " # # #  zugeordnete Beilagen  " & CStr(Environment.TickCount - l) & "  ms", False, 0)
      ' When free extras are enabled, every dtBeilagen row not marked above is also offered,
      ' limited to the same group when a filter is set. Example: with allowed "10|12" and no
      ' filter, all other rows follow.
      If g_Kasse.UseFreeExtras Then
        '----------------------------------------------------------------------------
        ' weitere Beilagen, die egal für welches Gerät zubereitet werden dürfen
        Dim FilterString As String
        Dim dr As DataRow() = Nothing
        FilterString = "Anzeige = False"
        ' Single quotes in the group name are doubled so the DataTable filter expression stays
        ' valid.
        If bFilter Then FilterString = FilterString & " AND Warengruppe = '" & Replace(szWGFilter, "'", "''") & "'"

        dr = dtBeilagen.Select(FilterString)
        If dr IsNot Nothing Then
          For Each freieBeilageFound In dr
            With dtLeft.Rows
              If Not .Contains(freieBeilageFound.Item("PLU")) Then
                .Add(New Object() {freieBeilageFound.Item("Name"), _
                                   freieBeilageFound.Item("PLU")})
              End If
            End With
            freieBeilageFound.Item("Anzeige") = True 'soll der Empfänger später zugeordnet werden
          Next      'For Each
        End If
        Call Protokoll(Space(100) & " + freie Beilagen insgesamt  " & CStr(Environment.TickCount - l) & "  ms", False, 0)
        '-----------------------------------------------------------------------------
      End If

      With GEBeilagen
        .SuspendLayout()
        .DataSource = dtLeft
        .ResumeLayout()
        ' Selecting the first row gives the number buttons a current row to act on straight away.
        If dtLeft.Rows.Count > 0 Then .Select(0)
      End With
    Catch ex As Exception
      Protokoll("Beilagen.LoadBeilagenView: " & ex.Message, True, 0)

    Finally

      Call Protokoll(Space(100) & " bei " & CStr(dtLeft.Rows.Count) & _
                     " Beilagen insgesamt  " & CStr(Environment.TickCount - l) & "  ms", False, 0)
      r1 = Nothing
      aErlaubtePLUs = Nothing
      freieBeilageFound = Nothing

    End Try

  End Sub

  Private Sub LoadSelectedBeilagen()
    Dim dr As DataRow = Nothing
    Dim drToS As DataRow = Nothing
    Dim arBeilagen(), arPLUselected() As String
    Try
      ' Expects the same "Anzahl*PLU|..." format that pBClose_Click writes. An empty mAuswahl is
      ' skipped because Split would return one empty entry.
      arBeilagen = Split(mAuswahl, "|")
      dtRight.Rows.Clear()
      If Len(mAuswahl) > 0 Then
        ' Example: "2*10|1*12" gives two rows, Anzahl "2" with Name "2 * " plus the name of PLU
        ' 10, and Anzahl "1" for PLU 12. An entry without "*" makes arPLUselected(1) raise; the
        ' outer handler logs it, and later entries stay unloaded.
        For i As Short = 0 To CType(UBound(arBeilagen), Short)
          arPLUselected = Split(arBeilagen(i), "*")
          ' A PLU missing from dtBeilagen is dropped here. Closing rebuilds mAuswahl from dtRight,
          ' so that PLU also disappears from the outgoing value.
          dr = dtBeilagen.Rows.Find(arPLUselected(1))
          If dr IsNot Nothing Then
            drToS = dtRight.NewRow
            drToS.Item("Anzahl") = arPLUselected(0)
            drToS.Item("PLU") = dr.Item("PLU")
            drToS.Item("Name") = arPLUselected(0) & " * " & dr.Item("Name")
            drToS.Item("OriginalName") = dr.Item("Name")
            dtRight.Rows.Add(drToS)
          End If
        Next i
      End If
      GEAuswahl.DataSource = dtRight
    Catch ex As Exception
      Protokoll("Beilagen.LoadSelectedBeilagen: " & ex.Message, True, 0)
    Finally
      dr = Nothing
      drToS = Nothing
      arPLUselected = Nothing
    End Try

  End Sub

  ''' <summary>
  ''' Rebuilds mAuswahl from dtRight and closes the form, unless a required side dish is missing.
  ''' </summary>
  Private Sub pBClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBClose.Click
    Dim bHalt As Boolean = True
    Try
      mAuswahl = ""
      ' When mbBeilage is False, mAuswahl stays empty. Closing then clears any incoming choice, and
      ' Deactivate reports a change whenever the incoming value was not empty.
      If mbBeilage Then
        Dim dr As DataRow
        For Each dr In dtRight.Rows
          ' Example: rows (2, PLU 10) and (1, PLU 12) build "2*10|1*12|", and the trailing "|" is
          ' cut below.
          mAuswahl = mAuswahl & dr.Item("Anzahl") & "*" & dr.Item("PLU") & "|"
        Next
        If Strings.Right(mAuswahl, 1) = "|" Then
          mAuswahl = Mid(mAuswahl, 1, Len(mAuswahl) - 1)
        End If
      End If

      ' With an empty choice the form stays open: if the left grid has dishes the user is
      ' prompted, and if it is empty (for example through a group filter) the view switches to all
      ' groups so dishes appear. With no dishes at all the form closes.
      If mForceUseOne Then
        If dtRight.Rows.Count = 0 Then
          If dtLeft.Rows.Count > 0 Then
            MsgBox("Zu diesem Gericht muss eine Beilage ausgewählt werden.", _
                   vbOKCancel + vbInformation, "Auswahl Beilage ")
            bHalt = False
          ElseIf dtBeilagen.Rows.Count > 0 Then
            Call dtBeilagenAddDelView(True)
            MsgBox("Zu diesem Gericht muss eine Beilage ausgewählt werden.", _
                   vbOKCancel + vbInformation, "Auswahl Beilage ")
            BeilagenWGClick(0)
            bHalt = False
          End If
        End If
      End If
    Catch ex As Exception
      Protokoll("frmKasseBeilagen.pBClose_Click " & ex.Message, True, 0)
    Finally
      Call Protokoll(Space(150) & " # # #   frmKasseBeilagen.pBClose => Auswahl = " & mAuswahl, False, 0)
      If bHalt = True Then Me.Close()
    End Try
  End Sub

  Private Sub cmd1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd1.Click
    Zahlen(1)
  End Sub

  Private Sub cmd2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd2.Click
    Zahlen(2)
  End Sub

  Private Sub cmd3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd3.Click
    Zahlen(3)
  End Sub

  Private Sub cmd4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd4.Click
    Zahlen(4)
  End Sub

  Private Sub cmd5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd5.Click
    Zahlen(5)
  End Sub

  Private Sub cmd6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd6.Click
    Zahlen(6)
  End Sub

  Private Sub cmd7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd7.Click
    Zahlen(7)
  End Sub

  Private Sub cmd8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd8.Click
    Zahlen(8)
  End Sub

  Private Sub cmd9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd9.Click
    Zahlen(9)
  End Sub

  Private Sub cmd0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Zahlen(0)
  End Sub
#End Region

#Region "Handling Selected Data"
  Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
    Try
      With GEAuswahl
        ' Removes the selected entry of the right grid, then re-selects whatever row is now
        ' current so the highlight follows.
        If .CurrentRowIndex >= 0 Then dtRight.Rows.RemoveAt(.CurrentCell.RowNumber)
        If .CurrentRowIndex >= 0 Then .Select(.CurrentRowIndex)
      End With
    Catch ex As Exception
      Protokoll("Beilagen.cmdClear.Click " & ex.Message, True, 0)
    End Try
  End Sub

  ''' <summary>
  ''' Adds Zahl portions of the dish under the cursor of the left grid; Zahl 0 only re-selects the
  ''' row. The re-select keeps the current row highlighted for the next press.
  ''' </summary>
  Private Sub Zahlen(ByVal Zahl As Integer)
    Try
      With GEBeilagen
        If .CurrentRowIndex >= 0 Then
          If Zahl > 0 Then Call SelBeilageToAddOrder(CShort(Zahl))
          .Select(.CurrentRowIndex)
        End If
      End With
    Catch ex As Exception
      Protokoll("Beilagen.Zahlen " & ex.Message, True, 0)
    End Try
  End Sub
#End Region

#Region "WG-BUTTONS"
  Private Sub cmdWG1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG1.Click
    BeilagenWGClick(1)
  End Sub

  Private Sub cmdWG2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG2.Click
    BeilagenWGClick(2)
  End Sub

  Private Sub cmdWG3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG3.Click
    BeilagenWGClick(3)
  End Sub

  Private Sub cmdWG4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG4.Click
    BeilagenWGClick(4)
  End Sub

  Private Sub cmdWG5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG5.Click
    BeilagenWGClick(5)
  End Sub

  Private Sub cmdWG6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG6.Click
    BeilagenWGClick(6)
  End Sub

  Private Sub cmdWG0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWG0.Click
    BeilagenWGClick(0)
  End Sub

  ''' <summary>
  ''' Indexes 1 to 6 filter by the group name stored in that button's Tag; 0 and any other index
  ''' reload with no filter.
  ''' </summary>
  Private Sub BeilagenWGClick(ByVal Index As Integer)
    Dim szWGFilter As String = ""

    Dim ArrButtons() As Button = {cmdWG0, cmdWG1, cmdWG2, cmdWG3, cmdWG4, cmdWG5, cmdWG6}
    Try
      Select Case Index
        Case 1 To 6
          szWGFilter = CStr(ArrButtons(Index).Tag)
        Case 0
          szWGFilter = ""
        Case Else

      End Select

      Call LoadBeilagenView(szWGFilter)

    Catch ex As Exception
      Protokoll(Now & " ! ! ! BeilagenWGClick: " & ex.Message, False, 0)
    End Try
  End Sub
#End Region

#Region "Select used Beilage"
  Private Sub GEBeilagen_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GEBeilagen.DoubleClick
    SelBeilageToAddOrder(1)
  End Sub

  ''' <summary>
  ''' Reads the visible name (cell 0) and the hidden PLU (cell 1) of the current left-grid row and
  ''' builds a detached dtRight row. AddBeilagenToOrder then either adds it or merges its quantity.
  ''' </summary>
  Private Sub SelBeilageToAddOrder(ByVal nAnzahl As Short)
    Dim row As DataRow = Nothing
    Dim szPLU As String = Nothing
    Dim szName As String = Nothing

    Dim index As Short = -1
    Try
      With GEBeilagen
        index = CType(.CurrentCell.RowNumber, Short)
        szPLU = CType(.Item(index, 1), String)
        szName = CType(.Item(index, 0), String)
      End With
      row = dtRight.NewRow
      row.Item("Anzahl") = nAnzahl
      row.Item("Name") = nAnzahl & " * " & szName
      row.Item("PLU") = szPLU
      row.Item("OriginalName") = szName
      Call AddBeilagenToOrder(row)

    Catch ex As Exception
      Protokoll("Beilagen.SelBeilageToAddOrder  " & ex.Message, True, 0)
    Finally
      row = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Adds NewRow when its PLU is not yet chosen; otherwise adds its Anzahl to the existing row.
  ''' Example: existing "2" plus new 3 gives 5, and Name becomes "5 * " plus OriginalName.
  ''' </summary>
  Private Sub AddBeilagenToOrder(ByVal NewRow As DataRow)
    Dim drVorhanden As DataRow = Nothing
    Try
      drVorhanden = CheckExistBeilagenOrder(CType(NewRow.Item("PLU"), String))
      If drVorhanden Is Nothing Then
        dtRight.Rows.Add(NewRow)
      Else
        With drVorhanden
          ' Anzahl is a string column, so both values are converted to Integer before adding.
          .Item("Anzahl") = CType(.Item("Anzahl"), Integer) + _
                            CType(NewRow.Item("Anzahl"), Integer)
          .Item("Name") = .Item("Anzahl") & " * " & .Item("OriginalName")
        End With
      End If

    Catch ex As Exception
      Protokoll(Now & " ! ! ! frmKasseBeilagen.AddBeilagenToOrder  " & ex.Message, False, 0)
    End Try
  End Sub

  ''' <summary>
  ''' Returns the dtRight row with this PLU, or Nothing when the PLU is Nothing, no row matches or
  ''' the lookup raises.
  ''' </summary>
  Private Function CheckExistBeilagenOrder(ByVal strPLU As String) As DataRow
    Dim drVorhanden As DataRow = Nothing
    Try
      If strPLU IsNot Nothing Then drVorhanden = dtRight.Rows.Find(strPLU)
    Catch ex As Exception
      drVorhanden = Nothing
    Finally
      CheckExistBeilagenOrder = drVorhanden
    End Try
  End Function
#End Region

#Region "Subs and Functions - OLD"
  ''' <summary>
  ''' bAdd True adds the Boolean Anzeige column (default False) when it is missing; False removes it
  ''' when present. Calling False then True resets every row's flag.
  ''' </summary>
  Private Sub dtBeilagenAddDelView(Optional ByVal bAdd As Boolean = True)
    With dtBeilagen.Columns
      If bAdd Then
        If .Contains("Anzeige") = False Then
          Using col As DataColumn = New DataColumn("Anzeige")
            col.DataType = GetType(Boolean)
            col.DefaultValue = False
            .Add(col)
          End Using
        End If
      Else
        If .Contains("Anzeige") = True Then
          .Remove("Anzeige")
        End If
      End If
    End With
  End Sub
#End Region

End Class
