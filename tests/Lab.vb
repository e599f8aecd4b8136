Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading

''' <summary>
''' What the tests share: the C: folders that the code names (below the working folder, under
''' MONO_IOMAP=all), the stand-in web service serving the data below, mainpage loaded as the
''' program loads it, and the closing of the windows that a handler opens, so that no test waits on one.
''' </summary>
Module Lab
    Public ReadOnly Data As XElement =
        <data>
            <user username="u1" hosname="Test Hospital" tel="043-111222" address1="1 Main Road" address2="Nai Mueang" province="Khon Kaen">
                <location>L1</location>
                <location>L2</location>
            </user>
            <specimen spno="S56-0001" location="L1" fname1="Mr." fname2="Somchai" fname3="Jaidee" hosname="Test Hospital" status="reported" received="2013-05-08" reporttime="2013-05-10 14:30:00" charge="Hospital" hn="HN1" pathologist="Bunma Anan" physician="Dr. Kit" patsex="Male" age="45">
                <result><![CDATA[<p>Pathological Diagnosis: <b>Skin</b>, excision: keratosis.</p><p>Macroscopic examination: A skin ellipse.</p><p>Microscopic examination: Horn cysts.</p>]]></result>
            </specimen>
            <specimen spno="FN56-0002" location="L2" fname1="Mrs." fname2="Suda" fname3="Kaewdee" hosname="Test Hospital" status="printed" received="2013-06-03" reporttime="2013-06-05 11:00:00" charge="Patient" hn="HN2" pathologist="Sakda Pita" physician="Dr. Rat" patsex="Female" age="47">
                <result><![CDATA[Pathological Diagnosis: Thyroid, FNA: <i>benign nodule</i>.<br>Macroscopic examination: Four smears.<br>Microscopic examination: Colloid and follicular cells.]]></result>
            </specimen>
            <specimen spno="CY56-0003" location="L1" fname1="Ms." fname2="Wilai" fname3="Rakdee" hosname="Test Hospital" status="reported" received="2013-07-15" reporttime="2013-07-17 16:45:00" charge="Hospital" hn="HN3" pathologist="Nipa Dara" physician="Dr. Kit" patsex="Female" age="34">
                <result><![CDATA[Pathological Diagnosis: Pap smear: negative.<br>Macroscopic examination: One smear.<br>Microscopic examination: Squamous cells.]]></result>
            </specimen>
            <specimen spno="S56-0004" location="L2" fname1="Mr." fname2="John" fname3="Carter" hosname="Test Hospital" status="waiting_prove" received="2013-05-08" reporttime="" charge="Hospital" hn="HN4" pathologist="" physician="" patsex="Male" age="61"><result></result></specimen>
            <specimen spno="S56-0005" location="L1" fname1="Mr." fname2="Somchai" fname3="Mankong" hosname="Test Hospital" status="waiting_gross" received="2013-06-03" reporttime="" charge="Patient" hn="HN5" pathologist="" physician="" patsex="Male" age="38"><result></result></specimen>
            <specimen spno="S56-0006" location="L1" fname1="Mrs." fname2="Anna" fname3="Lee" hosname="Test Hospital" status="waiting_tape" received="2013-07-15" reporttime="" charge="Hospital" hn="HN6" pathologist="" physician="" patsex="Female" age="29"><result></result></specimen>
            <specimen spno="S56-0009" location="L1" fname1="Mr." fname2="Chai" fname3="Dee" hosname="Test Hospital" status="reported" received="2013-07-15" reporttime="pending" charge="Hospital" hn="HN9" pathologist="Chanida Wanee" physician="" patsex="Male" age="50">
                <result><![CDATA[Pathological Diagnosis: Skin: naevus.<br>Macroscopic examination: A papule.<br>Microscopic examination: Naevus cells.]]></result>
            </specimen>
            <specimen spno="S56-0007" location="L9" fname1="Mr." fname2="Somchai" fname3="Jaidee" hosname="Other Hospital" status="reported" received="2013-05-08" reporttime="2013-05-09 09:00:00" charge="Hospital" hn="HN1" pathologist="Bunma Anan" physician="" patsex="Male" age="70">
                <result><![CDATA[Pathological Diagnosis: Skin: keratosis.<br>Macroscopic examination: A papule.<br>Microscopic examination: Horn cysts.]]></result>
            </specimen>
        </data>

    Private service As HttpListener

    ''' <summary>Makes the C: folders with the templates and starts the stand-in web service once.</summary>
    Sub Start()
        If service IsNot Nothing Then Return
        Directory.CreateDirectory("C:/dravovel_pro")
        Directory.CreateDirectory("C:/e-dravovel_printfile")
        For Each template As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "templates"))
            File.Copy(template, "C:/dravovel_pro/" & Path.GetFileName(template), True)
        Next
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        service = webservice.Program.Serve(port, Data)
        WEB_PATH = "http://127.0.0.1:" & port & "/"
    End Sub

    ''' <summary>Sets the session values as the start does, shows mainpage and waits for its receive-date list.</summary>
    Function LoadMainpage() As mainpage
        Start()
        E_USERNAME = "u1"
        E_NAME = "Somsri Test"
        E_SGROUP = "clinic"
        E_LOCATION = "L1"
        Dim page As New mainpage
        page.Show()
        Pump(Function() page.ListView2.Items.Count > 0)
        Return page
    End Function

    Sub Pump(ByVal done As Func(Of Boolean))
        Dim giveUp As Date = Date.Now.AddSeconds(10)
        Do Until done() OrElse Date.Now > giveUp
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs action; each modal window that it opens is described in the returned list (a message
    ''' box by its text, an html_view by its e_url, another form by its type) and closed by close,
    ''' or else answered with answer.
    ''' </summary>
    Function Dialogs(ByVal action As Action, Optional ByVal close As Action(Of Form) = Nothing, Optional ByVal answer As DialogResult = DialogResult.OK) As List(Of String)
        Dim seen As New List(Of String)
        Dim closed As New List(Of Form)
        Dim closer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                        seen.Add(Describe(form))
                                        closed.Add(form)
                                        If close Is Nothing Then form.DialogResult = answer Else close(form)
                                    Next
                                End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Dispose()
            ' Disposed now rather than by the finalizer: a WebBrowser that Mono finalizes later stops
            ' the WebBrowser of the next mainpage from navigating.
            closed.ForEach(Sub(f) f.Dispose())
        End Try
        Return seen
    End Function

    Function Describe(ByVal form As Form) As String
        If TypeOf form Is html_view Then Return DirectCast(form, html_view).e_url
        Dim text As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(text Is Nothing, form.GetType().Name, CStr(text.GetValue(form)))
    End Function

    ''' <summary>Selects the row of spno in list and returns the list.</summary>
    Function SelectRow(ByVal list As ListView, ByVal spno As String) As ListView
        For Each item As ListViewItem In list.Items
            item.Selected = (item.Text = spno)
        Next
        Return list
    End Function
End Module
