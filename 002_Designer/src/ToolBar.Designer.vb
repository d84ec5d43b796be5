Partial Class ToolBar
    Inherits System.Windows.Forms.PictureBox

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me.components Is Nothing) Then
                Me.components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'ToolBar
        '
        Me.Name = "ToolBar"

    End Sub

End Class
