' Validates an account transaction request in two stages: the key fields first, then the full
' record. Each stage unpacks the screen XML into an entity collection and a DataSet and returns a
' two-slot result. Slot 0 is "0" when any check failed and "-1" when all passed. Slot 1 is the
' request XML rebuilt with the accumulated validation messages. Both methods write the same class
' fields (user, menu, language, operation tag, message text), so those fields keep the last call's
' values. The two schema strings used for parsing and for caption lookup are fields that only the
' two properties assign.
Imports System.Globalization
Imports WELNONOFRW.FRW
Public Class BL_Solatium

    'This class is used for following Txns
    'Autorenewal,ManCancl,MatCancl,FDRecLnAdj(L Type Only),FDRecAdj(F Type Only)
    Dim colParam As Collection
    ''' <summary>
    ''' Message text shared by both methods. It is passed to the XML parse, each failed check
    ''' appends a coded message to it, and it is then folded back into the returned XML.
    ''' </summary>
    Dim strerrmsg As String
    ''' <summary>
    ''' _ScrXmlSchema is the schema handed to FuncGetXMLString, and _XMLSchema is the caption source
    ''' read by FnReadCaption; only the ScrXmlSchema and ScrXmlCaption properties assign them.
    ''' </summary>
    Dim _ScrXmlSchema, _XMLSchema As String
    Dim strscreen, strcrtdby, strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid, stracctid As String
    Dim strMnuID As String
    Dim strOprBrID As String
    Dim strLang, strBusnDt As String

    Dim strOPRTN As String
    Dim strDatetime As String

    Dim strReadMsg, StrMsg, StrMsgParam As String, Strappend As String

    Dim StrtblNm, StrFldNm As String

    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

    Dim objdal As New clsDALBusnValidation
    Dim objdal1 As New DALINTAcctMaster
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Culture used to convert the account opening date and the business date in
    ''' FnRecordValidation, so both strings are read under hi-IN conventions rather than the
    ''' server's current culture.
    ''' </summary>
    Dim Cinfo As New CultureInfo("hi-IN", True)
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip

    ''' <summary>
    ''' Verifies the branch, then the product, and, only for a known product, whether the
    ''' branch/product/account combination matches the operation tag. Returns slot 0 as "0" on any
    ''' failure and slot 1 as the rebuilt XML with every message appended.
    ''' </summary>
    Function FnKeyvaldtn(ByVal strxml As String) As String()
        Dim ColnEntVar As Collection()
        Dim dsKeyFrmVal As DataSet
        Dim indx As Integer
        Dim strReturnValue() As String
        Dim objttxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()

        Dim strAcctOpenDt, strBrnID As String
        Dim blnValidBrnId As Boolean
        Dim objSAMDAL As DAL_SAMCommon

        Dim strGLHeadId, strchkmsg As String
        Dim strPrdValid() As String
        Dim strPrdId As String
        Dim strRetVal As String
        Dim strPrdCode(), strBrValid() As String

        Dim varReadMsg, varMsgTitle, varAppend, varMsgId, varMsgboxchk, varReadStringMsg, varReadStringTitle As String

        Try
            dsKeyFrmVal = New DataSet
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsKeyFrmVal, strerrmsg, _ScrXmlSchema)
            'Values are filled 
            strscreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrID")

            ' Key passed to every data-access call; it is the plain concatenation of user id, menu
            ' id and request timestamp, with no separator.
            struniqueid = strcrtdby & strMnuID & strDatetime

            StrtblNm = "INT_tAcctMst"

            ' ReDim(2) gives each array three slots (0 to 2), and each flag starts at "-1",
            ' meaning no failure recorded yet.
            ReDim strReturnValue(2)
            ReDim strPrdValid(2)
            ReDim strPrdCode(2)
            ReDim strBrValid(2)

            strReturnValue(0) = "-1"
            strPrdValid(0) = "-1"
            strPrdCode(0) = "-1"
            strBrValid(0) = "-1"

            'This function checks the BranchID is in Branch Master
            strBrnID = dsKeyFrmVal.Tables(0).Rows(0)("BrID")

            objSAMDAL = New DAL_SAMCommon
            blnValidBrnId = objSAMDAL.FnIsValidBrId(struniqueid, strBrnID, strOprBrID, strMnuID)
            ' An invalid branch records V012 but does not stop the product and account checks
            ' below, so one request can collect several messages.
            If blnValidBrnId = True Then
            Else
                strBrValid(0) = "0"
                strerrmsg = objttxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"), "")
            End If


            ' Key fields are read from the first row of the first table only.
            strPrdId = dsKeyFrmVal.Tables(0).Rows(0)("PrdID")
            ' An empty string from FnChkProductID is the only value treated as an unknown product.
            strRetVal = objdal1.FnChkProductID(struniqueid, strPrdId)
            ' Checking for the validity of the Product Code in Account Master table 
            If strRetVal = "" Then
                strerrmsg = objttxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                ' The product flag stops the account lookup below from running.
                strPrdValid(0) = "0"
            Else
            End If
            If strPrdValid(0) = "-1" Then
                'frame the parameterised list here
                colParam = New Collection
                colParam.Add(dsKeyFrmVal.Tables(0).Rows(0)("BrID"))
                colParam.Add(dsKeyFrmVal.Tables(0).Rows(0)("PrdID"))
                colParam.Add(dsKeyFrmVal.Tables(0).Rows(0)("AcctID"))
                ' The DAL result replaces the whole local array, so slot 0 now holds the account
                ' lookup outcome and the array length is whatever FuncCheckAcctID returns.
                strReturnValue = objdal.FuncCheckAcctID(struniqueid, colParam)

                ' The lookup outcome is judged against the operation tag: with tag "N" a "-1"
                ' lookup is an error (V023), and with any other tag a "0" lookup is an error
                ' (V015). Example: tag "M" with lookup "0" appends V015 and slot 0 stays "0"; tag
                ' "N" with lookup "0" falls to the Else and becomes "-1".
                If strReturnValue(0) = "-1" And strOPRTN = "N" Then

                    varMsgId = "AcctID"
                    varAppend = ""

                    ' The V023 text is filled with the AcctID caption from the caption schema
                    ' before it is appended.
                    varReadMsg = objttdev.FNReadResource("V023", strLang, "MSG")
                    'to read schema and to read parameter from tm auser message 
                    varReadStringMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, varAppend, varMsgId)

                    'to assign a parameter 
                    varReadStringTitle = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(varReadStringMsg, varReadMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", varReadStringTitle, "")
                    strReturnValue(0) = "0"

                ElseIf strReturnValue(0) = "0" And strOPRTN <> "N" Then

                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                Else
                    strReturnValue(0) = "-1"
                    'no need for appending error msg here. 

                End If
            Else
                ' An unknown product skips the account lookup entirely and counts as a failure.
                strReturnValue(0) = "0"
            End If

            ' Folds the branch, product and account flags into the one flag the
            ' caller reads.
            If (strReturnValue(0) = "0") Or (strPrdValid(0) = "0") Or (strBrValid(0) = "0") Then

                ' Example: an invalid branch with a valid product and account still gives "0",
                ' because the branch flag alone is enough.
                strReturnValue(0) = "0"
            Else
                strReturnValue(0) = "-1"
            End If

            ' The entity collection and DataSet are serialised back with the accumulated messages,
            ' so the caller gets the outcome flag and the message XML in one array.
            strReturnValue(1) = objxml.FuncSetXMLString(ColnEntVar, dsKeyFrmVal, strerrmsg)
            Return strReturnValue
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs after the key fields. Checks the GL head for the product and that the opening date does
    ''' not follow the business date. Only when both pass and the tag is "GC" does it check the
    ''' account combination. Accepts the XML as Object and returns the same two-slot shape as
    ''' FnKeyvaldtn.
    ''' </summary>
    Function FnRecordValidation(ByVal strxml As Object) As String()
        Dim ColnEntVar As Collection()
        Dim dsKeyFrmVal As DataSet
        Dim indx, OPTVAL As Integer
        Dim strReturnValue() As String
        Dim objttxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()
        Dim strLclAcctId As String

        Dim strProdCode, strGLHeadCode() As String
        Dim strAcctOpen As String
        Dim strAcctOpenDt As Date
        Dim strBsnsDt As Date

        Dim varReadMsg, varMsgTitle, varAppend, varMsgId, varMsgboxchk, varReadStringMsg, varReadStringTitle As String
        Dim blnValidBrnId As String




        Try
            dsKeyFrmVal = New DataSet
            ReDim strReturnValue(2)
            ReDim strGLHeadCode(2)
            strReturnValue(0) = "-1"

            objxml.FuncGetXMLString(strxml, ColnEntVar, dsKeyFrmVal, strerrmsg, _ScrXmlSchema)

            'Values are filled 
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' The business date comes from the request context, not the record, and is converted
            ' below with the same culture as the opening date.
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            'end of get main_master value

            struniqueid = strcrtdby & strMnuID & strDatetime
            StrtblNm = "INT_tAcctMst"

            Dim strPrdId As String
            Dim strGLHeadId As String

            strPrdId = dsKeyFrmVal.Tables(0).Rows(0)("PrdID")
            strGLHeadId = dsKeyFrmVal.Tables(0).Rows(0)("GLHeadId")

            ' A return of "0" or an empty string both count as an invalid head code for the
            ' product.
            strGLHeadCode(0) = objdal1.FnChkHeadCode(struniqueid, strPrdId, strGLHeadId)
            If strGLHeadCode(0) = "0" Or strGLHeadCode(0) = "" Then
                strReturnValue(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"), "")
            End If
            ' The account opening date must not be later than the business date
            strAcctOpenDt = Convert.ToDateTime(dsKeyFrmVal.Tables(StrtblNm).Rows(0)("AcctOpenDt"), Cinfo)
            strBsnsDt = Convert.ToDateTime(strBusnDt, Cinfo)

            ' DateDiff in days is business date minus opening date, so it is negative only when
            ' the opening date is later. Example: opened 15 Apr with a business date of 14 Apr
            ' gives -1 and raises V007; the same day gives 0 and passes.
            If DateDiff("d", strAcctOpenDt, strBsnsDt) < 0 Then
                strReturnValue(0) = "0"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The message parameters are pipe-separated: the opening-date caption from the
                ' schema, then the literal Business Date, substituted into V007 in that order.
                StrMsgParam = StrMsgParam & "|" & "Business Date"
                varReadStringTitle = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", varReadStringTitle, "")
            End If


            ' Skipped when an earlier check already failed, so V023 is never added in the same
            ' call as V011 or V007.
            If strReturnValue(0) = "-1" And strOPRTN = "GC" Then

                colParam = New Collection
                colParam.Add(dsKeyFrmVal.Tables(0).Rows(0)("BrID"))
                colParam.Add(dsKeyFrmVal.Tables(0).Rows(0)("PrdID"))
                colParam.Add(dsKeyFrmVal.Tables(0).Rows(0)("AcctID"))
                ' Here a "-1" lookup is an error whatever the operation tag, and any other value
                ' is treated as a pass.
                strReturnValue = objdal.FuncCheckAcctID(struniqueid, colParam)

                If strReturnValue(0) = "-1" Then

                    varMsgId = "AcctID"
                    varAppend = ""

                    varReadMsg = objttdev.FNReadResource("V023", strLang, "MSG")
                    'to read schema and to read parameter from tm auser message 
                    varReadStringMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, varAppend, varMsgId)

                    'to assign a parameter 
                    varReadStringTitle = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(varReadStringMsg, varReadMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", varReadStringTitle, "")
                    strReturnValue(0) = "0"

                Else
                    strReturnValue(0) = "-1"
                End If
            End If

            ' Leaves "0" as is and maps every other value, including any other DAL code, to "-1".
            If strReturnValue(0) = "0" Then
                strReturnValue(0) = "0"
            Else
                strReturnValue(0) = "-1"
            End If

            strReturnValue(1) = objxml.FuncSetXMLString(ColnEntVar, dsKeyFrmVal, strerrmsg)
            Return strReturnValue
        Catch 
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Schema passed to FuncGetXMLString by both validation methods.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Caption schema consulted by FnReadCaption when filling message parameters; stored in
    ''' _XMLSchema.
    ''' </summary>
    Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property
End Class
