Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The internal-accounts screens' checks, run as a screen runs them: the class made by name,
''' ScrXmlSchema set, the screen XML with its TBLCONTROL row handed in, late-bound calls.
''' </summary>
Public Class IntAcctsTests
    Inherits TestDb

    ''' <summary>
    ''' Every screen class run through the shared key-field and record checks; each name must
    ''' resolve under WELNONO.INTACCTS.BL in the WELNONO assembly.
    ''' </summary>
    Public Shared ReadOnly Property Screens As TheoryData(Of String)
        Get
            Return New TheoryData(Of String) From {
                "BL_AcctTransaction_TDS", "BL_ARCPERREG", "BL_BDPSANC", "BL_BoTransaction", "BL_DDCJLARegister",
                "BL_DebenAndBondsSelling", "BL_DelegatioOfLoanSanctioning", "BL_FORECLO", "BL_FileRevReg",
                "BL_FileReviewAbove15lakhs", "BL_FileReviewupto15lakhs", "BL_GOIAccuredInterest", "BL_GriReg",
                "BL_INTCON", "BL_LoanAppMaster", "BL_LoanMasterEntry", "BL_OneTimeSetReg", "BL_PENWAIREG",
                "BL_PariSecChrgReg", "BL_RephaseReg", "BL_STALAPPMAS", "BL_SanAftPerHO", "BL_TRANIND",
                "ClsBL_FixedDepositForOtherbank", "ClsBL_PanelLawyer", "ClsBL_PanelValuers", "BL_CCLEXPREG",
                "BL_CLEAREGPRO", "BL_SARPERREG", "BL_SLPLRegister"}
        End Get
    End Property

    ''' <summary>
    ''' The subset whose FnKeyvaldtn and FnChkExists hooks are expected to pass and echo the screen
    ''' XML back.
    ''' </summary>
    Public Shared ReadOnly Property EchoScreens As TheoryData(Of String)
        Get
            Return New TheoryData(Of String) From {
                "BL_ARCPERREG", "BL_BDPSANC", "BL_DelegatioOfLoanSanctioning", "BL_FORECLO", "BL_FileReviewAbove15lakhs",
                "BL_FileReviewupto15lakhs", "BL_GriReg", "BL_INTCON", "BL_LoanAppMaster", "BL_OneTimeSetReg",
                "BL_PENWAIREG", "BL_RephaseReg", "BL_STALAPPMAS", "BL_SanAftPerHO", "BL_TRANIND",
                "ClsBL_FixedDepositForOtherbank", "ClsBL_PanelLawyer", "ClsBL_PanelValuers", "BL_CCLEXPREG",
                "BL_CLEAREGPRO", "BL_SARPERREG"}
        End Get
    End Property

    ''' <summary>
    ''' Passing True to Type.GetType makes an unknown class name throw, so a bad theory row fails
    ''' loudly instead of yielding Nothing; calls on o are late-bound, so each class needs only
    ''' members with these names.
    ''' </summary>
    Private Shared Function Make(ByVal name As String) As Object
        Dim o As Object = Activator.CreateInstance(Type.GetType("WELNONO.INTACCTS.BL." & name & ", WELNONO", True))
        o.ScrXmlSchema = ""
        Return o
    End Function

    ''' <summary>
    ''' Only MatDt varies; the key values match the good header used by the key-field tests.
    ''' </summary>
    Private Shared Function Record(ByVal matDt As String) As XElement
        Return <INT_tAcctMst><BrID>001</BrID><PrdID>P01</PrdID><AcctID>0000001</AcctID><MatDt><%= matDt %></MatDt></INT_tAcctMst>
    End Function

    ''' <summary>
    ''' Slot 0 and the message codes of FnKeyFieldValdtion, operator branch 001.
    ''' </summary>
    Private Shared Function Keys(ByVal name As String, ByVal mnuId As String, ParamArray hdrs As String()()) As String
        ' Slot 0 holds -1 on success and 0 on failure, and slot 1 holds the reply from which Codes
        ' extracts the message codes.
        Dim r As String() = Make(name).FnKeyFieldValdtion("U1", Screen({Record(""), Control(hdrs)}, mnuId), "001")
        Return r(0) & ":" & Codes(r(1))
    End Function

    <Theory, MemberData(NameOf(Screens))>
    Public Sub KeyFieldsCheckEveryHeaderRowOnce(ByVal name As String)
        Dim good = {"001", "P01", "0000001"}
        ' Each header row is checked once: two valid rows pass, and the codes of a bad second row
        ' follow a good first row.
        Assert.Equal("-1:", Keys(name, "M01", good, {"002", "P01", "0000002"}))
        Assert.Equal("0:V015", Keys(name, "M01", good, {"001", "P01", "0000009"}))
        ' Branch 003 gives V012 and then V015 for the same row; in the next case, product P09 in
        ' the first row gives V009 and V015, while the good second row adds nothing.
        Assert.Equal("0:V012,V015", Keys(name, "M01", good, {"003", "P01", "0000001"}))
        Assert.Equal("0:V009,V015", Keys(name, "M01", {"001", "P09", "0000001"}, good))
        ' A single row with P08 and account 0000008 gives only V009, so the account check adds no
        ' V015 for it.
        Assert.Equal("0:V009", Keys(name, "M01", {"001", "P08", "0000008"}))
        ' The branch check depends on the menu: branch 002 passes under M01 above but gives V012
        ' under M02.
        Assert.Equal("0:V012", Keys(name, "M02", {"002", "P01", "0000002"}))
        ' No header rows at all counts as a pass.
        Assert.Equal("-1:", Keys(name, "M01"))
    End Sub

    <Theory, MemberData(NameOf(Screens))>
    Public Sub RecordRejectsPastMaturityOnlyWithoutMenu(ByVal name As String)
        Dim run = Function(mnuId As String, matDt As String, busnsDt As String) As String
                      Dim r As String() = Make(name).FnRecordValdtion(Screen({Record(matDt), Control()}, mnuId, busnsDt:=busnsDt))
                      Return r(0) & ":" & Codes(r(1))
                  End Function
        ' With an empty menu, maturity 01/01/2000 before business date 15/12/2026 is refused, yet
        ' the reply carries no code.
        Assert.Equal("0:", run("", "01/01/2000", "15/12/2026"))
        Assert.Equal("-1:", run("", "31/12/2999", "15/12/2026"))
        Assert.Equal("-1:", run("", "", "15/12/2026"))
        ' Under menu M01 the same past date passes; an empty MatDt passes as well.
        Assert.Equal("-1:", run("M01", "01/01/2000", "15/12/2026"))
        ' Read day-first, 02/01/2000 is 2 January, one day after the business date 01/01/2000, so
        ' it is not past and passes.
        Assert.Equal("-1:", run("", "02/01/2000", "01/01/2000"))
    End Sub

    <Theory, MemberData(NameOf(EchoScreens))>
    Public Sub EchoHooksReadTheSessionAndPass(ByVal name As String)
        Dim xml = Screen({Record(""), Control({"001", "P01", "0000001"})})
        ' Both hooks run on fresh instances and must return the session and the account row
        ' unchanged.
        For Each r As String() In {Make(name).FnKeyvaldtn("U1", xml), Make(name).FnChkExists("U1", xml)}
            Assert.Equal("-1", r(0))
            Dim reply = XElement.Parse(r(1))
            Assert.Equal("M01", reply.Element("ENTVAR").Element("evMnuId").Value)
            Assert.Equal("0000001", reply.Element("INT_tAcctMst").Element("AcctID").Value)
        Next
    End Sub
End Class
