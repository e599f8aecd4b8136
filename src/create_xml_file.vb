' Writes the string readclass.readweb returns for e_url to the fixed temporary XML file that
' class_spno loads.
Imports System.IO

Public Class create_xml_file

    Function create_file(ByVal e_url As String)

        Dim xmlfile As System.IO.FileStream
        Dim htmlString As String
        Dim targetpatch As String
        Dim readclass As New read_web_html
        htmlString = readclass.readweb(e_url)
        targetpatch = "C:/dravovel_pro/tmp_xml.xml"
        ' Deleting first matters because OpenOrCreate does not truncate, so a shorter reply would
        ' keep the old file's tail.
        If File.Exists(targetpatch) Then
            Dim fi As New FileInfo(targetpatch)
            fi.Delete()
        Else

        End If
        xmlfile = New FileStream(targetpatch, FileMode.OpenOrCreate, FileAccess.Write)
        Dim sw As StreamWriter = New StreamWriter(xmlfile)
        sw.WriteLine(htmlString)
        sw.Close()
        xmlfile.Close()

    End Function
End Class
