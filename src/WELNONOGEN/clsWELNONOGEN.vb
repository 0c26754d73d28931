Namespace WELNONOGEN
    ''' <summary>
    ''' General helpers of the screens' business logic.
    ''' </summary>
    Public Class clsWELNONOGEN
        ''' <summary>
        ''' The session value of that name (case ignored) from the values FuncGetXMLString read,
        ''' or "" when there is none.
        ''' </summary>
        Public Function FnRtnEntColValue(ByVal ColnEntVar() As Collection, ByVal strName As String) As String
            If ColnEntVar Is Nothing Then Return ""
            For Each col As Collection In ColnEntVar
                If String.Equals(col("Name"), strName, StringComparison.OrdinalIgnoreCase) Then Return col("Value")
            Next
            Return ""
        End Function
    End Class
End Namespace
