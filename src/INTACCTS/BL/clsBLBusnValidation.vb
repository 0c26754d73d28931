Namespace INTACCTS.BL
    ''' <summary>
    ''' The internal-accounts screens' names for the look-ups of clsDALBusnValidation.
    ''' </summary>
    Public Class clsBLBusnValidation
        Inherits DAL_WELNONO.clsDALBusnValidation

        ''' <summary>
        ''' The product's name, "" when not found.
        ''' </summary>
        Public Function Fn_sSelProductName(ByVal strUniqueID As String, ByVal strPrdID As String) As String
            Return Fn_SAM_sSelProductName(strUniqueID, strPrdID)
        End Function

        ''' <summary>
        ''' The account number, "" when the account is not in INT_tAcctMst.
        ''' </summary>
        Public Function Fn_SAM_sSelChkACNo(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return Fn_SAM_sSelAcctID(strUniqueID, strBrID, strPrdID, strAcctID)
        End Function
    End Class
End Namespace
