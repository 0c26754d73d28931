' Validates interest-accrual records submitted as XML messages. Each call parses its XML with
' ScrXmlSchema into instance fields, reads the menu ID from the entity collection, checks the data
' and rebuilds the reply from the same fields. FnKeyFieldValdtion checks branch access, product
' and account for every header row that FnBuildHdrXML produces. FnRecordValdtion compares the
' maturity date with the business date. Element 0 of the returned array is "0" if any check failed
' and "-1" otherwise; element 1 is the reply XML.
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW
Imports System.Data
Imports System.Data.OleDb
Imports System

Namespace INTACCTS.BL
Public Class BL_GOIAccuredInterest
    Dim IntResult As Integer, strMnuID As String, strOPRTN As String, strBusnDt As String, StrRet(2) As String, StrLclRet(2) As String, StrErrMsg As String, XMLSchema, strBsnsXML As String, strLang As String = "en-US"

    Dim dsHdrDet As DataSet, dsDep As DataSet, colParam As Collection, ColnEntVar() As Collection, inti As Integer
    ''' <summary>
    ''' The code treats an empty string from this component's lookups as not found.
    ''' </summary>
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage, objBSyGen As New clsWELNONOGEN, objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip, objBsnscmp As New clsBusnsOprtnComp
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

            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

            'Build the Header XML
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID) 'BrID,PrdID,AcctID
            ' Every row gets all three checks with no early exit, and each failure appends its own
            ' message. Example: one row with a bad product and a bad account yields V009, then
            ' V015, and element 0 is "0".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim PObjDAL As New DAL_SAMCommon
                ' Besides the row's branch, the branch check is given the operating branch and the
                ' menu ID. A new DAL object is created for each row.
                Dim bRet = PObjDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
                If bRet = True Then
                Else
                    IntResult = 0 : StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                ' The flag is reset so that the product and account checks are each judged on
                ' their own lookup. IntResult is never reset inside the call, so one failure
                ' anywhere fails the whole call.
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
    ''' Without a menu ID, a MatDt earlier than the business date fails. A blank MatDt skips
    ''' the check.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' Any non-empty menu ID, DM14 included, runs no check and leaves element 0 at "-1".
            If strMnuID = "" Then
                ' Only the first row of table 0 is read, and a failure appends no message, so the
                ' reply carries only what parsing left in StrErrMsg.
                If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then StrLclRet(0) = "0"
                End If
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
    ''' Reads HdrCnt from TBLCONTROL, so dsDep must be loaded first. It then has FnGenHdrDetails
    ''' extract BrID, PrdID and AcctID from the business XML and turns the returned XML into a
    ''' DataSet.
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
End Class
End Namespace
