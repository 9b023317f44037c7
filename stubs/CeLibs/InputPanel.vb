' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the soft keyboard of the Windows CE device: a
' plain stand-in that only keeps its state; a desktop has a keyboard of its own.
Namespace Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Inherits System.ComponentModel.Component
        Public Property Enabled As Boolean
    End Class
End Namespace
