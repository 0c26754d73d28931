Namespace INTACCTS.DAL
    ''' <summary>
    ''' The account status screen's look-ups: those of DALINTAcctMaster.
    ''' </summary>
    Public Class DAL_ChngAcctStatus
        Inherits DAL_WELNONO.DALINTAcctMaster
    End Class
End Namespace
