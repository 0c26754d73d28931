Imports System.Xml.Linq
Imports WELNONO.BL_INTACCTS
Imports WELNONO.BL_Loans
Imports WELNONO.INTACCTS.BL
Imports Xunit

''' <summary>
''' The jobs of the remaining screens, each called as its screen calls it: the class created, its
''' schema and captions set, the screen XML handed in.
''' </summary>
Public Class OtherScreensTests
    Inherits TestDb

    ''' <summary>
    ''' AcctID has different captions under INT_tAcctMst and INT_tBnkGuarntReg, and the V002 and
    ''' V025 message checks below depend on that.
    ''' </summary>
    Private Const Captions As String = "<CAPTIONS><INT_tAcctMst><AcctID>Account Number</AcctID></INT_tAcctMst><SAM_tInstrType><Code>Instrument Code</Code></SAM_tInstrType>" &
        "<INT_tBnkGuarntReg><AcctID>Guarantee No</AcctID><CusID>Customer</CusID></INT_tBnkGuarntReg></CAPTIONS>"

    ''' <summary>
    ''' Compares slot 0 (-1 pass, 0 fail) and the comma-joined codes from the reply in slot 1.
    ''' </summary>
    Private Shared Sub AssertResult(ByVal ok As String, ByVal codes As String, ByVal r As String())
        Assert.Equal(ok, r(0))
        Assert.Equal(codes, TestDb.Codes(r(1)))
    End Sub

    <Fact>
    Public Sub VendorMasterSelectsInstrumentTypes()
        Dim bl As New BL_TDS_VendorMaster With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ' FuncInitComp runs before FuncSelectDetails, in the order the screen uses.
        bl.FuncInitComp()
        ' An empty filter lists every seeded instrument type, CHQ then DD; a code narrows the list
        ' to that code.
        Assert.Equal({"CHQ", "DD"}, XElement.Parse(bl.FuncSelectDetails("u", "")).Descendants("Code").Select(Function(c) c.Value))
        Assert.Equal({"DD"}, XElement.Parse(bl.FuncSelectDetails("u", "DD")).Descendants("Code").Select(Function(c) c.Value))
    End Sub

    <Theory>
    <InlineData("Ins", "CHQ", "0", "V023")>
    <InlineData("Ins", "NEW", "-1", "")>
    <InlineData("Mod", "CHQ", "0", "V017")>
    <InlineData("Mod", "DD", "-1", "")>
    <InlineData("Del", "CHQ", "0", "V017")>
    <InlineData("Del", "DD", "-1", "")>
    Public Sub VendorMasterChecksInstrumentCodes(ByVal job As String, ByVal code As String, ByVal ok As String, ByVal codes As String)
        Dim bl As New BL_TDS_VendorMaster With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        Dim xml = Screen({<SAM_tInstrType><Code><%= code %></Code><Descr>Some</Descr></SAM_tInstrType>})
        ' The delete check takes the user first and the XML second; the insert and modify checks
        ' take them the other way round.
        Dim r = If(job = "Ins", bl.FnChkInsInstrType(xml, "u"), If(job = "Mod", bl.FnChkModInstrType(xml, "u"), bl.FnChkDelInstrType("u", xml)))
        AssertResult(ok, codes, r)
        ' The V023 text is filled with the SAM_tInstrType Code caption, so the message names
        ' Instrument Code rather than the raw field name.
        If codes = "V023" Then Assert.Contains("Instrument Code already exists", r(1))
    End Sub

    <Fact>
    Public Sub MarkToMarketHooksEchoTheScreen()
        Dim xml = Screen({<TBLCONTROL><FundCode>F1</FundCode></TBLCONTROL>})
        ' Both hooks pass with no codes and return the screen XML, checked here through TBLCONTROL
        ' FundCode.
        For Each r In {New ClsBL_MarkToMarketOfGOI With {.ScrXmlSchema = ""}.FnKeyvaldtn("u", xml),
                       New ClsBL_MarkToMarketOfGOI With {.ScrXmlSchema = ""}.FnChkExists("u", xml)}
            AssertResult("-1", "", r)
            Assert.Equal("F1", XElement.Parse(r(1)).Element("TBLCONTROL").Element("FundCode").Value)
        Next
    End Sub

    <Theory>
    <InlineData("<EXC><ROW><Rule>R1</Rule></ROW></EXC>", "0", "V091")>
    <InlineData("<EXC/>", "-1", "")>
    Public Sub MarkToMarketCheckSumRefusesExceptions(ByVal checkSum As String, ByVal ok As String, ByVal codes As String)
        Dim bl As New ClsBL_MarkToMarketOfGOI With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ' Any row inside the CheckSum XML counts as an exception and fails with V091; an empty EXC
        ' passes.
        AssertResult(ok, codes, bl.FnChkSum("u", Screen({<TBLCONTROL><CheckSum><%= checkSum %></CheckSum></TBLCONTROL>}), "C001", False))
    End Sub

    <Fact>
    Public Sub LoanOfSecurityMaturityFromDepositPeriod()
        Dim ds As New DataSet, env() As Collection = Nothing
        Dim xml = Screen({<INV_tDeposit><PeriodDays>20</PeriodDays><PeriodMonths>1</PeriodMonths><PeriodYears>2</PeriodYears></INV_tDeposit>})
        ' FnExpirydtn reads the period columns from the parsed DataSet; the session array is not
        ' used afterwards.
        Call New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage().FuncGetXMLString(xml, env, ds, "")
        ' Running under both cultures shows the expiry date does not depend on the current
        ' culture.
        For Each culture As String In {"hi-IN", "en-US"}
            Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo(culture)
            ' The expected value adds days, then months, then years, and order matters: from 12
            ' January in a non-leap year, 20 days then a month gives 1 March, while a month first
            ' gives 4 March.
            Assert.Equal(Date.Today.AddDays(20).AddMonths(1).AddYears(2), New clsBL_LoanOfSecurity With {.ScrXmlSchema = ""}.FnExpirydtn(ds))
        Next
    End Sub

    ' The varied header row second, then first: each row is checked, the first failure is the only
    ' message, and the reply carries the session values.
    <Theory>
    <InlineData("002", "P01", "0000002", "-1", "")>
    <InlineData("999", "P01", "0000001", "0", "V012")>
    <InlineData("001", "P99", "0000001", "0", "V009")>
    <InlineData("001", "P01", "9999999", "0", "V015")>
    Public Sub LoanHeaderRowsAreEachChecked(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal ok As String, ByVal codes As String)
        ' Each case runs with the varied header second and then first, so a failure must be found
        ' wherever that row sits.
        For Each xml As String In {Screen({Control({"001", "P01", "0000001"}, {br, prd, acct})}), Screen({Control({br, prd, acct}, {"001", "P01", "0000001"})})}
            ' Both loan classes must give the same result for the same input.
            For Each bl As Object In {New BL_HOOpeningEntry With {.ScrXmlSchema = ""}, New BL_PartialClosure With {.ScrXmlSchema = ""}}
                ' 001 is passed as the operator branch.
                Dim r As String() = bl.FnKeyFieldValdtion("u", xml, "001")
                AssertResult(ok, codes, r)
                ' The session values come back in the reply on failure as well as on success.
                Assert.Equal("M01", XElement.Parse(r(1)).Element("ENTVAR").Element("evMnuId").Value)
            Next
        Next
    End Sub

    <Fact>
    Public Sub LoanRecordValidationEchoesTheScreen()
        Dim xml = Screen({Control({"001", "P01", "0000001"}, {"002", "P01", "0000002"})})
        For Each bl As Object In {New BL_HOOpeningEntry With {.ScrXmlSchema = ""}, New BL_PartialClosure With {.ScrXmlSchema = ""}}
            ' Record validation of these screens only echoes the screen, passing with no codes
            ' even though the two header rows differ.
            Dim r As String() = bl.FnRecordValdtion(xml)
            AssertResult("-1", "", r)
            Assert.Equal("M01", XElement.Parse(r(1)).Element("ENTVAR").Element("evMnuId").Value)
        Next
    End Sub

    <Theory>
    <InlineData("P01", "13/12/2026", "12/01/2027", "0", "V017")>
    <InlineData("P01", "13/01/2027", "31/12/2027", "-1", "")>
    Public Sub AMCForProductRefusesOverlappingPeriod(ByVal prd As String, ByVal start As String, ByVal [end] As String, ByVal ok As String, ByVal codes As String)
        Dim bl As New BL_CustInfo.clsBL_AMCForProduct With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ' The dates are day-first: 13/12/2026 to 12/01/2027 is refused with V017 as an overlap,
        ' while a period starting 13/01/2027 passes.
        AssertResult(ok, codes, bl.FnChkExists("u", Screen({<CUS_tAMCForProduct><ProductCode><%= prd %></ProductCode></CUS_tAMCForProduct>,
                                                            <TBLCONTROL><AMCStartDate><%= start %></AMCStartDate><AMCEndDate><%= [end] %></AMCEndDate></TBLCONTROL>})))
    End Sub

    <Fact>
    Public Sub BankGuaranteeSelectsTheEntry()
        Dim bl As New BLINTAcctBnkGuarReg With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        bl.FuncInitComp()
        ' The entry is chosen by branch, product and guarantee number together, and its fields
        ' come back as element text.
        Dim entry = XElement.Parse(bl.FuncSelectDetails("u", "001", "P01", "BG001")).Element("INT_tBnkGuarntReg")
        Assert.Equal("C001", entry.Element("CusID").Value)
        Assert.Equal("50000", entry.Element("GuarntAmt").Value)
        ' An unknown guarantee number gives an empty root, not an error.
        Assert.Empty(XElement.Parse(bl.FuncSelectDetails("u", "001", "P01", "BG999")).Elements())
    End Sub

    ' Key: the key fields of a modification ("New": of a new entry, no account check); Rec: the
    ' customer; Del: the delete check.
    <Theory>
    <InlineData("Key", "001", "P01", "BG001", "C001", "-1", "")>
    <InlineData("Key", "999", "P01", "BG001", "C001", "0", "V012")>
    <InlineData("Key", "999", "P99", "BG999", "C001", "0", "V012,V009,V002")>
    <InlineData("New", "001", "P01", "BG999", "C001", "-1", "")>
    <InlineData("Rec", "001", "P01", "BG001", "C999", "0", "V002")>
    <InlineData("Rec", "001", "P01", "BG001", "C001", "-1", "")>
    <InlineData("Del", "001", "P01", "BG999", "C001", "0", "V099")>
    <InlineData("Del", "001", "P01", "BG001", "C001", "-1", "")>
    Public Sub BankGuaranteeChecks(ByVal job As String, ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal cus As String, ByVal ok As String, ByVal codes As String)
        Dim bl As New BLINTAcctBnkGuarReg With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ' A New job sends operation tag N and any other job sends M; with N the key check does no
        ' account lookup, so BG999 passes.
        Dim xml = Screen({<INT_tBnkGuarntReg><BrID><%= br %></BrID><PrdID><%= prd %></PrdID><AcctID><%= acct %></AcctID><CusID><%= cus %></CusID></INT_tBnkGuarntReg>},
                         oprtn:=If(job = "New", "N", "M"))
        ' Rec and Del go to their own checks; Key and New both use FnKeyFieldValdtion.
        Dim r = If(job = "Rec", bl.FnRecordValidation("u", xml), If(job = "Del", bl.FnChkDelBnkGuarntReg("u", xml), bl.FnKeyFieldValdtion("u", xml)))
        AssertResult(ok, codes, r)
        ' V002 is worded with a caption: Rec names CusID's caption Customer, and Key names the
        ' INT_tBnkGuarntReg AcctID caption Guarantee No rather than Account Number.
        If codes.EndsWith("V002") Then Assert.Contains(If(job = "Rec", "Customer", "Guarantee No") & " does not exist", r(1))
    End Sub

    <Fact>
    Public Sub BankGuaranteeKeyCheckPassesOnItsError()
        Dim bl As New BLINTAcctBnkGuarReg With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ' With no INT_tBnkGuarntReg table, the key check throws instead of returning a reply with
        ' a code.
        Assert.ThrowsAny(Of Exception)(Function() bl.FnKeyFieldValdtion("u", Screen({})))
    End Sub

    <Theory>
    <InlineData("002", "P01", "0000002", "M01", "-1", "")>
    <InlineData("002", "P01", "0000002", "M02", "0", "V012")>
    <InlineData("001", "P99", "0000001", "M01", "0", "V009,V025")>
    <InlineData("001", "P01", "9999999", "M01", "0", "V025")>
    Public Sub ChangeAccountStatusKeyFields(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal mnu As String, ByVal ok As String, ByVal codes As String)
        Dim bl As New BL_ChngAcctStatus With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}
        ' The arguments run XML first, then user.
        Dim r = bl.FnKeyFiledValdtion(Screen({<INT_tAcctMst><BrID><%= br %></BrID><PrdID><%= prd %></PrdID><AcctID><%= acct %></AcctID></INT_tAcctMst>}, mnu), "u")
        AssertResult(ok, codes, r)
        ' V025 uses the INT_tAcctMst AcctID caption, so it reads Account Number is not valid; a
        ' bad product gives V009 and still V025.
        If codes.EndsWith("V025") Then Assert.Contains("Account Number is not valid", r(1))
    End Sub

    <Theory>
    <InlineData("001", "PAY", "PR1", "-1", "")>
    <InlineData("001", "PAY", "PR2", "0", "V285")>
    <InlineData("003", "P01", "PR9", "0", "V012,V009,V015")>
    Public Sub PrintingStockAndStationeryRecords(ByVal br As String, ByVal prd As String, ByVal proposal As String, ByVal ok As String, ByVal codes As String)
        Dim xml = Screen({<Table><BrID><%= br %></BrID><PrdID><%= prd %></PrdID><ProposalNo><%= proposal %></ProposalNo></Table>})
        For Each bl As Object In {New BL_StockOfPrinting With {.ScrXmlSchema = "", .ScrXmlCaption = Captions},
                                  New BL_StationeryMasterCreation With {.ScrXmlSchema = "", .ScrXmlCaption = Captions}}
            ' Both classes must agree: proposal PR2 under branch 001 and PAY gives V285, and
            ' branch 003 with P01 gives the branch, product and V015 codes together.
            AssertResult(ok, codes, bl.FnRecValdtn("u", xml))
        Next
    End Sub
End Class
