' Validates an interest-account master record sent as screen XML, in two stages. The first stage
' is a key check of branch, product and account ID; the second is a record check of ledger head,
' open date and account ID. Each public method parses the XML into an entity collection and a
' DataSet, and reads the user, menu, language and operation tag. It then builds a unique id that
' is passed to every data-layer lookup. Failures append localized V-coded messages to the
' strerrmsg field. Each method returns a string array whose index 0 holds the status ("0" fail,
' "-1" pass) and index 1 the XML rebuilt with the messages; set ScrXmlSchema and ScrXmlCaption
' first, because parsing and message captions read them.
Imports WELNONO.DAL_WELNONO

Imports System.Globalization
Public Class BL_Uniforms
    ''' <summary>
    ''' Rebuilt before each account-ID check with BrID, PrdID and AcctID in that order, the
    ''' positional order in which FuncCheckAcctID receives them.
    ''' </summary>
    Private colParam As Collection
    ''' <summary>
    ''' Collects the appended validation messages; as a field it is shared by both validation
    ''' methods on the same instance, and neither method resets it before appending.
    ''' </summary>
    Private strerrmsg As String
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' Caption XML exposed through ScrXmlCaption; FnReadCaption reads it to supply the field names
    ''' used as message parameters.
    ''' </summary>
    Dim _XMLSchema As String
    'Variables used for getting the values from xml

    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String

    Dim intResult As Integer
    ''' <summary>
    ''' Concatenation of user id, menu id and request timestamp, e.g. "U1", "M7" and "T9" give
    ''' "U1M7T9"; it is the first argument of the data-layer calls.
    ''' </summary>
    Dim struniqueid As String
    Dim stracctid As String
    Dim strMnuID As String
    'For error handling
    Dim strOprBrID As String
    Dim strLang As String
    Dim strBusnDt As String
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strReadMsg As String
    'For record validation

    Dim StrMsg As String
    Dim StrMsgParam As String			'message param
    Dim Strappend As String			'used for code optmization
    Dim StrtblNm As String			'table name
    Dim StrFldNm As String
    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objdal As New clsDALBusnValidation
    Dim objdal1 As New DALINTAcctMaster
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Culture used to parse both the account open date and the business date, so both strings must
    ''' follow its date format or the conversion throws.
    ''' </summary>
    Dim Cinfo As New CultureInfo("hi-IN", True)
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip

    'Key field validation
    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        ' Returns "0" in index 0 if the branch, product or account-ID rule fails, otherwise "-1".
        Dim arrData() As Collection
        Dim bIsValidBrID As Boolean
        Dim StrBrID As String
        Dim ObjComm As DAL_SAMCommon
        Try
            Dim ds As New DataSet
            Dim strFldLblVal(2) As String
            Dim strTmpFldLblErr(2) As String
            Dim strTmpFldLblVal(2) As String
            ' strTmpFldLblVal(0) holds the branch result and strTmpFldLblErr(0) the product
            ' result; both start at "-1" (pass) and drop to "0" on failure.
            strTmpFldLblVal(0) = "-1"
            strTmpFldLblErr(0) = "-1"
            ' Fills arrData and ds using the screen schema; every later read assumes ds.Tables(0)
            ' has at least one row, otherwise the exception is rethrown to the caller.
            objxml.FuncGetXMLString(strxml, arrData, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(arrData, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrData, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(arrData, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrData, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(arrData, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(arrData, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(arrData, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(arrData, "evBrID")
            struniqueid = String.Concat(strcrtdby, strMnuID, strDatetime)


            StrtblNm = "INT_tAcctMst"
            StrBrID = ds.Tables(0).Rows(0)("BrID")
            ObjComm = New DAL_SAMCommon
            ' A False branch check marks failure and appends V012 but does not stop the product or
            ' account checks, so several messages can come back together.
            bIsValidBrID = ObjComm.FnIsValidBrId(struniqueid, StrBrID, strOprBrID, strMnuID)
            Select Case bIsValidBrID
                Case True
                Case Else
                    strTmpFldLblVal(0) = "0"
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"), "")
            End Select
            Dim PrdId As String
            Dim Prdname As String
            PrdId = ds.Tables(0).Rows(0)("PrdID")
            ' An empty product name from the lookup means the product is unknown; that failure
            ' also skips the account-ID lookup below.
            Prdname = objdal1.FnChkProductID(struniqueid, PrdId)
            If (Prdname = "") Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                strTmpFldLblErr(0) = "0"
            End If
            ' The account lookup runs only when the product was found; otherwise the account flag
            ' is forced to "0" so the product failure reaches the final result.
            If strTmpFldLblErr(0) = "-1" Then
                colParam = New Collection
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                strFldLblVal = objdal.FuncCheckAcctID(struniqueid, colParam)
                ' The outcome depends on the lookup flag and the operation tag. "-1" on a new
                ' ("N") operation appends V023, naming the AcctID caption, and fails. "0" on any
                ' other operation appends V015 and stays "0". Every other pair, such as "0" with
                ' "N", is forced to pass.
                If strFldLblVal(0) = "-1" And strOPRTN = "N" Then
                    Dim strTmpFldNm As String
                    Dim strTmpMsg As String
                    Dim StrTmpParam As String
                    Dim strTmpres As String
                    strTmpFldNm = "AcctID"
                    StrTmpParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, Nothing, strTmpFldNm)
                    strTmpMsg = objttdev.FNReadResource("V023", strLang, "MSG")
                    strTmpres = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrTmpParam, strTmpMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strTmpres, "")
                    strFldLblVal(0) = "0"
                ElseIf strFldLblVal(0) = "0" And strOPRTN <> "N" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                Else
                    strFldLblVal(0) = "-1"
                End If
            Else
                strFldLblVal(0) = "0"
            End If
            ' Either flag at "0" gives "0". Example: a valid branch with an unknown product leaves
            ' strFldLblVal(0) at "0" from the Else above, so the result is "0".
            If (strFldLblVal(0) = "0" Or strTmpFldLblVal(0) = "0") Then
                strTmpFldLblVal(0) = "0"
            Else
                strTmpFldLblVal(0) = "-1"
            End If
            ' Index 1 carries the XML rebuilt from the parsed data together with every message
            ' appended so far.
            strTmpFldLblVal(1) = objxml.FuncSetXMLString(arrData, ds, strerrmsg)
            Return strTmpFldLblVal
        Catch e As Exception

            Throw
        End Try
    End Function
    'Record validation
    Public Function FnRecordValidation(ByVal strxml As Object) As String()
        ' Fails with "0" in index 0 if the ledger head does not match, the account was opened
        ' after the business date, or, for operation "GC", the account-ID check fails; otherwise
        ' it returns "-1".
        Dim arrData() As Collection
        Dim GlHeadCode As String
        Dim strHeadCode As String
        Dim dtacctopendt As Date
        Dim dtbusdat As Date
        Dim PrdId As String
        Dim strTmpVals(2) As String
        Dim strTmpFldNm As String
        Dim strTmpMsg As String
        Dim StrTmpParam As String       'message param
        Dim strtmpres As String
        Try
            Dim ds As New DataSet
            Dim strFldLblErr(2) As String
            objxml.FuncGetXMLString(strxml, arrData, ds, strerrmsg, _ScrXmlSchema)
            strFldLblErr(0) = "-1"
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(arrData, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(arrData, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(arrData, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(arrData, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(arrData, "evUsrBrwLang")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(arrData, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(arrData, "evDateTime")
            struniqueid = String.Concat(strcrtdby, strMnuID, strDatetime)
            StrtblNm = "INT_tAcctMst"

            'Validating that the product and its ledger head exist
            PrdId = ds.Tables(0).Rows(0)("PrdID")
            strHeadCode = ds.Tables(0).Rows(0)("GLHeadId")

            ' A lookup result of "0" or an empty string means the ledger head is not valid for the
            ' product and appends V011.
            GlHeadCode = objdal1.FnChkHeadCode(struniqueid, PrdId, strHeadCode)


            If GlHeadCode = "0" Or GlHeadCode = "" Then
                strFldLblErr(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"), "")
            End If


            'Checking account open date against business date
            dtacctopendt = Convert.ToDateTime(ds.Tables(StrtblNm).Rows(0)("AcctOpenDt"), Cinfo)
            dtbusdat = Convert.ToDateTime(strBusnDt, Cinfo)
            ' DateDiff in days is negative when the open date is later than the business date. An
            ' open date two days after the business date gives -2 and fails with V007; the same
            ' day gives 0 and passes.
            If DateDiff("d", dtacctopendt, dtbusdat) < 0 Then
                strFldLblErr(0) = "0"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The pipe separates a second message parameter from the AcctOpenDt caption before
                ' FnAssgnMsgParam fills V007.
                StrMsgParam += "|Business Date"
                strTmpMsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", strTmpMsg, "")
            End If
            ' The account-ID lookup runs only when no earlier check failed and the operation tag
            ' is "GC"; for any other tag the flag from the checks above is final.
            If strFldLblErr(0) = "-1" And (strOPRTN = "GC") Then
                colParam = New Collection
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                ' The lookup result replaces the whole array. A "-1" from the lookup counts as
                ' failure here: V023 is appended and the flag becomes "0", while any other value
                ' passes.
                strFldLblErr = objdal.FuncCheckAcctID(struniqueid, colParam)

                If strFldLblErr(0) = "-1" Then
                    strTmpFldNm = "AcctID"
                    StrTmpParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, Nothing, strTmpFldNm)
                    strTmpMsg = objttdev.FNReadResource("V023", strLang, "MSG")
                    strtmpres = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrTmpParam, strTmpMsg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strtmpres, "")
                    strFldLblErr(0) = "0"
                Else
                    strFldLblErr(0) = "-1"
                End If
            End If
            If (strFldLblErr(0) = "0") Then
                strTmpVals(0) = "0"
            Else
                strTmpVals(0) = "-1"
            End If

            strTmpVals(1) = objxml.FuncSetXMLString(arrData, ds, strerrmsg)

            Return strTmpVals
        Catch ex As Exception

            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema passed to FuncGetXMLString when parsing the request XML.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Caption XML stored in _XMLSchema and read by FnReadCaption to name fields in messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal Value As String)
            _XMLSchema = Value
        End Set
    End Property
End Class
