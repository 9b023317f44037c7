' Partial form class holding the designer-declared controls of a touch order screen and the
' private state it keeps between events. The controls are a tab control with three pages, a
' numeric keypad of buttons, text boxes, a list view, panels, grids, picture boxes, a timer and
' three instances of one TCP class. The state fields are a thread, two background workers, data
' tables, page counters and references to three other forms. Dispose releases the designer's
' component container before the base form.
Imports System.Data.SqlServerCe
Imports System.Threading
Imports OpenNETCF.Net
Imports OpenNETCF.ComponentModel
Imports System.Runtime.CompilerServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmKasse
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is disposed only on an explicit Dispose (disposing True), not from a
        ' finalizer, and only if the designer created one, since components stays Nothing when no
        ' non-visual components were added.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths, so the base form always releases its own resources even when there
        ' was no container to dispose.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets methods with Handles clauses bind to them, and
    ''' assigning a new object to a field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Order As System.Windows.Forms.TabPage
    Friend WithEvents CountPanel As System.Windows.Forms.Panel
    Friend WithEvents cmdMal As System.Windows.Forms.Button
    Friend WithEvents cmdKomma As System.Windows.Forms.Button
    Friend WithEvents txtAnzahl As System.Windows.Forms.TextBox
    Friend WithEvents txtPLU As System.Windows.Forms.TextBox
    Friend WithEvents cmdEnter As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmd0 As System.Windows.Forms.Button
    Friend WithEvents cmd9 As System.Windows.Forms.Button
    Friend WithEvents cmd8 As System.Windows.Forms.Button
    Friend WithEvents cmd7 As System.Windows.Forms.Button
    Friend WithEvents cmd6 As System.Windows.Forms.Button
    Friend WithEvents cmd5 As System.Windows.Forms.Button
    Friend WithEvents cmd4 As System.Windows.Forms.Button
    Friend WithEvents cmd3 As System.Windows.Forms.Button
    Friend WithEvents cmd2 As System.Windows.Forms.Button
    Friend WithEvents cmd1 As System.Windows.Forms.Button
    Friend WithEvents pExtraButton As System.Windows.Forms.Panel
    Friend WithEvents cmdStorno As System.Windows.Forms.Button
    Friend WithEvents cmdBeilage As System.Windows.Forms.Button
    Friend WithEvents cmdTotal As System.Windows.Forms.Button
    Friend WithEvents TimerKasse As System.Windows.Forms.Timer
    Friend WithEvents lvwOrder As System.Windows.Forms.ListView
    Friend WithEvents KassePanel As System.Windows.Forms.Panel
    Friend WithEvents pBClose As System.Windows.Forms.PictureBox
    Friend WithEvents lblTisch As System.Windows.Forms.Label
    Friend WithEvents cmdPlus As System.Windows.Forms.Button
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents cmdMinus As System.Windows.Forms.Button
    Friend WithEvents ShortCuts As System.Windows.Forms.TabPage
    Friend WithEvents cmdPageGroups As System.Windows.Forms.Panel
    Friend WithEvents pGroups As System.Windows.Forms.Panel
    Friend WithEvents pcmdArtikel As System.Windows.Forms.Panel
    ''' <summary>
    ''' All three TCP fields share one type but are separate WithEvents instances, so each one's
    ''' events can be handled by its own methods.
    ''' </summary>
    Friend WithEvents TCP_Storno As ZenvaVio.clsTCP
    Friend WithEvents pGuest As System.Windows.Forms.Panel
    Friend WithEvents cmdOther As System.Windows.Forms.Button
    Friend WithEvents cmdSet As System.Windows.Forms.Button
    Friend WithEvents pGangGast As System.Windows.Forms.Panel
    Friend WithEvents txtGang As System.Windows.Forms.TextBox
    Friend WithEvents txtGuest As System.Windows.Forms.TextBox
    Friend WithEvents cmdGang As System.Windows.Forms.Button
    Friend WithEvents cmdGuest As System.Windows.Forms.Button
    Friend WithEvents cmdZusatz As System.Windows.Forms.Button
    Friend WithEvents cmdRabatt As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents TCP_Gast As ZenvaVio.clsTCP
    Friend WithEvents TCP_NextOrder As ZenvaVio.clsTCP
    Friend WithEvents Karte As System.Windows.Forms.TabPage
    Friend WithEvents GEGericht As System.Windows.Forms.DataGrid
    Friend WithEvents Splitter As System.Windows.Forms.Splitter
    Friend WithEvents GEGruppe As System.Windows.Forms.DataGrid
    Friend WithEvents pcmdPage As System.Windows.Forms.Panel
    Friend WithEvents p3 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents pBSynchron As System.Windows.Forms.PictureBox
    Friend WithEvents pBServer As System.Windows.Forms.PictureBox
    Friend WithEvents pbNetwork As System.Windows.Forms.PictureBox

#Region "Deklaration"

    'Steuerung Kasse........................................................................

#Region "Deklaration 6 Spalten"
    '' Spalten schalten..............
    ' Beilage und Optionen

#End Region 'Deklaration 6 Spalten

    ''' <summary>
    ''' Holding the thread in a field keeps it reachable from other members of the form after it has
    ''' been started.
    ''' </summary>
    Private ShortCutOrder As Thread                  ' neuer Thread bei ShortCuts..................
    ''' <summary>
    ''' Starts as False, the Boolean default, until some code sets it.
    ''' </summary>
    Private bReloadStarted As Boolean                ' Reload gestartet?
    Private drO As DataRow
    Private dtKarte As DataTable
    Private dtWarengruppen As DataTable

    ' Shortcuts
    Private nShortCutPageNumber As Integer           ' Page der Shortcuts aktuell
    ''' <summary>
    ''' Both page counters start at 0, so the first page of groups and shortcuts is page 0 until
    ''' they are changed.
    ''' </summary>
    Private nGroupPageNumber As Integer
    Private GroupIndex As Integer                    ' Index aus Array Gruppen

    Private g_Last As LastSelect
    ''' <summary>
    ''' Each of the three form references starts as Nothing, so an instance must be created and
    ''' assigned before any of its members are used.
    ''' </summary>
    Private frmKO As frmKasseOptionen
    Private frmBO As frmKasseBeilagen
    Private frmT As frmKasseTotal
    Private AddOrder As clsOrder
    ''' <summary>
    ''' Two separate workers let the two background jobs run and report independently. Each is
    ''' Nothing until it is constructed.
    ''' </summary>
    Private bwLoadOrders As BackgroundWorker
    Private bwPreLoad As BackgroundWorker

    ''' <summary>
    ''' A compile-time constant, fixed for the life of the program and shared by every instance of
    ''' the form.
    ''' </summary>
    Const _cE As String = "KASSE.cmdEnter"

#End Region 'Deklaration

End Class
