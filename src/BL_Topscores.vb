''' <summary>
''' Validates an account master submission in two stages, key fields and then the full record. Each
''' public method parses the request XML into entity-variable collections and a DataSet, reads
''' session values such as user, menu, language, operation tag and business date from them, and runs
''' lookups through the data-access objects. Failed checks append localized messages to strerrmsg.
''' Each method returns a string array whose element 0 is "-1" for pass or "0" for fail and whose
''' element 1 is the XML rebuilt with those messages. ScrXmlSchema must be set before either call
''' because it is handed to the XML parser, and parsed values are kept in instance fields that each
''' call overwrites.
''' </summary>
Public Class BL_Topscores
    ''' <summary>
    ''' Holds the key values BrID, PrdID and AcctID, in that order, for FuncCheckAcctID. It is
    ''' rebuilt before each account check.
    ''' </summary>
    Dim colParam As Collection
    ''' <summary>
    ''' Holds the validation messages built up during a call. It is passed to FuncGetXMLString,
    ''' grown by FuncAppendMessage, and written back into the output XML.
    ''' </summary>
    Dim strerrmsg As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _XMLSchema, not _ScrXmlSchema. The methods pass this value to FnReadCaption to
    ''' fetch field captions for message parameters.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
    Dim strscreen, strcrtdby, strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid, stracctid As String
    Dim strMnuID, strOprBrID, strLang, strBusnDt, strOPRTN As String
    Dim strDatetime As String
    Dim strReadMsg As String
    Dim StrMsg, StrMsgParam, Strappend As String
    Dim StrtblNm, StrFldNm As String
    Dim ObjWELNONO As DAL_WELNONO.clsWELNONO = New DAL_WELNONO.clsWELNONO
    Dim objxml As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objdal As clsDALBusnValidation = New clsDALBusnValidation
    Dim objdal1 As DALINTAcctMaster = New DALINTAcctMaster
    Dim objWELNONOGEN As WELNONO.WELNONOGEN.clsWELNONOGEN = New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' The hi-IN culture is used only to parse the account open date and the business date in
    ''' FnRecordValidation, so both strings are read in that culture's date format.
    ''' </summary>
    Dim Cinfo As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As WELNONOFRW.FRW.TTDeveloper.StrManip = New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Runs three checks on row 0 of the first table: the branch must be allowed for the operator's
    ''' branch (V012), the product must exist (V009), and the account's existence must match the
    ''' operation tag (V023 or V015).
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim dsKeyFlds As DataSet
        Dim intLP As Integer
        Dim daISValidBrID As DAL_SAMCommon
        Dim isValidBrID As Boolean
        Dim consBrId As String
        Dim strBsnThrData As String() = New String(2) {}
        Dim strProductName As String
        Dim strPrdValid As String() = New String(2) {}
        Dim strRetVal As String()
        Try
            dsKeyFlds = New DataSet
            strRetVal = New String(2) {}
            strPrdValid = New String(2) {}
            strBsnThrData = New String(2) {}
            ' Status flags use "-1" for pass and "0" for fail; a refused branch marks strRetVal.
            strBsnThrData(0) = "-1"
            strPrdValid(0) = "-1"
            ' ColnEntVar and dsKeyFlds are read afterwards as filled by this call, so every later
            ' lookup depends on it.
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsKeyFlds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrID")
            ' The request identifier is user, menu and timestamp joined with no separator; for
            ' example "U1", "M5" and "T" give "U1M5T". It is passed to every data-access call.
            struniqueid = strcrtdby & strMnuID & strDatetime
            StrtblNm = "INT_tAcctMst"
            ' Only the first row is validated. An empty table throws here, and the Catch rethrows
            ' it unchanged.
            consBrId = dsKeyFlds.Tables(0).Rows(0).Item("BrID")
            daISValidBrID = New DAL_SAMCommon
            isValidBrID = daISValidBrID.FnIsValidBrId(struniqueid, consBrId, strOprBrID, strMnuID)
            If isValidBrID = True Then
            Else
                strRetVal(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"))
            End If
            Dim strPrdID As String = dsKeyFlds.Tables(0).Rows(0).Item("PrdID")
            ' An empty product lookup means the product is unknown.
            If objdal1.FnChkProductID(struniqueid, strPrdID) = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang:=strLang, strMsgType:="MSG"))
                strPrdValid(0) = "0"
            End If
            ' The account lookup runs only for a known product. Otherwise the account flag is
            ' forced to "0" below.
            If strPrdValid(0) = "-1" Then
                colParam = New Collection()
                colParam.Add(dsKeyFlds.Tables(0).Rows(0).Item("BrID"))
                colParam.Add(dsKeyFlds.Tables(0).Rows(0).Item("PrdID"))
                colParam.Add(dsKeyFlds.Tables(0).Rows(0).Item("AcctID"))
                strBsnThrData = objdal.FuncCheckAcctID(struniqueid, colParam)
                ' Tag "N" with "-1" from FuncCheckAcctID is reported as V023, and the flag is
                ' turned to "0". Any other tag with "0" is reported as V015, and the flag stays
                ' "0". The remaining two combinations pass.
                If strBsnThrData(0) = "-1" And strOPRTN = "N" Then
                    Dim Caption As String
                    Dim Message As String
                    Dim Param As String
                    Caption = "AcctID"
                    ' Passing Nothing as the table name reads the AcctID caption. FnAssgnMsgParam
                    ' then puts that caption into the V023 text.
                    Param = objxml.FnReadCaption(_XMLSchema, Nothing, Caption)
                    Message = objttdev.FNReadResource("V023", strLang:=strLang, strMsgType:="MSG")
                    StrMsg = objxml.FnAssgnMsgParam(Param, Message)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsg, "")
                    strBsnThrData(0) = "0"
                ElseIf strBsnThrData(0) = "0" And strOPRTN <> "N" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang:=strLang, strMsgType:="MSG"))
                Else
                    strBsnThrData(0) = "-1"
                End If
            Else
                strBsnThrData(0) = "0"
            End If
            ' Any one failing flag fails the whole call. For example, a refused branch with a
            ' valid product and account still returns "0", because strRetVal(0) was already set to
            ' "0".
            If strBsnThrData(0) = "0" Or strPrdValid(0) = "0" Or strRetVal(0) = "0" Then
                strRetVal(0) = "0"
            Else
                strRetVal(0) = "-1"
            End If
            ' Element 1 carries the parsed XML with the accumulated messages. Element 2 is left
            ' unset.
            strRetVal(1) = objxml.FuncSetXMLString(ColnEntVar, dsKeyFlds, strerrmsg)
            Return strRetVal
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks that the product's GL head code is valid and that the account open date is not after
    ''' the business date. For tag "GC" it also checks the account ID through the same lookup
    ''' FnKeyvaldtn uses.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strxml) As String()
        Dim ColnEntVar() As Collection
        Dim dsKeyFlds As DataSet
        Dim intLP As Integer
        Dim strBsnThrData As String() = New String(2) {}
        Dim strProductName As String
        Dim strVal1 As String
        Dim StrAccountDate As String
        Dim ActDate, BsnDate As Date
        Dim strRetVal As String()
        Try
            dsKeyFlds = New DataSet
            strRetVal = New String(2) {}
            strBsnThrData = New String(2) {}
            strBsnThrData(0) = "-1"
            objxml.FuncGetXMLString(strxml, ColnEntVar, dsKeyFlds, strerrmsg, _ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            struniqueid = strcrtdby & strMnuID & strDatetime
            StrtblNm = "INT_tAcctMst"
            strVal1 = dsKeyFlds.Tables(0).Rows(0).Item("PrdID")
            Dim glid As String
            glid = dsKeyFlds.Tables(0).Rows(0).Item("GLHeadId")
            ' FnChkHeadCode treats both "0" and an empty result as invalid, and either one is
            ' reported as V011.
            strVal1 = objdal1.FnChkHeadCode(struniqueid, strVal1, glid)
            If strVal1 = "0" Or strVal1 = "" Then
                strBsnThrData(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang:=strLang, strMsgType:="MSG"))
            End If
            ' The open date is read from the table named INT_tAcctMst. The other key fields come
            ' from table 0.
            ActDate = Convert.ToDateTime(dsKeyFlds.Tables(StrtblNm).Rows(0).Item("AcctOpenDt"), Cinfo)
            BsnDate = Convert.ToDateTime(strBusnDt, Cinfo)
            ' DateDiff counts whole days from the open date to the business date. An open date of
            ' day 12 against a business date of day 10 gives -2, which fails with V007.
            If DateDiff("d", ActDate, BsnDate) < 0 Then
                strBsnThrData(0) = "0"
                StrMsgParam = objxml.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The pipe separates the two message parameters, the open-date caption and the
                ' literal "Business Date", for FnAssgnMsgParam.
                StrMsgParam += "|Business Date"
                StrMsg = objxml.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang:=strLang, strMsgType:="MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", StrMsg)
            End If
            ' The account lookup runs only when the earlier checks passed and the tag is "GC". A
            ' "-1" result is reported as V023, and any other result passes.
            If strBsnThrData(0) = "-1" And strOPRTN = "GC" Then
                colParam = New Collection()
                colParam.Add(dsKeyFlds.Tables(0).Rows(0).Item("BrID"))
                colParam.Add(dsKeyFlds.Tables(0).Rows(0).Item("PrdID"))
                colParam.Add(dsKeyFlds.Tables(0).Rows(0).Item("AcctID"))
                strBsnThrData = objdal.FuncCheckAcctID(struniqueid, colParam)
                If strBsnThrData(0) = "-1" Then
                    Dim Caption As String
                    Dim Message As String
                    Dim Param As String
                    Caption = "AcctID"
                    Param = objxml.FnReadCaption(_XMLSchema, Nothing, Caption)
                    Message = objttdev.FNReadResource("V023", strLang:=strLang, strMsgType:="MSG")
                    StrMsg = objxml.FnAssgnMsgParam(Param, Message)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsg, "")
                    strBsnThrData(0) = "0"
                Else
                    strBsnThrData(0) = "-1"
                End If
            End If
            ' The final flag comes only from strBsnThrData, which every failed check above sets to
            ' "0".
            If strBsnThrData(0) = "0" Then
                strRetVal(0) = "0"
            Else
                strRetVal(0) = "-1"
            End If
            strRetVal(1) = objxml.FuncSetXMLString(ColnEntVar, dsKeyFlds, strerrmsg)
            Return strRetVal
        Catch
            Throw
        End Try
    End Function
End Class
