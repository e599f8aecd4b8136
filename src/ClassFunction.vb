''' <summary>
''' Date, age and text helpers meant to be called first and then read back through the public field
''' each one sets. Apart from CalculateAge, which returns an array, no method assigns a return
''' value. Every field keeps its last value until another call overwrites it. The year-based methods
''' subtract 543 from the year, and the age methods count from a birth date in whole months, or in
''' years, months and days. String dates are parsed with CDate under the current culture.
''' </summary>
Public Class ClassFunction
    Dim rdate As Date
    Public tdate, tage, tot As String
    Public IsAgeLessThan As Boolean
    Public isOTmoring As Boolean
    Public isMobile As Boolean
    ''' <summary>
    ''' month is CalAge's whole-month age; intfind_point is the 1-based position found by
    ''' find_text_and_keep_later, 0 when absent.
    ''' </summary>
    Public month, intfind_point As Integer
    Public e_ExpireDate, e_outputtext, e_key_type, serial_year, e_txtSubstring, e_datediff, r_day, r_month As String
    ''' <summary>
    ''' A date in year 2566, month 3, day 7 gives "2023-03-07"; any exception leaves tdate empty.
    ''' </summary>
    Function changDateFormat(ByVal date1 As Date)

        Dim mdate, tmonth, tyear As Integer
        Dim sdate As String
        Dim smonth As String
        Try
            tyear = Format((Val(DatePart(DateInterval.Year, date1)) - 543), "0000")
            ' Format pads to two digits but storing into an Integer drops the zero again, so the
            ' If blocks below re-pad month and day.
            tmonth = Format(DatePart(DateInterval.Month, date1), "00")
            mdate = Format(DatePart(DateInterval.Day, date1), "00")

            If (tmonth < 10) Then
                smonth = "0" & tmonth
            Else
                smonth = tmonth
            End If
            If (mdate < 10) Then
                sdate = "0" & mdate
            Else
                sdate = mdate
            End If
            tdate = tyear & "-" & smonth & "-" & sdate
        Catch ex As Exception
            tdate = ""
        End Try


    End Function

    Function select_date(ByVal date1 As Date)
        Dim mdate, tmonth As Integer
        tmonth = DatePart(DateInterval.Month, date1)
        ' mdate is an Integer, so the padding is lost and the 5th of a month gives r_day "5".
        mdate = Format(DatePart(DateInterval.Day, date1), "00")
        r_day = mdate
        ' Month 1 to 12 maps to case 0 to 11, so exactly one case sets r_month.
        Select Case tmonth - 1
            Case 0
                r_month = "ม.ค."
            Case 1
                r_month = "ก.พ."
            Case 2
                r_month = "มี.ค."
            Case 3
                r_month = "เม.ย."
            Case 4
                r_month = "พ.ค."
            Case 5
                r_month = "มิ.ย."
            Case 6
                r_month = "ก.ค."
            Case 7
                r_month = "ส.ค."
            Case 8
                r_month = "ก.ย."
            Case 9
                r_month = "ต.ค."
            Case 10
                r_month = "พ.ย."
            Case 11
                r_month = "ธ.ค."

        End Select
    End Function

    ''' <summary>
    ''' born is parsed before the Try, so text CDate cannot read throws to the caller rather than
    ''' giving False.
    ''' </summary>
    Function checkAgeLessThan(ByVal lessthanMonth As Integer, ByVal born As String)
        Dim dateHB As Date
        dateHB = CDate(born)
        Try
            Dim ageMonth As Integer
            ' DateDiff counts month boundaries crossed, so a month not yet whole is taken back.
            ageMonth = DateDiff(DateInterval.Month, dateHB, Date.Today)
            If dateHB.AddMonths(ageMonth) > Date.Today Then ageMonth -= 1
            ' Born 2023-01-31, today 2023-03-15: DateDiff gives 2, corrected to 1 since March 31
            ' is later than today, so lessthanMonth 2 gives True and 1 gives False.
            Select Case ageMonth
                Case Is < lessthanMonth
                    IsAgeLessThan = True
                Case Else
                    IsAgeLessThan = False
            End Select
        Catch ex As Exception
            IsAgeLessThan = False
        End Try
    End Function
    ''' <summary>
    ''' An empty bdate leaves tage, month and rdate as the last call set them.
    ''' </summary>
    Function CalAge(ByVal bdate As String)
        If bdate <> "" Then
            rdate = CDate(bdate)
            Try
                month = DateDiff(DateInterval.Month, rdate, Date.Today)
                If rdate.AddMonths(month) > Date.Today Then month -= 1
                ' Floating division, so 30 whole months give "2.500".
                tage = Format(month / 12, "0.000")
            Catch ex As Exception
                tage = "Error"
            End Try

        End If
    End Function
    ''' <summary>
    ''' Hours 10 to 15 give morning and 16 to 23 night; hours 0 to 9 clear isOTmoring but leave tot
    ''' as the previous call set it.
    ''' </summary>
    Function checkOT(ByVal ddate As Date)
        Select Case DatePart(DateInterval.Hour, ddate)
            Case Is > 9
                Select Case DatePart(DateInterval.Hour, ddate)
                    Case Is < 16
                        isOTmoring = True
                        tot = "morning"
                    Case Else
                        isOTmoring = False
                        tot = "night"
                End Select
            Case Else
                isOTmoring = False
        End Select
    End Function
    ''' <summary>
    ''' Val reads the leading number, so "30 days" adds 30 and text without one adds 0.
    ''' </summary>
    Function calExpireDate(ByVal startDate As String, ByVal longtime As String)
        Dim m_startDate As Date
        m_startDate = CDate(startDate)
        Dim newDateAdd As Date
        newDateAdd = DateAdd(DateInterval.Day, Val(longtime), m_startDate)
        e_ExpireDate = newDateAdd

    End Function

    ''' <summary>
    ''' Negative when date2 is earlier; 2023-03-01 to 2023-03-15 gives "14".
    ''' </summary>
    Function date_diferrent(ByVal date1 As String, ByVal date2 As String)
        Dim m_date1 As Date
        Dim m_date2 As Date
        m_date1 = CDate(date1)
        m_date2 = CDate(date2)
        e_datediff = DateDiff(DateInterval.Day, m_date1, m_date2)
    End Function
    Function checkLocation(ByVal location As String)
        If location = "in" Then
            isMobile = True
        Else
            isMobile = False
        End If
    End Function

    Function seeFirstText(ByVal inputtext As String)
        e_outputtext = Mid(inputtext, 1, 1)
    End Function
    ''' <summary>
    ''' A year of 2566 gives "2023", whose last two digits "23" are kept.
    ''' </summary>
    Function serialCutYear(ByVal date1 As Date)

        Dim Ayear As String
        Ayear = Format((Val(DatePart(DateInterval.Year, date1)) - 543), "0000")
        serial_year = Mid(Ayear, 3, 2)
    End Function

    Function find_text_and_keep_later(ByVal txtCut As String, ByVal txtFind As String, ByVal legth_find As Integer)
        ' InStr is 1-based and returns 0 when txtFind is absent, which gives "". The cut starts
        ' at the match, so "AB-123", "-", 4 gives "-123".
        intfind_point = InStr(txtCut, txtFind)
        e_txtSubstring = If(intfind_point = 0, "", Mid(txtCut, intfind_point, legth_find))
    End Function
    ''' <summary>
    ''' Returns {years, months, days}, or {-1, -1, -1} when DateBirth is after DateCalc. Born
    ''' 2000-05-20, calculated 2023-03-10: 23 years fall back to 22, then 10 months from 2022-05-20
    ''' fall back to 9, leaving 18 days from 2023-02-20, so {22, 9, 18}.
    ''' </summary>
    Function CalculateAge(ByVal DateBirth As DateTime, ByVal DateCalc As DateTime) As Integer()
        Dim DateTemp As DateTime
        Dim days As Integer
        Dim months As Integer
        Dim years As Integer

        If DateBirth > DateCalc Then
            Dim result() As Integer = {-1, -1, -1}
            Return result
        End If

        ' DateDiff counts year boundaries crossed, so it can exceed completed years by one; the
        ' anniversary check below takes that back.
        years = DateDiff(DateInterval.Year, DateBirth, DateCalc)

        If years >= 1 Then
            DateTemp = DateBirth.AddYears(years)

            If DateTemp > DateCalc Then
                years -= 1
                DateTemp = DateBirth.AddYears(years)
                months = DateDiff(DateInterval.Month, DateTemp, DateCalc)
                ' Months and days are then counted from the last anniversary instead of the birth
                ' date.
                DateBirth = DateTemp
            Else
                months = DateDiff(DateInterval.Month, DateTemp, DateCalc)
                If months < 0 Then
                    years -= 1
                    DateTemp = DateBirth.AddYears(years)
                    months = DateDiff(DateInterval.Month, DateTemp, DateCalc)
                End If
                DateBirth = DateTemp
            End If
        Else
            months = DateDiff(DateInterval.Month, DateBirth, DateCalc)
        End If

        If months >= 1 Then
            DateTemp = DateBirth.AddMonths(months)
            days = DateDiff(DateInterval.Day, DateTemp, DateCalc)
            ' A negative count means the month boundary was crossed before its day of the month
            ' was reached.
            If days < 0 Then
                months -= 1
                DateTemp = DateBirth.AddMonths(months)
                days = DateDiff(DateInterval.Day, DateTemp, DateCalc)
            End If
        Else
            days = DateDiff(DateInterval.Day, DateBirth, DateCalc)
        End If

        Dim resultDate() As Integer = {years, months, days}
        Return resultDate
    End Function
End Class
