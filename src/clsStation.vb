''' <summary>
''' Holds a station's ID, Name and Color as plain settable values, with no checks on what is
''' assigned. The constructor starts ID at 0 and both strings as empty rather than Nothing.
''' </summary>
Public Class clsStation

    Private szName As String
    Private nID As Int64
    Private szHGColor As String

    Public Property ID() As Int64
        Get
            Return nID
        End Get
        Set(ByVal Value As Int64)
            nID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return szName
        End Get
        Set(ByVal Value As String)
            szName = Value
        End Set
    End Property

    Public Property Color() As String
        Get
            Return szHGColor
        End Get
        Set(ByVal Value As String)
            szHGColor = Value
        End Set
    End Property


    Public Sub New()
        szName = ""
        nID = 0
        szHGColor = ""
    End Sub
End Class
