' Downloads a web address with WebRequest and returns the response body as text, closing the
' reader and response afterwards. readweb has no declared return type, so it returns Object: the
' page text on success, or the integer 0 on failure.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Net

Public Class read_web_html
    Public Function readweb(ByVal url As String)
        ' With the value "utf", the UTF-8 branch below decodes the response.
        Dim encode As String = "utf"
        Dim reader As StreamReader
        Dim response As WebResponse
        ' This is outside the Try, so an exception from Create reaches the caller instead of
        ' returning 0.
        Dim request As WebRequest = WebRequest.Create(url)
        Try
            response = request.GetResponse()
            If encode = "utf" Then
                reader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF8)
        ElseIf encode = "default" Then
            reader = New StreamReader(response.GetResponseStream, System.Text.Encoding.Default)
        ElseIf encode = "utf7" Then
                reader = New StreamReader(response.GetResponseStream, System.Text.Encoding.UTF7)
            ElseIf encode = "unicode" Then
                reader = New StreamReader(response.GetResponseStream, System.Text.Encoding.Unicode)
            Else
                reader = New StreamReader(response.GetResponseStream, System.Text.Encoding.Default)
            End If
            Return reader.ReadToEnd()
        Catch ex As Exception
        ' Callers must check for 0 before treating the result as text.
        Return (0)
        Finally
            ' Finally runs after either Return, and anything unassigned before a failure is still
            ' Nothing.
            If reader IsNot Nothing Then reader.Close()
            If response IsNot Nothing Then response.Close()
    End Try
End Function
End Class
