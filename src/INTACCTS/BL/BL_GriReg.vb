' Validates records submitted as XML messages. Each call parses its XML with the schema in
' ScrXmlSchema into a dataset and an entity collection, then reads values such as the menu ID or
' language. It returns a string array: element 0 is "0" when a check failed and "-1" otherwise,
' and element 1 is the reply XML built from the parsed data and StrErrMsg. FnKeyFieldValdtion
' checks every header row from FnBuildHdrXML for branch access, product and account, and
' FnRecordValdtion compares a maturity date with the business date. FnKeyvaldtn and FnChkExists
' overwrite strLang, which later calls use for message text.
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW
Imports System.Data
Imports System.Data.OleDb
Imports System

Namespace INTACCTS.BL
Public Class BL_GriReg
    ''' <summary>
    ''' StrErrMsg and strLang are shared by all methods of the instance. A language read by
    ''' FnKeyvaldtn or FnChkExists therefore decides the resource language of messages appended by
    ''' later calls on the same object.
    ''' </summary>
    Dim IntResult As Integer, strMnuID As String, strOPRTN As String, strBusnDt As String, StrRet(2) As String, StrLclRet(2) As String, StrErrMsg As String, XMLSchema, strBsnsXML As String, strLang As String = "en-US"

    Dim dsHdrDet As DataSet, dsDep As DataSet, colParam As Collection, ColnEntVar() As Collection, inti As Integer
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage, objBSyGen As New clsWELNONOGEN, objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip, objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_INTACCTS.DAL_GriReg
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim XMLCaption As String

    ''' <summary>
    ''' FnKeyvaldtn and FnChkExists read the schema through this property and the other methods
    ''' through the field, so all of them parse with the same value.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            ' Row 0 of TBLCONTROL must carry BOXML, the business XML the header rows are expanded
            ' from; without it the call throws.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

            'Build the Header XML
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID) 'BrID,PrdID,AcctID
            ' Every row runs all three checks with no early exit, and each failure adds its own
            ' message. Example: two rows, the second with an unknown account: row one passes, row
            ' two appends V015, and element 0 is "0".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim PObjDAL As New DAL_SAMCommon
                ' Besides the row's branch, the branch check is given the operating branch and the
                ' menu ID. A fresh DAL object is created per row.
                Dim bRet = PObjDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
                If bRet = True Then
                Else
                    IntResult = 0 : StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                ' Resetting the flag lets the product and account checks each decide from their
                ' own lookup. IntResult is not reset, so one failure in any row makes the whole
                ' call return "0".
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the message into local variables and copies evUsrBrwLang into the shared strLang. Its
    ''' StrRet is a local array that hides the field and is never filled, so the test below is
    ''' false: element 0 comes back "-1", with the reply XML in element 1.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim Ds As New DataSet, colmn() As Collection, ReturnCount As Integer, objXMLMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim strMenuid As String, struserid As String, ludate As String, ts As String, LclRet(2) As String, StrRet(2) As String, Resp As String
        Dim strAccID As String
        Try
            objXMLMsg = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            objXMLMsg.FuncGetXMLString(strxml, colmn, Ds, StrErrMsg, ScrXmlSchema)
            strMenuid = objWELNONOGEN.FnRtnEntColValue(colmn, "evMnuId")
            struserid = objWELNONOGEN.FnRtnEntColValue(colmn, "evUsrId")
            ludate = objWELNONOGEN.FnRtnEntColValue(colmn, "evLogDt")
            ts = objWELNONOGEN.FnRtnEntColValue(colmn, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colmn, "evUsrBrwLang")
            If StrRet(0) = "0" Then LclRet(0) = "0" Else LclRet(0) = "-1"
            LclRet(1) = objXMLMsg.FuncSetXMLString(colmn, Ds, StrErrMsg)
            Return LclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses into its own dataset and entity collection, as FnKeyvaldtn does. The local StrRet is
    ''' created with empty elements, so the block below is not entered and element 0 is "-1";
    ''' element 1 is the reply XML built from the parsed data.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim dsGlvar As New DataSet, colmn() As Collection, Response As String, objXMLMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim strMenuid As String, struserid As String, ludate As String, ts As String, LclRet() As String, StrRet(2) As String
        Try
            dsGlvar = New DataSet
            LclRet = New String(2) {}
            StrRet = New String(2) {}
            objXMLMsg = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            objXMLMsg.FuncGetXMLString(strxml, colmn, dsGlvar, StrErrMsg, ScrXmlSchema)
            strMenuid = objWELNONOGEN.FnRtnEntColValue(colmn, "evMnuId")
            struserid = objWELNONOGEN.FnRtnEntColValue(colmn, "evUsrId")
            ludate = objWELNONOGEN.FnRtnEntColValue(colmn, "evLogDt")
            ts = objWELNONOGEN.FnRtnEntColValue(colmn, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colmn, "evUsrBrwLang")

            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg

                StrRet(1) = objXMLMsg.FuncSetXMLString(colmn, dsGlvar, StrErrMsg)
            End If
            If StrRet(0) = "0" Then LclRet(0) = "0" Else LclRet(0) = "-1"
            LclRet(1) = objXMLMsg.FuncSetXMLString(colmn, dsGlvar, StrErrMsg)
            Return LclRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Without a menu ID, a maturity date before the business date fails the check. A maturity
    ''' date on it passes, because the comparison is strict. A blank MatDt skips the check.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' With any menu ID, including DM14, no check runs and element 0 stays "-1".
            If strMnuID = "" Then
                ' Only the first row of table 0 is read. An empty table or a missing MatDt column
                ' makes this line throw.
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    ' Convert.ToDateTime throws on text it cannot parse. The comparison uses the
                    ' business date.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then StrLclRet(0) = "0"
                End If
                ' A failing date adds no message to StrErrMsg; only element 0 signals it.
                If StrLclRet(0) = "0" Then IntResult = 0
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
    ''' Depends on dsDep having been loaded by the caller's parse, since it reads HdrCnt from
    ''' TBLCONTROL row 0. FnGenHdrDetails pulls BrID, PrdID and AcctID out of the business XML, and
    ''' the result becomes the DataSet the loop walks.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strhdrcols As String, intCount As Integer
            strhdrcols = "BrID,PrdID,AcctID"
            intCount = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strhdrcols, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stores caption text set by the caller and returns it as set.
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
