' Draws a touch button as a filled, outlined polygon, with its dish name split into one word per
' line and a bold count once the count is positive. A click reports a group by its index, or
' counts an item up by one. The constructor sets fonts, line spacing and the count position from
' the font size and GlobaleVars._nF and _DPI. OnPaint picks the fill brush anew on each paint.
' OnClick raises the count and redraws just the digits through ZeigeMenge before raising
' ArtikelClick, and those digits are erased in whatever fill cbrush holds from the last paint.
Imports System.Drawing

Public Class ShortCut
    Inherits System.Windows.Forms.Control

    Private Const cMe As String = "ShortCut"
    ''' <summary>
    ''' _Testausschriften switches on the timing log written at the end of each paint.
    ''' </summary>
    Private _Testausschriften As Boolean = False

    Private _Name As String = ""
    Private _PLU As String = ""
    Private _IsGroup As Boolean = False
    Private _Index As Integer = -1
    Private _Farbe As Color
    Private _SetColor As Boolean
    Private _bBeilagenZwang As Boolean = False    '0.3.7
    Private _bOptionenExist As Boolean = False     ' 0.4.22 siehe ArtikelClick -> Hotmenu change

    ''' <summary>
    ''' _Kurve holds the polygon outline in control coordinates; it is filled and traced as given,
    ''' so points outside the client area are clipped.
    ''' </summary>
    Private _Kurve() As Point
    Private _Menge As Integer
    ''' <summary>
    ''' _OldMenge keeps the count from before the last click so ZeigeMenge can paint over its
    ''' digits.
    ''' </summary>
    Private _OldMenge As Short
    Private _FontSize As Long = 7
    Private Const TextPosX As Long = 2
    Private Const TextPosY As Long = 1
    Private nXMenge As Single = 0
    Private nYMenge As Single = 0
    Private rtMenge As Rectangle
    Private szArtikelName() As String = Nothing
    Private pen As New Pen(Color.Black)
    Private cbrush As New SolidBrush(Color.Yellow)
    Private TextBrush As New SolidBrush(Color.Black)
    Private MengenBrush As New SolidBrush(Color.DarkBlue)
    Private textSizeFont As SizeF
    Private nAbstandLines As Long = 0
    Private cGroup As New SolidBrush(Color.FromArgb(189, 190, 206))
    Private cArtikel As New SolidBrush(Color.FromArgb(231, 227, 214))
    Private TextFont As Font
    Private TextFontBold As Font
    Public Event ArtikelClick(ByVal ButtonIndex As Integer, ByVal PLU As String, ByVal Menge As Short, ByVal BeilagenZwang As Boolean, ByVal OptionenExist As Boolean)
    Public Event GroupClick(ByVal ButtonIndex As Integer)
    '-----------------------------------------------------------------------------
    Public WriteOnly Property Gericht() As String
        Set(ByVal Value As String)
            _Name = Value
            ' Splitting on single spaces puts each word on its own text line in OnPaint; two
            ' adjacent spaces yield an empty entry and so a blank line.
            szArtikelName = Split(_Name, " ")
        End Set
    End Property
    Public WriteOnly Property PLU() As String
        Set(ByVal Value As String)
            _PLU = Value
        End Set
    End Property
    '0.3.7 ein / aus schalten für BeilagenZwang
    Public Property BeilagenZwang() As Boolean
        Get
            Return _bBeilagenZwang
        End Get
        Set(ByVal Value As Boolean)
            _bBeilagenZwang = Value
        End Set
    End Property
    ' siehe ArtikelClick -> Hotmenu change   seit Modell 0.4.22
    Public Property OptionenExist() As Boolean
        Get
            Return _bOptionenExist
        End Get
        Set(ByVal Value As Boolean)
            _bOptionenExist = Value
        End Set
    End Property
    Public ReadOnly Property Index() As Integer
        Get
            Return _Index
        End Get
    End Property
    Public WriteOnly Property Farbe() As Color
        Set(ByVal Value As Color)
            ' Assigning Nothing, the empty default Color, turns the custom fill off so OnPaint
            ' falls back to the group or item brush.
            If Value = Nothing Then
                _SetColor = False
            Else
                _Farbe = Value
                _SetColor = True
            End If
        End Set
    End Property
    Public Property Menge() As Integer
        Get
            Return _Menge
        End Get
        Set(ByVal Value As Integer)
            _Menge = Value
        End Set
    End Property
#Region "New End"
    Public Sub New(ByVal nIndex As Short, ByVal bGroup As Boolean, ByVal Kurve() As Point, ByVal sFontSize As Single)
        MyBase.New()
        InitializeComponent()
        Try
            Me.BackColor = Color.White
            _SetColor = False
            _Index = nIndex
            _IsGroup = bGroup
            If _IsGroup Then cbrush = cArtikel Else cbrush = cGroup


            _Kurve = Kurve
            _FontSize = sFontSize
            ' Without the DPI flag the font is one point larger.
            If GlobaleVars._DPI = False Then _FontSize += 1
            Using g As Graphics = CreateGraphics()
                TextFont = New Font(FontFamily.GenericSansSerif, _FontSize, FontStyle.Regular)
                textSizeFont = g.MeasureString("x", TextFont)
                ' Line spacing is the measured height of one character less 6/_nF, rounded to a
                ' whole number: a height of 13.5 with _nF = 2 gives 13.5 - 3 = 10.5, which CLng
                ' rounds to 10.
                nAbstandLines = CLng(textSizeFont.Height - (6 / GlobaleVars._nF))
                TextFontBold = New Font(FontFamily.GenericSerif, _FontSize, FontStyle.Bold)

            End Using
            ' The count sits at 2 + 45/_nF - _nF on both axes, e.g. 46 when _nF is 1 and 22.5 when
            ' it is 2.
            nXMenge = TextPosX + (45 / GlobaleVars._nF) - GlobaleVars._nF
            nYMenge = TextPosY + (45 / GlobaleVars._nF) - GlobaleVars._nF

        Catch ex As Exception
            ' Errors are logged and not rethrown, so construction always completes.
            GlobaleVars.Protokoll("ShortCut.New : " & ex.Message, True, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Releases the pens, brushes and fonts this control created; _Kurve is only dropped, since it
    ''' is the array passed to the constructor.
    ''' </summary>
    Private Sub ShortCut_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Try
            If pen IsNot Nothing Then pen.Dispose() : pen = Nothing
            If cbrush IsNot Nothing Then cbrush.Dispose() : cbrush = Nothing
            If TextBrush IsNot Nothing Then TextBrush.Dispose() : TextBrush = Nothing
            If MengenBrush IsNot Nothing Then MengenBrush.Dispose() : MengenBrush = Nothing
            If cArtikel IsNot Nothing Then cArtikel.Dispose() : cArtikel = Nothing
            If cGroup IsNot Nothing Then cGroup.Dispose() : cGroup = Nothing
            If TextFont IsNot Nothing Then TextFont.Dispose() : TextFont = Nothing
            If TextFontBold IsNot Nothing Then TextFontBold.Dispose() : TextFontBold = Nothing
            If _Kurve IsNot Nothing Then _Kurve = Nothing
        Catch ex As Exception
            GlobaleVars.Protokoll("ShortCut.Disposed" & ex.Message, True, 0)
        End Try
    End Sub
#End Region

#Region "OnClickSteuerung"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            If _SetColor Then
                ' The brush of the previous paint is released; the group and item brushes stay.
                If cbrush IsNot cGroup AndAlso cbrush IsNot cArtikel Then cbrush.Dispose()
                ' A custom colour gets a fresh brush on each paint, so a Farbe change shows at the
                ' next repaint.
                cbrush = New SolidBrush(_Farbe)
            ElseIf _IsGroup Then
                cbrush = cGroup
            Else
                cbrush = cArtikel
            End If
            g.FillPolygon(cbrush, _Kurve)
            g.DrawPolygon(pen, _Kurve)
            For i As Integer = 0 To UBound(szArtikelName)
                g.DrawString(szArtikelName(i), TextFont, TextBrush, TextPosX, TextPosY + (i * nAbstandLines))
            Next
            If _Menge > 0 Then g.DrawString(_Menge, TextFontBold, MengenBrush, nXMenge, nYMenge)
            g = Nothing ' the paint's Graphics belongs to the caller
        Catch ex As Exception
            GlobaleVars.Protokoll("ShortCut.OnPaint " & ex.Message, True, 0)
        Finally
            ' nTimeArtikelKlick is shared and stamped after every paint, so the logged time is the
            ' span since the previous stamp, whichever code set it.
            If _Testausschriften Then GlobaleVars.Protokoll(Space(150) & "KomplettPaint dauert " & CStr(Environment.TickCount - GlobaleVars.nTimeArtikelKlick) & " ms     für Index " & CStr(_Index) & " aktuell ist Menge = " & CStr(_Menge), False, 0)
            GlobaleVars.nTimeArtikelKlick = Environment.TickCount
        End Try
    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        If _IsGroup Then
            RaiseEvent GroupClick(_Index)
        Else
            ' Items without a PLU ignore clicks; otherwise the count rises by one and is drawn at
            ' once, before listeners receive the new count.
            If Len(_PLU) > 0 Then
                _OldMenge = CShort(_Menge)
                _Menge += 1
                ZeigeMenge()
                RaiseEvent ArtikelClick(_Index, _PLU, _Menge, _bBeilagenZwang, _bOptionenExist)
            End If
        End If
    End Sub
    Private Sub ZeigeMenge()
        'remove background
        Try
            Using g As Graphics = CreateGraphics()
                With g
                    ' Redrawing the old number in the fill brush covers its digits, then the new
                    ' number goes on top, sparing a full repaint.
                    .DrawString(_OldMenge, TextFontBold, cbrush, nXMenge, nYMenge)
                    .DrawString(_Menge, TextFontBold, MengenBrush, nXMenge, nYMenge)
                End With
            End Using
        Catch ex As Exception
            GlobaleVars.Protokoll("ShortCut.ZeigeMenge " & ex.Message, True, 0)
        End Try
    End Sub
#End Region


End Class
