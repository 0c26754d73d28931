Namespace FRW.TTErrorHandler
    ''' <summary>
    ''' The screens' error handler. The BL classes only construct it.
    ''' </summary>
    Public Class ErrorHandler
    End Class
End Namespace
