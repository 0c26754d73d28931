Namespace DAL_WELNONO
    ''' <summary>
    ''' Look-ups of the internal account master screens.
    ''' </summary>
    Public Class DALINTAcctMaster
        Inherits clsDALBusnValidation

        ''' <summary>
        ''' The product's name, "" when the product is unknown.
        ''' </summary>
        Public Function FnChkProductID(ByVal strUniqueID As String, ByVal strPrdID As String) As String
            Return Fn_SAM_sSelProductName(strUniqueID, strPrdID)
        End Function

        ''' <summary>
        ''' "-1" when the GL head is mapped to the product, "0" when it is not.
        ''' </summary>
        Public Function FnChkHeadCode(ByVal strUniqueID As String, ByVal strPrdID As String, ByVal strGLHeadID As String) As String
            Return objDB.FnExecScalar("SELECT CASE WHEN EXISTS (SELECT 1 FROM SAM_tPrdGLHead WHERE PrdID = @p0 AND GLHeadId = @p1) THEN '-1' ELSE '0' END", strPrdID, strGLHeadID)
        End Function
    End Class
End Namespace
