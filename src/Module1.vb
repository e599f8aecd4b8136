''' <summary>
''' Holds a public base web address and six public string fields, initially Nothing.
''' </summary>
Module Module1
    Public WEB_PATH As String = "http://www.reports.example/"
    Public E_HOSPITALNAME, E_USERNAME, E_LOCATION, E_NAME, E_SGROUP, E_PASSWORD As String
End Module
