Imports System.Globalization

Namespace DAL_CustInfo
    ''' <summary>
    ''' Products of the customer information screens and their AMCs.
    ''' </summary>
    Public Class ClsDAL_Product
        Private ReadOnly objDB As New DAL_WELNONO.clsWELNONO

        ''' <summary>
        ''' Slot 0 "-1" when an AMC of the product overlaps the period (dates day first), "0" when
        ''' none does.
        ''' </summary>
        Public Function FuncCUS_sIsAMCForProductExists(ByVal strUniqueID As String, ByVal strProductCode As String, ByVal strStartDate As String, ByVal strEndDate As String) As String()
            Dim found As String = objDB.FnExecScalar("SELECT 1 FROM CUS_tAMCForProduct WHERE ProductCode = @p0 AND AMCStartDate <= @p2 AND AMCEndDate >= @p1",
                strProductCode, FnIsoDate(strStartDate), FnIsoDate(strEndDate))
            Return DAL_WELNONO.clsWELNONO.FnStatus(found <> "")
        End Function

        Private Shared Function FnIsoDate(ByVal strDate As String) As String
            Return Date.Parse(strDate, New CultureInfo("hi-IN")).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
