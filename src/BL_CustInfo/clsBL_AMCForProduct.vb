' Checks whether an AMC entry already exists for a product within a date range. FnChkExists parses
' the request XML and stores the session values in the class fields. It then takes the product
' code from the first table and the AMC start and end dates from the TBLCONTROL table, and passes
' them to the data layer. A "-1" from the data layer is treated as a duplicate and appends V017;
' element 0 of the result is then "0", and otherwise "-1". Element 1 is always the rebuilt request
' XML with any messages.
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Namespace BL_CustInfo
Public Class clsBL_AMCForProduct

#Region "Global Variable Declaration Section"
    Dim objErr As New ErrorHandler
    Dim objDAL As New DAL_CustInfo.ClsDAL_Product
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

#Region "Methods Section"

#Region "Method For Checking Existance of record"

    ''' <summary>
    ''' The unique id comes from the caller and is passed unchanged to the data-layer check.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim colParametersCustAmc As Collection()
            Dim ds As DataSet
            Dim erroutput As String()
            Dim OutArray As String()
            ds = New DataSet
            Dim StrProductCode As String
            Dim strAMCStartDate As String
            Dim strAMCEndDate As String

            OutArray = New String(2) {}
            erroutput = New String(2) {}
            'Retrieving Records
            objxml.FuncGetXMLString(strxml, colParametersCustAmc, ds, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(colParametersCustAmc, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colParametersCustAmc, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colParametersCustAmc, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(colParametersCustAmc, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(colParametersCustAmc, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(colParametersCustAmc, "evOprtnTag")

            StrProductCode = CType(ds.Tables(0).Rows(0)("ProductCode"), String)
            ' The dates come from the TBLCONTROL table rather than the first table; if that table
            ' is absent, the row access throws, and the exception is rethrown.
            strAMCStartDate = CType(ds.Tables("TBLCONTROL").Rows(0)("AMCStartDate"), String)
            strAMCEndDate = CType(ds.Tables("TBLCONTROL").Rows(0)("AMCEndDate"), String)

            erroutput = objDAL.FuncCUS_sIsAMCForProductExists(strUniqueid, StrProductCode, strAMCStartDate, strAMCEndDate)
            ' "-1" from the existence check means a matching AMC entry was found.
            If (erroutput(0) = "-1") Then
                erroutput(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                erroutput(1) = strerrmsg
                erroutput(1) = objxml.FuncSetXMLString(colParametersCustAmc, ds, strerrmsg)
                OutArray(0) = "0"
            Else
                OutArray(0) = "-1"
            End If
            ' Built in both branches, so the caller always gets the XML back whether or not a
            ' duplicate was found.
            OutArray(1) = objxml.FuncSetXMLString(colParametersCustAmc, ds, strerrmsg)

            Return OutArray
        Catch
            Throw
        End Try
    End Function
#End Region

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
