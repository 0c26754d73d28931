' Validates interest-account transaction requests. FnKeyFieldValdtion expands a business XML
' embedded in the request into header rows and checks each row's branch, product and account.
' FnRecordValdtion compares a maturity date with the business date. Both methods parse the request
' into ColnEntVar and dsDep, add localized messages to StrErrMsg, and lower IntResult from -1 to 0
' on any failure. Both return StrRet, with the result in element 0 and the rebuilt XML in element
' 1. FnBuildHdrXML reads dsDep, so the caller must fill it first.
Imports DALTED_TPEN_TTUM
Imports WELNONOFRW.FRW
Namespace INTACCTS.BL
Public Class BL_TRANIND
    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    ''' <summary>
    ''' StrRet is one shared array that every call returns, so a result kept by a caller is
    ''' overwritten by the next call on this instance.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2), StrErrMsg As String
    Dim XMLSchema As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' FnKeyFieldValdtion never reads evUsrBrwLang, so its messages use this default unless
    ''' FnKeyvaldtn or FnChkExists already changed it on this instance.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsHdrDet, dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim inti As Integer
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation

    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New WELNONO.DAL_INTACCTS.DAL_TRANIND
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim XMLCaption As String
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

    ''' <summary>
    ''' strUniqueID identifies the request to the data-access calls, and strOprBrID is the
    ''' operator's branch used for the branch permission check.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The BOXML column in the first TBLCONTROL row holds the business XML that is expanded
            ' into header rows.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' A failing row does not stop the loop, so messages from every row are collected. An
            ' empty header table runs no checks and returns "-1".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim blnIsValidBrID As Boolean
                Dim daISValidBrID As DAL_SAMCommon
                daISValidBrID = New DAL_SAMCommon
                blnIsValidBrID = daISValidBrID.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
                If blnIsValidBrID = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"))
                End If
                ' Failures are recorded in IntResult. StrLclRet is reset before each check so one
                ' check's result does not carry into the next.
                StrLclRet(0) = "-1"
                ' An empty product name means the product is unknown (V009).
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang:=strLang, strMsgType:="MSG"))
                End If
                StrLclRet(0) = "-1"
                ' An empty result means no account matches this branch, product and account ID
                ' (V015).
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang:=strLang, strMsgType:="MSG"))
                End If
            Next
            ' The integer -1 or 0 is stored as the string "-1" or "0".
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region "Key field value validation"
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim ds As DataSet
        Dim strkeyValue(2) As String
        Dim strOutXml(2) As String
        Dim objXMLMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Try
            ds = New DataSet
            strOutXml = New String(2) {}
            strkeyValue = New String(2) {}
            objXMLMsg = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, StrErrMsg, ScrXmlSchema)
            Dim strMnuID As String
            Dim strcrtdby As String
            Dim strDatetime As String
            Dim strcrtddt As String
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If strOutXml(0) = "0" Then
                strkeyValue(0) = "0"
            Else
                strkeyValue(0) = "-1"
            End If
            strkeyValue(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            Return strkeyValue
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "Check Exists"
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim ds As DataSet
        Dim strOutXml(2), strkeyValue(2) As String
        Dim objXMLMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Try
            ds = New DataSet
            strOutXml = New String(2) {}
            strkeyValue = New String(2) {}
            objXMLMsg = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, StrErrMsg, ScrXmlSchema)
            Dim strcrtdby, strMnuID, strDatetime, strcrtddt As String
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If strkeyValue(0) = "0" Then
                strOutXml(0) = "0"
                strOutXml(1) = StrErrMsg
                strOutXml(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            End If
            If strOutXml(0) = "0" Then
                strkeyValue(0) = "0"
            Else
                strkeyValue(0) = "-1"
            End If
            strkeyValue(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            Return strkeyValue
        Catch
            Throw
        End Try
    End Function
#End Region
#Region "FnRecordValdtion"
    ''' <summary>
    ''' The maturity check runs only when the request carries no menu ID. A maturity date earlier
    ''' than the business date fails the call without adding a message.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If strMnuID = "" Then
                ' A blank MatDt skips the check. Both dates are parsed with the current culture
                ' because no culture is passed.
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    'Maturity Date validation
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf strMnuID = "DM14" Then
            End If
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Asks FnGenHdrDetails for header details keyed on BrID, PrdID and AcctID, then converts the
    ''' XML it returns into a DataSet for the row loop.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strAcctKeyFlds As String = "BrID,PrdID,AcctID"
            Dim intHdrCnt As Integer = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strAcctKeyFlds, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return XMLCaption
        End Get
        Set(ByVal Value As String)
            XMLCaption = Value
        End Set
    End Property
End Class
End Namespace
