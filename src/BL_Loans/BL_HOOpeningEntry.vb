' Validates a head-office opening entry submitted as an XML message. Each public call parses its
' XML with the schema in ScrXmlSchema into instance fields (entity collection, dataset, message
' text), checks the data, and rebuilds the reply XML from those same fields, so calls on one
' instance must not overlap. FnKeyFieldValdtion uses FnBuildHdrXML to expand the business XML into
' branch, product and account rows, then looks each one up through the validation component.
' Element 0 of the returned array is "0" when a check failed and "-1" otherwise; element 1 is the
' reply XML.
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW
Imports System.Data
Imports System.Data.OleDb
Imports System

Namespace BL_Loans
Public Class BL_HOOpeningEntry
    ''' <summary>
    ''' StrRet is one array per instance and is returned as is, so a caller still holding an earlier
    ''' result sees it overwritten by the next call; only elements 0 and 1 are filled. StrLclRet(0)
    ''' is the check flag: "-1" for pass, "0" for fail.
    ''' </summary>
    Dim IntResult As Integer, strMnuID As String, strOPRTN As String, strBusnDt As String, StrRet(2) As String, StrLclRet(2) As String, StrErrMsg As String, XMLSchema, strBsnsXML As String, strLang As String = "en-US"

    Dim dsHdrDet As DataSet, dsDep As DataSet, colParam As Collection, ColnEntVar() As Collection, inti As Integer
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage, objBSyGen As New clsWELNONOGEN, objBLVldn As New clsDALBusnValidation, objILP As New clsInstLdgrPosting
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip, objBsnscmp As New clsBusnsOprtnComp
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    ''' <summary>
    ''' The checks run in a chain. The product is checked only if the branch passed, and the account
    ''' only if the product passed, and the loop ends at the first failure, the only message returned.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            ' Row 0 of TBLCONTROL must carry a BOXML column, or this line throws; its value is the
            ' business XML the header rows are built from.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

            'Build the Header XML
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID) 'BrID,PrdID,AcctID
            ' With no header rows the loop does not run, and element 0 comes back "-1".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                ' An empty lookup result means the branch was not found. The flag is not reset
                ' between checks; that is enough here, because any "0" also sets IntResult to 0,
                ' which skips the later checks and ends the loop.
                If objBLVldn.Fn_SAM_sSelBrName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID")) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "PROCESS", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                If IntResult <> 0 Then
                    If objBLVldn.Fn_SAM_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then StrLclRet(0) = "0"
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                    End If
                End If
                If IntResult <> 0 Then
                    If objBLVldn.Fn_SAM_sSelAcctID(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then StrLclRet(0) = "0"
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                    End If
                End If
                If IntResult = 0 Then Exit For
            Next
            If IntResult = 0 Then StrRet(0) = "0" Else StrRet(0) = "-1"
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Parses the record and returns the reply XML, with element 0 set from IntResult. Nothing
    ''' between the reset of StrLclRet(0) and its test sets it to "0", so element 0 comes out "-1"
    ''' whenever parsing succeeds.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1 : StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            If StrLclRet(0) = "0" Then IntResult = 0
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)

            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Needs dsDep already loaded by the caller's parse, since it reads HdrCnt from TBLCONTROL row
    ''' 0. FnGenHdrDetails pulls the three listed fields out of the business XML, and its XML result
    ''' becomes the DataSet the caller walks.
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
