Partial Class Tisch
    Inherits System.Windows.Forms.Control

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        If pen IsNot Nothing Then
            pen.Dispose()
            pen = Nothing
        End If
        If cBrush IsNot Nothing Then
            cBrush.Dispose()
            cBrush = Nothing
        End If
        If _Icon IsNot Nothing Then
            _Icon.Dispose()
            _Icon = Nothing
        End If
        If textBrush IsNot Nothing Then
            textBrush.Dispose()
            textBrush = Nothing
        End If
        If TextFont IsNot Nothing Then
            TextFont.Dispose()
            TextFont = Nothing
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    Private Sub InitializeComponent()
        '
        'Tisch
        '
        Me.SuspendLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
