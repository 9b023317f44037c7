''' <summary>
''' Holds six on/off switches for log categories, kept in one private structure. Each Boolean
''' property reads or writes its own field directly. The constructor sets the starting values, and
''' nothing in the class acts on the flags.
''' </summary>
Public Class clsLogLevel
#Region " private "

    Private Structure Logs
        Public WLAN As Boolean
        Public ENVIR As Boolean
        Public ORDERS As Boolean
        Public PDAKONFIG As Boolean
        Public DBKONFIG As Boolean
        Public EXTRAS As Boolean

    End Structure

#End Region

    ''' <summary>
    ''' The properties change members of this structure in place. That works because _LogLevel is a
    ''' field, not a property returning a copy.
    ''' </summary>
    Private _LogLevel As Logs
    Public Property LogWLAN() As Boolean
        Get
            Return _LogLevel.WLAN
        End Get
        Set(ByVal Value As Boolean)
            _LogLevel.WLAN = Value
        End Set
    End Property

    Public Property LogENVIR() As Boolean
        Get
            Return _LogLevel.ENVIR
        End Get
        Set(ByVal Value As Boolean)
            _LogLevel.ENVIR = Value
        End Set
    End Property

    Public Property LogPDAKONFIG() As Boolean
        Get
            Return _LogLevel.PDAKONFIG
        End Get
        Set(ByVal Value As Boolean)
            _LogLevel.PDAKONFIG = Value
        End Set
    End Property

    Public Property LogDBKONFIG() As Boolean
        Get
            Return _LogLevel.DBKONFIG
        End Get
        Set(ByVal Value As Boolean)
            _LogLevel.DBKONFIG = Value
        End Set
    End Property
    Public Property LogORDERS() As Boolean
        Get
            Return _LogLevel.ORDERS
        End Get
        Set(ByVal Value As Boolean)
            _LogLevel.ORDERS = Value
        End Set
    End Property

    Public Property LogEXTRAS() As Boolean
        Get
            Return _LogLevel.EXTRAS
        End Get
        Set(ByVal Value As Boolean)
            _LogLevel.EXTRAS = Value
        End Set
    End Property

    Public Sub New()
        ' Without these assignments every flag would start False. Here PDAKONFIG and DBKONFIG
        ' start off and the other four start on.
        With _LogLevel
            .WLAN = True
            .ENVIR = True
            .ORDERS = True
            .PDAKONFIG = False
            .DBKONFIG = False
            .EXTRAS = True
        End With
    End Sub

End Class
