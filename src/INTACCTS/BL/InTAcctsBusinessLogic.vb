' Business-layer validation for three screens in the internal-accounts area. Each validation
' function takes a request XML string and unpacks it with clsXMLMessage.FuncGetXMLString into
' context collections and a DataSet. It runs checks that add coded messages (V009, V012, V015,
' V025) to a message string, then returns a three-slot string array: slot 0 is "-1" when no check
' failed and "0" when one did, and slot 1 is the reply XML that FuncSetXMLString builds from the
' same collections, data and messages. BL_CCLEXPREG and BL_CLEAREGPRO have identical members. They
' expand a business XML into branch, product and account header rows and check each row, and
' separately compare a maturity date with the business date. BL_ChngAcctStatus checks one row's
' branch, product and account, and callers set ScrXmlSchema (and ScrXmlCaption for the V025 text)
' before calling.
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTDeveloper.StrManip 'For Resource String
Imports WELNONO.INTACCTS.DAL
Imports WELNONO.DAL_INTACCTS

Namespace INTACCTS.BL
''' <summary>
''' Keeps the parsed request, context collections, message text and result flags in fields, so each
''' call replaces the state the previous call on the same instance left behind; the validation
''' methods reset the flags they use before checking.
''' </summary>
Public Class BL_CCLEXPREG
    ''' <summary>
    ''' Overall result of the current call: it starts at -1 for no failure and is set to 0 by any
    ''' failed check, then copied into StrRet(0).
    ''' </summary>
    Dim IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Upper bound 2 gives three slots: slot 0 is the result flag, slot 1 the reply XML, and slot 2
    ''' is left unset.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    ''' <summary>
    ''' Message text passed to FuncGetXMLString and then grown by FuncAppendMessage for each failed
    ''' check before it goes into the reply XML.
    ''' </summary>
    Private StrErrMsg As String
    ''' <summary>
    ''' Schema text handed to FuncGetXMLString, so ScrXmlSchema must be set before any validation
    ''' call.
    ''' </summary>
    Private XMLSchema As String
    Private XMLCaption As String
    ''' <summary>
    ''' Business XML read from the BOXML column of the first TBLCONTROL row; FnBuildHdrXML expands
    ''' it into header rows.
    ''' </summary>
    Private strBsnsXML As String
    ''' <summary>
    ''' Language for resource message lookups; FnKeyvaldtn and FnChkExists replace it with the
    ''' evUsrBrwLang context value, which then also applies to later calls on the same instance.
    ''' </summary>
    Private strLang As String = "en-US"
    ''' <summary>
    ''' Header rows with BrID, PrdID and AcctID columns; FnKeyFieldValdtion loops over its first
    ''' table.
    ''' </summary>
    Private dsHdrDet As DataSet
    ''' <summary>
    ''' DataSet parsed from the request; FnBuildHdrXML reads TBLCONTROL from it, so it must be
    ''' filled before the header rows are built.
    ''' </summary>
    Private dsDep As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection ' Collection Variable Which will be returned from XML to DS Function as Reference
    Dim inti As Integer

    ''' <summary>
    ''' Helper objects created with the instance: clsXMLMessage parses requests, appends messages
    ''' and builds replies, StrManip reads resource texts and converts XML to a DataSet, and
    ''' clsBusnsOprtnComp builds header details.
    ''' </summary>
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New WELNONO.DAL_INTACCTS.DAL_CLEAREGPRO
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    ''' <summary>
    ''' Backs XMLSchema; FnKeyFieldValdtion and FnRecordValdtion pass the field directly, while
    ''' FnKeyvaldtn and FnChkExists read it through this property.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        'Setting the Screen Schema to OBCLR
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Checks every header row built from the request's business XML: the branch must pass for the
    ''' operating branch and menu (V012), the product must have a name (V009), and the account must
    ''' be found for branch and product (V015). Failures don't stop the loop, so one row can add up
    ''' to three messages. Example: with two rows where only row 2 has an unknown product, the call
    ''' adds one V009 message and slot 0 is "0".
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            ' Only ever moves from -1 to 0, so one failing row marks the whole call as failed.
            IntResult = -1
            ' StrLclRet(0) is a failure flag, set back to "-1" before each header row's product
            ' and account checks, so the V009 and V015 tests below each see only their own check.
            StrLclRet(0) = "-1"
            'Retriving values from the XML to Collection and DS
            dsDep = New DataSet
            ' Fills ColnEntVar and dsDep from the request; the menu id and TBLCONTROL values below
            ' are read from them, so this call has to come first.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' Only the first TBLCONTROL row is read; a request without that table or row raises an
            ' exception, which the Catch passes on.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")

            'Building Header Table XML
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' With no header rows the loop body never runs, so slot 0 stays "-1".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                ' This local objDAL, not the field of the same name, performs the branch check for
                ' the row.
                Dim objDAL As New DAL_SAMCommon

                ' True when the row's branch passes for this operating branch and menu; False adds
                ' a V012 message.
                Dim bolRslt As Boolean = objDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If bolRslt = True Then

                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then ' Checking Product is Present or Not
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then ' Checking Account is Present or Not
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If

            Next
            ' The Integer is turned into text here, so callers see the strings "-1" or "0".
            StrRet(0) = IntResult  ' Either -1 or 0
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg) 'To Send Messages and Errors in XML Format
            Return StrRet
        Catch eAppExp As Exception
            ' Exceptions from parsing, lookups or missing columns are rethrown unchanged, so the
            ' caller gets no partial result.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the request and reads the menu, user, date and language context values. Of these
    ''' values, only strLang outlives the call, and the method runs no data check. It returns slot 0
    ''' "-1" and the parsed request echoed back as reply XML.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            ' These locals hide the fields of the same names, so this method doesn't touch the
            ' class's ColnEntVar, StrRet or StrLclRet.
            Dim ColnEntVar() As Collection
            Dim dtXml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ObjXml As New FRW.TTXMLMessage.clsXMLMessage
            ' Reads the schema through ScrXmlSchema, so the property must be set before the call.
            ObjXml.FuncGetXMLString(strxml, ColnEntVar, dtXml, StrErrMsg, ScrXmlSchema)
            Dim strMnuID, strUsrID, strLogDt, strDateTime As String
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' StrRet is created new above and nothing sets slot 0 before this test, so the Else
            ' branch gives "-1".
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            StrRet(1) = ObjXml.FuncSetXMLString(ColnEntVar, dtXml, StrErrMsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the request and reads context values like FnKeyvaldtn. It then returns StrLclRet,
    ''' whose slot 0 copies the result flag in the local StrRet and whose slot 1 holds the reply
    ''' XML.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dtXml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ObjXml As New FRW.TTXMLMessage.clsXMLMessage
            Dim strMnuID As String
            ObjXml.FuncGetXMLString(strxml, ColnEntVar, dtXml, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim strUsrID As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            Dim strLogDt As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            Dim strDateTime As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg
                StrRet(1) = ObjXml.FuncSetXMLString(ColnEntVar, dtXml, StrErrMsg)
            End If

            ' No earlier step on this path sets StrRet(0), so StrLclRet(0) ends as "-1".
            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            StrLclRet(1) = ObjXml.FuncSetXMLString(ColnEntVar, dtXml, StrErrMsg)
            Return StrLclRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Record-level check: when the request has no menu id, a non-empty maturity date (MatDt) in
    ''' the first row of the first table fails if it falls before the business date (evBusnsDt). It
    ''' adds no message text of its own, so a failure shows only as "0" in slot 0.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            ' Both flags are reset because they are fields and still hold values from any earlier
            ' call on the instance.
            IntResult = -1
            StrLclRet(0) = "-1"
            'Retrieving the Values from XML to Collection and DS
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            'Collecting the additional Information into Variable
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' Only requests with an empty menu id get the maturity check; any non-empty menu id
            ' leaves slot 0 at "-1".
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The business date carries no time, so a maturity date on it passes and only
                    ' earlier dates fail. For example, with the business date the 10th, the 9th
                    ' fails and the 10th passes. The text is parsed with the current culture.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf strMnuID = "DM14" Then
            End If
            StrRet(0) = CStr(IntResult) '-1 For No Errors	  0 for Errors
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch expn As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Hands the business XML and the column list "BrID,PrdID,AcctID" to FnGenHdrDetails, with
    ''' empty strings for its remaining arguments, and converts the returned XML into a DataSet with
    ''' FnXMLToDS.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim intHdrCnt As Integer
            Dim strBsnsHdrChar As String = "BrID,PrdID,AcctID"
            ' Reads the first TBLCONTROL row of dsDep, so dsDep must be filled before this method
            ' is called.
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt") ' Number of Header Tables
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strBsnsHdrChar, strOprBrID, "", "", ""), "")
        Catch expn As Exception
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

''' <summary>
''' Validates the key fields of an account status change request, working on one record: the first
''' row of the first table in the request.
''' </summary>
Public Class BL_ChngAcctStatus
    Dim dsOM As DataSet
    Private ColnEntVar() As Collection ' Collection Variable Which will be returned from XML to DS Function as Reference
    Dim colParam As Collection
    Dim strLang As String = "en-US"
    Dim XMLSchema As String
    Dim StrErrMsg As String
    Dim strBusnDt As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim strUnqID As String
    Dim strLogDtTime As String
    Dim strUsrID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strOprBrID As String
    Dim strLogDt As String
    Dim strOPRTN As String
    Dim XMLCaption As String

    Dim StrtblNm As String
    ''' <summary>
    ''' Data access for account status changes; here it looks up the product.
    ''' </summary>
    Private objDAL As New WELNONO.INTACCTS.DAL.DAL_ChngAcctStatus
    ''' <summary>
    ''' Runs the account number check through FuncCheckAcctID.
    ''' </summary>
    Private objBusVldn As New clsDALBusnValidation
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsDALBusnValidation
    Private objTTDepr As New FRW.TTDeveloper.StrManip
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private Cinfo As New System.Globalization.CultureInfo("hi-IN", True)

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            Return XMLCaption
        End Get
        Set(ByVal Value As String)
            XMLCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Key-field check before an account status change: branch access (V012), product existence
    ''' (V009) and the account number (V025). Slot 0 of the result becomes "0" when any of them
    ''' fails; slot 1 is the reply XML.
    ''' </summary>
    Public Function FnKeyFiledValdtion(ByVal strxml As String, ByVal strUnqID As String) As String()
        ' Each check writes slot 0 directly, so a later check can't clear an earlier failure, and
        ' all three checks run even after one fails.
        Try
            ' These locals hide the fields of the same names, so this call's results live only in
            ' the returned array.
            Dim ColnEntVar() As Collection
            Dim dsXML As New DataSet
            Dim StrInputCaptions(2) As String
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            StrRet(0) = "-1"
            StrLclRet(0) = "-1"
            'Retrieving the Values from XML to Collection and DS
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsXML, StrErrMsg, XMLSchema)
            'Collecting the additional Information into Variable
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The operating branch comes from the evBrID context value, while the branch being
            ' checked comes from the data row.
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrID")

            StrtblNm = "INT_tAcctMst"

            ' Only the first row of the first table is checked; a request with no rows throws, and
            ' the Catch passes the exception on.
            Dim strBrId As String = dsXML.Tables(0).Rows(0)("BrID")
            Dim objSAMDAL As New DAL_SAMCommon
            Dim bolRslt As Boolean = objSAMDAL.FnIsValidBrId(strUnqID, strBrId, strOprBrID, strMnuID)
            If bolRslt = True Then

            Else
                StrRet(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTTDepr.FNReadResource("V012", strLang, "MSG"), "")
            End If

            'Check Product Available
            Dim strPrdID As String = dsXML.Tables(0).Rows(0)("PrdID")
            ' An empty lookup result means the product wasn't found.
            If objDAL.FnChkProductID(strUnqID, strPrdID) = "" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTTDepr.FNReadResource("V009", strLang, "MSG"), "")
                StrRet(0) = "0"
            End If
            ' Parameters are added without keys, in the order branch, product, account.
            colParam = New Collection
            colParam.Add(dsXML.Tables(0).Rows(0)("BrID"))
            colParam.Add(dsXML.Tables(0).Rows(0)("PrdID"))
            colParam.Add(dsXML.Tables(0).Rows(0)("AcctID"))
            ' StrLclRet is replaced by the array FuncCheckAcctID returns; a "0" in its slot 0
            ' marks a failed account check.
            StrLclRet = objBusVldn.FuncCheckAcctID(strUnqID, colParam) ' Account Number Check Condition
            Dim StrInputCaption, StrMstCaption, StrValsTocaption, StrLclTblNm As String
            If StrLclRet(0) = "0" Then
                StrInputCaption = "AcctID"
                ' Reads the AcctID caption from the screen caption XML and combines it with the
                ' V025 resource text through FnAssgnMsgParam; the result is the message appended
                ' below.
                StrMstCaption = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(XMLCaption, StrLclTblNm, StrInputCaption)
                StrValsTocaption = objTTDepr.FNReadResource("V025", strLang, "MSG")
                Dim StrAry As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMstCaption, StrValsTocaption)
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V025", "VALIDATION", StrAry, "")
                StrRet(0) = "0"
            End If
            ' Slot 1 carries the parsed request with all gathered messages, whether or not a check
            ' failed.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsXML, StrErrMsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
End Class

''' <summary>
''' Same fields, helper objects and checks as BL_CCLEXPREG, member for member, so a rule changed in
''' one class has to be changed in the other as well.
''' </summary>
Public Class BL_CLEAREGPRO
    Dim IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private XMLCaption As String
    Private strBsnsXML As String
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet
    Private dsDep As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection ' Collection Variable Which will be returned from XML to DS Function as Reference
    Dim inti As Integer

    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New WELNONO.DAL_INTACCTS.DAL_CLEAREGPRO
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Public Property ScrXmlSchema() As String
        'Setting the Screen Schema to OBCLR
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' For each header row, runs the branch (V012), product (V009) and account (V015) checks. Any
    ''' failure sets IntResult to 0 for the whole call, and the loop still goes on over the
    ''' remaining rows.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            'Retriving values from the XML to Collection and DS
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")

            'Building Header Table XML
            dsHdrDet = New DataSet
            ' dsDep is already filled at this point, which FnBuildHdrXML needs for its TBLCONTROL
            ' read.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' The row index inti is a field, so after the call it keeps the last index used.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim objDAL As New DAL_SAMCommon

                Dim bolRslt As Boolean = objDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If bolRslt = True Then

                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                ' Reset before the product check so that only this row's product lookup can
                ' trigger V009.
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then ' Checking Product is Present or Not
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                ' Reset again so the account check starts clean whatever the product check found.
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then ' Checking Account is Present or Not
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If

            Next
            StrRet(0) = IntResult  ' Either -1 or 0
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg) 'To Send Messages and Errors in XML Format
            Return StrRet
        Catch eAppExp As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads context values into locals and sets strLang for later message lookups. It returns slot
    ''' 0 "-1" and the parsed request as reply XML.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dtXml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ObjXml As New FRW.TTXMLMessage.clsXMLMessage
            ObjXml.FuncGetXMLString(strxml, ColnEntVar, dtXml, StrErrMsg, ScrXmlSchema)
            Dim strMnuID, strUsrID, strLogDt, strDateTime As String
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If

            StrRet(1) = ObjXml.FuncSetXMLString(ColnEntVar, dtXml, StrErrMsg)
            Return StrRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the local StrLclRet rather than the StrRet built above; its slot 1 holds the reply
    ''' XML.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dtXml As New DataSet
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ObjXml As New FRW.TTXMLMessage.clsXMLMessage
            Dim strMnuID As String
            ObjXml.FuncGetXMLString(strxml, ColnEntVar, dtXml, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim strUsrID As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            Dim strLogDt As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            Dim strDateTime As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg
                StrRet(1) = ObjXml.FuncSetXMLString(ColnEntVar, dtXml, StrErrMsg)
            End If

            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If

            StrLclRet(1) = ObjXml.FuncSetXMLString(ColnEntVar, dtXml, StrErrMsg)
            Return StrLclRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fails only requests without a menu id whose maturity date is earlier than the business date;
    ''' no message is appended for that failure.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            'Retrieving the Values from XML to Collection and DS
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            'Collecting the additional Information into Variable
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' Both values go through Convert.ToDateTime with the current culture; text
                    ' that doesn't parse throws, and the Catch rethrows it.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf strMnuID = "DM14" Then
            End If
            StrRet(0) = CStr(IntResult) '-1 For No Errors	  0 for Errors
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch expn As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the header rows for the key-field loop from the business XML and the column list;
    ''' dsDep must already hold the TBLCONTROL table.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim intHdrCnt As Integer
            Dim strBsnsHdrChar As String = "BrID,PrdID,AcctID"
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt") ' Number of Header Tables
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strBsnsHdrChar, strOprBrID, "", "", ""), "")
        Catch expn As Exception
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
