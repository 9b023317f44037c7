' A dialog for entering an item's name, its tax rate and a receipt printer, whose results the
' caller reads back through ArtikelName, Steuersatz and Drucker. Values set on ArtikelName and
' Steuersatz before the form loads become the first entries of the two combo boxes. While the user
' edits, each LostFocus handler adds newly typed text as a combo item and copies the selection
' into the backing field. cmdOK and cmdAuslage then map the chosen printer text onto
' System_Printers before the form closes.
Imports System.Data.SqlServerCE

Public Class frmKasseFreierArtikel

    Private mszName As String
    Private mdblSteuer As Double
    Private mSysPrinter As System_Printers

    ''' <summary>
    ''' Set by TextChanged and cleared once LostFocus has added the typed text, so a combo box gains
    ''' a new item only when its text was edited since the last focus loss.
    ''' </summary>
    Private bTxtNameChanged As Boolean = False
    Private bTxtMwstChanged As Boolean = False

#Region "Properties"
    Friend Property ArtikelName() As String
        Get
            Return mszName
        End Get
        Set(ByVal Value As String)
            mszName = Value
        End Set
    End Property

    Friend Property Steuersatz() As Double
        Get
            Return mdblSteuer
        End Get
        Set(ByVal Value As Double)
            mdblSteuer = Value
        End Set
    End Property

    Friend Property Drucker() As System_Printers
        Get
            Return mSysPrinter
        End Get
        Set(ByVal Value As System_Printers)
            mSysPrinter = Value
        End Set
    End Property
#End Region

    Private Sub frmKasseFreierArtikel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objVal As Object

        'Combo-, Drucker- und Mwst-Namensbox mit Werten füllen
        With cmbArtikel
            ' The same object is both added and selected, so SelectedItem points at exactly the
            ' item just added.
            objVal = mszName
            .Items.Add(objVal)
            .SelectedItem = objVal
        End With

        With cmbMwst
            objVal = mdblSteuer
            .Items.Add(objVal)
            .SelectedItem = objVal
        End With

        With cmbDrucker
            ' Selected by default, so Drucker stays spNothing unless another printer is chosen.
            ' These four strings must match the Case labels in cmdAuslage_Click and cmdOK_Click
            ' exactly, or the choice falls through to Case Else and becomes spStation.
            objVal = "Kein Belegdruck"
            .Items.Add(objVal)
            .SelectedItem = objVal
            .Items.Add("Stationsdrucker")
            .Items.Add("Küchendrucker")
            .Items.Add("Thekendrucker")
        End With

        ' The input panel is switched on for the lifetime of the form and off again in the Closed
        ' handler.
        InputPanel.Enabled = True
    End Sub

    Private Sub frmKasseFreierArtikel_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        InputPanel.Enabled = False
    End Sub

    Private Sub cmdAuslage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAuslage.Click
        Try
            ' Only the printer is taken from the controls here. Name and tax keep whatever the
            ' LostFocus handlers or the initial property values left in the fields. Any exception
            ' sets Cancel, and Finally closes the form in both cases.
            Select Case cmbDrucker.SelectedItem.ToString()
                Case "Kein Belegdruck"
                    mSysPrinter = System_Printers.spNothing

                Case "Küchendrucker"
                    mSysPrinter = System_Printers.spKueche

                Case "Thekendrucker"
                    mSysPrinter = System_Printers.spTresen

                Case "Stationsdrucker"
                    mSysPrinter = System_Printers.spStation

                Case Else
                    mSysPrinter = System_Printers.spStation

            End Select
        Catch exp As Exception
            Me.DialogResult = DialogResult.Cancel
            Protokoll(exp.Message, False, 0)
        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' SelectedIndex is -1 when no list item is selected, even if text has been typed but
            ' not yet added as an item.
            If cmbArtikel.SelectedIndex = -1 Then
                MsgBox("Sie müssen ein Namen für diesen Artikel eingeben.", MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, _
                       "Systemmeldung GKMobil")
                ' The dialog stays open for the name.
                Me.DialogResult = DialogResult.None
            Else
                Select Case cmbDrucker.SelectedItem.ToString()
                    Case "Kein Belegdruck"
                        mSysPrinter = System_Printers.spNothing

                    Case "Küchendrucker"
                        mSysPrinter = System_Printers.spKueche

                    Case "Thekendrucker"
                        mSysPrinter = System_Printers.spTresen

                    Case "Stationsdrucker"
                        mSysPrinter = System_Printers.spStation

                    Case Else
                        mSysPrinter = System_Printers.spStation

                End Select
                mszName = cmbArtikel.SelectedItem.ToString()
                ' If the selected text does not convert, the exception lands in Catch, which sets
                ' Cancel, and the form still closes.
                mdblSteuer = CDbl(cmbMwst.SelectedItem.ToString())
            End If

        Catch exp As Exception
            Me.DialogResult = DialogResult.Cancel
            Protokoll(exp.Message, False, 0)
        Finally
            ' Closes in every branch but the missing name.
            If Me.DialogResult <> DialogResult.None Then Me.Close()
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmbArtikel_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbArtikel.LostFocus
        Dim objVal As Object

        ' Calling Focus() keeps the user in the box until a name is entered.
        If cmbArtikel.Text = "" Then
            MsgBox("Sie müssen die Auslage bzw. den freien Artikel benennen.")
            cmbArtikel.Focus()
        Else
            If bTxtNameChanged Then
                objVal = cmbArtikel.Text
                cmbArtikel.Items.Add(objVal)
                cmbArtikel.SelectedItem = objVal
                bTxtNameChanged = False
            End If

            ' After an edit this reads the text just added. Without an edit it reads the item
            ' already selected.
            mszName = cmbArtikel.SelectedItem.ToString()
        End If
    End Sub

    Private Sub cmbArtikel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbArtikel.TextChanged
        bTxtNameChanged = True
    End Sub

    Private Sub cmbMwst_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMwst.LostFocus
        Dim objVal As Object

        If cmbMwst.Text = "" Then
            MsgBox("Sie müssen einen Wert für die Mwst. angeben.")
            cmbMwst.Focus()
        Else
            ' Setting the text to "16" raises TextChanged and sets the flag again. For example,
            ' typing "abc" shows the message, and the next focus loss adds "16" as an item and
            ' sets mdblSteuer to 16.
            If Not IsNumeric(cmbMwst.Text) Then
                MsgBox("Die Mwst.-Angabe muss numerisch sein.")
                cmbMwst.Text = "16"
                cmbMwst.Focus()
            Else
                If bTxtMwstChanged Then
                    objVal = cmbMwst.Text
                    cmbMwst.Items.Add(objVal)
                    cmbMwst.SelectedItem = objVal
                    bTxtMwstChanged = False
                End If

                ' CDbl converts using the current culture. For example, an item "7" gives a
                ' mdblSteuer of 7.0.
                mdblSteuer = CDbl(cmbMwst.SelectedItem.ToString())
            End If
        End If
    End Sub

    Private Sub cmbMwst_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbMwst.TextChanged
        bTxtMwstChanged = True
    End Sub

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
End Class
