' Validates requests for a screen that arrive as an XML envelope, returning a string array with
' "0" (failure) or "-1" (success) in slot 0 and the rebuilt envelope with appended messages in
' slot 1. FnKeyFieldValdtion reads the BOXML business XML, has FnBuildHdrXML turn it into branch,
' product and account rows, and checks each row. FnRecordValdtion compares the maturity date with
' the business date. Parsed data, result flags, message text and language are instance fields, so
' ScrXmlSchema must be set before any call, and a language read by one call stays in effect for
' later calls on the same object.
Imports System
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTCommon
Imports WELNONOFRW.FRW.TTDataDef
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Imports WELNONO.WELNONOTBL
Imports WELNONO.DAL_INTACCTS
Namespace INTACCTS.BL
Public Class BL_LoanAppMaster
    ''' <summary>
    ''' Result of the current call: it begins at -1 and any failed check sets it to 0; nothing in a
    ''' call resets it, so one failing row fails the whole request.
    ''' </summary>
    Dim IntResult As Integer
    Dim strMnuID, strOPRTN, strBusnDt As String
    Dim StrRet(2), StrLclRet(2) As String
    ''' <summary>
    ''' Messages collected across checks; FuncAppendMessage returns the extended text, and
    ''' FuncSetXMLString puts it into the reply.
    ''' </summary>
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim strXmlCaption As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Language for FNReadResource; en-US until FnKeyvaldtn or FnChkExists stores evUsrBrwLang
    ''' here, after which later messages from this instance use that language.
    ''' </summary>
    Dim strLang As String = "en-US"
    ''' <summary>
    ''' dsDep receives the parsed request and dsHdrDet the header rows; each is rebuilt by the calls
    ''' that fill it.
    ''' </summary>
    Dim dsHdrDet, dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim inti As Integer
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_LoanAppMaster
    Dim objWELNONOGEN As New clsWELNONOGEN
    ''' <summary>
    ''' Schema handed to FuncGetXMLString on every parse; callers set it before calling any
    ''' validation method.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs three checks on every header row: branch (V012), product name (V009) and account number
    ''' (V015). Each failure appends its message and sets the result to 0. For example, three rows
    ''' with one bad account give a single V015 message and slot 0 "0". An empty header table skips
    ''' the loop, so slot 0 stays "-1".
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            ' This parse fills the ColnEntVar field and dsDep, which FnBuildHdrXML reads, so it
            ' must run before FnBuildHdrXML.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The parsed data must contain a TBLCONTROL table with a first row holding BOXML.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim objSamComm As New DAL_SAMCommon
                ' FnIsValidBrId is given the row's branch, the operating branch and the menu ID; a
                ' False result adds V012.
                Dim blnBrId As Boolean = objSamComm.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
                If blnBrId Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                ' Cleared before each check so that a failure in one check does not trigger the
                ' next check's message.
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If

                If Not StrLclRet(0) = "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If Not StrLclRet(0) = "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next
            ' The Integer becomes the string "-1" or "0" on assignment.
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            ' A bare Throw rethrows the original exception and keeps its stack trace.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works on local variables that shadow the fields of the same names, so the instance changes
    ''' only in StrErrMsg and strLang; the reply is rebuilt from dsDGL.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsDGL As New DataSet
            Dim intcnt, IntResult As Integer
            Dim objXMLMsg As New clsXMLMessage
            Dim StrOprtn, strUsrId, strLogDt, strLogTime, strMnuId1 As String
            Dim StrRet(2) As String
            Dim strrolechk As String()
            Dim StrLclRet(2) As String
            Dim ColnEntVar() As Collection
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDGL, StrErrMsg, ScrXmlSchema)
            strMnuId1 = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLogTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If StrLclRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDGL, StrErrMsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the envelope as FnKeyvaldtn does, keeping its arrays local, and returns a status in
    ''' slot 0 and the rebuilt envelope in slot 1.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objXMLMsg As New clsXMLMessage
            Dim dsDGL As New DataSet
            Dim strUsrId, strLogDt, strLogTime, strMnuId As String
            Dim intcnt, IntResult As Integer
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            Dim ColnEntVarRole() As Collection
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVarRole, dsDGL, StrErrMsg, ScrXmlSchema)
            strMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVarRole, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVarRole, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVarRole, "evLogDt")
            strLogTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVarRole, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVarRole, "evUsrBrwLang")
            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVarRole, dsDGL, StrErrMsg)
            End If

            If StrRet(0) = "0" Then
                StrLclRet(0) = "0"
            Else
                StrLclRet(0) = "-1"
            End If
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVarRole, dsDGL, StrErrMsg)
            Return StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Tests the maturity date only when evMnuId is empty, and only for the first row of the first
    ''' parsed table; a blank MatDt skips the test, so the result stays -1.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' When MatDt is filled in, evBusnsDt must also be a parsable date, otherwise
            ' Convert.ToDateTime throws to the caller.
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            If strMnuID = "" Then
                'Maturity Date<Business Date
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' Convert.ToDateTime parses with the current culture, so MatDt must be in the
                    ' server's date format. The business date has no time part and the test is
                    ' strict, so the day before it gives 0 and the date itself gives -1.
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
    ''' <summary>
    ''' Asks FnGenHdrDetails for BrID, PrdID and AcctID from the business XML and converts its XML
    ''' reply into a DataSet, whose first table FnKeyFieldValdtion reads by these column names.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim intHdrCnt As Integer
            Dim strHdrFields As String = "BrID,PrdID,AcctID"
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrFields, strOprBrID, "", "", ""), "")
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
