' Shows a dialog that lists option texts passed in as one pipe-separated string and returns the
' one the user selects. The caller sets InOptionen, and optionally ForceUseOne, before showing the
' form. Load splits the string into one list row per option and preselects the first row. Clicking
' pBClose copies the selected row's text into OutOption and closes the form. If a choice is
' required and none is selected, the form shows a message and stays open.
Option Strict Off
Option Explicit On
Imports System.Data.SqlServerCe
Imports System.xml
Imports System.text

Public Class frmKasseOptionen
    Inherits System.Windows.Forms.Form
    Private Const _cO As String = "Optionen"
    ''' <summary>
    ''' Raw input from InOptionen, for example "Scharf|Mild", which Load turns into two rows.
    ''' </summary>
    Private mAllOptionen As String
    Private mOption As String
    Private mbBeilage As Boolean
    ''' <summary>
    ''' Defaults to True, so the dialog refuses to close without a selection unless the caller turns
    ''' this off.
    ''' </summary>
    Private mForceUseOne As Boolean = True
    ''' <summary>
    ''' Reset to 0 whenever the selection changes.
    ''' </summary>
    Private nButton As Integer = 0
    Private cWG As Color = System.Drawing.Color.FromArgb(239, 229, 206)


    Public WriteOnly Property ForceUseOne() As Boolean
        Set(ByVal Value As Boolean)
            mForceUseOne = Value
        End Set
    End Property

    Public WriteOnly Property InOptionen() As String
        Set(ByVal Value As String)
            mAllOptionen = Value
        End Set
    End Property
    Public Property OutOption() As String
        Get
            Return mOption
        End Get
        Set(ByVal Value As String)
            mOption = Value
        End Set
    End Property

    Private Sub frmKasseOptionen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oFormAddValues As ListViewItem
        Dim i As Integer = 0
        Dim dtBeilagenKopie As DataTable
        Try
            '------------Design

            Me.StationPanel.BackColor = System.Drawing.Color.FromArgb(75, 91, 151)
            Me.lvwOption.Font = New System.Drawing.Font("Tahoma", GlobaleVars.WLAN.ListFontSize, System.Drawing.FontStyle.Regular)
            Me.pBClose.Image = My.Resources.cmdBeilagen
            Me.LblHeadTitel.Text = "Optionen auswählen ..."
            With lvwOption
                .Clear()
                With .Columns
                    .Add("Anzahl", 80, HorizontalAlignment.Right)
                    .Add("Option", 290, HorizontalAlignment.Left)
                End With
                ' Column 0 is widened to the combined 370 pixels and column 1 is set to width 0,
                ' so only the option text is visible, across the full list width.
                .Columns(0).Width = 80 + 290
                .Columns(0).TextAlign = HorizontalAlignment.Left
                .Columns(1).Width = 0 'Spalte verstecken
                ' The list fills the form below the header panel.
                .Height = Me.Height - Me.StationPanel.Height
            End With

            dtBeilagenKopie = GlobaleVars.dtBeilagen.Copy
            dtBeilagenKopie.Columns.Add("Auswahl", GetType(Boolean))
            dtBeilagenKopie.Columns.Add("Menge", GetType(Integer))
            Dim xRow As DataRow
            For Each xRow In dtBeilagenKopie.Rows
                xRow(3) = False
                xRow(4) = 1
            Next
            ' Each piece between pipes becomes one row, in the order given.
            Dim sOptionen() As String = Split(mAllOptionen, "|")

            For i = 0 To (UBound(sOptionen))
                oFormAddValues = New ListViewItem()
                oFormAddValues.Text = sOptionen(i)
                Me.lvwOption.Items.Add(oFormAddValues)
            Next
            ' Selecting row 0 raises SelectedIndexChanged, which toggles that row's Checked state.
            ' It also means pBClose finds a selection unless the user clears it.
            If lvwOption.Items.Count > 0 Then
                lvwOption.Items(0).Selected = True
            End If
            lvwOption.Refresh()
        Catch ex As Exception
            GlobaleVars.Protokoll("frmKasseOptionen.Load: " & ex.Message, True, 0)
        Finally
            oFormAddValues = Nothing

        End Try

    End Sub

    Private Function PLUExist(ByVal mPLU As String) As Boolean
        '-----------------------------------
        'Beilage schon in der Liste = true
        '----------------------------------
        On Error Resume Next

        Dim lvLine As ListViewItem
        Dim mbReturn As Boolean = False
        For Each lvLine In lvwOption.Items
            If lvLine.Tag = mPLU Then
                mbReturn = True
                Exit For
            End If
        Next
        Return mbReturn
    End Function

    Private Sub lvwOption_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwOption.SelectedIndexChanged
        Try
            With lvwOption
                If .SelectedIndices.Count > 0 Then
                    ' Each selection flips the Checked state of the first selected row, so
                    ' reselecting a row undoes its check mark.
                    .Items(.SelectedIndices(0)).Checked = Not (.Items(.SelectedIndices(0)).Checked)
                    nButton = 0

                End If
            End With
        Catch ex As Exception
            GlobaleVars.Protokoll("Optionen.lvwOption_SelectedIndexChanged : " & ex.Message, True, 0)
        End Try
    End Sub

    Private Sub pBClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pBClose.Click
        Dim lvLine As ListViewItem
        Dim bGefunden As Boolean = False
        Dim bOK As Boolean = True
        Dim mVal As String = " Option "
        Try
            ' Cleared first, so a close with nothing selected leaves OutOption empty instead of
            ' holding an earlier choice.
            mOption = ""
            For Each lvLine In lvwOption.Items
                ' Only the first selected row counts. The Checked state is ignored here.
                If lvLine.Selected = True Then
                    mOption = lvLine.Text
                    bGefunden = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            GlobaleVars.Protokoll("Optionen.Close " & ex.Message, True, 0)
        Finally
            lvLine = Nothing
            ' This runs in Finally, so it also runs after a logged exception. With ForceUseOne
            ' True and no selection, the message appears, bOK becomes False, and the form stays
            ' open whether OK or Cancel is pressed.
            If mForceUseOne Then
                If Not bGefunden Then
                    MsgBox("Zu diesem Gericht muss eine  " & mVal & "  ausgewählt werden.", vbInformation + vbOKCancel, "Auswahl " & mVal)
                    bOK = False
                End If
            End If
            If bOK = True Then
                Me.Close()
            End If
        End Try

    End Sub

    Private Sub frmKasseOptionen_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try

            ' Runs when the form is disposed and resets the colour field and the stored input
            ' string.
            cWG = Nothing
            mAllOptionen = Nothing
        Catch ex As Exception
            GlobaleVars.Protokoll("frmKasseOptionen.Load: " & ex.Message, True, 0)
        End Try

    End Sub
End Class
