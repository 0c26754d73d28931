' Validates account entries posted as XML. The key-field check expands a business-object XML taken
' from the control table into header rows, then checks branch access, product and account number
' for each row. The record check compares a maturity date with the business date when no menu ID
' is sent. Parsed data, the message text and the result flag live in class fields, so calls on one
' instance overwrite each other's state. The public methods return an array whose element 0 is "0"
' on failure or "-1" otherwise, and whose element 1 is the rebuilt XML.
Imports System.Xml
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTStatic
Namespace INTACCTS.BL
''' <summary>
''' IntResult and StrLclRet(0) are reset to -1 at the start of FnKeyFieldValdtion and
''' FnRecordValdtion only.
''' </summary>
Public Class BL_PENWAIREG
    Dim IntResult As Integer, strMnuID As String, strOPRTN As String, strBusnDt As String
    Dim StrRet(2), StrLclRet(2) As String, StrErrMsg As String, XMLSchema As String
    ''' <summary>
    ''' Message language starts as en-US. Only FnKeyvaldtn and FnChkExists overwrite it from
    ''' evUsrBrwLang, so the other methods use whatever value was last left.
    ''' </summary>
    Dim strBsnsXML As String, strLang As String = "en-US", dsHdrDet As DataSet
    Dim dsDep As DataSet, colParam As Collection, ColnEntVar() As Collection
    Dim inti As Integer
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_INTACCTS.DAL_OneTimeSetReg
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strXmlCaption As String
    ''' <summary>
    ''' Schema passed to FuncGetXMLString by each method here that parses XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Set(ByVal value As String)
            XMLSchema = value
        End Set
        Get
            Return XMLSchema
        End Get
    End Property


    ''' <summary>
    ''' Validates every header row returned by FnBuildHdrXML. IntResult drops to 0 on the first
    ''' failure and stays there, while messages from every failing row and check accumulate. An
    ''' empty header set leaves the result at -1.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The business-object XML must sit in column BOXML of the control table; only its
            ' first row is read.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim objSAM As New DAL_INTACCTS.DAL_SAMCommon
                ' Checks each row's branch against the operator branch. The failure path also sets
                ' StrLclRet(0), but the next step resets it, so only IntResult carries this
                ' result.
                Dim blnSAM As Boolean = objSAM.FnIsValidBrId(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("BrID")), strOprBrID, strMnuID)
                If blnSAM = True Then
                Else
                    IntResult = 0 : StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"))
                End If

                ' StrLclRet(0) serves as a per-check flag: it is reset to "-1", set to "0" when
                ' the lookup returns empty, and then tested.
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("PrdID"))) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then IntResult = 0 : StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"))


                StrLclRet(0) = "-1"
                ' An empty result from the account-number lookup for the row's branch, product and
                ' account raises V015.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("BrID")), CStr(dsHdrDet.Tables(0).Rows(inti)("PrdID")), CStr(dsHdrDet.Tables(0).Rows(inti)("AcctID"))) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then IntResult = 0 : StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"))
            Next
            ' IntResult (-1 or 0) becomes the string result in element 0.
            StrRet(0) = CStr(IntResult) : StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the request and refreshes menu ID and language from it. It returns the rebuilt XML,
    ''' with element 0 taken from Arr(0).
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet : Dim XmlStr(2), Arr(2) As String, strcrtdby, strcrtddt, strdatetime As String
            Dim xml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage : xml.FuncGetXMLString(strxml, ColnEntVar, ds, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId") : strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt") : strdatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If Arr(0) = "0" Then XmlStr(0) = "0" Else XmlStr(0) = "-1"
            XmlStr(1) = xml.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            Return XmlStr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same parse-and-rebuild flow as FnKeyvaldtn, with the result flag taken from
    ''' Arr(0).
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet
            Dim XmlStr(2), Arr(2) As String, strscreen, strcrtdby, strcrtddt, strdatetime As String

            Dim xml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            xml.FuncGetXMLString(strxml, ColnEntVar, ds, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strdatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If Arr(0) = "0" Then
                Arr(0) = "0"
                Arr(1) = StrErrMsg
                Arr(1) = xml.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            End If
            If Arr(0) = "0" Then
                XmlStr(0) = "0"
            Else
                XmlStr(0) = "-1"
            End If
            XmlStr(1) = xml.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            Return XmlStr
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the empty-menu branch tests anything. It sets IntResult to 0 without appending a
    ''' message, so callers see the failure only in element 0.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The business date comes from evBusnsDt and is later parsed by CDate using the
            ' current culture.
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If strMnuID = "" Then
                ' Applies only when no menu ID is sent. An empty MatDt skips the test. The
                ' maturity date is compared with the business date, evBusnsDt.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then If CDate(dsDep.Tables(0).Rows(0)("MatDt")) < CDate(strBusnDt) Then StrLclRet(0) = "0"
                If StrLclRet(0) = "0" Then IntResult = 0
            ElseIf strMnuID = "DM14" Then

            End If
            StrRet(0) = CStr(IntResult) : StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Must run after dsDep is filled, since it reads the control table. The requested header
    ''' fields are fixed to BrID, PrdID and AcctID, and the generated XML is converted back into a
    ''' DataSet whose first table the key check walks.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strHdrFields As String, intHdrCnt As Integer
            strHdrFields = "BrID,PrdID,AcctID"
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrFields, strOprBrID))
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return strXmlCaption
        End Get
        Set(ByVal value As String)
            strXmlCaption = value
        End Set
    End Property

End Class
End Namespace
