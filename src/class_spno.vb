' Looks up one specimen by spno. create_xml_file writes the web service reply to a fixed temporary
' file, which is then loaded as XML. The children of each pat/item node are copied into the public
' e_ fields. The write must finish before Load, since both steps use the same file.
Imports System.Xml

Public Class class_spno
   Private cut As New class_cut_txt
   Public e_age As String
   Public e_sp_sex As String
   Public e_physician As String
   Public e_sp_hn As String
   Public e_spno As String
   Public e_dstatus As String
   Public e_pname As String
   Public e_hosname As String
   Public e_sp_recievedate As String
   Public e_sp_pathologist As String
   Public e_spno_firsttxt As String
   Public e_sp_charge As String
   Public e_prove_time As String
   Public e_sp_hoscode As String
   Function find_spno_detail(ByVal spno As String)
       Dim create_xml As New create_xml_file
       ' create_file closes the file before it returns, so the Load below reads this spno's reply.
       create_xml.create_file(WEB_PATH & "syrinor_system/webservice/web_ser_spdata_spno_detail.php?&spno=" & spno)
       Dim xdoc As XmlDocument
       xdoc = New XmlDocument
       ' With no resolver, external DTDs and entities referenced by the file are not fetched.
       xdoc.XmlResolver = Nothing
       Dim xNode As XmlNode
       xdoc.Load("C:\dravovel_pro\tmp_xml.xml")

       ' Parse the node and extract the inner text
       Dim xmlrec As XmlNodeList
       ' The XPath is relative to the document, so the root element must be pat.
       xmlrec = xdoc.SelectNodes("pat/item")
       ' Every item must have all these children, or SelectSingleNode returns Nothing and
       ' InnerText throws. With several items the fields keep the last one's values. With none
       ' they are Nothing, not an earlier specimen's values.
       e_spno = Nothing : e_pname = Nothing : e_hosname = Nothing : e_dstatus = Nothing
       e_sp_recievedate = Nothing : e_prove_time = Nothing : e_sp_charge = Nothing : e_sp_hn = Nothing
       e_sp_pathologist = Nothing : e_physician = Nothing : e_sp_sex = Nothing : e_age = Nothing
       For Each xNode In xmlrec
           e_spno = xNode.SelectSingleNode("spno").InnerText
           ' The name parts are joined with one space, then two.
           e_pname = xNode.SelectSingleNode("fname1").InnerText & " " & xNode.SelectSingleNode("fname2").InnerText & "  " & xNode.SelectSingleNode("fname3").InnerText
           e_hosname = xNode.SelectSingleNode("hosname").InnerText
           e_dstatus = xNode.SelectSingleNode("status").InnerText
           e_sp_recievedate = xNode.SelectSingleNode("recievedate").InnerText
           e_prove_time = xNode.SelectSingleNode("reporttime").InnerText
           e_sp_charge = xNode.SelectSingleNode("charge").InnerText
           e_sp_hn = xNode.SelectSingleNode("hn").InnerText
           e_sp_pathologist = xNode.SelectSingleNode("pathologist").InnerText
           e_physician = xNode.SelectSingleNode("physician").InnerText
           e_sp_sex = xNode.SelectSingleNode("patsex").InnerText
           e_age = xNode.SelectSingleNode("age").InnerText

       Next

   End Function
End Class
