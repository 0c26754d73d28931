' Computes a maturity date for the deposit period on the first row of INV_tDeposit, counted from
' today. FnExpirydtn uses only its DataSet argument. The schema and caption properties store
' values that this code never reads.
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Namespace BL_INTACCTS
Public Class clsBL_LoanOfSecurity

#Region "Global Variable Declaration Section"
    Dim objErr As New ErrorHandler
    Dim P_CnStr As String
    Dim _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strScreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim mode As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Dim _ScrXmlCaption As String
    Dim strCrtdDtTime As String
#End Region


#Region "Properties Section"

    ''' <summary>
    ''' Property for schema and relational information of XML
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

#End Region

#Region "Public function Section"
    ''' <summary>
    ''' Function for finding expiry date.
    ''' </summary>
    Public Function FnExpirydtn(ByVal ds As DataSet) As DateTime
        Try
            'Date maturity calculation start*****************************
            Dim dtmatr As Date
            ' After each step the date is formatted as dd-MM-yyyy and parsed back, which keeps
            ' only the calendar date. AddMonths and AddYears clamp to the end of a shorter month,
            ' so the order of the steps can change the result.
            dtmatr = Date.ParseExact(Format(DateTime.Today.AddDays(ds.Tables("INV_tDeposit").Rows(0)("PeriodDays")), "dd-MM-yyyy"), "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture)
            dtmatr = Date.ParseExact(Format(dtmatr.AddMonths(ds.Tables("INV_tDeposit").Rows(0)("PeriodMonths")), "dd-MM-yyyy"), "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture)
            dtmatr = Date.ParseExact(Format(dtmatr.AddYears(ds.Tables("INV_tDeposit").Rows(0)("PeriodYears")), "dd-MM-yyyy"), "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture)

            ' The result has no time part, because it starts from DateTime.Today.
            Return dtmatr
            'Date maturity calculation End**************************
        Catch
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Property for schema and relational information of XML
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

End Class
End Namespace
