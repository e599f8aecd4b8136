Imports System.Drawing

''' <summary>The lists, searches and STAT search of mainpage, run through its own handlers.</summary>
Public Class ListTests
    ''' <summary>
    ''' Returns the first column of each row, which is the specimen number, in list order.
    ''' </summary>
    Private Shared Function Rows(ByVal list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub Name_search_lists_the_users_specimens_of_that_name()
        ' LoadMainpage signs in as u1, whose locations are L1 and L2.
        Using page As mainpage = LoadMainpage()
            page.txtName.Text = "Somchai"
            page.txSurname.Text = "Jaidee"
            page.Button17.PerformClick()
            ' S56-0007 has the same name but is at L9, outside the user's locations, so it is left
            ' out.
            Assert.Equal({"S56-0001"}, Rows(page.ListView1))
        End Using
    End Sub

    <Fact>
    Public Sub Specimen_number_search_lists_that_specimen_with_its_pathologist()
        Using page As mainpage = LoadMainpage()
            page.TextBox2.Text = "FN56-0002"
            page.Button6.PerformClick()
            Assert.Equal({"FN56-0002"}, Rows(page.ListView1))
            ' Column 8 holds the pathologist.
            Assert.Equal("Sakda Pita", page.ListView1.Items(0).SubItems(8).Text)
        End Using
    End Sub

    <Fact>
    Public Sub HN_search_keeps_only_the_users_locations()
        Using page As mainpage = LoadMainpage()
            page.txtHN.Text = "HN1"
            page.Button18.PerformClick()
            Assert.Equal({"S56-0001"}, Rows(page.ListView1))
        End Using
    End Sub

    <Fact>
    Public Sub Double_click_on_a_receive_date_lists_that_days_specimens()
        Using page As mainpage = LoadMainpage()
            page.ListView2.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "08-May-56").Selected = True
            ' OnDoubleClick is protected, so it is invoked by reflection to raise DoubleClick as a
            ' user would.
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page.ListView2, {EventArgs.Empty})
            ' Both specimens were received on 2013-05-08, which is listed as 08-May-56 because
            ' (2013 + 543) mod 100 = 56.
            Assert.Equal({"S56-0001", "S56-0004"}, Rows(page.ListView1))
        End Using
    End Sub

    <Fact>
    Public Sub Views_of_75_and_100_percent_list_waiting_and_finished_specimens()
        Using page As mainpage = LoadMainpage()
            page.Button2.PerformClick()
            Assert.Equal({"S56-0004"}, Rows(page.ListView1))
            page.Button3.PerformClick()
            ' Reported and printed rows are listed in data order, with S56-0007 left out by its
            ' location.
            Assert.Equal({"S56-0001", "FN56-0002", "CY56-0003", "S56-0009"}, Rows(page.ListView1))
        End Using
    End Sub

    <Fact>
    Public Sub Statuses_are_shown_as_words_and_only_report_rows_are_green_with_a_pathologist()
        Using page As mainpage = LoadMainpage()
            ' With empty name boxes, every specimen at the user's locations is listed.
            page.Button17.PerformClick()
            Dim shown = page.ListView1.Items.Cast(Of ListViewItem)().ToDictionary(Function(i) i.Text)
            ' Each status is mapped to a word: reported to View Report, waiting_gross to 0%,
            ' waiting_tape to 50%, and waiting_prove to 75%.
            Assert.Equal({"View Report", "0%", "50%", "75%"}, {"S56-0001", "S56-0005", "S56-0006", "S56-0004"}.Select(Function(s) shown(s).SubItems(3).Text))
            Assert.Equal({Color.Green, Color.White}, {shown("FN56-0002").SubItems(6).BackColor, shown("FN56-0002").SubItems(0).ForeColor})
            Assert.Equal({Color.White, Color.Black}, {shown("S56-0004").SubItems(6).BackColor, shown("S56-0004").SubItems(0).ForeColor})
            Assert.Equal("", shown("S56-0004").SubItems(8).Text)
        End Using
    End Sub

    <Fact>
    Public Sub STAT_search_lists_the_years_tables_between_the_dates()
        Using page As mainpage = LoadMainpage()
            page.TabControl1.SelectedTab = page.TabPage3
            page.TextBox3.Text = "1/6/2556"
            ' Setting the first date copies the same text into the second date box.
            Assert.Equal("1/6/2556", page.TextBox4.Text)
            page.TextBox4.Text = "30/6/2556"
            page.Button4.PerformClick()
            ' Rows come table by table, S56 before FN56, rather than in data order. TextBox5 keeps
            ' the last request, which is for CY56.
            Assert.Equal({"S56-0005", "FN56-0002"}, Rows(page.ListView4))
            Assert.Contains(" 2 ", page.Label6.Text)
            ' The dates are sent as Gregorian yyyy-MM-dd: 2556 − 543 = 2013.
            Assert.EndsWith("&result_table=CY56&date1=2013-06-01&date2=2013-06-30", page.TextBox5.Text)
        End Using
    End Sub

    <Fact>
    Public Sub STAT_search_with_a_bad_date_says_so_and_lists_nothing()
        Using page As mainpage = LoadMainpage()
            page.TabControl1.SelectedTab = page.TabPage3
            ' Month 13 cannot be parsed, which gives one message box and no request.
            page.TextBox3.Text = "31/13/2556"
            Assert.Equal({"Date format Error"}, Dialogs(AddressOf page.Button4.PerformClick))
            Assert.Empty(page.ListView4.Items)
        End Using
    End Sub
End Class
