' Stand-in for the lab's web service, a server that is not here. It answers the pages that the
' program requests under WEB_PATH from a data file of users and specimens, read at start:
'   webservice.exe PORT [DATAFILE]     (DATAFILE defaults to data.xml beside the program)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web

Public Module Program
    Sub Main(ByVal args As String())
        Dim file As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data.xml"))
        Serve(CInt(args(0)), XElement.Load(file))
        Console.WriteLine("Serving " & file & " on http://127.0.0.1:" & args(0) & "/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering on 127.0.0.1:port from data, on a background thread, and returns the listener.
    ''' </summary>
    Public Function Serve(ByVal port As Integer, ByVal data As XElement) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim loopThread As New Thread(Sub()
                                         Do While listener.IsListening
                                             Dim context As HttpListenerContext
                                             Try
                                                 context = listener.GetContext()
                                             Catch ex As HttpListenerException
                                                 Exit Do
                                             End Try
                                             Respond(context, data)
                                         Loop
                                     End Sub)
        loopThread.IsBackground = True
        loopThread.Start()
        Return listener
    End Function

    Private Sub Respond(ByVal context As HttpListenerContext, ByVal data As XElement)
        Dim page As String
        Try
            page = Answer(context.Request.Url.AbsolutePath, HttpUtility.ParseQueryString(context.Request.Url.Query), data)
            If page Is Nothing Then context.Response.StatusCode = 404
        Catch ex As Exception
            context.Response.StatusCode = 500
            page = ex.Message
        End Try
        Dim body As Byte() = Text.Encoding.UTF8.GetBytes(If(page, ""))
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' The page's answer, or Nothing for a page that this service does not serve.
    ''' </summary>
    Function Answer(ByVal path As String, ByVal query As Specialized.NameValueCollection, ByVal data As XElement) As String
        Const pages As String = "/syrinor_system/webservice/"
        If Not path.StartsWith(pages) Then Return Nothing
        Dim q = Function(name As String) If(query(name), "")
        Dim locations = (From i In Enumerable.Range(1, 5) Let lo = q("lo" & i) Where lo <> "" Select lo).ToList()
        Dim mine = From s In data.<specimen> Where locations.Contains(s.@location)
        Select Case path.Substring(pages.Length)
            Case "web_ser_find_location.php"
                Dim user = data.<user>.FirstOrDefault(Function(u) u.@username = q("username"))
                If user Is Nothing Then Return (<user></user>).ToString()
                Return (<user>
                            <%= From l In user.<location> Select <location><%= l.Value %></location> %>
                            <hosname><%= user.@hosname %></hosname>
                            <hosname><%= user.@tel %></hosname>
                            <hosname><%= user.@address1 %></hosname>
                            <hosname><%= user.@address2 %></hosname>
                            <hosname><%= user.@province %></hosname>
                        </user>).ToString()
            Case "web_ser_spdata_spname_spsurname.php"
                Return Items(From s In mine Where s.@fname2.Contains(q("sp_patname")) AndAlso s.@fname3.Contains(q("sp_patsurname")))
            Case "web_ser_spdata_spno.php"
                Return Items(From s In mine Where s.@spno = q("spno"))
            Case "web_ser_spdata_hn.php"
                Return Items(From s In mine Where s.@hn = q("hn"))
            Case "web_ser_spdata_recievedate_group.php"
                Return (<pat>
                            <%= From d In (From s In mine Order By Received(s) Descending Select RecieveDate(s)).Distinct()
                                Select <recievedate><%= d %></recievedate> %>
                        </pat>).ToString()
            Case "web_ser_spdata_recievedate.php"
                Return Items(From s In mine Where RecieveDate(s) = q("recievedate"))
            Case "web_ser_spdata_dstatus_waitingprove.php"
                Return Items(From s In mine Where s.@status = "waiting_prove")
            Case "web_ser_spdata_dstatus_finish.php"
                Return Items(From s In mine Where s.@status = "reported" OrElse s.@status = "printed")
            Case "web_ser_spdata_spno_detail.php"
                Return Items(From s In data.<specimen> Where s.@spno = q("spno"))
            Case "web_ser_result_spno.php"
                Dim found = data.<specimen>.FirstOrDefault(Function(s) s.@spno = q("spno") AndAlso TableOf(s) = q("tablename"))
                Return If(found Is Nothing, "", "<macro>" & found.<result>.Value & "</macro>")
            Case "web_ser_result_search.php"
                Dim date1 As Date = Date.ParseExact(q("date1"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
                Dim date2 As Date = Date.ParseExact(q("date2"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
                Return Items(From s In mine Where TableOf(s) = q("result_table") AndAlso Received(s) >= date1 AndAlso Received(s) <= date2 _
                                            AndAlso s.<result>.Value.Contains(q("search_txt")))
        End Select
        Return Nothing
    End Function

    Private Function Items(ByVal specimens As IEnumerable(Of XElement)) As String
        Return (<pat>
                    <%= From s In specimens Select
                        <item>
                            <spno><%= s.@spno %></spno>
                            <fname1><%= s.@fname1 %></fname1>
                            <fname2><%= s.@fname2 %></fname2>
                            <fname3><%= s.@fname3 %></fname3>
                            <hosname><%= s.@hosname %></hosname>
                            <status><%= s.@status %></status>
                            <recievedate><%= RecieveDate(s) %></recievedate>
                            <reporttime><%= s.@reporttime %></reporttime>
                            <charge><%= s.@charge %></charge>
                            <hn><%= s.@hn %></hn>
                            <pathologist><%= s.@pathologist %></pathologist>
                            <physician><%= s.@physician %></physician>
                            <patsex><%= s.@patsex %></patsex>
                            <age><%= s.@age %></age>
                        </item> %>
                </pat>).ToString()
    End Function

    ''' <summary>The table that holds the specimen: S56 for S56-0012.</summary>
    Private Function TableOf(ByVal specimen As XElement) As String
        Return specimen.@spno.Split("-"c)(0)
    End Function

    Private Function Received(ByVal specimen As XElement) As Date
        Return Date.ParseExact(specimen.@received, "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The receive date as the lab writes it, with the Buddhist-era year: 2013-05-08 is 08-May-56.</summary>
    Private Function RecieveDate(ByVal specimen As XElement) As String
        Dim d As Date = Received(specimen)
        Return d.ToString("dd-MMM-", CultureInfo.InvariantCulture) & ((d.Year + 543) Mod 100).ToString("00")
    End Function
End Module
