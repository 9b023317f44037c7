' Fills the order list view from a staged collection of items, and precomputes curve point sets,
' shortcut widths and, when the menu is shown, empty product-group and menu tables on a one-shot
' background worker. ShowListViewOrder moves every item from cListViewItems into lvwOrder and then
' empties the collection, guarded by a flag so that calls cannot overlap. InitBWPreLoad must run
' before the worker starts, because the completion handler disposes the worker and clears the
' field. The remaining handlers log a panel state change, store a new side-dish selection with a
' change flag, and cap the guest number.
Imports System.Threading

Imports ZenvaVio.GlobaleVars

Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form

#Region "Declarations intern"

    Private Structure LastSelect
        Public PdaID As Long
        Public ServerID As Long
        Public lvwIndex As Integer
        Public SendeKZ As Integer
    End Structure

#End Region


#Region "Control-Laden"

#Region "lvwOrder"

    Private Sub ShowListViewOrder()
        ' 06.04.2013  refresh mit suspendLayout / resumeLayout sowie das BackColor aufheben kostet hier ca. 25% mehr gegenüber ohne
        ' 07.04.2013  anschalten/abschalten Zeichnen der Controls, um bessere Performance zu erhalten
        ' 10.04.2013  Vollständig überarbeitet. ohne BackGroundworker, ohne invoke
        Dim sw As OpenNETCF.Diagnostics.Stopwatch = New OpenNETCF.Diagnostics.Stopwatch
        Dim nI As Int16 = 0
        Dim lvw As ListView
        Dim lvi As ListViewItem
        Try
            ' The flag is reset in the Finally block, so every exit path frees it, early exits
            ' included. It also stops a nested call made from the DoEvents inside the loop.
            If bReloadWorking Then
                Protokoll("SHOWLISTVIEWORDER :   ist bereits in Arbeit, d.h. es kann jetzt nicht nachgeladen werden.", False, 0)
                Exit Sub
            End If

            Me.bReloadWorking = True
            ' With nothing staged, only the background colour is reset and the existing rows stay.
            ' The Finally block still logs 0 items and 0 ms, because the stopwatch has not started
            ' yet.
            If cListViewItems.Count = 0 Then
                Me.lvwOrder.SuspendLayout()
                Me.lvwOrder.BackColor = Me.colorNormal
                Me.lvwOrder.ResumeLayout()
                Protokoll("ShowListViewOrder  0 DS vorhanden => lvwOrder.BackColor = colorNormal", False, LogArt.Orders)
                Exit Sub
            End If

            Protokoll("SHOWLISTVIEWORDER :    Collection zum Nachladen enthält " & cListViewItems.Count & " Items", False, LogArt.Dplg)
            ' Nur als interner Abgleich / Prüfung
            If cListViewItems.Count <> nCountServerOrders + nCountNewOrders + nCountNoSend Then
                Thread.Sleep(300)
                If cListViewItems.Count <> nCountServerOrders + nCountNewOrders + nCountNoSend Then
                    Thread.Sleep(300)
                End If
            End If

            sw.Start()
            lvw = Me.lvwOrder

            If lvw.Items.Count > 0 Then
                lvw.Items.Clear()
            End If

            lvw.SuspendLayout()

            For Each lvi In cListViewItems
                lvw.Items.Add(lvi)
                ' When nI is 16, the 17th item has just been added. Layout is resumed and DoEvents
                ' runs once, so the first rows can paint before the rest are added.
                If nI = 16 Then
                    lvw.ResumeLayout()
                    Application.DoEvents()  ' für lvw mit DoEvent
                    lvw.SuspendLayout()
                End If
                nI += 1
            Next

            ' Clearing the collection means each call consumes the items it staged. A second call
            ' with nothing new only resets the colour.
            cListViewItems.Clear()
            lvw.BackColor = Me.colorNormal
            Protokoll("ShowListViewOrder  " & nI & " DS vorhanden => lvwOrder.BackColor = colorNormal", False, LogArt.Orders)

            lvw.ResumeLayout()
            lvw = Nothing
        Catch ex As Exception
            Protokoll("KASSE.ShowListViewOrder " & ex.Message, True, 0)
        Finally
            bReloadWorking = False
            Protokoll("SHOWLISTVIEWORDER :  Anzeige der  " & nI & "  Bestellungen nach " & sw.ElapsedMilliseconds & " ms beendet" & vbCrLf, False, LogArt.Dplg)
        End Try

    End Sub

#End Region

#Region "Load kurven im backgroundworker"

    Private Sub InitBWPreLoad()
        ' The worker is built with the form and supports cancellation. Both handlers are attached
        ' here, so this must run before each start, since completion throws the worker away.
        bwPreLoad = New OpenNETCF.ComponentModel.BackgroundWorker(Me)
        bwPreLoad.WorkerSupportsCancellation = True
        AddHandler bwPreLoad.DoWork, AddressOf bwPreLoad_DoWork
        AddHandler bwPreLoad.RunWorkerCompleted, AddressOf bwPreLoad_RunWorkerCompleted

    End Sub

    Private Sub bwPreLoad_DoWork(sender As Object, e As OpenNETCF.ComponentModel.DoWorkEventArgs)
        Try
            ' Worked example: nX = 800 and _nF = 1 gives (100 - 1 - 1) * 1 = 98. With _nF = 2 it
            ' gives (99 / 2 - 1) * 2 = 97, before any conversion to the field's type.
            nHeightShortCutArtikel = ((nX / 8 - 1) / _nF - 1) * _nF ' Wenn 1 Spalte nehme 1/8, Wenn 2 Spalten nimm 2/8
            GlobaleVars.ShortCutPoints = GlobaleVars.Kurven("S", False, 0, nHeightShortCutArtikel - (4 / _nF))  ' warengruppen-abhängig (kleine  Kurve)
            GlobaleVars.ShortCutGroupPoints = GlobaleVars.Kurven("S", True, 0, nHeightShortCutArtikel - (4 / _nF))   ' warengruppen-abhängig (grosse Kurve)
            GlobaleVars.PfeilDownPoints = GlobaleVars.Kurven("P", False, 2, 69) ' Pfeile unten
            GlobaleVars.PfeilUpPoints = GlobaleVars.Kurven("P", False, 0, 69) ' Pfeile oben

            If WLAN.ShowKarte = True Then

                ' Warengruppen in dtWarengruppen:  Wird hier schon gefüllt, da im 2. Thread
                dtWarengruppen = New DataTable("WarenGruppen")
                With dtWarengruppen.Columns
                    .Clear()
                    .Add("WarenGruppe", GetType(System.String))
                End With

                ' Both tables get their columns here and are left without rows. LoadWarenGruppen
                ' is then called with dtWarengruppen already in place.
                dtKarte = New DataTable("PDAKarte")
                With dtKarte.Columns
                    .Clear()
                    .Add("Name", GetType(System.String))
                    .Add("PLU", GetType(System.String))
                End With

                LoadWarenGruppen()
            End If

            If WLAN.ShowShortCut = True Then
                ' In each case the two widths add up to 350 / _nF, and a larger font moves width
                ' from the first entry to the second. A font size above 13 leaves nW as it was.
                Select Case WLAN.ListFontSize
                    Case Is <= 9
                        nW(0) = 265 / _nF
                        nW(1) = 85 / _nF
                    Case 10, 11
                        nW(0) = 255 / _nF
                        nW(1) = 95 / _nF
                    Case 12, 13
                        nW(0) = 245 / _nF   ' wenn 1 Spalte nehme 2/3 , wenn 2 Spalten 1/3 von 2/3
                        nW(1) = 105 / _nF    'gleiche Höhe wie ShortCutPoints
                End Select
            End If

        Catch exc As Exception
            Protokoll("KASSE.bwPreLoad_DoWork " & exc.Message, True, 0)
        End Try
    End Sub

    Private Sub bwPreLoad_RunWorkerCompleted(sender As Object, e As OpenNETCF.ComponentModel.RunWorkerCompletedEventArgs)
        ' Disposing the worker and setting it to Nothing makes the preload a one-time run.
        ' Starting it again needs InitBWPreLoad first.
        bwPreLoad.Dispose()
        bwPreLoad = Nothing
        Protokoll(Space(150) & "* * *  einmaligem Kurven berechnet + Warengruppen geladen => Worker geschlossen ", False, 0)
    End Sub

#End Region

    Private Sub CountPanel_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CountPanel.EnabledChanged
        Protokoll(Space(150) & "* * *  Verfügbarkeit vom CountPanel geändert", False, 0)
    End Sub

#End Region ' Control-Loading

    Private Sub ChangedBeilagen(ByVal strBeilagen As String)

        Protokoll(Space(50) & "bChangedBeilagen wurde gesetzt und Inhalt der neuen Auswahl ist: " & strBeilagen & " ******************", False, 0)
        ' The new selection is stored on SelOrder, and bChangedBeilagen is set so that other code
        ' can see a replacement was made.
        SelOrder.GewaehlteBeilagen = strBeilagen
        bChangedBeilagen = True

    End Sub

    Private Sub txtGuest_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGuest.TextChanged
        Dim lGuest As Long
        Try
            ' Text that is not numeric, empty text included, makes CLng throw; the empty Catch
            ' ignores it, and the text stays as typed. For example, "40000" shows the message and
            ' writes "32001", which fires this handler again and then passes the check.
            lGuest = CLng(txtGuest.Text)
            If lGuest > 32001 Then
                MsgBox("Als maximale Gastnummer ist die Nummer 32001 erlaubt.")
                txtGuest.Text = "32001"
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
