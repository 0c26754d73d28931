' Validates records that a screen layer posts as XML, and answers with a pass/fail flag plus the
' same XML carrying any validation messages. Each public method parses the incoming XML into
' entity-variable collections and a DataSet, runs its checks, and rebuilds the XML with
' FuncSetXMLString. FnKeyFieldValdtion expands the business XML into header rows through
' FnBuildHdrXML and checks branch, product and account on every row. The parsed data, messages,
' result flag and return array are held in instance fields, so each call overwrites the previous
' one. ScrXmlSchema is the schema passed to every parse.
Imports WELNONOFRW
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_INTACCTS
Imports System.Collections.ObjectModel
Namespace INTACCTS.BL
Public Class ClsBL_PanelLawyer 'Function,validation class
    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Returned by FnKeyFieldValdtion and FnRecordValdtion. Slot 0 holds "-1" for pass or "0" for
    ''' fail, and slot 1 holds the rebuilt XML. The same array object is returned each time, so a
    ''' later call replaces what an earlier caller still holds.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    ''' <summary>
    ''' Collects validation messages through FuncAppendMessage during a call, is handed to each
    ''' parse, and is written back into the output XML.
    ''' </summary>
    Private StrErrMsg As String
    Private XMLSchema As String
    Private strBsnsXML As String
    ''' <summary>
    ''' Starts as "en-US" and is replaced only by FnKeyvaldtn and FnChkExists, from evUsrBrwLang.
    ''' FnKeyFieldValdtion reads message text in whatever language this holds, so it follows the
    ''' last of those calls on this instance.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet
    Private dsDep As DataSet
    Private colParam As Collection
    ''' <summary>
    ''' Entity variables filled by the parse and read back through FnRtnEntColValue. FnKeyvaldtn and
    ''' FnChkExists use their own local array instead.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private inti As Integer
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New DAL_INTACCTS.DAL_PanelValuers
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private strXmlCaption As String

    'Generating XML Schema  
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            ' -1 means pass. Any failing check on any row sets it to 0, and nothing sets it back
            ' within the call, so one bad row fails the whole request while the loop still
            ' collects messages for every row.
            IntResult = -1
            ' The flag is set back to "-1" before each header row's product check and its account
            ' check, so the V009 and V015 tests each see only their own check on that row.
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The control table's BOXML column carries the business XML that FnBuildHdrXML
            ' expands. A missing TBLCONTROL table or row throws here.
            strBsnsXML = CStr(dsDep.Tables("TBLCONTROL").Rows(0)("BOXML"))
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' Example: with two header rows where only the second has an unknown product, slot 0
            ' is "0" with one V009 message. With zero rows nothing is checked and slot 0 stays
            ' "-1".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim _objDAL As New DAL_SAMCommon
                ' Checks the row's BrID against the operating branch and the menu id read above.
                Dim blValidBrnch As Boolean = _objDAL.FnIsValidBrId(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("BrID")), strOprBrID, strMnuID)
                If blValidBrnch Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    ' A branch failure counts only through IntResult and the V012 message, so it
                    ' does not also raise V009.
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                ' An empty product name from the lookup is taken as an unknown PrdID.
                If objBLVldn.Fn_sSelProductName(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("PrdID"))) = "" Then
                    StrLclRet(0) = "0"
                End If

                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If


                StrLclRet(0) = "-1"
                'start 
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("BrID")), CStr(dsHdrDet.Tables(0).Rows(inti)("PrdID")), CStr(dsHdrDet.Tables(0).Rows(inti)("AcctID"))) = "" Then
                    StrLclRet(0) = "0"
                End If

                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If


                'end 

             
            Next
            ' Integer-to-String conversion stores "-1" or "0" here.
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Parses the request into local collections, sets strLang from evUsrBrwLang, and returns the
    ''' XML rebuilt from the parsed data and StrErrMsg.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim intRes As Integer
            Dim ds As New DataSet
            Dim ColnEntVar() As Collection
            Dim strErr As String
            Dim strRetVal(2) As String
            Dim XMLMsg As New FRW.TTXMLMessage.clsXMLMessage
            XMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, StrErrMsg, ScrXmlSchema)
            Dim mnuid As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim userid As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            Dim loghdt As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            Dim datetime As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' strRetVal starts with empty slots, so the test is false and slot 0 becomes "-1".
            If strRetVal(0) = "0" Then strRetVal(0) = "0" Else strRetVal(0) = "-1"
            strRetVal(1) = XMLMsg.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            Return strRetVal
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Parses into locals and updates strLang the same way as FnKeyvaldtn. No check here appends a
    ''' message, so the output carries only what StrErrMsg holds after the parse.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim intOutIsExists As Integer
            Dim ColnEntVar() As Collection
            Dim dsData As New DataSet
            Dim strRetVal(2) As String
            Dim strLclMnuId, struserid, strlogdt, strdatetime As String
            Dim StrRet_EA(3), StrRet_sh(3) As String
            Dim XMLMsg As New FRW.TTXMLMessage.clsXMLMessage
            XMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsData, StrErrMsg, ScrXmlSchema)
            strLclMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            struserid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strlogdt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strdatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Slot 0 is still empty at this point, so this block does not run and the next test
            ' sets "-1".
            If strRetVal(0) = "0" Then
                strRetVal(0) = "0"
                strRetVal(1) = StrErrMsg
                strRetVal(1) = XMLMsg.FuncSetXMLString(ColnEntVar, dsData, StrErrMsg)
            End If
            If strRetVal(0) = "0" Then
                strRetVal(0) = "0"
            Else
                strRetVal(0) = "-1"
            End If


            strRetVal(1) = XMLMsg.FuncSetXMLString(ColnEntVar, dsData, StrErrMsg)
            Return strRetVal
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Record checks. With no menu id, a maturity date earlier than the business date fails the
    ''' record, and no message is appended for it.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            ' A fresh DataSet each call, so rows from an earlier request are not read.
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' Only requests with no menu id run the maturity-date test.
            If strMnuID = "" Then
                ' Only the first row of the first table is checked. A blank MatDt skips the test
                ' and the record passes.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' Compares with the evBusnsDt read above. Text that does not parse as a date in
                    ' the current culture throws. Example: a MatDt one day before the business
                    ' date gives slot 0 "0".
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"

                    End If
                End If
                If (StrLclRet(0) = "0") Then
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
    ''' <summary>
    ''' Turns the business XML into a DataSet of header rows keyed by BrID, PrdID and AcctID, the
    ''' three columns FnKeyFieldValdtion reads from Tables(0). It reads dsDep, so it works only
    ''' after FnKeyFieldValdtion has parsed the request.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strHdrDtls As String
            Dim inthdcount As Integer
            Dim strKeyFieldlst As String = "BrID,PrdID,AcctID"
            inthdcount = CInt(dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt"))
            strHdrDtls = objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strKeyFieldlst, strOprBrID, "", "", "")
            ' FnGenHdrDetails returns XML text, and FnXMLToDS loads it into the DataSet handed
            ' back to the caller.
            FnBuildHdrXML = objTDll.FnXMLToDS(strHdrDtls, "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return strXmlCaption
        End Get
        Set(ByVal Value As String)
            strXmlCaption = Value
        End Set
    End Property
End Class
End Namespace
