''' <summary>
''' Draws an arrow-like polygon from the points set through Kurve, filled and outlined on a white
''' control whose size follows those points, while Status and GroupIndex are only stored here,
''' starting at "D" and -1.
''' </summary>
Public Class Pfeil

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        BackColor = Color.White
        Status = "D"
        GroupIndex = -1

    End Sub

    Private _Kurve() As Drawing.Point
    Private _Status As String = "D"
    Public WriteOnly Property Kurve() As Drawing.Point()
        Set(ByVal Value As Drawing.Point())
            ' The width and height are the largest X and the largest Y plus one, so points (0,0),
            ' (10,5) and (0,10) give an 11 x 11 control. Value needs at least one point, because
            ' Max throws on an empty array.
            _Kurve = Value
            ' The control is as large as its arrow, so the arrow shows and takes taps.
            Size = New Size(Linq.Enumerable.Max(Value, Function(p) p.X) + 1, Linq.Enumerable.Max(Value, Function(p) p.Y) + 1)
        End Set
    End Property
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            _Status = Value
        End Set
    End Property
    Private _GroupIndex As Integer = -1
    Public Property GroupIndex() As Integer
        Get
            Return _GroupIndex
        End Get
        Set(ByVal Value As Integer)
            _GroupIndex = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim myPen As Pen = New Pen(Color.FromArgb(84, 99, 144))
        Dim myBrush As SolidBrush = New SolidBrush(Color.FromArgb(231, 227, 214))

        ' The fill is drawn before the outline so the outline stays on top; both use the points as
        ' given, in control coordinates.
        e.Graphics.FillPolygon(myBrush, _Kurve)
        e.Graphics.DrawPolygon(myPen, _Kurve)
        myPen.Dispose() : myBrush.Dispose()
    End Sub

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
    End Sub


End Class
