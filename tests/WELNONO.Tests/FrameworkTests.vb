Imports System.Xml.Linq
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTBusnsRules
Imports Xunit

''' <summary>
''' Each test builds its own message object; the inherited constructor sets the day-first hi-IN
''' culture and builds the shared test database before any test body runs.
''' </summary>
Public Class FrameworkTests
    Inherits TestDb

    ''' <summary>
    ''' Screen wraps these rows in its default session values (menu M01, branch 001), and the two
    ''' account rows make row order and row counts visible in the asserts.
    ''' </summary>
    Private ReadOnly xml As String = Screen({<INT_tAcctMst><BrID>001</BrID><PrdID>P01</PrdID></INT_tAcctMst>,
                                            <INT_tAcctMst><BrID>002</BrID><PrdID>P02</PrdID></INT_tAcctMst>,
                                            <TBLCONTROL><HdrCnt>1</HdrCnt></TBLCONTROL>})

    <Fact>
    Public Sub ReadsSessionValuesAndTablesIntoTheDataSetHandedInByValue()
        Dim msg As New clsXMLMessage, gen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Dim env() As Collection = Nothing, err As String = Nothing
        Dim ds As New DataSet
        ds.Tables.Add("Stale")
        ' The parentheses pass copies of xml and ds, so anything a ByRef parameter reassigns is
        ' dropped; the asserts therefore show the tables filled into the very DataSet object
        ' given, with its Stale table cleared.
        msg.FuncGetXMLString((xml), env, (ds), err)
        Assert.Equal({"INT_tAcctMst", "TBLCONTROL"}, ds.Tables.Cast(Of DataTable).Select(Function(t) t.TableName))
        Assert.Equal("002", CStr(ds.Tables(0).Rows(1)("BrID")))
        ' The session lookup ignores case ("EVMNUID" finds evMnuId) and gives an empty string for
        ' an unknown name or a Nothing session array.
        Assert.Equal("M01", gen.FnRtnEntColValue(env, "EVMNUID"))
        Assert.Equal("", gen.FnRtnEntColValue(env, "evNone"))
        Assert.Equal("", gen.FnRtnEntColValue(Nothing, "evMnuId"))

        ' A DataSet in the session slot selects the overload that returns the session values as a
        ' one-row table.
        Dim dsEnv As DataSet = Nothing
        msg.FuncGetXMLString(xml, dsEnv, ds, err)
        Assert.Equal("001", CStr(dsEnv.Tables(0).Rows(0)("evBrId")))
        ' Reading into the same ds again gives 2 rows, not 4, so earlier tables are replaced
        ' rather than appended to.
        Assert.Equal(2, ds.Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub SchemaGivesTheColumnsTheirTypes()
        ' HdrCnt is typed xs:int here, so reading with this schema must give an Integer instead of
        ' the text 1.
        Dim schema = <xs:schema id="WELNONO" xmlns:xs="http://www.w3.org/2001/XMLSchema" xmlns:msdata="urn:schemas-microsoft-com:xml-msdata">
                         <xs:element name="WELNONO" msdata:IsDataSet="true"><xs:complexType><xs:choice maxOccurs="unbounded">
                             <xs:element name="TBLCONTROL"><xs:complexType><xs:sequence><xs:element name="HdrCnt" type="xs:int" minOccurs="0"/></xs:sequence></xs:complexType></xs:element>
                         </xs:choice></xs:complexType></xs:element></xs:schema>
        Dim ds As New DataSet, env() As Collection = Nothing
        ' The fifth argument carries the schema text; the error argument is a literal because this
        ' test ignores it.
        Call New clsXMLMessage().FuncGetXMLString(xml, env, ds, "", schema.ToString())
        Assert.IsType(Of Integer)(ds.Tables("TBLCONTROL").Rows(0)("HdrCnt"))
    End Sub

    <Fact>
    Public Sub ReplyCarriesSessionTablesAndEscapedMessages()
        Dim msg As New clsXMLMessage, env() As Collection = Nothing, ds As New DataSet, err As String = ""
        msg.FuncGetXMLString(xml, env, ds, err)
        ' The two categories differ only in case, and the second call adds a fifth argument; both
        ' codes must still come out in the order appended.
        err = msg.FuncAppendMessage(err, "V012", "Validation", "A & B")
        err = msg.FuncAppendMessage(err, "V009", "VALIDATION", "<none>", "P01")
        Dim reply = XElement.Parse(msg.FuncSetXMLString(env, ds, err))
        Assert.Equal("M01", reply.Element("ENTVAR").Element("evMnuId").Value)
        Assert.Equal(2, reply.Elements("INT_tAcctMst").Count())
        Assert.Equal("V012,V009", Codes(reply.ToString()))
        Assert.Equal({"A & B", "<none>"}, reply.Descendants("TEXT").Select(Function(t) t.Value))
        ' With no session array, the reply has no ENTVAR element at all.
        Assert.Null(XElement.Parse(msg.FuncSetXMLString(Nothing, ds, "")).Element("ENTVAR"))
        ' An empty ERRMSG element is accepted as the list to append to.
        Assert.Equal("V015", Codes(msg.FuncAppendMessage("<ERRMSG></ERRMSG>", "V015", "VALIDATION", "x")))
    End Sub

    <Fact>
    Public Sub CaptionsAndMessageParameters()
        Dim captions = "<CAPTIONS><INT_tAcctMst><AcctID>Account Number</AcctID></INT_tAcctMst><CUS><CusID>Customer</CusID></CUS></CAPTIONS>"
        ' A table name limits the lookup to that table, and a Nothing table searches all of them;
        ' a miss, or empty caption XML, falls back to the field name, as CusID under INT_tAcctMst
        ' shows.
        Assert.Equal("Account Number", clsXMLMessage.FnReadCaption(captions, "INT_tAcctMst", "AcctID"))
        Assert.Equal("Customer", clsXMLMessage.FnReadCaption(captions, Nothing, "CusID"))
        Assert.Equal("CusID", clsXMLMessage.FnReadCaption(captions, "INT_tAcctMst", "CusID"))
        Assert.Equal("AcctID", clsXMLMessage.FnReadCaption("", Nothing, "AcctID"))
        ' The parameters are split on | and placed in order: Opening Date fills the first slot of
        ' the V007 text and Business Date the second.
        Assert.Equal("Opening Date must not be later than Business Date",
                     clsXMLMessage.FnAssgnMsgParam("Opening Date|Business Date", New StrManip().FNReadResource("V007", "en-US", "MSG")))
    End Sub

    <Fact>
    Public Sub HeaderRowsFromBusinessXml()
        Dim tdll As New StrManip, comp As New clsBusnsOprtnComp
        ' Each HDR becomes one row with columns from the comma list; the first HDR has no PrdID,
        ' and the second has only BrID.
        Dim hdr = tdll.FnXMLToDS(comp.FnGenHdrDetails("u", "<BO><HDR><BrID>001</BrID><AcctID>1</AcctID></HDR><HDR><BrID>002</BrID></HDR></BO>", "BrID,PrdID,AcctID", "001"))
        Assert.Equal(2, hdr.Tables(0).Rows.Count)
        ' A field that is absent from its HDR reads back as an empty string.
        Assert.Equal("", CStr(hdr.Tables(0).Rows(0)("PrdID")))
        Assert.Equal("002", CStr(hdr.Tables(0).Rows(1)("BrID")))
        ' A BO with no HDR still yields a table, with zero rows.
        Assert.Equal(0, tdll.FnXMLToDS(comp.FnGenHdrDetails("u", "<BO></BO>", "BrID,PrdID,AcctID", "001"), "").Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub LanguageWithoutTextsFallsBackToNeutral()
        Dim tdll As New StrManip
        ' hi-IN has no V023 text, so the neutral text is used, and Code fills its slot.
        Assert.Equal("Code already exists", clsXMLMessage.FnAssgnMsgParam("Code", tdll.FNReadResource("V023", "hi-IN", "MSG")))
        ' An empty language name resolves to the same text as en-US.
        Assert.Equal(tdll.FNReadResource("V015", "en-US", "MSG"), tdll.FNReadResource("V015", "", "MSG"))
    End Sub
End Class
