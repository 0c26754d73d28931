' Checks a mark-to-market request and returns a status with the message XML rebuilt. Each public
' method parses the request with FuncGetXMLString, using the schema set through ScrXmlSchema, into
' event-value collections and a DataSet. It then passes both back to FuncSetXMLString along with
' strerrmsg. Results are three-slot string arrays, in which slot 0 carries the status and slot 1
' the rebuilt XML. FnKeyvaldtn and FnChkExists copy user, menu, date, language and operation
' values into class fields, so an instance keeps the last request's values between calls.
Imports System.Data
Imports WELNONOFRW.FRW
Namespace BL_INTACCTS
Public Class ClsBL_MarkToMarketOfGOI

    Dim objErr As New TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' _ScrXmlSchema is the schema each method passes to FuncGetXMLString, so set it through
    ''' ScrXmlSchema before calling them.
    ''' </summary>
    Dim P_CnStr, _ScrXmlSchema As String
    Dim P_strType As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' No method here clears strerrmsg, so each FuncAppendMessage call builds on whatever text the
    ''' last parse left in it.
    ''' </summary>
    Dim strerrmsg As String
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strScreen, strcrtdby, strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid, mode As String
    Dim ObjTTdll As New TTDeveloper.StrManip
    ''' <summary>
    ''' strlang holds the browser language from evUsrBrwLang and selects the V017 text. FnChkSum
    ''' always reads V091 in en-US instead.
    ''' </summary>
    Dim strlang As String
    Dim dsxml As DataSet
    Dim strscreenxml As String
    Dim intA As Integer
    Private _ScrXmlCaption As String
    Dim strCrtdDtTime As String
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsxml As New DataSet
            Dim eleval() As Collection
            Dim strret(2) As String
            objxml.FuncGetXMLString(strxml, eleval, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(eleval, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(eleval, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(eleval, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(eleval, "evOprtnTag")

            ' strret(0) has not been given a value at this point. VB compares Nothing as an empty
            ' string, so this test takes the Else branch and slot 0 becomes "-1".
            If strret(0) = "0" Then
                strret(0) = "0"
            Else
                strret(0) = "-1"
            End If
            strret(1) = objxml.FuncSetXMLString(eleval, dsxml, strerrmsg)
            Return strret
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsxml As New DataSet
            Dim eleval() As Collection
            Dim strChkRet(2) As String
            Dim strret(2), strck As String
            objxml.FuncGetXMLString(strxml, eleval, dsxml, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(eleval, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(eleval, "evLogDt")
            strCrtdDtTime = objWELNONOGEN.FnRtnEntColValue(eleval, "evDateTime")
            strlang = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrBrwLang")
            mode = objWELNONOGEN.FnRtnEntColValue(eleval, "evOprtnTag")
            ' FundCode comes from the first TBLCONTROL row. A request without that table, that row
            ' or that column throws here, and the Catch rethrows the exception unchanged.
            strck = CType(dsxml.Tables("TBLCONTROL").Rows(0)("FundCode"), String)
            If strret(0) = "0" Then
                strret(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "PROCESS", ObjTTdll.FNReadResource("V017", strlang, "MSG"), "")
                strret(1) = strerrmsg
                strret(1) = objxml.FuncSetXMLString(eleval, dsxml, strerrmsg)
            End If

            If strret(0) = "0" Then
                strChkRet(0) = "0"
            Else
                strChkRet(0) = "-1"
            End If
            strChkRet(1) = objxml.FuncSetXMLString(eleval, dsxml, strerrmsg)
            Return strChkRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnChkSum(ByVal strUniqueid As String, ByVal strxml As String, ByVal cusid As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim eleval() As Collection
            Dim strcksum As String
            Dim dsxml As New DataSet, dstmp As New DataSet
            Dim strRetval(2) As String
            objxml.FuncGetXMLString(strxml, eleval, dsxml, strerrmsg, _ScrXmlSchema)
            ' CheckSum holds an XML document. An empty value skips the check and gives "-1".
            strcksum = CType(dsxml.Tables("TBLCONTROL").Rows(0)("CheckSum"), String)
            If strcksum <> "" Then
                ' FnXMLToDS turns the checksum XML into a DataSet. The check fires only when that
                ' DataSet has a table with at least one row.
                dstmp = ObjTTdll.FnXMLToDS(strcksum, "")
                If AllowOverride = False Then
                    If dstmp.Tables.Count > 0 Then
                        If dstmp.Tables(0).Rows.Count > 0 Then
                            ' Example: with AllowOverride False and one checksum table of two
                            ' rows, slot 0 is "0", V091 is appended under BREXCEPTIONS and slot 1
                            ' holds the rebuilt XML. Every "-1" path leaves slot 1 as Nothing.
                            strRetVal(0) = "0"
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V091", "BREXCEPTIONS", ObjTTdll.FNReadResource("V091", "en-US", "MSG"), "")

                            strRetVal(1) = strerrmsg
                            strRetVal(1) = objxml.FuncSetXMLString(eleval, dsxml, strerrmsg)
                        Else
                            strRetVal(0) = "-1"
                        End If
                    Else
                        strRetVal(0) = "-1"
                    End If
                ElseIf AllowOverride = True Then
                    ' With the override allowed, the array returns with slot 0 still Nothing,
                    ' which is neither "0" nor "-1".
                    Return strRetVal
                Else
                    strRetVal(0) = "-1"
                End If
            Else
                strRetVal(0) = "-1"
            End If
            Return strRetVal
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class


End Namespace
