''' <summary>
''' Declares a class that has no members, so it carries no behavior.
''' </summary>
Public Class clsShortCutOrderSave
End Class
