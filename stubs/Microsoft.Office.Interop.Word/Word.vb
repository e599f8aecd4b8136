' Stand-in for Microsoft Word's automation library, which is not on this machine. It holds only the
' members that mainpage.func_genword calls. A template is plain text in which each bookmark is a
' marker such as [name]; GoTo selects the marker and TypeText puts the text in its place.
Imports System.IO

Public Enum WdGoToItem
    wdGoToBookmark = -1
End Enum

Public Class Application
    Public ReadOnly Documents As New Documents
    Public ReadOnly Selection As New Selection(Documents)
    Public Visible As Boolean

    Public ReadOnly Property ActiveDocument As Document
        Get
            Return Documents.Active
        End Get
    End Property

    Public Sub Quit()
        Documents.Close()
    End Sub
End Class

Public Class Documents
    Friend Active As Document

    Public Function Open(ByVal FileName As String) As Document
        Active = New Document With {.Text = File.ReadAllText(FileName)}
        Return Active
    End Function

    Public Sub Close()
        Active = Nothing
    End Sub
End Class

Public Class Document
    Friend Text As String

    Public Sub SaveAs(ByVal FileName As String)
        File.WriteAllText(FileName, Text)
    End Sub
End Class

Public Class Selection
    Private ReadOnly docs As Documents
    Private start, length As Integer

    Friend Sub New(ByVal documents As Documents)
        docs = documents
    End Sub

    Public Sub [GoTo](ByVal What As WdGoToItem, ByVal Name As String)
        Dim marker As String = "[" & Name & "]"
        start = docs.Active.Text.IndexOf(marker)
        If start < 0 Then Throw New ArgumentException("The requested member of the collection does not exist: " & Name)
        length = marker.Length
    End Sub

    Public Sub TypeText(ByVal Text As String)
        docs.Active.Text = docs.Active.Text.Remove(start, length).Insert(start, Text)
        start += Text.Length
        length = 0
    End Sub
End Class
