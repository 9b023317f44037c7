''' <summary>
''' Holds one text entry as a numeric ID plus two strings. Each value is exposed through a plain
''' read/write property with no checks; a new instance starts with ID 0.
''' </summary>
Public Class KurzText
    Private mID As Long
    Private mKText, mLText As String
    Public Property KTexte() As String
        Get
            Return mKText
        End Get
        Set(ByVal Value As String)
            mKText = Value
        End Set
    End Property
    Public Property LTexte() As String
        Get
            Return mLText
        End Get
        Set(ByVal Value As String)
            mLText = Value
        End Set
    End Property
    Public Property ID() As Long
        Get
            Return mID
        End Get
        Set(ByVal Value As Long)
            mID = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        mID = 0
        ' Both strings start empty so that a fresh instance returns "" rather than Nothing from
        ' KTexte and LTexte, until a caller assigns something else.
        mKText = ""
        mLText = ""
    End Sub
End Class
