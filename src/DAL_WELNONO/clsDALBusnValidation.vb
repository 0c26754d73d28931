Namespace DAL_WELNONO
    ''' <summary>
    ''' Look-ups of branches, products and internal accounts that the screens' key checks share.
    ''' </summary>
    Public Class clsDALBusnValidation
        Protected ReadOnly objDB As New clsWELNONO

        ''' <summary>
        ''' Slot 0 "-1" when the account (branch, product, account in that order) is in
        ''' INT_tAcctMst, "0" when it is not.
        ''' </summary>
        Public Function FuncCheckAcctID(ByVal strUniqueID As String, ByVal colParam As Collection) As String()
            Return clsWELNONO.FnStatus(Fn_SAM_sSelAcctID(strUniqueID, colParam(1), colParam(2), colParam(3)) <> "")
        End Function

        Public Function Fn_SAM_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
            Return objDB.FnExecScalar("SELECT BrName FROM SAM_tBrMst WHERE BrID = @p0", strBrID)
        End Function

        Public Function Fn_SAM_sSelProductName(ByVal strUniqueID As String, ByVal strPrdID As String) As String
            Return objDB.FnExecScalar("SELECT PrdName FROM SAM_tPrdMst WHERE PrdID = @p0", strPrdID)
        End Function

        Public Function Fn_SAM_sSelAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return objDB.FnExecScalar("SELECT AcctID FROM INT_tAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
        End Function
    End Class
End Namespace
