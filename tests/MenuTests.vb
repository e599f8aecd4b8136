''' <summary>The context menus and menu items of mainpage that open html_view and the About window.</summary>
Public Class MenuTests
    <Fact>
    Public Sub Report_menus_open_the_report_page_or_say_it_is_not_out()
        Using page As mainpage = LoadMainpage()
            page.Button17.PerformClick()
            SelectRow(page.ListView1, "S56-0001")
            ' The report page is built from WEB_PATH, the specimen number and E_USERNAME. Dialogs
            ' returns the e_url of the html_view it opens.
            Assert.Equal({WEB_PATH & "syrinor_system/result/kks_report.php?labno=S56-0001&suser=u1"}, Dialogs(AddressOf page.ดผลToolStripMenuItem.PerformClick))
            SelectRow(page.ListView1, "S56-0004")
            ' A row still at waiting_prove shows a message box instead of the report page.
            Assert.Equal({"ผลยังไม่ออก"}, Dialogs(AddressOf page.ดผลToolStripMenuItem.PerformClick))
            page.TabControl1.SelectedTab = page.TabPage3
            page.TextBox3.Text = "1/7/2556"
            page.TextBox4.Text = "31/7/2556"
            page.Button4.PerformClick()
            SelectRow(page.ListView4, "CY56-0003")
            ' This menu item does the same for the STAT list.
            Assert.Equal({WEB_PATH & "syrinor_system/result/kks_report.php?labno=CY56-0003&suser=u1"}, Dialogs(AddressOf page.ToolStripMenuItem1.PerformClick))
        End Using
    End Sub

    <Fact>
    Public Sub Stain_and_slide_menus_open_their_pages_for_the_row()
        Using page As mainpage = LoadMainpage()
            page.Button3.PerformClick()
            SelectRow(page.ListView1, "FN56-0002")
            Assert.Equal({WEB_PATH & "syrinor_system/order/view.php?spno=FN56-0002&suser=u1"}, Dialogs(AddressOf page.รายการยอมพเศษToolStripMenuItem.PerformClick))
            Assert.Equal({WEB_PATH & "dravovel_system/req_slide.php?spno=FN56-0002&suser=u1"}, Dialogs(AddressOf page.ยมSlideToolStripMenuItem.PerformClick))
        End Using
    End Sub

    <Fact>
    Public Sub Portal_and_member_zone_items_open_their_pages()
        Using page As mainpage = LoadMainpage()
            ' These windows are not modal, so Dialogs would not see them. They are collected from
            ' OpenForms and disposed by hand.
            page.SYRINORcomToolStripMenuItem.PerformClick()
            page.SYRINORMemberZoneToolStripMenuItem.PerformClick()
            Dim views = Application.OpenForms.OfType(Of html_view)().ToList()
            ' The portal address is fixed, while the member zone address is built from WEB_PATH.
            Assert.Equal({"http://lab-portal.example", WEB_PATH & "syrinor_system/login/login.php"}, views.Select(Function(v) v.e_url))
            views.ForEach(Sub(v) v.Dispose())
        End Using
    End Sub

    <Fact>
    Public Sub About_shows_the_splash_screen_until_a_click()
        Using page As mainpage = LoadMainpage()
            ' The splash screen is closed by a simulated left click rather than by setting
            ' DialogResult, and Dialogs reports it by its type name.
            Dim click As Action(Of Form) = Sub(f) GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            Assert.Equal({"screen"}, Dialogs(AddressOf page.AboutProgramToolStripMenuItem.PerformClick, click))
        End Using
    End Sub
End Class
