Namespace DAL_INTACCTS
    ' The data classes of these screens: their BL classes construct them and call no member.
    Public Class DAL_CLEAREGPRO
    End Class
    Public Class DAL_TRANIND
    End Class
    Public Class DAL_FORECLO
    End Class
    Public Class DAL_PanelValuers
    End Class
    Public Class DAL_SanAftPerHo
    End Class
    Public Class DAL_RephaseReg
    End Class
    Public Class DAL_OneTimeSetReg
    End Class
    Public Class DAL_GriReg
    End Class
    Public Class DAL_FileReviewAbove15lakhs
    End Class
    Public Class DAL_ARCPERREG
    End Class
    Public Class DAL_BDPSANC
    End Class
    Public Class DAL_INTCON
    End Class
    Public Class DAL_LoanAppMaster
    End Class
    Public Class DAL_SARPERREG
    End Class
    Public Class DAL_STALAPPMAS
    End Class
    ''' <summary>
    ''' The relaxation screen's look-ups: those of DALINTAcctMaster.
    ''' </summary>
    Public Class DAL_RelaxationLSO
        Inherits DAL_WELNONO.DALINTAcctMaster
    End Class
End Namespace
