' Cuts text by marker strings and loads a whole file or HTTP response as one string with the line
' breaks removed. searchData_after returns what follows the first marker, and the other cutters
' build on it: findDataBetween trims that result at a stop marker. read_dynamic_xml sizes its
' array with findword_andcount, then takes each item body with findDataBetween while
' searchData_after steps past it. The loaders keep the joined text in keeptxt and their result in
' finaltxt, so both hold the last load.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Public Class class_cut_txt
    Public keeptxt As String
    Public finaltxt As String
    
    ''' <summary>
    ''' IndexOf is 0-based and Mid 1-based, hence the +1; "key=abc" with "=" gives "abc". An absent
    ''' marker gives -1, so the cut starts at position starttxt.Length. That returns the whole text
    ''' for a one-character marker, and otherwise drops the first Length - 1 characters.
    ''' </summary>
    Function searchData_after(ByVal originaltxt As String, ByVal starttxt As String)
        Dim data2 As String
        Dim intstorp As Double
        Dim pointstart As Double
        pointstart = originaltxt.IndexOf(starttxt) + 1 + starttxt.Length
        intstorp = originaltxt.Length
        data2 = Mid(originaltxt, pointstart, intstorp)
        searchData_after = data2
    End Function
    ''' <summary>
    ''' Both markers are searched from the start; "&lt;a&gt;x&lt;/a&gt;" with "&lt;a&gt;" and
    ''' "&lt;/a&gt;" gives "x". Substring throws when str2 is missing or occurs before Str1 ends.
    ''' </summary>
    Function cut_between_after(ByVal alltxt As String, Str1 As String, str2 As String)
        Dim leng1, leng2, strP1, stopP2 As Double
        leng1 = Str1.Length
        leng2 = str2.Length
        strP1 = alltxt.IndexOf(Str1)
        stopP2 = alltxt.IndexOf(str2)

        strP1 = strP1 + leng1

        cut_between_after = alltxt.Substring(strP1, stopP2 - strP1)
    End Function
   ''' <summary>
   ''' Works like cut_between_after but keeps both markers, so the same input gives
   ''' "&lt;a&gt;x&lt;/a&gt;".
   ''' </summary>
   Function cut_between_con(ByVal alltxt As String, Str1 As String, str2 As String)
        Dim leng1, leng2, strP1, stopP2 As Double
        leng1 = Str1.Length
        leng2 = str2.Length
        strP1 = alltxt.IndexOf(Str1)
        stopP2 = alltxt.IndexOf(str2)

        cut_between_con = alltxt.Substring(strP1, stopP2 + leng2 - strP1)


    End Function
    ''' <summary>
    ''' The text after startTxt is cut before the first stoptxt, so "&lt;item&gt;ab&lt;/item&gt;"
    ''' gives "ab". A missing stoptxt makes Mid's length -1, which throws and yields "error".
    ''' </summary>
    Function findDataBetween(ByVal startTxt As String, ByVal stoptxt As String, ByVal originaltxt As String)
        Dim data2 As String
        Dim pointstart As String
        Dim point_stop As Double
        pointstart = searchData_after(originaltxt, startTxt)
        point_stop = pointstart.IndexOf(stoptxt)
        Try
            data2 = Mid(pointstart, 1, point_stop)
        Catch ex As Exception
            data2 = "error"
        End Try
        findDataBetween = data2
    End Function

    Function StartKeepText_file(ByVal fileread As String, ByVal txtStartkeep As String)
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(fileread, System.Text.Encoding.Default)
        keeptxt = ""
        While (sr.Peek() <> -1)
            ' ReadLine drops line breaks, so lines are joined directly.
            keeptxt = keeptxt & sr.ReadLine()
        End While
        finaltxt = searchData_after(keeptxt, txtStartkeep)
        sr.Close()
        StartKeepText_file = finaltxt
    End Function
    ''' <summary>
    ''' There is no Try here, so a failed request or an HTTP error status throws to the caller,
    ''' unlike viewSource.
    ''' </summary>
    Function StartKeepText_url(ByVal url As String, ByVal txtStartkeep As String)
        Dim req As HttpWebRequest
        Dim res As WebResponse
        Dim sRead As StreamReader
        req = WebRequest.Create(url)
        res = req.GetResponse()
        ' Decoded as UTF-8, as viewSource does.
        sRead = New StreamReader(res.GetResponseStream, System.Text.Encoding.UTF8)
        keeptxt = ""
        While (sRead.Peek() <> -1)
            keeptxt = keeptxt & sRead.ReadLine()
        End While
        sRead.Close()
        res.Close()
        finaltxt = searchData_after(keeptxt, txtStartkeep)
        StartKeepText_url = finaltxt
    End Function

    ''' <summary>
    ''' Returns 1 when sstop occurs in alltxt, else 0; an empty sstop is found at 0 and gives 1.
    ''' </summary>
    Function chk_stophave(ByVal alltxt As String, ByVal sstop As String)
        Dim searchpoint As Double
        searchpoint = alltxt.IndexOf(sstop)
        Select Case searchpoint
            Case Is <> -1
                chk_stophave = 1
            Case Else
                chk_stophave = 0

        End Select
    End Function

    ''' <summary>
    ''' Returns the page as one string without line breaks, or the Integer 0 on any exception, so
    ''' callers must test for 0 before treating the result as text.
    ''' </summary>
    Function viewSource(ByVal url As String)
        Try
            Dim req As HttpWebRequest
            Dim res As WebResponse
            Dim sRead As StreamReader
            req = WebRequest.Create(url)
            res = req.GetResponse
            sRead = New StreamReader(res.GetResponseStream, System.Text.Encoding.UTF8)
            keeptxt = ""
            While (sRead.Peek() <> -1)
                keeptxt = keeptxt & sRead.ReadLine()
            End While
            sRead.Close()
            res.Close()
            finaltxt = keeptxt
            viewSource = finaltxt
        Catch ex As Exception
            viewSource = 0
        End Try
    End Function

    ''' <summary>
    ''' Each piece after a "&lt;" loses everything through its first "&gt;", and pieces without
    ''' "&gt;" get their "&lt;" back, so "a&lt;b&gt;c" gives "ac".
    ''' </summary>
    Public Function stripHTML(ByVal strtext As String)
        Dim c, i, d, z
        z = Split(strtext, "<")
        ' When the text opens with "<", z(0) is empty, becomes "<" in the loop and is dropped by
        ' Mid(d, 2 - i), so "<b>c" gives "c".
        If Len(z(0)) > 0 Then i = 1 Else i = 0
        For c = i To UBound(z)
            If InStr(z(c), ">") Then
                z(c) = Mid(z(c), InStr(z(c), ">") + 1)
            Else
                z(c) = "<" & z(c)
            End If
        Next

        d = Join(z, "")
        d = Mid(d, 2 - i)
        d = Replace(d, ">", ">")
        d = Replace(d, "<", "<")


        Return d

    End Function
    ''' <summary>
    ''' Lines are joined without breaks, and the final ReadLine returns Nothing, which &amp; adds as
    ''' empty. On an error the message goes to the console and the function returns Nothing.
    ''' </summary>
    Function cutLine(ByVal filename As String)
        Try
            ' Open the file to read from.
            Dim sr As StreamReader = New StreamReader(filename)
            Dim s As String
            Dim lineText As String
            Do
                lineText = sr.ReadLine()
                s = s & lineText
            Loop While lineText IsNot Nothing
            
            sr.Close()
            cutLine = s


        Catch E As Exception
            ' Let the user know what went wrong.
            Console.WriteLine("The file could not be read:")
            Console.WriteLine(E.Message)
        End Try

    End Function
    Function searchTXT(ByVal txtsearch As String, ByVal originaltxt As String)
        Dim intcount As Double

        ' The result is the 0-based index of the first match, or -1 when there is none.
        intcount = originaltxt.IndexOf(txtsearch)

        searchTXT = intcount

    End Function
    Public Function countword(ByVal value As String)
        ' Counts runs of non-whitespace, so "a  b c" gives 3 and "" gives 0.
        Dim collection As MatchCollection = Regex.Matches(value, "\S+")
        Return collection.Count
    End Function
    Function findword_andcount(ByVal wording As String, ByVal alldata As String) As Integer
        Dim loopsheet As Integer
        Dim count_word As Integer
        Dim find_string As String
        Dim alldata_clone As String
        ' Each pass counts one "<item>" and drops text through the next wording, so three <item>
        ' blocks with wording "<item>" give 3, one gives 1 and none 0. The loop caps the result at
        ' 1001.
        loopsheet = 0
        alldata_clone = alldata
        For count_word = 0 To 1000
            find_string = alldata_clone.IndexOf("<item>")
            If find_string = -1 Then
                Exit For
            End If
            alldata_clone = searchData_after(alldata_clone, wording)
            loopsheet += 1
        Next
        findword_andcount = loopsheet
    End Function

    Function read_dynamic_xml(ByVal wording As String, ByVal alldata As String)
        Dim alldata_clone As String
        Dim data_array() As String
        Dim sheetlen As Integer = findword_andcount(wording, alldata)
        ' ReDim takes the upper bound, so the array has sheetlen + 1 slots and the last stays
        ' Nothing. With wording "<item>", "<item>a</item><item>b</item>" gives {"a", "b",
        ' Nothing}.
        ReDim data_array(sheetlen)
        alldata_clone = alldata
        For k As Integer = 0 To sheetlen - 1
            data_array(k) = findDataBetween("<item>", "</item>", alldata_clone)
            ' Stepping past the current <item> makes the next findDataBetween return the following
            ' item.
            alldata_clone = searchData_after(alldata_clone, "<item>")
        Next
        'end loop create array
        read_dynamic_xml = data_array
    End Function

End Class
