Namespace INTACCTS_DAL
    ''' <summary>
    ''' Payout products and proposals of the printing stock screen.
    ''' </summary>
    Public Class DAL_StockOfPrinting
        Private ReadOnly objDB As New DAL_WELNONO.clsWELNONO

        ''' <summary>
        ''' "-1" when the product is a payout product, "0" when it is not.
        ''' </summary>
        Public Function FnPayoutPrdIDchk(ByVal strUniqueID As String, ByVal strPrdID As String) As String
            Return If(objDB.FnExecScalar("SELECT 1 FROM SAM_tPrdMst WHERE PrdID = @p0 AND PayoutPrd = 1", strPrdID) = "", "0", "-1")
        End Function

        ''' <summary>
        ''' "0" when there is no such proposal, "2" when it is closed, "-1" when it is open.
        ''' </summary>
        Public Function FnPayoutAcctIDchk(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strProposalNo As String) As String
            Select Case objDB.FnExecScalar("SELECT Status FROM LON_tPayoutProposal WHERE BrID = @p0 AND PrdID = @p1 AND ProposalNo = @p2", strBrID, strPrdID, strProposalNo)
                Case "" : Return "0"
                Case "C" : Return "2"
                Case Else : Return "-1"
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The stationery screen's look-ups: those of DAL_StockOfPrinting.
    ''' </summary>
    Public Class DAL_StationeryMasterCreation
        Inherits DAL_StockOfPrinting
    End Class
End Namespace
