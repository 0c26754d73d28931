' Validates foreclosure requests sent as XML. Each method returns an array whose first element is
' a flag ("0" fail, "-1" pass) and whose second is the request XML rebuilt with any appended
' messages. FnKeyFieldValdtion takes a business-object XML from the TBLCONTROL table, has
' FnBuildHdrXML turn it into header rows, and checks branch, product and account for each row;
' FnRecordValdtion compares the maturity date with the business date. These two share instance
' fields (dsDep, ColnEntVar, StrRet, StrLclRet, IntResult and StrErrMsg), so each resets its flags
' on entry, and FnBuildHdrXML depends on dsDep being loaded first.
Imports DAL_INTACCTS.DAL_FORECLO
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN


Namespace INTACCTS.BL
Public Class BL_FORECLO

    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    ''' <summary>
    ''' StrRet is the array returned by FnKeyFieldValdtion and FnRecordValdtion, so a later call on
    ''' the same instance overwrites an array a caller still holds; StrLclRet holds the flag for a
    ''' single check.
    ''' </summary>
    Dim StrRet As String() = New String(2) {}
    Dim StrLclRet As String() = New String(2) {}
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Default language for message lookup; FnKeyvaldtn and FnChkExists replace it with the
    ''' request's browser language, and later calls on the instance keep that value.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsHdrDet As DataSet
    Dim dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim inti As Integer

    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Dim objBsnscmp As New clsBusnsOprtnComp

    Dim objDAL As New WELNONO.DAL_INTACCTS.DAL_FORECLO
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, strOprBrID As String) As String()
        Try
            ' Both flags are instance fields, so they are set back to pass before each run.
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The BOXML column in the first TBLCONTROL row holds the business-object XML whose
            ' header rows are validated.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)


            ' Each header row is checked on its own. IntResult gathers failures across rows, so
            ' one bad row fails the whole reply, and messages from all rows accumulate in
            ' StrErrMsg.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim blChk As Boolean
                Dim objSamDAL As New DAL_SAMCommon
                blChk = objSamDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If blChk = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                ' StrLclRet is reset before each check so that one check's failure does not
                ' trigger the next check's message; the overall failure stays in IntResult.
                StrLclRet(0) = "-1"
                ' An empty product name means the product was not found, which gives V009.
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If


                StrLclRet(0) = "-1"
                ' Looks up the account number by branch, product and account; an empty result
                ' means it was not found, which gives V015.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If

            Next

            ' The integer is converted to text, so 0 becomes "0" and -1 becomes "-1".
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)

            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColTbls() As Collection
            Dim dsData As New DataSet
            Dim strEvent As String
            Dim strUsrId As String
            Dim strLogDt As String
            Dim strDateTime As String
            Dim richValue As String
            Dim ServicesXML As String
            Dim EntityXML As String
            Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            Dim StrElmntValue() As String = New String(2) {}
            Dim StrRet() As String = New String(2) {}
            Dim XMLSchema As String
            Dim Elements As String()
            Dim strYesOrNo As String
            Dim strMnuID As String
            ' Header values go into local variables; only strLang is stored on the instance.
            objXMLMsg.FuncGetXMLString(strxml, ColTbls, dsData, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColTbls, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColTbls, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColTbls, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColTbls, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColTbls, "evUsrBrwLang")
            If StrElmntValue(0) = "0" Then
                StrElmntValue(0) = "0"
            Else
                StrElmntValue(0) = "-1"
            End If
            ' The second element is the request rebuilt from the parsed collections and DataSet,
            ' together with StrErrMsg.
            StrElmntValue(1) = objXMLMsg.FuncSetXMLString(ColTbls, dsData, StrErrMsg)
            Return StrElmntValue

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim strResult() As String = New String(2) {}
            Dim strRetVal() As String = New String(2) {}
            Dim dsData As New DataSet
            Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            Dim strEvent As String
            Dim strUsrId As String
            Dim strLogDt As String
            Dim strDateTime As String
            Dim richValue As String

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsData, StrErrMsg, ScrXmlSchema)
            Dim strMnuID As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If strResult(0) = "0" Then
                strResult(0) = "0"
                strResult(1) = StrErrMsg
                strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsData, StrErrMsg)
            End If


            If strResult(0) = "0" Then
                strRetVal(0) = "0"
            Else
                strRetVal(0) = "-1"
            End If
            ' Returns the flag together with the request XML rebuilt from ColnEntVar, dsData and
            ' StrErrMsg.
            strRetVal(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsData, StrErrMsg)
            Return strRetVal
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Record-level check. When the request carries no menu ID, a maturity date earlier than the
    ''' business date fails.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try

            ' Reset because IntResult and StrLclRet are instance fields that still hold the
            ' previous call's outcome.
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' Parsing uses the current thread culture, and the value is compared with the
                    ' business date. A maturity date equal to it passes.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                ' A maturity date that is too early fails the flag without appending a message, so
                ' StrErrMsg gains nothing for it.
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

    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strKeyFields As String
            Dim intHdrCnt As Integer

            ' Key fields are passed as a comma-separated list in BrID, PrdID, AcctID order,
            ' matching the columns FnKeyFieldValdtion reads from each row.
            strKeyFields = "BrID,PrdID,AcctID"
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
            ' FnGenHdrDetails returns XML that FnXMLToDS turns into the DataSet whose first table
            ' holds the header rows. dsDep must already hold the parsed request, because HdrCnt is
            ' read from its TBLCONTROL table.
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strKeyFields, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function

    Dim strXMLCaption As String
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = strXMLCaption
        End Get
        Set(ByVal Value As String)
            strXMLCaption = Value

        End Set
    End Property


End Class

#Region "BuildBLine"
#End Region
End Namespace
