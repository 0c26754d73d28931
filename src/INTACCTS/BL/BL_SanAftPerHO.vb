' Validates request XML for an account screen in the same way as the rephase class, but uses its
' own data-access object. Key-field validation runs branch, product and account checks over each
' header row pulled from the business XML. Record validation compares a maturity date with the
' business date. Two further handlers parse the request, read session values and send it back
' re-serialized. Every method parses with the schema from ScrXmlSchema. Results, flags and the
' parsed request sit in fields that each call resets and overwrites.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Timers

Imports WELNONO.FRW.Bsn.Trf
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDatabase
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_INTACCTS
Imports WELNONO.WELNONOGEN

Namespace INTACCTS.BL
Public Class BL_SanAftPerHO
    ''' <summary>
    ''' Reply code for the running call. It becomes 0 on the first failed check and stays 0 until
    ''' the next call resets it to -1.
    ''' </summary>
    Dim IntResult As Integer
    Dim strMnuID, strOPRTN As String
    Dim strBusnDt As String
    ''' <summary>
    ''' Returned by the validation methods. As a field, each call hands back this same array, so the
    ''' next call changes what an earlier caller holds.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' Element 0 flags whether the current check failed; it is cleared to "-1" before each check.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Message language. It defaults to en-US and is overwritten from evUsrBrwLang by FnKeyvaldtn
    ''' and FnChkExists, which changes the language of later V012, V009 and V015 texts.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsHdrDet As DataSet
    ''' <summary>
    ''' Parsed tables of the current request. FnBuildHdrXML depends on this being filled.
    ''' </summary>
    Dim dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar As Collection()
    Dim inti As Integer

    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_INTACCTS.DAL_SanAftPerHo
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN

#Region "Screen Caption"
    Public Property ScrXmlCaption() As String
        Get
            Dim strCaption As String

        End Get
        Set(ByVal Value As String)

        End Set
    End Property
#End Region

#Region "Screen Schema"
    ''' <summary>
    ''' All validation methods parse with this schema, so it must be set before they are called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property
#End Region

#Region "Key Validation"
    ''' <summary>
    ''' For each header row it checks the branch (V012), the product (V009) and the account (V015),
    ''' and adds a message for each failure. The messages from all rows end up in one reply, with
    ''' code "0" after any failure and "-1" when every check passes or there are no rows.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try

            Dim blnTmp As Boolean
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            ' Reads BOXML from the first TBLCONTROL row; this throws if the table or row is
            ' absent.
            strBsnsXML = CType(dsDep.Tables("TBLCONTROL").Rows(0)("BOXML"), String)

            'To convert the Header details in the XML to  DataSet
            dsHdrDet = New DataSet

            ' Call order matters: dsDep was set just above, and FnBuildHdrXML reads its control
            ' row.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

            For inti = 0 To (dsHdrDet.Tables(0).Rows.Count) - 1
                'Validating BranchID with UserBranchid
                Dim objDALSAMCommon As New DAL_SAMCommon
                ' Checks the branch of each header row against the operating branch and menu.
                ' On failure the V012 message is added.
                blnTmp = objDALSAMCommon.FnIsValidBrId(strUniqueID, CType(dsHdrDet.Tables(0).Rows(inti)("BrID"), String), strOprBrID, strMnuID)
                If blnTmp Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"))
                End If

                ' Cleared here so a branch failure does not also trigger the product message.
                StrLclRet(0) = "-1"
                'Product validation
                If objBLVldn.Fn_sSelProductName(strUniqueID, CType(dsHdrDet.Tables(0).Rows(inti)("PrdID"), String)) = "" Then
                    StrLclRet(0) = "0"
                End If

                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"))
                End If

                StrLclRet(0) = "-1"
                ' An empty lookup result for branch, product and account appends V015. For
                ' example, one row failing only this check gives exactly one message and code "0".
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, CType(dsHdrDet.Tables(0).Rows(inti)("BrID"), String), CType(dsHdrDet.Tables(0).Rows(inti)("PrdID"), String), CType(dsHdrDet.Tables(0).Rows(inti)("AcctID"), String)) = "" Then
                    StrLclRet(0) = "0"
                End If

                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"))
                End If
            Next

            StrRet(0) = CStr(IntResult)
            ' Rebuilds the reply XML from the parsed request plus all appended messages.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Key Events"
    ''' <summary>
    ''' Reads menu, user, log date, time and browser language from the request and returns it
    ''' re-serialized. Only strLang outlives the call.
    ''' </summary>
    Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim ColnEntVar() As Collection
        Dim dsIRGRPDet As New DataSet
        Dim iRowCount, i, j, k, l, m As Integer
        Dim objXMLMsg As New clsXMLMessage
        Dim strMnuID, strLogid, strlogdate, strDateTime, strGrpID, strClntID, strproduct,
                     strbranch, strpid, strbid, strAcctid, strcrcyid,
                     strtxndt, strActionGrpID, strNilIntFlg As String
        Dim strListpid() As String
        Dim strRetvalr(2), strRetValuechk(2) As String
        Dim strListbid() As String
        Dim strListcrcy() As String

        Try
            Dim ds As New DataSet
            Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
            Dim objXMLMSG1 As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            objXMLMSG1.FuncGetXMLString(strxml, ColnEntVar, ds, StrErrMsg, XMLSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strlogdate = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' strRetvalr is freshly created here, so element 0 is Nothing and the code becomes
            ' "-1".
            If strRetvalr(0) = "0" Then
                strRetvalr(0) = "0"
            Else
                strRetvalr(0) = "-1"
            End If
            strRetvalr(1) = objXMLMSG1.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)
            Return strRetvalr

        Catch
            Throw

        End Try

    End Function
#End Region

#Region "To check whether IR Group ID already exists "
    ''' <summary>
    ''' Parses with ScrXmlSchema, reads session values including the language into strLang, and
    ''' returns the request re-serialized.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim dsIRGRPID As DataSet
        Dim strRetVal(2), strRetVal1(2) As String
        Dim iRowCount As Integer
        Dim obj As New clsXMLMessage
        Dim objXMLMsg As New clsXMLMessage
        Dim strMnuID, strLogid, strlogdate, strDateTime, strGrpID As String

        Try

            dsIRGRPID = New DataSet


            'Retrieve all the values from XML string into local variables.
            obj.FuncGetXMLString(strxml, ColnEntVar, dsIRGRPID, StrErrMsg, ScrXmlSchema)
            Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strlogdate = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If strRetVal(0) = "0" Then
                strRetVal1(0) = "0"

                strRetVal1(1) = StrErrMsg
                'Append XML string with new field values 
                strRetVal1(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsIRGRPID, StrErrMsg)
            End If
            If strRetVal(0) = "0" Then
                strRetVal1(0) = "0"
            Else
                strRetVal1(0) = "-1"
            End If
            ' This final call sets the XML element regardless of the branches above.
            strRetVal1(1) = obj.FuncSetXMLString(ColnEntVar, dsIRGRPID, StrErrMsg)
            Return strRetVal1

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Record level Validation against Business requirements and conditions."
    ''' <summary>
    ''' Only requests with no evMnuId are checked. A maturity date before the business date gives
    ''' result "0" and adds no message.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            Dim dsAcctOpenDt As DataSet
            Dim tblCurr As DataTable
            Dim drTemp As DataRow
            Dim intCnt, intCntAcctRt, ins As Integer
            Dim strReqDateTime, strAcctOpenDt As String



            ' Clears values left by a previous call on this instance.
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            'Get the values saved as collection elements from the variable ColnEntVar

            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The business date is parsed with Convert.ToDateTime only when MatDt is filled; text
            ' that does not parse throws.
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            If strMnuID = "" Then
                ' Only row 0 of the first table is looked at. An empty MatDt leaves the code at
                ' "-1".
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' Only a strictly earlier date fails. With the business date the 10th, the 9th
                    ' gives "0" and the 10th passes. The comparison uses evBusnsDt.
                    If Date.Compare(Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")), Convert.ToDateTime(strBusnDt)) < 0 Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            Else
                If strMnuID = "DM14" Then
                Else

                End If
            End If

            ' No message is appended on failure, so the XML carries StrErrMsg as the parse left
            ' it.
            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "To build the Header Details xml and convert it to DataSet"

    ''' <summary>
    ''' Gets BrID, PrdID and AcctID per header row from FnGenHdrDetails for the operating branch and
    ''' turns the resulting XML into a DataSet. It reads HdrCnt from the dsDep field, so
    ''' FnKeyFieldValdtion must fill dsDep before calling it.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try

            ' The key validation loop reads exactly these column names.
            Dim strHdrs As String = "BrID,PrdID,AcctID"
            Dim iHdrCnt As Integer

            ' Throws if HdrCnt is absent or not an integer, which aborts the key validation.
            iHdrCnt = CType(dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt"), Integer)

            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrs, strOprBrID))

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
End Class
End Namespace
