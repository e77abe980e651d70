Imports System.Xml

''' <summary>Request XML as text and as an XmlDocument, and reading a reply.</summary>
Public Class RequestXmlTests

    ''' <summary>
    ''' Three steps with distinct notes and days; the third is at 8 PM so the table output shows the
    ''' 24-hour form, 20:00:00.
    ''' </summary>
    Private Shared Function Steps() As DataTable
        Dim t As New DataTable
        t.Columns.Add("StepNo", GetType(Integer))
        t.Columns.Add("Note", GetType(String))
        t.Columns.Add("Done", GetType(Date))
        t.Rows.Add(1, "a", #3/5/2024 8:00:00 AM#)
        t.Rows.Add(2, "b", #3/6/2024 8:00:00 AM#)
        t.Rows.Add(3, "c", #3/7/2024 8:00:00 PM#)
        Return t
    End Function

    ''' <summary>
    ''' Builds a request as text and checks the whole string, including which empty parts are left
    ''' out.
    ''' </summary>
    <Fact>
    Public Sub TextRequest()
        ' The six-argument CombineXMLIdentity takes no language, yet
        ' <languagemode>en</languagemode> is expected, so the identity reads this global and it
        ' must be set first.
        clsGlobalVariables.gLanguageMode = "en"
        ' The expected text shows " A&B ", " U1 " and " 5 " trimmed with & escaped once, parameter
        ' tags lowercased (Qty gives <qty>), a Nothing value written as an empty <value>, and each
        ' additional piece kept in call order.
        Dim para As String = clsKit.CombineXMLParameter("lot", "LotNo", "String", clsKit.CInput(" A&B "), "lot") &
            clsKit.CombineXMLParameter("Qty", "Integer", "5", "") &
            clsKit.CombineXMLParameterMultiValue("Steps", "StepNo", "Integer", clsKit.CombineXMLValueTag("1") & clsKit.CombineXMLValueTag("2"), "") &
            clsKit.CombineXMLValue("user", " U1 ") &
            clsKit.CombineXMLAdditional(clsKit.CombineAddXML_Add("Qty", "Integer", " 5 ") & clsKit.CombineAddXML_Edit("Note", "String", Nothing) &
                clsKit.CombineAddXML_Field("Old") & clsKit.CombineAddXML_Condition("Qty=5") & clsKit.CombineAddXML_SQL("S"))
        ' The send time passed here is a string and appears unchanged.
        Assert.Equal("<request><identity><transactionid>T1</transactionid><moduleid>SYS</moduleid><functionid>F1</functionid>" &
            "<computername>PC1</computername><curuserno>U1</curuserno><sendtime>2024/03/05 14:07:09</sendtime><languagemode>en</languagemode></identity>" &
            "<parameter><lot><name>LotNo</name><type>String</type><value>A&amp;B</value><desc>lot</desc></lot>" &
            "<qty><name>Qty</name><type>Integer</type><value>5</value><desc></desc></qty>" &
            "<steps><name>StepNo</name><type>Integer</type><value>1</value><value>2</value><desc></desc></steps><user>U1</user>" &
            "<additional><field><name>Qty</name><type>Integer</type><value>5</value></field><field><name>Note</name><type>String</type><value></value></field>" &
            "<field><name>Old</name></field><condition>Qty=5</condition><sql>S</sql></additional></parameter></request>",
            clsKit.CombineXMLRequest(clsKit.CombineXMLIdentity("T1", "SYS", "F1", "PC1", "U1", "2024/03/05 14:07:09"), para))
        ' No language mode, no parameter: both tags are left out.
        clsGlobalVariables.gLanguageMode = ""
        ' The three-argument identity has no transaction, module or function tags, and "t" is kept
        ' as the send time; an empty language and an empty parameter string drop their tags.
        Assert.Equal("<request><identity><computername>PC1</computername><curuserno>U1</curuserno><sendtime>t</sendtime></identity></request>",
            clsKit.CombineXMLRequest(clsKit.CombineXMLIdentity("PC1", "U1", "t"), ""))
        ' "abc" XOR "YOU" is "8-6".
        Assert.Equal("OC02", clsKit.PasswordEncoding("abc"))
    End Sub

    <Fact>
    Public Sub LabelRequest()
        ' Shared start of both label requests; the empty label path is written as <LABEL_PATH/>.
        Const head As String = "<?xml version=""1.0"" encoding=""utf-8""?><LABEL><PRINT_VAR><LABEL_TYPE>FG</LABEL_TYPE><LABEL_PATH/>"
        ' A variable given no value becomes two spaces, and its tag is uppercased (Spec gives
        ' <SPEC>).
        Dim var As String = clsKit.CombineXMLParameter_Label("LotNo", "A1") & clsKit.CombineXMLParameter_Label("Spec")
        ' Empty printer name and port become self-closing tags, and a space sits between
        ' </PRINT_VAR> and <VAR>.
        Assert.Equal(head & "<PRINTER_NAME/><PRINTER_PORT/><PRINT_CNT>2</PRINT_CNT></PRINT_VAR> <VAR><LOTNO>A1</LOTNO><SPEC>  </SPEC></VAR></LABEL>",
            clsKit.CombineXMLRequest_Label("FG", 2, var, "", ""))
        ' With no variables there is no VAR element, only the space before </LABEL>; the port gets
        ' a trailing space, so LPT1: becomes "LPT1: ".
        Assert.Equal(head & "<PRINTER_NAME>LQP</PRINTER_NAME><PRINTER_PORT>LPT1: </PRINTER_PORT><PRINT_CNT>1</PRINT_CNT></PRINT_VAR> </LABEL>",
            clsKit.CombineXMLRequest_Label("FG", 1, "", "LQP", "LPT1:"))
    End Sub

    ''' <summary>
    ''' CInput doubles single quotes and escapes &lt;, &amp; and &gt;; the other form only skips the
    ''' quote doubling.
    ''' </summary>
    <Fact>
    Public Sub Escaping()
        Assert.Equal("O''Neil &lt;A&amp;B&gt;", clsKit.CInput("O'Neil <A&B>"))
        Assert.Equal("O'Neil &lt;A&amp;B&gt;", clsKit.CInputWithOutSingleQuotes("O'Neil <A&B>"))
        ' CUnInput undoes the escaping exactly once, and turns a double quote into a single one.
        Assert.Equal("a&lt;b <c> & d", clsKit.CUnInput(clsKit.CInputWithOutSingleQuotes("a&lt;b <c> & d")))
        ' The literal holds real double quotes, so say "hi" comes back as say 'hi'.
        Assert.Equal("say 'hi'", clsKit.CUnInput("say ""hi"""))
    End Sub

    <Fact>
    Public Sub DocumentRequest()
        ' Passed ByRef as Nothing; InitRequestXmlDoc creates the document and returns True.
        Dim doc As XmlDocument = Nothing
        Assert.True(clsKit.InitRequestXmlDoc(doc, "1.0", "utf-8"))
        ' 2024/3/5 comes out as 2024/03/05 in the document, unlike the text form, which keeps its
        ' string.
        clsKit.CombineXMLIdentity(doc, "T1", "SYS", "F1", "PC1", "U1", "2024/3/5 14:07:09", "en")
        ' The key LotNo names both the <lotno> tag and its <name>; the value is trimmed, its quote
        ' doubled and & escaped to give A''1&amp;2.
        Dim para As New Dictionary(Of String, clsKit._SingleParameter) From {{"LotNo", New clsKit._SingleParameter("String", " A'1&2 ", "lot")}}
        clsKit.CombineXMLParameter(doc, para)
        ' "*" takes every column; the filter StepNo > 1 and sort StepNo DESC give rows 3 then 2,
        ' each one <value> with lowercased column tags and dates as yyyy/MM/dd HH:mm:ss.
        clsKit.CombineXMLParameterMultiValue(doc, "Steps", "Table", "steps", Steps(), "*", "StepNo > 1", "StepNo DESC")
        clsKit.CombineXMLAdditional(doc, "extra")
        ' These fields land beside <additional>, not inside it, as the expected XML shows.
        clsKit.CombineAddXML_Add(doc, "Qty", "Integer", "5")
        clsKit.CombineAddXML_Edit(doc, "Note", "String", "R&D")
        Assert.Equal("<?xml version=""1.0"" encoding=""utf-8""?><request><identity><transactionid>T1</transactionid><moduleid>SYS</moduleid>" &
            "<functionid>F1</functionid><computername>PC1</computername><curuserno>U1</curuserno><sendtime>2024/03/05 14:07:09</sendtime>" &
            "<languagemode>en</languagemode></identity><parameter><lotno><name>LotNo</name><type>String</type><value>A''1&amp;2</value><desc>lot</desc></lotno>" &
            "<steps><name>Steps</name><type>Table</type><value><stepno>3</stepno><note>c</note><done>2024/03/07 20:00:00</done></value>" &
            "<value><stepno>2</stepno><note>b</note><done>2024/03/06 08:00:00</done></value><desc>steps</desc></steps><additional>extra</additional>" &
            "<field><name>Qty</name><type>Integer</type><value>5</value></field><field><name>Note</name><type>String</type><value>R&amp;D</value></field>" &
            "</parameter></request>", doc.OuterXml)
        ' Pretty output has no XML declaration, indents three spaces per level and ends lines with
        ' CRLF.
        Dim pretty As String = clsKit.GetPrettyXml(doc, Text.Encoding.UTF8)
        Assert.StartsWith("<request>" & vbCrLf & "   <identity>" & vbCrLf & "      <transactionid>T1</transactionid>" & vbCrLf, pretty)
        Assert.EndsWith("   </parameter>" & vbCrLf & "</request>", pretty)
        ' The string overload must give the same text as the document overload.
        Assert.Equal(pretty, clsKit.GetPrettyXml(doc.OuterXml, Text.Encoding.UTF8))
    End Sub

    <Fact>
    Public Sub MinContentForm()
        Dim doc As XmlDocument = Nothing
        ' With no version given, the expected XML has no declaration.
        clsKit.InitRequestXmlDoc(doc)
        Dim para As New Dictionary(Of String, clsKit._SingleParameter) From {
            {"LotNo", New clsKit._SingleParameter("String", "A'1", "lot")}, {"Qty", New clsKit._SingleParameter("Integer", " 5 ", "qty")}}
        ' True keeps only <value> per parameter, with no name, type or desc; " 5 " is still
        ' trimmed.
        clsKit.CombineXMLParameter(doc, para, True)
        ' Only the two listed columns are written; StepNo < 3 keeps steps 1 and 2, and an empty
        ' sort leaves table order.
        clsKit.CombineXMLParameterMultiValue(doc, "Steps", "Table", "steps", Steps(), "StepNo, Note", "StepNo < 3", "", True)
        Assert.Equal("<request><parameter><lotno><value>A''1</value></lotno><qty><value>5</value></qty>" &
            "<steps><value><stepno>1</stepno><note>a</note></value><value><stepno>2</stepno><note>b</note></value></steps></parameter></request>",
            doc.OuterXml)
        ' A null date goes empty; text is escaped once.
        Dim nulls As DataTable = Steps()
        nulls.Rows(0)("Done") = DBNull.Value
        nulls.Rows(0)("Note") = "x&y"
        ' Appends to the same document, so the check below selects //dates alone.
        clsKit.CombineXMLParameterMultiValue(doc, "Dates", "Table", "dates", nulls, "Note, Done", "StepNo = 1", "", True)
        Assert.Equal("<dates><value><note>x&amp;y</note><done></done></value></dates>", doc.SelectSingleNode("//dates").OuterXml)
    End Sub

    <Fact>
    Public Sub ReadReply()
        Dim reply As New XmlDocument
        reply.LoadXml("<response><result>success</result><value/></response>")
        ' Success is read from <result>; with no exception element, the stack reads as "".
        Assert.True(clsKit.ChkExecutionSuccess(reply))
        Assert.Equal("", clsKit.GetExceptionStack(reply))
        reply.LoadXml("<response><result>fail</result><exception><code>0000-1</code><sysmsg>x &lt; 1 &amp;&amp; y &gt; 2</sysmsg>" &
                      "<mesmsg>Lot held</mesmsg><stack>at A</stack></exception></response>")
        Assert.False(clsKit.ChkExecutionSuccess(reply))
        Assert.Equal("0000-1", clsKit.GetExceptionCode(reply))
        ' The escaped sysmsg text is read back unescaped.
        Assert.Equal("x < 1 && y > 2", clsKit.GetExceptionSysMsg(reply))
        Assert.Equal("Lot held", clsKit.GetExceptionMesMsg(reply))
        Assert.Equal("at A", clsKit.GetExceptionStack(reply))
    End Sub

End Class
