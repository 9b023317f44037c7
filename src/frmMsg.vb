''' <summary>
''' Declares the form class with an empty body, adding no members here.
''' </summary>
Public Class frmMsg

End Class
