' Validates records sent as XML messages and answers with a status in element 0 ("-1" pass, "0"
' fail) and the message serialised again in element 1. FnKeyFieldValdtion parses into the dsDep
' and ColnEntVar fields, gets BrID, PrdID and AcctID rows through FnBuildHdrXML, and checks each
' row's branch, product and account. FnRecordValdtion parses the same way and compares the
' maturity date with the business date when no menu id is set. FnKeyvaldtn and FnChkExists parse
' into local variables instead and read user and date values from the message, always answering
' "-1". They do, however, overwrite the shared strLang that FnKeyFieldValdtion uses for its
' resource messages.
Imports System.Data
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_INTACCTS
Imports WELNONO.BL_INTACCTS
Imports WELNONOFRW.FRW.BO

Namespace INTACCTS.BL
Public Class BL_DelegatioOfLoanSanctioning


    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    ''' <summary>
    ''' One field array returned by reference from both field-based validations, so each call
    ''' overwrites what an earlier caller holds.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' Shared by every method on the instance; each parse and serialisation here passes this same
    ''' field.
    ''' </summary>
    Dim StrErrMsg As String
    Private XMLSchema As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Default lookup language for resource messages until FnKeyvaldtn or FnChkExists replaces it
    ''' with the language from a message.
    ''' </summary>
    Dim strLang As String = "en-US"

    Private dsHdrDet As DataSet
    ''' <summary>
    ''' Filled by the parses in FnKeyFieldValdtion and FnRecordValdtion and read by FnBuildHdrXML,
    ''' so those calls must come in that order on the same instance.
    ''' </summary>
    Dim dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim inti As Integer

    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Dim objBsnscmp As New clsBusnsOprtnComp


    ''To return the value to I_info.vb
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, _
                                        ByVal strXML As String, _
                                        ByVal strOprBrID As String) As String()

        Try
            Dim bln As Boolean
            ' Starts as success. Any failed check sets 0 and nothing restores -1, so a single bad
            ' field in any row fails the call.
            IntResult = -1
            StrLclRet(0) = "-1"
            'Retrieve the XML string to DataSet
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            'Generate Header Xml from tag BO
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            'Check Header Field Values
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                ' Every header row gets all three checks. An empty header table skips the loop,
                ' leaving "-1".
                Dim objSAMCommon As New DAL_SAMCommon()

                ' Compares the row's branch with the operator's branch under the menu id from the
                ' message.
                bln = objSAMCommon.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If bln Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If



                ' Reset so the branch outcome above does not also count as a product failure.
                StrLclRet(0) = "-1"
                ''To check the Product is valid or Not
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                ' An empty product name from the lookup means the product id is unknown and adds
                ' V009.
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If

                StrLclRet(0) = "-1"
                ''To check the gl account number is valid or not
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                ' The account is looked up by branch, product and account together, and an empty
                ' answer adds V015.
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next
            StrRet(0) = IntResult
            ' All messages appended across the rows are returned inside this XML.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return (StrRet)
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnRecordValdtion(ByVal strxml As String) As String()

        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            'FnConvXMLDt2DS  To Retrive The Values From HTML
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            'Validate the Maturity Date Less than Business Date
            If strMnuID = "" Then


                ' Only the first row of the first table is checked, and an empty MatDt skips the
                ' comparison.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The business date has no time part, so a maturity date on it passes and one
                    ' day before it gives "0".
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then StrLclRet(0) = "0"
                End If

                ' This failure appends no message; only element 0 reports it.
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If

            ElseIf strMnuID = "DM14" Then
            End If
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return (StrRet)
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, _
                                   ByVal strBsnsXML As String, _
                                   ByVal strOprBrID As String) As DataSet
        Try
            Dim strFlds As String
            Dim intHdrCnt As Integer
            strFlds = "BrID,PrdID,AcctID"
            ' Reading HdrCnt needs dsDep already parsed with a TBLCONTROL row.
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            ' Requests only BrID, PrdID and AcctID and turns the returned XML into the DataSet
            ' whose first table the caller iterates.
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strFlds, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    Dim objDAL As New DAL_PanelValuers
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private XMLCaption As String

    ''' <summary>
    ''' The local ColnEntVar and dsDep hide the fields of the same names, so this call leaves the
    ''' state used by FnKeyFieldValdtion and FnRecordValdtion alone. StrErrMsg and strLang are still
    ''' the class fields.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsDep As New DataSet
            Dim i, j As Integer
            Dim objXML As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            Dim strUsrId, strLogDt, strDateTime As String
            Dim strRtn(2), strMtKey(2) As String
            Dim strTmp, strTmp1 As String
            Dim strOPRTN As String
            Dim strLclMnuId As String

            ' The schema comes through ScrXmlSchema, that is, the same XMLSchema field the other
            ' parses use.
            objXML.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, ScrXmlSchema)
            'Retrieve Values from ColnEntVar Collection
            strLclMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' This replaces the class-wide strLang, so FnKeyFieldValdtion calls made later on this
            ' instance look up their resource messages in this language.
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' strMtKey is a new array, so element 0 is Nothing here, which VB compares as an empty
            ' string, not "0"; the method answers "-1".
            If strMtKey(0) = "0" Then
                strMtKey(0) = "0"
            Else
                strMtKey(0) = "-1"
            End If
            ' Element 1 is the parsed message serialised again together with StrErrMsg.
            strMtKey(1) = objXML.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return strMtKey

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs the same parse and value reads as FnKeyvaldtn, including the overwrite of strLang, but
    ''' builds its answer in strRtn.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsDep As New DataSet
            Dim i, j As Integer
            Dim objXML As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            Dim strUsrId, strLogDt, strDateTime As String
            Dim strRtn(2), strMtKey(2) As String
            Dim strTmp, strTmp1 As String
            Dim strOPRTN As String
            Dim strLclMnuId As String

            objXML.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, ScrXmlSchema)
            'Retrieve Values from ColnEntVar Collection
            strLclMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If strMtKey(0) = "0" Then
                strMtKey(0) = "0"
                strMtKey(1) = StrErrMsg
                strMtKey(1) = objXML.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            End If
            ' strMtKey(0) is still Nothing at this point, so element 0 of the answer is "-1".
            If strMtKey(0) = "0" Then
                strRtn(0) = "0"
            Else
                strRtn(0) = "-1"
            End If
            ' The message goes back serialised again with the shared StrErrMsg.
            strRtn(1) = objXML.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return strRtn

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Get and set over XMLCaption; this is separate from ScrXmlSchema, which is what the parses
    ''' read.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return XMLCaption
        End Get
        Set(ByVal value As String)
            XMLCaption = value
        End Set
    End Property

End Class
End Namespace
