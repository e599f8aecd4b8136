''' <summary>The helper calls that the program rests on, grouped by purpose.</summary>
Public Class DateHelperTests
    <Fact>
    Public Sub Buddhist_era_dates_become_Gregorian_text_and_Thai_month_names()
        Dim f As New ClassFunction
        ' A Buddhist-era year is passed in as an ordinary Date year, and the expected text
        ' subtracts 543: 2566 − 543 = 2023, and 2556 − 543 = 2013.
        f.changDateFormat(New Date(2566, 3, 7))
        Assert.Equal("2023-03-07", f.tdate)
        f.changDateFormat(New Date(2556, 12, 31))
        Assert.Equal("2013-12-31", f.tdate)
        ' The day comes back without a leading zero, and the month comes back as the Thai
        ' abbreviated name (January and December are checked).
        f.select_date(New Date(2566, 1, 7))
        Assert.Equal({"7", "ม.ค."}, {f.r_day, f.r_month})
        f.select_date(New Date(2566, 12, 25))
        Assert.Equal({"25", "ธ.ค."}, {f.r_day, f.r_month})
        ' The expected value is the last two digits of the Gregorian year: 2566 − 543 = 2023,
        ' which gives "23".
        f.serialCutYear(New Date(2566, 6, 1))
        Assert.Equal("23", f.serial_year)
    End Sub

    <Fact>
    Public Sub Ages_in_months_years_and_whole_parts()
        Dim f As New ClassFunction
        ' ToShortDateString writes the date in the current culture's format, so the helper is
        ' tested on text in the same format it must parse.
        Dim fiveMonthsAgo As String = Date.Today.AddMonths(-5).ToShortDateString()
        ' Five months ago is under a limit of 6 months but not under a limit of 5, so the test
        ' expects a strict comparison.
        f.checkAgeLessThan(6, fiveMonthsAgo)
        Assert.True(f.IsAgeLessThan)
        f.checkAgeLessThan(5, fiveMonthsAgo)
        Assert.False(f.IsAgeLessThan)
        Assert.Throws(Of InvalidCastException)(Sub() f.checkAgeLessThan(6, "not a date"))
        ' 18 months is expected as 1.500 years, which is 18 ÷ 12 shown to three decimals, with the
        ' month count kept as 18.
        f.CalAge(Date.Today.AddMonths(-18).ToShortDateString())
        Assert.Equal({"1.500", "18"}, {f.tage, CStr(f.month)})
        ' An empty birth date leaves tage at the value from the previous call.
        f.CalAge("")
        Assert.Equal("1.500", f.tage)
        ' Traced: 15 Jun 2000 to 15 Jun 2022 is 22 years, then to 15 Feb 2023 is 8 months, then 13
        ' days to the end of February plus 10 days is 23 days.
        Assert.Equal({22, 8, 23}, f.CalculateAge(#6/15/2000#, #3/10/2023#))
        Assert.Equal({23, 2, 5}, f.CalculateAge(#1/10/2000#, #3/15/2023#))
        ' Traced: 10 Jan 2023 to 10 Feb is 1 month, and 18 days to the end of February plus 5 days
        ' in March is 23 days.
        Assert.Equal({0, 1, 23}, f.CalculateAge(#1/10/2023#, #3/5/2023#))
        ' When the end date comes before the start date, every part of the result is −1.
        Assert.Equal({-1, -1, -1}, f.CalculateAge(#3/5/2023#, #1/10/2023#))
    End Sub

    <Fact>
    Public Sub Shift_expiry_and_day_difference()
        Dim f As New ClassFunction
        f.checkOT(#1/1/2023 10:00:00 AM#)
        Assert.Equal({"True", "morning"}, {CStr(f.isOTmoring), f.tot})
        f.checkOT(#1/1/2023 4:00:00 PM#)
        Assert.Equal({"False", "night"}, {CStr(f.isOTmoring), f.tot})
        ' The prior state is set by hand, so the next call shows that at 9:59 the flag is cleared
        ' while tot keeps its old value.
        f.tot = "morning"
        f.isOTmoring = True
        f.checkOT(#1/1/2023 9:59:00 AM#)
        Assert.Equal({"False", "morning"}, {CStr(f.isOTmoring), f.tot})
        ' A "30 days" period moves 1 Jan to 31 Jan, and an unrecognised period such as "forever"
        ' leaves the date unchanged.
        f.calExpireDate("1/1/2023", "30 days")
        Assert.Equal(#1/31/2023#, CDate(f.e_ExpireDate))
        f.calExpireDate("1/1/2023", "forever")
        Assert.Equal(#1/1/2023#, CDate(f.e_ExpireDate))
        ' The difference is counted as end minus start in days, so swapping the dates gives −30.
        f.date_diferrent("2023-01-01", "2023-01-31")
        Assert.Equal("30", f.e_datediff)
        f.date_diferrent("2023-01-31", "2023-01-01")
        Assert.Equal("-30", f.e_datediff)
    End Sub

    <Fact>
    Public Sub Year_of_two_dates_of_one_year_is_its_last_two_Gregorian_digits()
        Using page As New mainpage
            ' Both dates are day/month/Buddhist year in 2556, and 2556 − 543 = 2013 gives "13".
            ' Using disposes the form.
            page.TextBox3.Text = "1/3/2556"
            page.TextBox4.Text = "30/11/2556"
            Assert.Equal("13", page.cal_year_search())
        End Using
    End Sub
End Class

Public Class TextHelperTests
    <Fact>
    Public Sub Location_first_letter_and_text_from_a_match()
        Dim f As New ClassFunction
        f.checkLocation("in")
        Assert.True(f.isMobile)
        f.checkLocation("out")
        Assert.False(f.isMobile)
        f.seeFirstText("Hello")
        Assert.Equal("H", f.e_outputtext)
        ' For "AB-123" and "-", the expected point is 3, the one-based position of the dash. Four
        ' characters from there give "-123", and text without a dash gives "".
        f.find_text_and_keep_later("AB-123", "-", 4)
        Assert.Equal({"-123", "3"}, {f.e_txtSubstring, CStr(f.intfind_point)})
        f.find_text_and_keep_later("AB123", "-", 4)
        Assert.Equal("", f.e_txtSubstring)
    End Sub

    <Fact>
    Public Sub Cutting_text_between_and_after_markers()
        Dim cut As New class_cut_txt
        Assert.Equal("def", cut.searchData_after("abc<x>def", "<x>"))
        ' When the marker is absent, the expected result is the text from its second character
        ' onward.
        Assert.Equal("bcdef", cut.searchData_after("abcdef", "zz"))
        Assert.Equal("b", cut.cut_between_after("a[b]c", "[", "]"))
        ' The test expects a throw when the closing marker comes before the opening one.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() cut.cut_between_after("a]b[c", "[", "]"))
        ' Unlike cut_between_after, this call keeps both markers in its result.
        Assert.Equal("[b]", cut.cut_between_con("a[b]c", "[", "]"))
        Assert.Equal("ab", cut.findDataBetween("<item>", "</item>", "x<item>ab</item>"))
        ' A missing closing tag gives the text "error" rather than an exception.
        Assert.Equal("error", cut.findDataBetween("<item>", "</item>", "<item>ab"))
    End Sub

    <Fact>
    Public Sub Finding_and_counting_words_and_items()
        Dim cut As New class_cut_txt
        Assert.Equal({1, 0}, {cut.chk_stophave("abc", "b"), cut.chk_stophave("abc", "z")})
        ' The expected values are the zero-based index as a Double, or −1 when the text is absent.
        Assert.Equal({2.0, -1.0}, {cut.searchTXT("c", "abc"), cut.searchTXT("z", "abc")})
        ' Runs of spaces and tabs count as one separator, and leading and trailing blanks add no
        ' words.
        Assert.Equal(3, cut.countword("  a bb" & vbTab & "c "))
        Dim items As String = "<item>a</item><item>b</item><item>c</item>"
        Assert.Equal(3, cut.findword_andcount("<item>", items))
        Assert.Equal({1, 0}, {cut.findword_andcount("<item>", "<item>a</item>"), cut.findword_andcount("<item>", "<pat></pat>")})
        ' The returned array holds one slot more than the item count, and that last slot is
        ' Nothing.
        Assert.Equal({"a", "b", "c", Nothing}, cut.read_dynamic_xml("<item>", items))
        Assert.Equal({"a", Nothing}, cut.read_dynamic_xml("<item>", "<item>a</item>"))
    End Sub

    <Fact>
    Public Sub Stripping_HTML_keeps_text_and_a_lone_angle_bracket()
        Dim cut As New class_cut_txt
        Assert.Equal("hi x", cut.stripHTML("<b>hi</b> x"))
        Assert.Equal("ac", cut.stripHTML("a<b>c"))
        ' A "<" followed by a space is kept as text rather than taken as the start of a tag.
        Assert.Equal("a < b", cut.stripHTML("a < b"))
    End Sub
End Class

Public Class ReadingTests
    ''' <summary>
    ''' The path has no leading slash because WEB_PATH ends in "/".
    ''' </summary>
    Private Shared ReadOnly page As String = "syrinor_system/webservice/web_ser_find_location.php?username=u1"

    <Fact>
    Public Sub Reading_a_file_joins_its_lines()
        File.WriteAllText("lines.txt", "head" & vbLf & "START:abc" & vbLf & "xyz" & vbLf)
        Dim cut As New class_cut_txt
        ' Lines from the one that starts with the marker onward are joined without line breaks,
        ' and the marker itself is dropped.
        Assert.Equal("abcxyz", cut.StartKeepText_file("lines.txt", "START:"))
        File.WriteAllText("lines2.txt", "START:second" & vbLf)
        Assert.Equal("second", cut.StartKeepText_file("lines2.txt", "START:"))
        Assert.Equal("headSTART:abcxyz", cut.cutLine("lines.txt"))
        Assert.Null(cut.cutLine("no such file.txt"))
    End Sub

    <Fact>
    Public Sub Reading_a_page_of_the_web_service()
        ' Start brings up the service on a free port and points WEB_PATH at it.
        Start()
        Dim cut As New class_cut_txt
        Dim after As String = CStr(cut.StartKeepText_url(WEB_PATH & page, "<hosname>"))
        Assert.StartsWith("Test Hospital</hosname>", after)
        ' A second call returns the same text, so no read position is carried between calls.
        Assert.Equal(after, cut.StartKeepText_url(WEB_PATH & page, "<hosname>"))
        Dim source As String = CStr(cut.viewSource(WEB_PATH & page))
        ' The service indents its XML by two spaces, and the line breaks are removed while that
        ' indentation stays between the elements.
        Assert.Contains("</location>  <location>L2</location>", source)
        Assert.Equal(source, cut.viewSource(WEB_PATH & page))
        Dim text As Object = New read_web_html().readweb(WEB_PATH & page)
        ' readweb keeps the line ends as vbLf. The province is sent in the last hosname element.
        Assert.Contains("<hosname>Khon Kaen</hosname>" & vbLf, CStr(text))
        ' The service answers 404 for a path outside syrinor_system/webservice, and readweb then
        ' returns 0.
        Assert.Equal(0, New read_web_html().readweb(WEB_PATH & "ad/index.php"))
        ' The file is first filled with 5000 x's, so the check at the end shows that create_file
        ' replaces the whole file rather than only its start.
        File.WriteAllText("C:/dravovel_pro/tmp_xml.xml", New String("x"c, 5000))
        Call New create_xml_file().create_file(WEB_PATH & page)
        Assert.Equal(text & Environment.NewLine, File.ReadAllText("C:/dravovel_pro/tmp_xml.xml"))
    End Sub
End Class
