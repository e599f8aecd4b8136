Imports System.Xml
Imports Word = Microsoft.Office.Interop.Word

Public Class mainpage
    Dim lo1 As String
    Dim lo2 As String
    Dim lo3 As String
    Dim lo4 As String
    Dim lo5 As String
    Dim cut As class_cut_txt = New class_cut_txt
    ''' <summary>
    ''' Application.Exit raises FormClosing again on every open form, this one included, so the
    ''' handler is detached first to keep the exit from re-entering this method.
    ''' </summary>
    Private Sub mainpage_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RemoveHandler Me.FormClosing, AddressOf mainpage_FormClosing
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The four global values fill column 1 of the first four ListView3 rows. findlocation then
    ''' adds the location's details to row 3 and fills lo1 to lo5. The list and search queries read
    ''' those fields, and the timer's first tick relies on them too. The embedded browser opens a
    ''' page keyed by the same username.
    ''' </summary>
    Private Sub mainpage_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ListView3.Items(0).SubItems(1).Text = E_USERNAME
        ListView3.Items(1).SubItems(1).Text = E_NAME
        ListView3.Items(2).SubItems(1).Text = E_SGROUP
        ListView3.Items(3).SubItems(1).Text = E_LOCATION
        findlocation(E_USERNAME)
        Timer1.Start()
        WebBrowser1.Navigate(WEB_PATH + "ad/index.php?staff=" + E_USERNAME)
    End Sub

    ''' <summary>
    ''' Streams the web-service response with XmlReader instead of loading a DOM. The nth "location"
    ''' element fills lo(n+1), and the nth "hosname" element fills the name, telephone, two address
    ''' lines and the last value, in that order. The meaning of each value comes only from its
    ''' position. A response with two hosname elements fills hos_name and hos_tel, and the three
    ''' later columns get Nothing.
    ''' </summary>
    Public Function findlocation(ByVal username As String)
        Dim hos_name, hos_tel, hos_add1, hos_add2, hos_pref As String
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_find_location.php?username=" + username)
        ' Reads the same fixed temporary XML file that create_file was just given a URL for. Every
        ' query in this form shares that one file, so the calls work one after another.
        Dim rs_name As XmlReader = XmlReader.Create("C:\dravovel_pro\tmp_xml.xml")
        Dim cinl As Integer
        Dim chk_hos As Integer
        cinl = 0
        chk_hos = 0
        Do While (rs_name.Read())
            If rs_name.IsStartElement Then
                ' After a matching start tag, one more Read moves onto the element's content, and
                ' Value is that text node's content, trimmed.
                If rs_name.Name = "location" Then
                    If (rs_name.Read) Then
                        ' cinl is a running index over location elements. Indexes 0 to 4 map to
                        ' lo1 to lo5. A sixth or later location still increments cinl but matches
                        ' no Case, so it is dropped.
                        Select Case cinl
                            Case 0

                                lo1 = rs_name.Value.Trim
                            Case 1

                                lo2 = rs_name.Value.Trim
                            Case 2

                                lo3 = rs_name.Value.Trim
                            Case 3

                                lo4 = rs_name.Value.Trim
                            Case 4

                                lo5 = rs_name.Value.Trim
                        End Select
                        cinl += 1
                    End If
                ElseIf rs_name.Name = "hosname" Then
                    If (rs_name.Read) Then
                        ' The hosname elements are told apart only by order: 0 is name, 1
                        ' telephone, 2 and 3 address lines, 4 the last field. Reordering them in
                        ' the service output would shift every column.
                        Select Case chk_hos
                            Case 0

                                hos_name = rs_name.Value.Trim
                            Case 1

                                hos_tel = rs_name.Value.Trim
                            Case 2

                                hos_add1 = rs_name.Value.Trim
                            Case 3

                                hos_add2 = rs_name.Value.Trim
                            Case 4

                                hos_pref = rs_name.Value.Trim
                        End Select
                        chk_hos += 1
                    End If
                Else

                End If
            End If
        Loop
        ' The reader is closed before the UI update so the temporary file is released before the
        ' next create_file call reuses it.
        rs_name.Close()
        ' Row 3 is the location row filled in Load. Columns 2 to 6 receive the hospital fields, so
        ' ListView3 must define at least seven columns.
        ListView3.Items(3).SubItems(2).Text = hos_name
        ListView3.Items(3).SubItems(3).Text = hos_tel
        ListView3.Items(3).SubItems(4).Text = hos_add1
        ListView3.Items(3).SubItems(5).Text = hos_add2
        ListView3.Items(3).SubItems(6).Text = hos_pref
    End Function

    Private Sub Button17_Click(sender As System.Object, e As System.EventArgs) Handles Button17.Click
        show_search_spno1()
    End Sub


    ''' <summary>
    ''' Clears ListView1, queries by first name and surname within the user's locations, and
    ''' rebuilds the rows. The same row-building pattern repeats in the receive-date, status,
    ''' specimen-number and HN searches below.
    ''' </summary>
    Public Function show_search_spno1() As Boolean
        ListView1.Items.Clear()
        Dim create_xml = New create_xml_file
        ' The typed name and surname go through Uri.EscapeDataString, so spaces, "&" or non-ASCII
        ' letters stay inside their own parameter. The lo values are inserted as they are.
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_spname_spsurname.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5 + "&sp_patname=" + Uri.EscapeDataString(txtName.Text) + "&sp_patsurname=" + Uri.EscapeDataString(txSurname.Text))
        Dim myDocument As New XmlDocument()
        ' With no resolver, the document loads without fetching external DTDs or entities named in
        ' the response.
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        ' The XPath is relative to the document node, so it matches item children of a root named
        ' pat. An empty result leaves ListView1 empty, and color then has nothing to paint.
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")
        For Each spList As XmlNode In patItemList
            ' Only tpathologist is initialised to "". It stays empty unless the status is reported
            ' or printed, which is why column 8 is blank for unfinished cases.
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            ' Every item must carry spno, fname1 to fname3, hosname, status, recievedate,
            ' reporttime, charge and hn. If one is missing, SelectSingleNode returns Nothing and
            ' reading InnerText throws.
            tspno = spList.SelectSingleNode("spno").InnerText
            ' The three name parts are joined with one space and then two spaces. For example,
            ' "A", "B" and "C" become "A B  C".
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText
            ' Server status codes become display text: waiting_gross shows "0%", waiting_tape
            ' "50%", waiting_prove "75%", and both reported and printed show "View Report". Any
            ' other code is shown as it came. Later handlers test column 3 for the exact text
            ' "View Report".
            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If
            ' The column order is spno 0, name 1, hospital 2, status 3, received 4, report time 5,
            ' charge 6, HN 7, pathologist 8. The context-menu handlers read columns 0, 1, 6 and 8
            ' by these indexes.
            ListView1.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
        ' color runs after all rows are added because it only restyles rows that already exist.
        color()
    End Function

    ''' <summary>
    ''' Runs the same listing for one receive date taken from ListView2. CDate throws if ddate is
    ''' not a date the current culture can parse, before any request is made.
    ''' </summary>
    Public Function show_search_by_recieveDate(ByVal ddate As String) As Boolean
        ListView1.Items.Clear()
        Dim ClassFunction As New ClassFunction
        Dim dtarget As Date
        dtarget = CDate(ddate)
        ClassFunction.changDateFormat(dtarget)
        Dim targetdate As String = ClassFunction.tdate
        Dim create_xml = New create_xml_file
        ' The receive date goes into the query exactly as it appears in ListView2.
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_recievedate.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5 + "&recievedate=" + ddate)
        Dim myDocument As New XmlDocument()
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")
        For Each spList As XmlNode In patItemList
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            tspno = spList.SelectSingleNode("spno").InnerText
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText
            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If
            ListView1.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
        color()
    End Function

    ''' <summary>
    ''' Lists cases from the waiting-prove status service for the user's locations, using the same
    ''' column layout and colouring as the other searches.
    ''' </summary>
    Public Function show_search_by_dstatus()
        ListView1.Items.Clear()
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_dstatus_waitingprove.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5)
        Dim myDocument As New XmlDocument()
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")

        For Each spList As XmlNode In patItemList
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            tspno = spList.SelectSingleNode("spno").InnerText
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText
            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If
            ListView1.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
        color()
    End Function

    ''' <summary>
    ''' Fills ListView2 with the text of every recievedate element in the grouped response. Items
    ''' are appended without clearing, so a second call would list every date twice. The timer calls
    ''' it once.
    ''' </summary>
    Public Function show_recieve_date() As Boolean
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_recievedate_group.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5)
        Dim rs_name As XmlReader = XmlReader.Create("C:\dravovel_pro\tmp_xml.xml")
        Do While (rs_name.Read())
            If rs_name.IsStartElement Then
                If rs_name.Name = "recievedate" Then
                    If (rs_name.Read) Then
                        ListView2.Items.Add(rs_name.Value.Trim)
                    End If
                Else
                End If
            End If
        Loop
        rs_name.Close()
    End Function

    ''' <summary>
    ''' Restyles every ListView1 row by its status column. "View Report" rows get a green background
    ''' and white text, and all other rows get white and black. Only sub-items 0 to 6 are coloured,
    ''' so columns 7 and 8 keep the item's default style.
    ''' </summary>
    Public Function color()
        Dim i As Integer
        For i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(i).SubItems(3).Text = "View Report" Then
                ' With UseItemStyleForSubItems left True, the per-sub-item BackColor and ForeColor
                ' below would be ignored and the row would use the item's own colours.
                ListView1.Items(i).UseItemStyleForSubItems = False
                ListView1.Items(i).SubItems(0).BackColor = System.Drawing.Color.Green
                ListView1.Items(i).SubItems(1).BackColor = System.Drawing.Color.Green
                ListView1.Items(i).SubItems(2).BackColor = System.Drawing.Color.Green
                ListView1.Items(i).SubItems(3).BackColor = System.Drawing.Color.Green
                ListView1.Items(i).SubItems(4).BackColor = System.Drawing.Color.Green
                ListView1.Items(i).SubItems(5).BackColor = System.Drawing.Color.Green
                ListView1.Items(i).SubItems(6).BackColor = System.Drawing.Color.Green

                ListView1.Items(i).SubItems(0).ForeColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(1).ForeColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(2).ForeColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(3).ForeColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(4).ForeColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(5).ForeColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(6).ForeColor = System.Drawing.Color.White

            Else
                ListView1.Items(i).UseItemStyleForSubItems = False
                ListView1.Items(i).SubItems(0).BackColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(1).BackColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(2).BackColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(3).BackColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(4).BackColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(5).BackColor = System.Drawing.Color.White
                ListView1.Items(i).SubItems(6).BackColor = System.Drawing.Color.White

                ListView1.Items(i).UseItemStyleForSubItems = False
                ListView1.Items(i).SubItems(0).ForeColor = System.Drawing.Color.Black
                ListView1.Items(i).SubItems(1).ForeColor = System.Drawing.Color.Black
                ListView1.Items(i).SubItems(2).ForeColor = System.Drawing.Color.Black
                ListView1.Items(i).SubItems(3).ForeColor = System.Drawing.Color.Black
                ListView1.Items(i).SubItems(4).ForeColor = System.Drawing.Color.Black
                ListView1.Items(i).SubItems(5).ForeColor = System.Drawing.Color.Black
                ListView1.Items(i).SubItems(6).ForeColor = System.Drawing.Color.Black
            End If

        Next
    End Function

    ''' <summary>
    ''' The timer is stopped on its first tick, so the receive-date list loads once after the form
    ''' has finished loading rather than inside Load.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        show_recieve_date()
    End Sub

    ''' <summary>
    ''' A double-click runs the date search for each selected date. With several selected, each
    ''' search clears ListView1, so only the last date's results remain.
    ''' </summary>
    Private Sub ListView2_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView2.DoubleClick
        Dim i As Integer
        For i = 0 To ListView2.Items.Count - 1
            If ListView2.Items(i).Selected Then
                show_search_by_recieveDate(ListView2.Items(i).SubItems(0).Text)
            Else
            End If
        Next
    End Sub


    Private Sub ListView2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView2.SelectedIndexChanged


    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        show_search_by_dstatus()
    End Sub

    ''' <summary>
    ''' Lists cases from the finished-status service. Apart from the URL, the steps match
    ''' show_search_by_dstatus.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        ListView1.Items.Clear()
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_dstatus_finish.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5)
        Dim myDocument As New XmlDocument()
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")

        For Each spList As XmlNode In patItemList
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            tspno = spList.SelectSingleNode("spno").InnerText
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText

            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If
            ListView1.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
        color()
    End Sub

    ''' <summary>
    ''' Searches by the specimen number typed in TextBox2, escaped for the query string, and
    ''' rebuilds ListView1 like the other searches.
    ''' </summary>
    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        ListView1.Items.Clear()
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_spno.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5 + "&spno=" + Uri.EscapeDataString(TextBox2.Text))
        Dim myDocument As New XmlDocument()
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")

        For Each spList As XmlNode In patItemList
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            tspno = spList.SelectSingleNode("spno").InnerText
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText

            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If

            ListView1.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
        color()
    End Sub

    ''' <summary>
    ''' Searches by the HN typed in txtHN and fills ListView1 the same way.
    ''' </summary>
    Private Sub Button18_Click(sender As System.Object, e As System.EventArgs) Handles Button18.Click
        ListView1.Items.Clear()
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_spdata_hn.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5 + "&hn=" + Uri.EscapeDataString(txtHN.Text))
        Dim myDocument As New XmlDocument()
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")

        For Each spList As XmlNode In patItemList
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            tspno = spList.SelectSingleNode("spno").InnerText
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText


            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If
            ListView1.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
        color()
    End Sub

    ''' <summary>
    ''' For each selected ListView1 row, opens the report page for its specimen number in a modal
    ''' html_view. Rows whose status is not "View Report" get a message box instead. Each dialog
    ''' must close before the next selected row is handled.
    ''' </summary>
    Private Sub ดผลToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ดผลToolStripMenuItem.Click
        Dim i As Integer
        Dim furl As String
        For i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(i).Selected Then
                If ListView1.Items(i).SubItems(3).Text <> "View Report" Then
                    MessageBox.Show("ผลยังไม่ออก")
                Else
                    furl = WEB_PATH + "syrinor_system/result/kks_report.php?labno=" + ListView1.Items(i).SubItems(0).Text + "&suser=" + E_USERNAME
                    Dim html_frm As New html_view
                    html_frm.e_url = furl
                    html_frm.ShowDialog(Me)
                End If
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the order page for each selected row's specimen number in a modal html_view. It runs
    ''' whatever the row's status is.
    ''' </summary>
    Private Sub รายการยอมพเศษToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles รายการยอมพเศษToolStripMenuItem.Click
        Dim i As Integer
        Dim furl As String
        For i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(i).Selected Then
                furl = WEB_PATH + "syrinor_system/order/view.php?spno=" + ListView1.Items(i).SubItems(0).Text + "&suser=" + E_USERNAME
                Dim html_frm As New html_view
                html_frm.e_url = furl
                html_frm.ShowDialog(Me)
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the slide request page for each selected row's specimen number in a modal html_view,
    ''' one after another.
    ''' </summary>
    Private Sub ยมSlideToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ยมSlideToolStripMenuItem.Click
        Dim i As Integer
        Dim furl As String
        For i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(i).Selected Then
                furl = WEB_PATH + "dravovel_system/req_slide.php?spno=" + ListView1.Items(i).SubItems(0).Text + "&suser=" + E_USERNAME
                Dim html_frm As New html_view
                html_frm.e_url = furl
                html_frm.ShowDialog(Me)
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a Word report from a template chosen by the pathologist's initial. Each field is
    ''' typed at a named bookmark, and the result is saved as the specimen number plus ".doc" in the
    ''' output folder, the same path find_file_in_floder checks. The function returns before
    ''' starting Word if reported_date does not parse.
    ''' </summary>
    Public Function func_genword(ByVal patname As String, ByVal sex As String, ByVal age As String, ByVal hospital As String, ByVal hn As String, ByVal spno As String _
                                , ByVal recieve_date As String, ByVal reported_date As String, ByVal physician As String, ByVal pathologist As String _
                                , ByVal sp_type As String, ByVal charge As String, ByVal diag As String, ByVal macro As String, ByVal micro As String)
        Me.Enabled = True
        Dim cut As New class_cut_txt
        Dim tmp As String
        ' The date is wrapped in "*" so the first and last pieces have a marker on both sides for
        ' findDataBetween.
        tmp = "*" + recieve_date + "*"
        Dim m1, m2, m3 As String
        '08-May-56
        m1 = cut.findDataBetween("*", "-", tmp)
        ' This keeps the text after the first "-", re-prefixed with "*", so the next
        ' findDataBetween picks out the middle piece.
        tmp = "*" & cut.searchData_after(tmp, "-")
        m2 = cut.findDataBetween("*", "-", tmp)
        tmp = cut.searchData_after(tmp, "*")
        m3 = cut.findDataBetween("-", "*", tmp)
        ' The pieces are rejoined as m3/m2/day, and Val strips leading zeros from the day. If the
        ' pieces are "08", "May" and "56", the result is "56/May/8".
        tmp = m3 + "/" + m2 + "/" & Val(m1)
        recieve_date = tmp
        Dim rdate As Date
        Dim rdate_str As String
        ' A report date that CDate cannot parse is treated as "no result yet": a message is shown
        ' and the function exits before Word is started.
        Try
            rdate = CDate(reported_date)
        Catch ex As Exception
            MessageBox.Show("ผลการตรวจยังไม่ออก กรุณาติดต่อ DRAVOVEL")
            Exit Function
        End Try


        ' The year is shifted by 543 and day and month have no padding. 8 May 2013 becomes
        ' "8/5/2556".
        rdate_str = rdate.Day.ToString + "/" + rdate.Month.ToString + "/" + (Val(rdate.Year) + 543).ToString

        ' An empty HN or physician is replaced by "." so that bookmark still receives visible
        ' text.
        If hn = "" Then
            hn = "."
        End If
        If physician = "" Then
            physician = "."
        End If
        'Microsoft.Office.Interop.Word
        Dim dotfile As String
        Dim fnametype As String

        ' Spaces are removed before taking the first character, so leading spaces do not change
        ' the template choice. The name must not be empty after this step, because Substring(0, 1)
        ' throws on an empty string.
        pathologist = pathologist.Replace(" ", "")
        fnametype = pathologist.Substring(0, 1)
        ' The first letter of the pathologist's name picks one of four templates: B, S, C or N.
        ' The test is case-sensitive.
        If fnametype = "B" Then
            dotfile = "C:\dravovel_pro\dravovel_temp_anan.doc"
        ElseIf fnametype = "S" Then
            dotfile = "C:\dravovel_pro\dravovel_temp_pita.doc"
        ElseIf fnametype = "C" Then
            dotfile = "C:\dravovel_pro\dravovel_temp_wanee.doc"
        ElseIf fnametype = "N" Then
            dotfile = "C:\dravovel_pro\dravovel_temp_dara.doc"
        Else

        End If

        ' A new Word instance is started for every call and is quit at the end.
        Dim word_app As New Word.Application
        word_app.Documents.Open(dotfile)

        ' Each GoTo moves the selection to the named bookmark, and TypeText inserts the value
        ' there. Every bookmark name used below must exist in the chosen template.
        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="name")
        word_app.Selection.TypeText(patname)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="sex")
        word_app.Selection.TypeText(sex)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="age")
        word_app.Selection.TypeText(age)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="hosclinic")
        word_app.Selection.TypeText(hospital)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="physician")
        word_app.Selection.TypeText(physician)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="spno")
        word_app.Selection.TypeText(spno)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="sptype")
        word_app.Selection.TypeText(sp_type)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="doctor")
        ' The "doctor" bookmark gets the pathologist name with its spaces already removed.
        word_app.Selection.TypeText(pathologist)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="recievedate")
        word_app.Selection.TypeText(recieve_date)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="reportdate")
        word_app.Selection.TypeText(rdate_str)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="hosno")
        word_app.Selection.TypeText(hn)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="charge")
        word_app.Selection.TypeText(charge)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="diag")
        word_app.Selection.TypeText(diag)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="macro")
        word_app.Selection.TypeText(macro)

        word_app.Selection.GoTo(What:=Word.WdGoToItem.wdGoToBookmark, Name:="micro")
        word_app.Selection.TypeText(micro)

        ' Word is made visible before the save, so the user sees the filled document while it is
        ' written.
        word_app.Visible = True

        ' The file name is the specimen number plus ".doc". del_file and the Process.Start calls
        ' in the menu handlers use this same name.
        word_app.ActiveDocument.SaveAs(FileName:="C:\e-dravovel_printfile\" + spno + ".doc")


        ' The document is closed and Word is quit only after the save. Me.Enabled is set to True
        ' both here and at the start.
        word_app.Documents.Close()
        word_app.Quit()
        Me.Enabled = True
        Me.Text = "Generate MS-Word File Finish"
        Me.Refresh()
    End Function

    ''' <summary>
    ''' Gathers everything func_genword needs for one specimen. It fetches the HTML result, cuts out
    ''' the diagnosis, macroscopic and microscopic sections, looks up patient details through
    ''' class_spno, and then calls func_genword.
    ''' </summary>
    Public Function Create_Word_data_online(ByVal sp_code As String, ByVal fullname As String, ByVal charge As String, ByVal pathologist As String)

        Dim sex, age, hn, hos_name, dx, macro, micro, spno_type, recieve_date, prove_time, physician As String
        ' The first letter of the specimen code, upper-cased, picks the report title and table
        ' name. S uses the first three characters, and C and F use the first four: "S5601234"
        ' gives "S56" and "FN561234" gives "FN56". Any other letter leaves both variables unset.
        spno_type = sp_code.Substring(0, 1).ToUpper
        Dim tname, table_name As String
        Select Case spno_type
            Case "S"
                tname = "Surgical Pathology Report"
                table_name = sp_code.Substring(0, 3)
            Case "C"
                tname = "Cytological Report"
                table_name = sp_code.Substring(0, 4)
            Case "F"
                tname = "Fine Needle Aspiration Cytology Report"
                table_name = sp_code.Substring(0, 4)
        End Select

        Dim cut As New class_cut_txt
        Dim result As String
        ' The raw result text is fetched as HTML through read_web_html, not through the shared
        ' temporary XML file.
        result = find_result_online(sp_code, table_name)
        'find result
        'find macro , micro
        result = cut.findDataBetween("<macro>", "</macro>", result)
        ' The diagnosis runs from its heading to the macroscopic heading, and the macroscopic part
        ' runs up to the microscopic heading. Everything after the microscopic heading is the
        ' micro text, so the headings must appear in this order.
        dx = cut.findDataBetween("Pathological Diagnosis:", "Macroscopic examination:", result)
        macro = cut.findDataBetween("Macroscopic examination:", "Microscopic examination:", result)
        micro = cut.searchData_after(result, "Microscopic examination:")
        ' The HTML is stripped only after the sections are split, because the split depends on the
        ' heading text, not on markup.
        dx = cut.stripHTML(dx)
        macro = cut.stripHTML(macro)
        micro = cut.stripHTML(micro)

        Dim spno_data As New class_spno
        spno_data.find_spno_detail(sp_code)
        sex = spno_data.e_sp_sex
        age = spno_data.e_age
        hn = spno_data.e_sp_hn
        hos_name = spno_data.e_hosname
        recieve_date = spno_data.e_sp_recievedate
        prove_time = spno_data.e_prove_time
        physician = spno_data.e_physician
        ' prove_time is passed as the reported date. If it does not parse as a date, func_genword
        ' shows a message and creates no file.
        func_genword(fullname, sex, age, hos_name, hn, sp_code, recieve_date, prove_time, physician, pathologist, tname, charge, dx, macro, micro)
    End Function
    ''' <summary>
    ''' Returns the web-service response for the specimen code and table name. The value is assigned
    ''' to the function name, which VB returns.
    ''' </summary>
    Public Function find_result_online(ByVal sp_code As String, ByVal table_name As String) As String
        Dim readweb As New read_web_html
        find_result_online = readweb.readweb(WEB_PATH + "syrinor_system/webservice/web_ser_result_spno.php?spno=" + sp_code + "&tablename=" + table_name)
    End Function

    ''' <summary>
    ''' For each selected ListView1 row that shows "View Report", generates the Word file. If the
    ''' file already exists, the user is asked first: Yes deletes and regenerates it, and No skips
    ''' the row. When CheckBox1 is ticked, the saved file is opened with its default program, and a
    ''' failed open is silently ignored.
    ''' </summary>
    Private Sub สรางFileMSWordToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles สรางFileMSWordToolStripMenuItem.Click
        Dim i As Integer
        Dim chk As Boolean

        For i = 0 To ListView1.Items.Count - 1
            If ListView1.Items(i).Selected = True Then
                If ListView1.Items(i).SubItems(3).Text <> "View Report" Then
                    MessageBox.Show("ผลยังไม่ออก")
                Else
                    ' The existence check relies on func_genword saving under the specimen number
                    ' in this folder.
                    chk = find_file_in_floder(ListView1.Items(i).SubItems(0).Text)
                    If chk = True Then
                        chk = MessageBox.Show("File นี้เคยสร้างมาก่อนแล้ว คุุณต้องการสร้างซ้ำหรือไม่", "Duplicate File", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes
                        If chk = True Then
                            ' The old file is deleted before regeneration, so SaveAs writes to a
                            ' path that no longer exists.
                            del_file(ListView1.Items(i).SubItems(0).Text)
                            ' The arguments are the row's specimen number, name, charge and
                            ' pathologist, from columns 0, 1, 6 and 8.
                            Create_Word_data_online(ListView1.Items(i).SubItems(0).Text, ListView1.Items(i).SubItems(1).Text, ListView1.Items(i).SubItems(6).Text, ListView1.Items(i).SubItems(8).Text)
                            chk = CheckBox1.Checked
                            If chk = True Then
                                Try
                                    Process.Start("C:\e-dravovel_printfile\" + ListView1.Items(i).SubItems(0).Text + ".doc")
                                Catch ex As Exception

                                End Try
                            End If

                        End If
                    Else
                        Create_Word_data_online(ListView1.Items(i).SubItems(0).Text, ListView1.Items(i).SubItems(1).Text, ListView1.Items(i).SubItems(6).Text, ListView1.Items(i).SubItems(8).Text)
                        chk = CheckBox1.Checked
                        If chk = True Then
                            Try
                                Process.Start("C:\e-dravovel_printfile\" + ListView1.Items(i).SubItems(0).Text + ".doc")
                            Catch ex As Exception

                            End Try

                        End If

                    End If
                End If

            End If

        Next
    End Sub

    ''' <summary>
    ''' Opens the output folder in Explorer.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Process.Start("explorer.exe", "C:\e-dravovel_printfile")
    End Sub
    ''' <summary>
    ''' Returns whether the Word file for this specimen number exists. The forward slashes resolve
    ''' to the same path that func_genword saves to.
    ''' </summary>
    Public Function find_file_in_floder(ByVal spno As String) As Boolean
        Dim str_path As String
        str_path = "C:/e-dravovel_printfile/" + spno + ".doc"
        Dim xfile As New System.IO.FileInfo(str_path)
        If xfile.Exists Then
            find_file_in_floder = True
        Else
            find_file_in_floder = False
        End If
    End Function
    ''' <summary>
    ''' Deletes the specimen's Word file. FileInfo.Delete does not throw when the file is absent.
    ''' </summary>
    Public Function del_file(ByVal spno As String)
        Dim str_path As String
        str_path = "C:/e-dravovel_printfile/" + spno + ".doc"
        Dim xfile As New System.IO.FileInfo(str_path)
        xfile.Delete()
    End Function

    ''' <summary>
    ''' Opens a fixed web address in a modeless html_view, so the user can keep working in this
    ''' form.
    ''' </summary>
    Private Sub SYRINORcomToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SYRINORcomToolStripMenuItem.Click
        Dim furl As String
        furl = "http://lab-portal.example"
        Dim html_frm As New html_view
        html_frm.e_url = furl
        html_frm.Show()
    End Sub

    Private Sub AboutProgramToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutProgramToolStripMenuItem.Click
        Dim about_frm As New screen
        about_frm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Opens the member login page under WEB_PATH in a modeless html_view.
    ''' </summary>
    Private Sub SYRINORMemberZoneToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SYRINORMemberZoneToolStripMenuItem.Click
        Dim furl As String
        furl = WEB_PATH + "syrinor_system/login/login.php"
        Dim html_frm As New html_view
        html_frm.e_url = furl
        html_frm.Show()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub

    ''' <summary>
    ''' Searches diagnosis text between two dates. Both TextBox3 and TextBox4 must parse with CDate,
    ''' or a message is shown and nothing is searched. The dates are reformatted by ClassFunction,
    ''' and three tables are queried. Their rows are added together in ListView4, which is cleared
    ''' once at the start.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        ListView4.Items.Clear()
        Dim ldate, ldate2 As Date
        Try
            ldate = CDate(TextBox3.Text)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Date format Error")
            Exit Sub
        End Try
        Try
            ldate2 = CDate(TextBox4.Text)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Date format Error")
            Exit Sub
        End Try

        Dim clchang As New ClassFunction
        Dim changear, changear2 As String
        clchang.changDateFormat(ldate)
        changear = clchang.tdate
        clchang.changDateFormat(ldate2)
        changear2 = clchang.tdate
        Dim year_chk As String
        ' Only the first date's year picks the tables. A year of 2556 gives "56", and the tables
        ' searched are "S56", "FN56" and "CY56".
        year_chk = ldate.Year
        year_chk = year_chk.Substring(2, 2)

        search_diag_result("S" + year_chk, changear, changear2)
        search_diag_result("FN" + year_chk, changear, changear2)
        search_diag_result("CY" + year_chk, changear, changear2)
        ' The count covers the rows added by all three calls.
        Label6.Text = "ค้นพบทั้งหมดจำนวน " & ListView4.Items.Count & " ราย"
    End Sub

    ''' <summary>
    ''' Queries one result table for the TextBox1 text within the date range and appends the
    ''' matching rows to ListView4. It does not clear the list, so Button4 can call it once per
    ''' table.
    ''' </summary>
    Public Function search_diag_result(ByVal table_search As String, ByVal date1 As String, ByVal date2 As String)
        Dim create_xml = New create_xml_file
        create_xml.create_file(WEB_PATH + "syrinor_system/webservice/web_ser_result_search.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5 + "&search_txt=" + Uri.EscapeDataString(TextBox1.Text) + "&result_table=" + table_search + "&date1=" + date1 + "&date2=" + date2)
        ' The full request URL is also placed in TextBox5, so the query that was sent can be seen.
        TextBox5.Text = WEB_PATH + "syrinor_system/webservice/web_ser_result_search.php?lo1=" + lo1 + "&lo2=" + lo2 + "&lo3=" + lo3 + "&lo4=" + lo4 + "&lo5=" + lo5 + "&search_txt=" + Uri.EscapeDataString(TextBox1.Text) + "&result_table=" + table_search + "&date1=" + date1 + "&date2=" + date2

        Dim myDocument As New XmlDocument()
        myDocument.XmlResolver = Nothing
        myDocument.Load("C:\dravovel_pro\tmp_xml.xml")
        Dim patItemList As XmlNodeList = myDocument.SelectNodes("pat/item")

        For Each spList As XmlNode In patItemList
            Dim tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn As String, tpathologist As String = ""
            tspno = spList.SelectSingleNode("spno").InnerText
            tname = spList.SelectSingleNode("fname1").InnerText + " " + spList.SelectSingleNode("fname2").InnerText + "  " + spList.SelectSingleNode("fname3").InnerText
            thosname = spList.SelectSingleNode("hosname").InnerText
            tstatus = spList.SelectSingleNode("status").InnerText
            trecieve = spList.SelectSingleNode("recievedate").InnerText
            treport = spList.SelectSingleNode("reporttime").InnerText
            tcharge = spList.SelectSingleNode("charge").InnerText
            thn = spList.SelectSingleNode("hn").InnerText

            If tstatus = "waiting_gross" Then
                tstatus = "0%"
            ElseIf tstatus = "waiting_tape" Then
                tstatus = "50%"
            ElseIf tstatus = "waiting_prove" Then
                tstatus = "75%"
            ElseIf tstatus = "reported" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            ElseIf tstatus = "printed" Then
                tstatus = "View Report"
                tpathologist = spList.SelectSingleNode("pathologist").InnerText
            Else
            End If
            ' The row layout matches ListView1's, which is what ToolStripMenuItem1 and
            ' ToolStripMenuItem3 read. color is not called, so ListView4 rows keep their default
            ' colours.
            ListView4.Items.Add(New ListViewItem(New String() {tspno, tname, thosname, tstatus, trecieve, treport, tcharge, thn, tpathologist}))
        Next spList
    End Function

    ''' <summary>
    ''' Parses both date boxes and subtracts 543 from each year. When both years match, it returns
    ''' their last two digits: 2556 becomes 2013, which gives "13". If the years differ, nothing is
    ''' returned. A date that fails to parse shows a message and exits.
    ''' </summary>
    Public Function cal_year_search()
        Dim ldate1_txt, ldate2_txt As String
        Dim ldate1, ldate2 As Date
        Dim diff As Integer
        Dim year1, year2 As String
        ldate1_txt = TextBox3.Text
        ldate2_txt = TextBox4.Text
        Try
            ldate1 = CDate(ldate1_txt)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Date formation Error")
            Exit Function
        End Try

        Try
            ldate2 = CDate(ldate2_txt)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Date formation Error")
            Exit Function
        End Try
        year1 = (ldate1.Year - 543)
        year2 = (ldate2.Year - 543)
        diff = year2 - year1
        If diff = 0 Then
            Return (year2.Substring(2, 2))
        End If

    End Function

    Private Sub TextBox4_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox4.TextChanged

    End Sub

    ''' <summary>
    ''' Typing in TextBox3 copies the text into TextBox4, so the range defaults to a single day
    ''' until the end date is edited.
    ''' </summary>
    Private Sub TextBox3_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox3.TextChanged
        TextBox4.Text = TextBox3.Text
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Does for ListView4 rows what the ดผลToolStripMenuItem handler does for ListView1: it opens
    ''' the report in a modal html_view, or shows a message if the status is not "View Report".
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Dim i As Integer
        Dim furl As String
        For i = 0 To ListView4.Items.Count - 1
            If ListView4.Items(i).Selected Then
                If ListView4.Items(i).SubItems(3).Text <> "View Report" Then
                    MessageBox.Show("ผลยังไม่ออก")
                Else
                    furl = WEB_PATH + "syrinor_system/result/kks_report.php?labno=" + ListView4.Items(i).SubItems(0).Text + "&suser=" + E_USERNAME
                    Dim html_frm As New html_view
                    html_frm.e_url = furl
                    html_frm.ShowDialog(Me)
                End If
            Else
            End If
        Next
    End Sub

    ''' <summary>
    ''' Repeats the Word-file generation of the สรางFileMSWordToolStripMenuItem handler for
    ''' ListView4's selected rows. It reads the same columns and honours the same overwrite prompt
    ''' and CheckBox1 setting.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem3.Click
        Dim i As Integer
        Dim chk As Boolean

        For i = 0 To ListView4.Items.Count - 1
            If ListView4.Items(i).Selected = True Then
                If ListView4.Items(i).SubItems(3).Text <> "View Report" Then
                    MessageBox.Show("ผลยังไม่ออก")
                Else
                    chk = find_file_in_floder(ListView4.Items(i).SubItems(0).Text)
                    If chk = True Then
                        chk = MessageBox.Show("File นี้เคยสร้างมาก่อนแล้ว คุุณต้องการสร้างซ้ำหรือไม่", "Duplicate File", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes
                        If chk = True Then
                            del_file(ListView4.Items(i).SubItems(0).Text)
                            Create_Word_data_online(ListView4.Items(i).SubItems(0).Text, ListView4.Items(i).SubItems(1).Text, ListView4.Items(i).SubItems(6).Text, ListView4.Items(i).SubItems(8).Text)
                            chk = CheckBox1.Checked
                            If chk = True Then
                                Try
                                    Process.Start("C:\e-dravovel_printfile\" + ListView4.Items(i).SubItems(0).Text + ".doc")
                                Catch ex As Exception

                                End Try
                            End If

                        End If
                    Else
                        Create_Word_data_online(ListView4.Items(i).SubItems(0).Text, ListView4.Items(i).SubItems(1).Text, ListView4.Items(i).SubItems(6).Text, ListView4.Items(i).SubItems(8).Text)
                        chk = CheckBox1.Checked
                        If chk = True Then
                            Try
                                Process.Start("C:\e-dravovel_printfile\" + ListView4.Items(i).SubItems(0).Text + ".doc")
                            Catch ex As Exception

                            End Try

                        End If

                    End If
                End If

            End If

        Next
    End Sub
End Class
