Namespace BL_Loans
    ''' <summary>
    ''' Instalment ledger posting of the loan screens; they construct it and call no member.
    ''' </summary>
    Public Class clsInstLdgrPosting
    End Class
End Namespace
