Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_INTACCTS
Imports Xunit

Public Class DataLayerTests
    Inherits TestDb

    <Fact>
    Public Sub BranchRightsDependOnTheMenu()
        Dim sam As New DAL_SAMCommon
        Assert.True(sam.FnIsValidBrId("u", "001", "001", "M02"))
        Assert.True(sam.FnIsValidBrId("u", "002", "001", "M01"))
        Assert.False(sam.FnIsValidBrId("u", "002", "001", "M02"))
        Assert.False(sam.FnIsValidBrId("u", "003", "001", "M01"))
        Assert.False(sam.FnIsValidBrId("u", "009", "009", "M01"))
    End Sub

    <Fact>
    Public Sub AccountsProductsAndGLHeads()
        Dim val As New clsDALBusnValidation, mst As New DALINTAcctMaster
        Dim col As New Collection From {"001", "P01", "0000001"}
        Assert.Equal("-1", val.FuncCheckAcctID("u", col)(0))
        Assert.Equal("0", val.FuncCheckAcctID("u", New Collection From {"002", "P01", "0000001"})(0))
        Assert.Equal("City", val.Fn_SAM_sSelBrName("u", "002"))
        Assert.Equal("", mst.FnChkProductID("u", "P09"))
        Assert.Equal("-1", mst.FnChkHeadCode("u", "P01", "GL100"))
        Assert.Equal("0", mst.FnChkHeadCode("u", "P01", "GL200"))
    End Sub

    <Fact>
    Public Sub AmcPeriodOverlap()
        Dim prd As New WELNONO.DAL_CustInfo.ClsDAL_Product
        Assert.Equal("-1", prd.FuncCUS_sIsAMCForProductExists("u", "P01", "15/12/2026", "14/12/2027")(0))
        Assert.Equal("0", prd.FuncCUS_sIsAMCForProductExists("u", "P01", "01/01/2027", "31/12/2027")(0))
        Assert.Equal("0", prd.FuncCUS_sIsAMCForProductExists("u", "P02", "01/06/2026", "30/06/2026")(0))
    End Sub

    <Fact>
    Public Sub InstrumentTypeExistsOrInUse()
        Dim tds As New DAL_TDS_VendorMaster
        Assert.Equal("0", tds.Fn_schkInsInstrType("u", "DD")(0))
        Assert.Equal("-1", tds.Fn_schkInsInstrType("u", "NEFT")(0))
        Assert.Equal("0", tds.Fn_schkModInstrType("u", "CHQ")(0))
        Assert.Equal("-1", tds.Fn_schkModInstrType("u", "DD")(0))
    End Sub

    <Fact>
    Public Sub PayoutProductsAndProposalStates()
        Dim pay As New WELNONO.INTACCTS_DAL.DAL_StationeryMasterCreation
        Assert.Equal("-1", pay.FnPayoutPrdIDchk("u", "PAY"))
        Assert.Equal("0", pay.FnPayoutPrdIDchk("u", "P01"))
        Assert.Equal("-1", pay.FnPayoutAcctIDchk("u", "001", "PAY", "PR1"))
        Assert.Equal("2", pay.FnPayoutAcctIDchk("u", "001", "PAY", "PR2"))
        Assert.Equal("0", pay.FnPayoutAcctIDchk("u", "002", "PAY", "PR1"))
    End Sub

    <Fact>
    Public Sub GuaranteeRegisterEntriesAndCustomers()
        Dim bg As New WELNONO.INTACCTS.DAL.DALINTAcctBnkGuarReg
        Assert.Equal("-1", bg.FnBnkGuarntRegChk("u", "001", "P01", "BG001"))
        Assert.Equal("", bg.FnBnkGuarntRegChk("u", "002", "P01", "BG001"))
        Assert.Equal("0", bg.FnCheckAcctID("u", "P02", "BG001")(0))
        Assert.Equal("0", bg.FuncIsValidCusID("u", "C009")(0))
        Assert.Contains("<CusID>C001</CusID>", bg.FuncINT_sSelBnkGuarntReg("u", "001", "P01", "BG001"))
    End Sub
End Class
