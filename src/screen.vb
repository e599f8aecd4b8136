''' <summary>
''' A form that closes itself when the user clicks anywhere on it; its Load handler is empty.
''' </summary>
Public Class screen

    Private Sub screen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub screen_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Me.Close()
    End Sub
End Class
