' Builds and wires the touch controls of the cashier form's shortcut view: a grid of 32 article
' buttons, a column of 8 group buttons, and arrow controls that page through articles and groups.
' Arrow clicks change the page number or group window kept in form fields and on the up arrow,
' then reload through LoadShortCuts and LoadGruppen. Switching tabs resizes the tab control and
' panels for the chosen page and, when leaving the shortcut page, saves pending shortcut orders.
' Two data grids are bound to the menu and product group tables, and clicking them picks a dish or
' filters dishes by group. All sizes and positions are divided by _nF.
Option Strict Off
Option Explicit On

Partial Public Class frmKasse
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Recreates the 32 article buttons in pcmdArtikel and stores each in Artikel(I); the tab handler
  ''' later walks that array to reset quantities.
  ''' </summary>
  Private Sub LoadShortCutsButton()

    Dim CurrentArtikel As ShortCut
    Dim nLineIndex, I As Integer

    ' Button width is 75 scaled by _nF; with _nF = 2, CInt(37.5) rounds to even and gives 38.
    Dim nWidth As Integer = CInt(75 / _nF)
    Dim nStartX As Integer

    ' CREATE PERFORMANCE COUNTER
    Dim sw As New OpenNETCF.Diagnostics.Stopwatch
    ' The stopwatch is started inside Try so that the Finally block can always log the elapsed
    ' time, even when building a button throws.
    Try
      sw.Start()
      ' CREATE SHAPES
      If (ShortCutPoints Is Nothing) Then ShortCutPoints = Kurven("S", False, 0, CInt(nHeightShortCutArtikel - 4 / _nF))

      With pcmdArtikel
        ' Layout is suspended while the buttons are added; the matching ResumeLayout sits in
        ' Finally so the panel is not left suspended after an error.
        .SuspendLayout()
        .Controls.Clear()

        ' BUTTON CREATION (ONE AT A TIME)
        For I = 0 To 31
          ' Buttons are grouped in fours: nLineIndex picks the vertical slot from _GY, and I - 4 *
          ' nLineIndex (0 to 3) picks the horizontal slot from _AX. For I = 13 the case 12 To 15
          ' gives nLineIndex 3, so the button goes to (_AX(1), _GY(3)), both divided by _nF.
          Select Case I
          Case 00 To 03 : nLineIndex = 0 : nStartX = 1
          Case 04 To 07 : nLineIndex = 1 : nStartX = 28
          Case 08 To 11 : nLineIndex = 2 : nStartX = 57
          Case 12 To 15 : nLineIndex = 3 : nStartX = 84
          Case 16 To 19 : nLineIndex = 4 : nStartX = 111
          Case 20 To 23 : nLineIndex = 5 : nStartX = 138
          Case 24 To 27 : nLineIndex = 6 : nStartX = 165
          Case 28 To 31 : nLineIndex = 7 : nStartX = 192
          End Select

          If _DPI Then nStartX *= 2

          ' The shape points are created only once and shared by every article button.
          CurrentArtikel = New ShortCut(CShort(I), False, ShortCutPoints, WLAN.ButtonFontSize)
          With CurrentArtikel
            .Name = "Artikel_" & I
            .Size = New System.Drawing.Size(nWidth, CInt(nHeightShortCutArtikel - 2 / _nF))
            .Location = New System.Drawing.Point(CInt(_AX(I - 4 * nLineIndex) / _nF), CInt(_GY(nLineIndex) / _nF))
          End With

          .Controls.Add(CurrentArtikel)
          ' Clicks are routed to ArtikelClick; the handler is added each time the buttons are
          ' rebuilt, but the old buttons were removed by Controls.Clear.
          AddHandler CurrentArtikel.ArtikelClick, AddressOf ArtikelClick
          Artikel(I) = CurrentArtikel
        Next

      End With


    Catch ex As Exception
      Protokoll("KASSE.LoadShortCutsButton " & ex.ToString, True)
    Finally
      sw.Stop()
      Protokoll("LoadShortCutsButton dauert insgesamt " & sw.ElapsedMilliseconds & " ms")

      ' CLEAN-UP
      CurrentArtikel = Nothing

      pcmdArtikel.ResumeLayout()
      ' Resets the cursor in case a caller set a wait cursor before loading.
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Try

  End Sub
  ''' <summary>
  ''' Rebuilds the 8 group buttons as a single column in pGroups. They use the same _GY row
  ''' positions as the article grid, so each group lines up with one article row.
  ''' </summary>
  Private Sub LoadShortCutsGroup()

    Dim CurrentArtikel As ShortCut
    Dim I As Integer

    Dim nWidth As Integer = CInt(72 / _nF)

    Try
      ' CREATE SHAPES
      If (ShortCutGroupPoints Is Nothing) Then ShortCutGroupPoints = Kurven("S", True, 0, CInt(nHeightShortCutArtikel - 4 / _nF))

      With pGroups
        .SuspendLayout()
        .Controls.Clear()

        For I = 0 To 7
          ' The True flag and the separate ShortCutGroupPoints shape mark these as group buttons.
          ' They raise GroupClick rather than ArtikelClick.
          CurrentArtikel = New ShortCut(CShort(I), True, ShortCutGroupPoints, WLAN.ButtonFontSize)
          With CurrentArtikel
            .Name = "Gruppe_" & I
            .Location = New Drawing.Point(1, CInt(_GY(I) / _nF))
            .Size = New Drawing.Size(nWidth, CInt(nHeightShortCutArtikel - 2 / _nF))
            ' Logs each group button's size and final position so layout problems can be traced
            ' per index.
            Protokoll(Space(25) & I & "  # # #  ShortCutGroups  Breite * Höhe   " & nWidth & "*" & nHeightShortCutArtikel - 2 / _nF & vbCrLf & " Position " & .Left & " x " & .Top)
          End With

          .Controls.Add(CurrentArtikel)

          AddHandler CurrentArtikel.GroupClick, AddressOf GruppeClick
        Next

      End With

    Catch ex As Exception
      Protokoll("KASSE.LoadShortCutsGroup " & ex.ToString, True)
    Finally
      pGroups.ResumeLayout()
      ' CLEAN-UP
      CurrentArtikel = Nothing
      Cursor.Current = Cursors.Default
    End Try

  End Sub
  ''' <summary>
  ''' Fills the two paging panels with an up arrow, a down arrow and a page label each. The add
  ''' order matters: UpDownGClick reads Controls.Item(0) as the up arrow and Item(1) as the down
  ''' arrow of cmdPageGroups.
  ''' </summary>
  Private Sub LoadPfeile()

    Dim PfeilUp, PfeilDown As Pfeil ' Artikel Page -> UP - Down
    Dim PfeilUpG, PfeilDownG As Pfeil ' Gruppen Page -> UP - Down
    Dim Font As System.Drawing.Font
    Dim nY As Integer
    Try
      Font = New System.Drawing.Font("Arial", 8, FontStyle.Bold)
      ' The down arrows' top is derived from nX minus 50, scaled by _nF.
      nY = CInt((nX - 50) / _nF)

      With pcmdPage
        .SuspendLayout()
        With .Controls
          .Clear()
          ' ADD UP AND DOWN ARROWS
          PfeilUp = New Pfeil()
          With PfeilUp
            .Name = "UP"
            .Left = 1
            .Top = CInt(5 / _nF)
            .Kurve = PfeilUpPoints
            .Status = "U"
          End With
          .Add(PfeilUp)
          AddHandler PfeilUp.Click, AddressOf UpDownClick

          PfeilDown = New Pfeil()
          With PfeilDown
            .Name = "Down"
            .Left = 1
            .Top = nY
            .Kurve = PfeilDownPoints
            .Status = "D"
          End With
          .Add(PfeilDown)
          AddHandler PfeilDown.Click, AddressOf UpDownClick

          With lblPage
            .ForeColor = Color.Black
            .Font = Font
            .Top = 50
            .Left = 3
            .Width = 14
            .Height = 14 '  X und Y vertauscht
          End With
          .Add(lblPage)

        End With
      End With

      With cmdPageGroups
        .SuspendLayout()
        With .Controls
          .Clear()
          ' ADD UP AND DOWN ARROWS
          PfeilUpG = New Pfeil()
          With PfeilUpG
            .Name = "UpG"
            .Left = 1
            .Top = CInt(5 / _nF)
            .Kurve = PfeilUpPoints
            .Status = "U"
            ' The group up arrow's GroupIndex holds the first group of the visible window;
            ' UpDownGClick reads and updates it.
            .GroupIndex = 0
          End With
          .Add(PfeilUpG)
          AddHandler PfeilUpG.Click, AddressOf UpDownGClick

          PfeilDownG = New Pfeil()
          With PfeilDownG
            .Name = "DownG"
            .Left = 1
            .Top = nY
            .Kurve = PfeilDownPoints
            .Status = "D"
            .GroupIndex = 7
          End With
          .Add(PfeilDownG)
          AddHandler PfeilDownG.Click, AddressOf UpDownGClick

          With lGroup
            .ForeColor = Color.Black
            .Font = Font
            .Top = 50
            .Left = 3
            .Width = 14
            .Height = 14 '  X und Y vertauscht
          End With
          .Add(lGroup)
        End With
      End With

      ' Only the local reference is dropped; both labels still hold and use the font.
      Font = Nothing

    Catch ex As Exception
      Protokoll("frmKasse.LoadPfeile " & ex.ToString, True)
    Finally
      ' Both panels resume layout in Finally, matching the SuspendLayout calls even if building
      ' the arrows fails.
      pcmdPage.ResumeLayout()
      cmdPageGroups.ResumeLayout()

      PfeilUp = Nothing : PfeilDown = Nothing : PfeilUpG = Nothing : PfeilDownG = Nothing
      Cursor.Current = Cursors.Default
    End Try

  End Sub
  ''' <summary>
  ''' Steps the article page within 0 to 7 and reloads the shortcuts of the current group. At a
  ''' limit nothing is reloaded, but the label is still refreshed: on page 7 a Down click keeps page
  ''' 7 and shows "8".
  ''' </summary>
  Private Sub UpDownClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Try
      If DirectCast(sender, Control).Name = "UP" Then
        If nShortCutPageNumber > 0 Then
          nShortCutPageNumber -= 1
          LoadShortCuts(GroupIndex, nShortCutPageNumber)
        End If
      Else
        If nShortCutPageNumber < 7 Then
          nShortCutPageNumber += 1
          LoadShortCuts(GroupIndex, nShortCutPageNumber)
        End If
      End If
      ' The label shows the page 1-based and is turned red after every click.
      lblPage.Text = CStr(nShortCutPageNumber + 1)
      lblPage.BackColor = Color.Red

    Catch ex As Exception
      Protokoll("KASSE.UpDownClick" & ex.Message, True)
    End Try
  End Sub
  ''' <summary>
  ''' Moves the group window by 8. The window start lives in the up arrow's GroupIndex and the down
  ''' arrow gets start + 8. With start 8, an Up click gives 0; another Up click gives -8, which is
  ''' clamped to 0 and reloaded anyway.
  ''' </summary>
  Private Sub UpDownGClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    Dim bIsDown As Boolean = False
    Dim PfeilGeklickt, PfeilDownG, PfeilUpG As Pfeil
    Dim nGroupIndex As Integer = 0


    Try
      With cmdPageGroups.Controls
        PfeilUpG = CType(.Item(0), Pfeil) ' UpG
        PfeilDownG = CType(.Item(1), Pfeil) ' DownG
      End With

      PfeilGeklickt = CType(sender, Pfeil)
      If PfeilGeklickt.Status = "D" Then
        bIsDown = True ' Down
      End If
      If bIsDown Then
        nGroupIndex = PfeilUpG.GroupIndex + 8
      Else
        nGroupIndex = PfeilUpG.GroupIndex - 8
      End If
      If nGroupIndex < 0 Then nGroupIndex = 0
      PfeilUpG.GroupIndex = nGroupIndex
      PfeilDownG.GroupIndex = nGroupIndex + 8
      ' After the groups are reloaded, the article view jumps to page 0 of the first group in the
      ' new window.
      LoadGruppen(nGroupIndex)
      LoadShortCuts(nGroupIndex, 0)

    Catch ex As Exception
      Protokoll("KASSE.UpDownGroupClick" & ex.Message, True)
    Finally
      PfeilGeklickt = Nothing
      PfeilUpG = Nothing
      PfeilDownG = Nothing
    End Try
  End Sub
  ''' <summary>
  ''' Adjusts layout when the tab changes and is skipped while bTabRefresh is set. During the
  ''' Select, TabControl1.Tag still holds the name of the previously selected page, because it is
  ''' only updated afterwards.
  ''' </summary>
  Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

    Dim I As Integer

    Try
      If Not bTabRefresh Then
        With TabControl1
          Protokoll(" # # # #  TabControl1.TabPages.Klick " & .TabPages(.SelectedIndex).Name & " Index =  " & .SelectedIndex & " # # # # #  ")


          Select Case .TabPages(.SelectedIndex).Name
          Case "Order"
            EingabeExit()

            ' The Order page sits 60 (scaled) below the top; it is moved there only if the tab
            ' control is still at the top.
            If .Top = 0 Then .Location = New System.Drawing.Point(0, CInt(60 / _nF))
            .Height = CInt(580 / _nF) '  (468) 
            Karte.Height = CInt(267 / _nF) ' (210)
            ShortCuts.Height = CInt(267 / _nF) '(210)

            ReSize()
            KassePanel.Visible = True
            If Not .Tag Is Nothing Then
              ' Leaving the ShortCuts page with pending shortcut orders shows the wait color. It
              ' creates and starts the order thread only if it does not exist yet, then saves the
              ' orders and refreshes the order list.
              If .Tag.ToString = "ShortCuts" Then
                If cShortCutOrders.Count > 0 Then
                  lvwOrder.BackColor = colorWait
                  If ShortCutOrder Is Nothing Then
                    CreateThread()
                    ShortCutOrder.Start()
                  End If
                  ShortCutOrderSave()
                  FillPDAOrders("Tab-Wechsel von ShortCuts zu Orders")
                End If
              End If
            End If
          Case "ShortCuts", "Karte"
            ' A page whose Tag is "0" cannot be shown; selecting index 0 instead raises this
            ' handler again for the Order page.
            If .TabPages(.SelectedIndex).Tag <> "0" Then
              .Location = New System.Drawing.Point(0, 0)
              .Height = CInt(Me.Height / _nF) '(588)
              Karte.Height = nZ
              Splitter.Height = nZ
              GEGericht.Height = nX
              GEGruppe.Height = nX
              ShortCuts.Height = nZ
              pcmdPage.Width = CInt(44 / _nF)
              cmdPageGroups.Width = pcmdPage.Width
              pcmdArtikel.Left = pcmdPage.Width + pGroups.Width
              KassePanel.Visible = False
            Else
              TabControl1.SelectedIndex = 0
            End If

            ' On the ShortCuts page, logs the panel geometry and clears any positive quantity left
            ' on the article buttons.
            If .TabPages(.SelectedIndex).Name = "ShortCuts" Then
              Protokoll(" # # # # # # " & vbCrLf & "Groups: " & pGroups.Height & "   " & pGroups.Left & "  (" & pGroups.Width & ")  => " & (pGroups.Left + pGroups.Width) & _
                              "  Pfeile Groups: " & cmdPageGroups.Height & "   " & cmdPageGroups.Left & "  (" & cmdPageGroups.Width & ")  => " & (cmdPageGroups.Left + cmdPageGroups.Width) & _
                              "  Artikel: " & pcmdArtikel.Height & "   " & pcmdArtikel.Left & "  (" & pcmdArtikel.Width & ")  => " & (pcmdArtikel.Left + pcmdArtikel.Width) & _
                              "  Pfeile Artikel: " & pcmdPage.Height & "   " & pcmdPage.Left & "  (" & pcmdPage.Width & ") # # # # # # ")

              For I = 0 To 31
                If Not Artikel(I) Is Nothing Then
                  With Artikel(I)
                    If .Menge > 0 Then .Menge = 0
                  End With
                End If
              Next
            End If
          End Select
          ' Tag is updated only when it already holds a value, so an initial value must be set
          ' elsewhere for the previous-page check to work.
          If Not .Tag Is Nothing Then
            If .Tag.ToString <> .TabPages(.SelectedIndex).Name Then
              .Tag = .TabPages(.SelectedIndex).Name
            End If
          End If
        End With
      End If

    Catch ex As Exception
      Protokoll("KASSE.SelectedIndexChanged " & ex.Message, True)
    End Try
  End Sub
  ''' <summary>
  ''' Binds the menu grid to the PDAKarte table and the group grid to the WarenGruppen table through
  ''' table styles matched by MappingName.
  ''' </summary>
  Private Sub Datenbindung_Speisekarte()

    Dim TStyleKarte As DataGridTableStyle
    Dim ColKartePLU, ColKarteName As DataGridTextBoxColumn

    Dim TStyleGruppen As DataGridTableStyle
    Dim ColGruppenBez As DataGridTextBoxColumn

    Try
      ' TAB-Style generieren
      TStyleKarte = New DataGridTableStyle
      ColKartePLU = New DataGridTextBoxColumn
      ColKarteName = New DataGridTextBoxColumn

      TStyleKarte.MappingName = "PDAKarte"

      ColKarteName.Width = CInt(500 / _nF)
      ColKarteName.MappingName = "Name"
      ' Double-clicking inside the name column's edit box also selects the dish, not just
      ' double-clicking the grid.
      AddHandler ColKarteName.TextBox.DoubleClick, AddressOf GEGericht_DoubleClick
      ' PLU has zero width, so it is hidden, but it stays column 1, which GEGericht_DoubleClick
      ' reads.
      ColKartePLU.Width = 0
      ColKartePLU.MappingName = "PLU"

      ' Spalten TAB-Style hinzufügen
      With TStyleKarte.GridColumnStyles
        .Add(ColKarteName)
        .Add(ColKartePLU)
      End With

      With GEGericht
        .TableStyles.Clear()
        .TableStyles.Add(TStyleKarte)

        .RowHeadersVisible = False
        .DataSource = dtKarte
        .Refresh()
      End With

      TStyleGruppen = New DataGridTableStyle
      ColGruppenBez = New DataGridTextBoxColumn

      TStyleGruppen.MappingName = "WarenGruppen"
      ' Unlike the name column, this width is not scaled by _nF.
      ColGruppenBez.Width = 500
      ColGruppenBez.MappingName = "WarenGruppe"

      TStyleGruppen.GridColumnStyles.Add(ColGruppenBez)

      With GEGruppe
        .TableStyles.Clear()
        .TableStyles.Add(TStyleGruppen)

        .RowHeadersVisible = False
        .BackColor = Color.Azure
        .DataSource = dtWarengruppen
        .Refresh()
      End With

    Catch ex As Exception
      Protokoll("KASSEDatenbindung " & ex.Message, True)
    End Try
  End Sub

  ''' <summary>
  ''' Copies the PLU from hidden column 1 of the current row into txtPLU, then runs the same path as
  ''' pressing Enter. It then refreshes the orders and switches back to the Order tab, which runs
  ''' the tab handler.
  ''' </summary>
  Private Sub GEGericht_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GEGericht.DoubleClick

    ' Wahl eines Gerichtes über die Karte
    Try
      txtPLU.Text = CStr(GEGericht.Item(GEGericht.CurrentCell.RowNumber, 1))

      cmdEnter_Click(sender, e)

      Protokoll(Space(100) & " Start FillPDAOrders nach GerichtDoubleClick")
      FillPDAOrders("GerichtDoubleClick")

      TabControl1.SelectedIndex = 0
    Catch ex As Exception
      Protokoll("KASSE.GEGericht.DoubleClick " & ex.ToString, True)
    End Try

  End Sub
  Private Sub GEGruppe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GEGruppe.Click
    ' Column 0 holds the WarenGruppe name, which is passed on to load that group's dishes.
    LoadGerichtByWarenGruppe(CStr(GEGruppe.Item(GEGruppe.CurrentCell.RowNumber, 0)), True)
  End Sub

  Private Sub TCP_Storno_Connected(ByVal sender As Object, ByVal _connected As Boolean) Handles TCP_Storno.Connected

  End Sub
  Private Sub TCP_Storno_Exception(ByVal sender As Object, ByVal _ex As System.Exception) Handles TCP_Storno.Exception
    ' Errors from the storno connection are only logged; nothing is retried here.
    Protokoll("KASSE.TCP_Storno: beim Storno-Versand an den Server: " & _ex.Message, True)
  End Sub
End Class
