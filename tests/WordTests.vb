''' <summary>Writing a report into a Word file from the pathologist's template, through the Word stand-in.</summary>
Public Class WordTests
    ''' <summary>
    ''' Reads the whole output file, which is named after the specimen number plus ".doc" in the
    ''' fixed print folder.
    ''' </summary>
    Private Shared Function Written(ByVal spno As String) As String
        Return File.ReadAllText("C:/e-dravovel_printfile/" & spno & ".doc")
    End Function

    <Fact>
    Public Sub A_reported_specimen_of_each_table_is_written_into_its_pathologists_template()
        Using page As mainpage = LoadMainpage()
            ' Emptying the print folder first means every file read below must have been written
            ' by this test.
            Array.ForEach(Directory.GetFiles("C:/e-dravovel_printfile"), AddressOf File.Delete)
            page.Button3.PerformClick()
            For Each spno As String In {"S56-0001", "CY56-0003"}
                SelectRow(page.ListView1, spno)
                ' Dialogs collects the messages shown during the click, so an empty result means
                ' the file was written with no warning or question.
                Assert.Empty(Dialogs(AddressOf page.สรางFileMSWordToolStripMenuItem.PerformClick))
            Next
            ' Specimens on the third tab are listed only after a date range is set and Button4 is
            ' clicked.
            page.TabControl1.SelectedTab = page.TabPage3
            page.TextBox3.Text = "1/6/2556"
            page.TextBox4.Text = "30/6/2556"
            page.Button4.PerformClick()
            SelectRow(page.ListView4, "FN56-0002")
            Assert.Empty(Dialogs(AddressOf page.ToolStripMenuItem3.PerformClick))
        End Using
        ' Splitting on line feeds and using Assert.Contains on the array means each expected line
        ' must match a whole line exactly, including double spaces and leading spaces.
        Dim lines As String() = Written("S56-0001").Split(ChrW(10))
        For Each line As String In {"Surgical Pathology Report", "Name: Mr. Somchai  Jaidee    Sex: Male    Age: 45",
                                    "Hospital / Clinic: Test Hospital    HN: HN1", "Physician: Dr. Kit",
                                    "Specimen No.: S56-0001    Received: 56/May/8    Reported: 10/5/2556", "Charge: Hospital",
                                    " Skin, excision: keratosis.", " A skin ellipse.", " Horn cysts.", "Pathologist: BunmaAnan"}
            Assert.Contains(line, lines)
        Next
        Assert.Contains(" Thyroid, FNA: benign nodule.", Written("FN56-0002").Split(ChrW(10)))
        Assert.Contains(" Squamous cells.", Written("CY56-0003").Split(ChrW(10)))
    End Sub

    <Fact>
    Public Sub A_report_time_that_does_not_parse_writes_no_file()
        Using page As mainpage = LoadMainpage()
            File.Delete("C:/e-dravovel_printfile/S56-0009.doc")
            page.Button3.PerformClick()
            SelectRow(page.ListView1, "S56-0009")
            ' The only dialog shown is this message, and the absence of the file confirms that
            ' nothing was written.
            Assert.Equal({"ผลการตรวจยังไม่ออก กรุณาติดต่อ DRAVOVEL"}, Dialogs(AddressOf page.สรางFileMSWordToolStripMenuItem.PerformClick))
            Assert.False(File.Exists("C:/e-dravovel_printfile/S56-0009.doc"))
        End Using
    End Sub

    <Fact>
    Public Sub A_file_written_before_is_written_again_only_when_the_user_says_yes()
        Using page As mainpage = LoadMainpage()
            File.WriteAllText("C:/e-dravovel_printfile/CY56-0003.doc", "old")
            page.Button3.PerformClick()
            SelectRow(page.ListView1, "CY56-0003")
            ' The existing file raises exactly one question; answering No must leave the old
            ' contents in place.
            Assert.Single(Dialogs(AddressOf page.สรางFileMSWordToolStripMenuItem.PerformClick, answer:=DialogResult.No))
            Assert.Equal("old", Written("CY56-0003"))
            ' CheckBox1 is checked before the second attempt, which is answered Yes and must
            ' overwrite the file with the new report.
            page.CheckBox1.Checked = True
            Assert.Single(Dialogs(AddressOf page.สรางFileMSWordToolStripMenuItem.PerformClick, answer:=DialogResult.Yes))
            Assert.Contains("Pathologist: NipaDara", Written("CY56-0003"))
        End Using
    End Sub

    <Fact>
    Public Sub A_specimen_number_that_is_not_found_keeps_no_earlier_patients_details()
        ' Start runs without opening a form, so class_spno can be tested on its own.
        Start()
        Dim detail As New class_spno
        detail.find_spno_detail("S56-0001")
        Assert.Equal("Mr. Somchai  Jaidee", detail.e_pname)
        ' A number that is not found must reset the fields to Nothing rather than keep the
        ' S56-0001 values from the first lookup.
        detail.find_spno_detail("S56-9999")
        Assert.Equal({Nothing, Nothing, Nothing}, {detail.e_spno, detail.e_pname, detail.e_sp_hn})
    End Sub
End Class
