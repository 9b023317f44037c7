''' <summary>
''' Draws one table of a floor plan as a filled, outlined square or, for form 1, a circle, with its
''' name at the top left and a status icon in its lower right corner. Position and size come from
''' Links, Oben, Breite and Hoehe, and the fill and control colours come from "{#}"-separated RGB
''' strings. Setting TischStatus repaints at once. A mouse press on the icon while the status is
''' klingeltGericht or klingeltRechnung raises StatusReset and flags the press, so the Click that
''' follows is swallowed; every other click raises TischClick with the name and Bediener.
''' </summary>
Public Class Tisch
    Inherits System.Windows.Forms.Control
    Private Const cMe As String = "Tisch"
    Private _Breite As Integer
    Private _Hoehe As Integer
    Private _Links As Integer
    Private _Oben As Integer
    Private _Name As String
    Private _ClickName As String
    Private _szRGB As String ' saves the read  RGB String   "0{#}255{#}255"
    ''' <summary>
    ''' _RGB and _HRGB hold the three split components of the fill and background colour strings.
    ''' </summary>
    Private _RGB(2) As String
    Private _HRGB(2) As String

    Private _Form As Integer ' rund, eckig
    Private _Status As Integer = 0
    Private _IconX As Integer = 0
    Private _IconY As Integer = 0
    Private _IconRectangle As Rectangle
    ''' <summary>
    ''' Starts at -1 until Bediener is set.
    ''' </summary>
    Private _PersonalID As Long = -1
#Region "Painting"
    Private bIconClick As Boolean = False
    Private Const TextPosX As Long = 4
    Private Const TextPosY As Long = 4
    Private pen As New Pen(Color.Black)
    Private cBrush As New SolidBrush(Color.Brown)
    Private textBrush As New SolidBrush(Color.Black)
    Private TextFont As Font
    Private TextFontHeight As Integer = 6
    Private _Icon As Icon = Nothing
#End Region
#Region "Events"
    Public Event StatusReset(ByVal sender As Object)
    Public Event TischClick(ByVal sender As Object, ByVal TischName As String, ByVal BedienerID As Long)
#End Region

#Region "Properties"
    Public Property Breite() As Single
        Get
            Return _Breite
        End Get
        Set(ByVal Value As Single)
            ' Only size is divided by _nF, and the getter returns the stored result: setting 100
            ' with _nF = 2 stores and then reads back 50.
            _Breite = CInt(Value / GlobaleVars._nF)
        End Set
    End Property
    Public Property Hoehe() As Single
        Get
            Return _Hoehe
        End Get
        Set(ByVal Value As Single)
            _Hoehe = CInt(Value / GlobaleVars._nF)
        End Set
    End Property
    Public WriteOnly Property Links() As Single
        Set(ByVal Value As Single)
            ' Position is stored unscaled, rounded to the nearest integer.
            _Links = CInt((Value))

        End Set
    End Property
    Public WriteOnly Property Oben() As Single
        Set(ByVal Value As Single)
            _Oben = CInt((Value))

        End Set
    End Property
    Public Property TischName() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
            ' The control's own Name follows the table name.
            Me.Name = _Name
        End Set
    End Property
    Public WriteOnly Property TischForm() As Integer

        Set(ByVal Value As Integer)
            _Form = Value
        End Set

    End Property
    Public Property Bediener() As Long
        Get
            Return _PersonalID
        End Get
        Set(ByVal Value As Long)
            _PersonalID = Value
        End Set
    End Property
    Public WriteOnly Property HGColor As String
        Set(ByVal Value As String)
            ' "0{#}255{#}255" splits into 0, 255 and 255, each converted to an integer channel
            ' value; Nothing falls back to white.
            _RGB = Split(Value, "{#}", -1, CompareMethod.Text)
            If Value Is Nothing Then ReDim _RGB(2) : _RGB(0) = "255" : _RGB(1) = "255" : _RGB(2) = "255"
            cBrush.Color = Color.FromArgb(_RGB(0), _RGB(1), _RGB(2))
        End Set
    End Property
    Public Property ControlHGColor() As String
        Get
            Return _szRGB

        End Get
        Set(ByVal Value As String)
            _szRGB = Value
            _HRGB = Split(Value, "{#}", -1, CompareMethod.Text)
            ' The raw string is kept for the getter, while the split parts set the control's
            ' background.
            Me.BackColor = Color.FromArgb(_HRGB(0), _HRGB(1), _HRGB(2))
        End Set
    End Property
    Public WriteOnly Property TischStatus() As Integer
        Set(ByVal Value As Integer)
            _Status = Value
            ' Refresh repaints immediately so the status icon matches the new value.
            Refresh()
        End Set
    End Property
#End Region


    Public Sub New()
        MyBase.New()
        Try
            InitializeComponent()
            _Breite = 10
            _Hoehe = 10
            _Links = 0
            _Oben = 0
            _Name = "Neuer Tisch"
            _RGB(0) = "255"
            _RGB(1) = "255"
            _RGB(2) = "255"
            _Form = 0
            _PersonalID = -1

            Using g As Graphics = CreateGraphics()
                ' At 96 DPI the name uses 7 points, otherwise 6.
                If g.DpiX = 96.0F Then
                    TextFontHeight = 7
                End If
                TextFont = New Font(FontFamily.GenericSerif, TextFontHeight, FontStyle.Regular)
            End Using
        Catch ex As Exception
            GlobaleVars.Protokoll("Tisch.New " & ex.Message, True, 0)
        End Try
    End Sub
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        ' OnMouseDown runs before OnClick, so a press on the status icon sets this flag and the
        ' resulting click is consumed without raising TischClick.
        If bIconClick = True Then
            bIconClick = False
            Return
        End If
        RaiseEvent TischClick(Me, TischName, Me.Bediener)
    End Sub
    ''' <summary>
    ''' Draws the table (Form 1 round, else square) in its colour with its name; the status shows as
    ''' an icon in the lower right corner: billed TB16, orders open TU16, ringing pin_yellow, which
    ''' the waiter taps to reset the status.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Drawing uses the raw _Links/_Oben with the _nF-scaled _Breite/_Hoehe, in this control's
        ' own coordinates.
        Dim r As New Rectangle(_Links, _Oben, _Breite, _Hoehe)
        If _Form = 1 Then
            e.Graphics.FillEllipse(cBrush, r) : e.Graphics.DrawEllipse(pen, r)
        Else
            e.Graphics.FillRectangle(cBrush, r) : e.Graphics.DrawRectangle(pen, r)
        End If
        e.Graphics.DrawString(_Name, TextFont, textBrush, TextPosX, TextPosY)
        ' The icon from the previous paint is disposed before the status picks a new one.
        If _Icon IsNot Nothing Then _Icon.Dispose()
        _Icon = Nothing
        Select Case _Status
            Case GlobaleVars.TischStatus.abgerechnet : _Icon = My.Resources.TB16
            Case GlobaleVars.TischStatus.offen : _Icon = My.Resources.TU16
            Case GlobaleVars.TischStatus.klingeltGericht, GlobaleVars.TischStatus.klingeltRechnung : _Icon = My.Resources.pin_yellow
        End Select
        ' Statuses without an icon leave _IconRectangle at its last drawn position.
        If _Icon Is Nothing Then Return
        ' The icon is aligned to the shape's lower right corner: with _Links 0, _Breite 60 and a
        ' 16-pixel icon, _IconX is 44.
        _IconX = _Links + _Breite - _Icon.Width : _IconY = _Oben + _Hoehe - _Icon.Height
        _IconRectangle = New Rectangle(_IconX, _IconY, _Icon.Width, _Icon.Height)
        e.Graphics.DrawIcon(_Icon, _IconX, _IconY)
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If _Status = GlobaleVars.TischStatus.klingeltGericht Or _Status = GlobaleVars.TischStatus.klingeltRechnung Then
                ' An empty rectangle means no icon has been drawn yet, so the press is ignored.
                If _IconRectangle <> Nothing Then
                    If _IconRectangle.Contains(e.X, e.Y) = True Then ' bei Icon klick nicht den Tisch markieren, nur den Status zurücksetzen
                        bIconClick = True ' für MouseUp verhindern, dass erneut die Kellnerseite aufgerufen wird
                        RaiseEvent StatusReset(Me)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
