Public Class html_view
    Public e_url As String

    ''' <summary>
    ''' Opens the page that the caller set in e_url.
    ''' </summary>
    Private Sub html_view_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WebBrowser1.Navigate(e_url)
    End Sub
End Class
