Namespace DAL_INTACCTS
    ''' <summary>
    ''' Checks shared by the screens of every module.
    ''' </summary>
    Public Class DAL_SAMCommon
        Private ReadOnly objDB As New DAL_WELNONO.clsWELNONO

        ''' <summary>
        ''' True when the branch is in the branch master and the operator's branch is that branch or
        ''' holds a right over it for the menu.
        ''' </summary>
        Public Function FnIsValidBrId(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strOprBrID As String, ByVal strMnuID As String) As Boolean
            Return objDB.FnExecScalar("SELECT 1 FROM SAM_tBrMst b WHERE b.BrID = @p0 AND (b.BrID = @p1 OR EXISTS " &
                "(SELECT 1 FROM SAM_tOprBrRights r WHERE r.OprBrID = @p1 AND r.MnuID = @p2 AND r.BrID = b.BrID))", strBrID, strOprBrID, strMnuID) = "1"
        End Function
    End Class
End Namespace
