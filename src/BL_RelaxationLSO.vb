''' <summary>
''' Validates an account record posted as XML in two stages, a key check and a record check. Each
''' stage parses the XML into a DataSet and an entity-variable collection, reads request context
''' such as user, menu, timestamp, language and operation tag, and runs its checks against the first
''' data row. Failed checks append coded validation messages to the shared strerrmsg field. Each
''' stage returns an array whose element 0 is "0" on any failure or "-1" otherwise, and whose
''' element 1 is the XML rebuilt with those messages. Both schema properties must be set before
''' either call, since parsing and caption lookup read them.
''' </summary>
Public Class BL_RelaxationLSO
    ''' <summary>
    ''' Rebuilt before each account-ID lookup, holding BrID, PrdID and AcctID in that order.
    ''' </summary>
    Dim colParam As Collection
    Dim strerrmsg As String
    ''' <summary>
    ''' _ScrXmlSchema is the schema handed to parsing, while _XMLSchema is the caption source behind
    ''' ScrXmlCaption.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    ''' <summary>
    ''' Built as user ID, then menu ID, then timestamp, and passed as the first argument to each
    ''' data-layer call in the class; for example, user U1, menu M5 and time T give U1M5T.
    ''' </summary>
    Dim struniqueid As String
    Dim stracctid As String
    Dim strMnuID As String
    Dim strOprBrID As String

    Dim strLang As String
    Dim strBusnDt As String
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strReadMsg As String
    Dim StrMsg As String
    Dim StrMsgParam As String
    Dim Strappend As String
    Dim StrtblNm As String
    Dim StrFldNm As String


    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objdal As New clsDALBusnValidation
    Dim objdal1 As New DAL_RelaxationLSO
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Culture used by FnRecordValidation to parse both the account open date and the business
    ''' date.
    ''' </summary>
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip


    ''' <summary>
    ''' Checks branch access, then product existence, then account ID existence against the
    ''' operation tag. arrstrBrPrdValid(0) and arrstrAcctid(0) start at "-1" (pass) and become "0"
    ''' on failure, and either one being "0" makes element 0 of the result "0".
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet : Dim strUsrId As String
            Dim ColnEntVar() As Collection
            Dim StrAcctOpnDt, strPrncplOverDue, strFinlMatDt, strLstPrncplDeMnd As String
            Dim refstrMsgParam As String : Dim StrappendMsg As String
            Dim arrstrAcctid(2), arrstrBrPrdValid(2), arrstrLogicValid(2), RetStrArr(2) As String
            refstrMsgParam = ""
            Dim chk As Boolean
            arrstrAcctid(0) = "-1"
            arrstrBrPrdValid(0) = "-1"
            Dim xmlStr As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            xmlStr.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrID")
            struniqueid = strcrtdby + strMnuID + strDatetime
            StrtblNm = "INT_tAcctMst"
            Dim objSAM As New DAL_INTACCTS.DAL_SAMCommon
            ' Branch validity uses the record's BrID with the operator branch from evBrID and the
            ' menu. A False result flags V012, but the product check still runs, so both messages
            ' can be reported together.
            Dim blnSAM As Boolean = objSAM.FnIsValidBrId(struniqueid, CStr(ds.Tables(0).Rows(0)("BrID")), strOprBrID, strMnuID)
            If blnSAM = True Then
            Else
                arrstrBrPrdValid(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"))
            End If
            Dim strPrdcode As String = CStr(ds.Tables(0).Rows(0)("PrdID"))
            ' An empty return from the product lookup means the product is unknown.
            If objdal1.FnChkProductID(struniqueid, strPrdcode) = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"))
                arrstrBrPrdValid(0) = "0"
            End If
            ' The account lookup runs only when branch and product both passed, so a bad branch or
            ' product never reaches FuncCheckAcctID.
            If arrstrBrPrdValid(0) = "-1" Then
                colParam = New Collection
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                Dim StrFNm, StrColNm, StrMsg As String
                ' The lookup result replaces arrstrAcctid. Its element 0 is weighed against the
                ' tag: "-1" with tag N raises V023, "0" with any other tag raises V015, and every
                ' other combination passes.
                arrstrAcctid = objdal.FuncCheckAcctID(struniqueid, colParam)
                If arrstrAcctid(0) = "-1" And strOPRTN = "N" Then
                    StrColNm = "AcctID"
                    StrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrFNm, StrColNm)
                    strReadMsg = objttdev.FNReadResource("V023", strLang, "MSG")
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsg, strReadMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsgParam)
                    arrstrAcctid(0) = "0"
                ElseIf arrstrAcctid(0) = "0" And strOPRTN <> "N" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"))
                Else
                    ' Normalises to pass, which covers the lookup's "0" when the tag is N and its
                    ' "-1" when the tag is not N.
                    arrstrAcctid(0) = "-1"
                End If
            Else
                arrstrBrPrdValid(0) = "0"
            End If
            If arrstrAcctid(0) = "0" Or arrstrBrPrdValid(0) = "0" Then
                RetStrArr(0) = "0"
            Else
                RetStrArr(0) = "-1"
            End If

            ' Element 1 carries the rebuilt XML with any appended messages; element 2 of the
            ' three-slot array is left unset.
            RetStrArr(1) = xmlStr.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return RetStrArr
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs three checks in turn: the GL head code against the product, the account open date
    ''' against the business date, and for operation tag GC an account-ID lookup. The date test runs
    ''' even after a GL failure, but the GC lookup needs both earlier checks to have passed.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strxml) As String()
        Try
            Dim ds As New DataSet
            Dim ColnEntVar() As Collection
            Dim arrstrChkGLId, arrstrLogicValid(2), strPrdCd, strChkGLid, RetStrArr(2), strRecGLid As String
            Dim Strmatdt As String
            arrstrLogicValid(0) = "-1"
            Dim strAcctOpnDt As Date
            Dim strBsnsDt As Date
            Dim xmlStr As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            xmlStr.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            struniqueid = strcrtdby + strMnuID + strDatetime
            StrtblNm = "INT_tAcctMst"
            strPrdCd = ds.Tables(0).Rows(0)("PrdID")
            strRecGLid = ds.Tables(0).Rows(0)("GLHeadId")
            arrstrChkGLId = objdal1.FnChkHeadCode(struniqueid, strPrdCd, strRecGLid)

            ' Both "0" and an empty string from the head-code lookup count as an invalid GL head.
            If arrstrChkGLId = "0" Or arrstrChkGLId = "" Then
                arrstrLogicValid(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"))
            End If
            ' Reads from the table named INT_tAcctMst rather than from table 0, so the parsed
            ' DataSet must contain a table by that name.
            strAcctOpnDt = Convert.ToDateTime(ds.Tables(StrtblNm).Rows(0)("AcctOpenDt"), Cinfo)
            strBsnsDt = Convert.ToDateTime(strBusnDt, Cinfo)
            Dim StrFNm, StrColNm, StrMsg As String

            ' DateDiff counts days from the open date to the business date. Opening on day 10 with
            ' business day 8 gives -2, which raises V007, while equal days give 0 and pass.
            If DateDiff(DateInterval.Day, strAcctOpnDt, strBsnsDt) < 0 Then
                arrstrLogicValid(0) = "0"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' V007 takes two pipe-separated parameters: the open-date caption and the literal
                ' text Business Date.
                StrMsgParam = StrMsgParam + "|" + "Business Date"
                strReadMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", strReadMsg)
            End If
            If arrstrLogicValid(0) = "-1" And strOPRTN = "GC" Then
                colParam = New Collection
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                ' The lookup result replaces arrstrLogicValid wholesale. Here a "-1" from the
                ' lookup means failure (V023), the reverse of the class's own flag sense, so
                ' element 0 is rewritten below into the usual pass/fail convention.
                arrstrLogicValid = objdal.FuncCheckAcctID(struniqueid, colParam)

                If arrstrLogicValid(0) = "-1" Then
                    StrColNm = "AcctID"
                    StrMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrFNm, StrColNm)
                    strReadMsg = objttdev.FNReadResource("V023", strLang, "MSG")
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsg, strReadMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsgParam)
                    arrstrLogicValid(0) = "0"
                Else
                    arrstrLogicValid(0) = "-1"
                End If
            End If
            If arrstrLogicValid(0) = "0" Then
                RetStrArr(0) = "0"
            Else
                RetStrArr(0) = "-1"
            End If
            RetStrArr(1) = xmlStr.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return RetStrArr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema handed to FuncGetXMLString when parsing the incoming XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Caption source read by FnReadCaption to name fields inside messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property
End Class
