' Validates screen XML for account transactions. Each public method parses the request into the
' shared fields ColnEntVar and dsDep, runs its checks, and returns slot 0 as "-1" on success or
' "0" on any failure, with slot 1 holding the rebuilt XML and appended messages. ScrXmlSchema must
' be set first because it is passed to the parser. FnBuildHdrXML depends on dsDep having already
' been loaded by FnKeyFieldValdtion.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data

Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTERRORMESSAGE
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTXMLCOMMON
Imports WELNONOFRW.FRW.TTDeveloper


Namespace INTACCTS.BL
    Public Class BL_AcctTransaction_TDS
        Private IntResult As Integer
        Private strMnuID As String
        Private strOPRTN As String
        Private strBusnDt As String
        Private StrRet(2) As String       'One for success or failure//error msg//Account Master XML
        Private StrLclRet(2) As String
        Private StrErrMsg As String
        Private XMLSchema As String

        '//LoanOper Related Variable
        Private strBsnsXML As String
        Private strLang As String = "en-US"
        Private dsHdrDet As DataSet         'HdrValues in DS
        Private dsDep As DataSet
        Private colParam As Collection      'For multi connection
        Private ColnEntVar() As Collection
        Private inti As Integer
        '//Class Objects
        Dim objXMLMsg As New clsXMLMessage
        Dim objBSyGen As New clsWELNONOGEN
        Dim objBLVldn As New clsBLBusnValidation
        Private objTDll As New StrManip
        Dim objBsnscmp As New clsBusnsOprtnComp


        Public Property ScrXmlSchema As String
            Get
                Return XMLSchema
            End Get
            Set(value As String)
                XMLSchema = value
            End Set
        End Property

        ''' <summary>
        ''' For each header row, appends V012 when the branch is not valid for the operating branch
        ''' and menu, V009 when the product has no name, and V015 when the branch, product and
        ''' account do not resolve; any of these sets the result to "0". A single row can therefore
        ''' add up to three messages.
        ''' </summary>
        Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
            Try
                IntResult = -1
                StrLclRet(0) = "-1"

                dsDep = New DataSet

                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' A missing or empty TBLCONTROL table throws here, and the exception is rethrown
                ' unchanged.
                strBsnsXML = CStr(dsDep.Tables("TBLCONTROL").Rows(0)("BOXML"))

                dsHdrDet = New DataSet

                dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)


                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1 'Only Checking whether all key field values are same
                    'Check whether the operating office is same as branch
                    Dim BolIsValidBrId As Boolean
                    Dim objCom As New DAL_SAMCommon

                    BolIsValidBrId = objCom.FnIsValidBrId(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("BrID")), strOprBrID, strMnuID)
                    If BolIsValidBrId Then

                    Else
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                    End If

                    ' Resets the per-check flag so that each check reports on its own; only
                    ' IntResult remembers that an earlier check failed.
                    StrLclRet(0) = "-1"
                    'Check whether Product is exists in Mb_ApplicationProduct table
                    If objBLVldn.Fn_sSelProductName(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("PrdID"))) = "" Then
                        StrLclRet(0) = "0"
                    End If

                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                    End If


                    StrLclRet(0) = "-1"
                    If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, CStr(dsHdrDet.Tables(0).Rows(inti)("BrID")), CStr(dsHdrDet.Tables(0).Rows(inti)("PrdID")), CStr(dsHdrDet.Tables(0).Rows(inti)("AcctID"))) = "" Then
                        StrLclRet(0) = "0"
                    End If

                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                    End If
                Next

                ' Only slots 0 and 1 are written; the rest of the field array keeps whatever it
                ' held before.
                StrRet(0) = CStr(IntResult)
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
                Return StrRet
            Catch ex As Exception
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Only a request with no menu ID gets the maturity-date check on the first row of the
        ''' first table; DM14 and any other menu ID return "-1". Example: an empty evMnuId with an
        ''' empty MatDt skips the comparison and returns "-1".
        ''' </summary>
        Public Function FnRecordValdtion(ByVal strxml As String) As String()
            Try
                IntResult = -1
                StrLclRet(0) = "-1"

                dsDep = New DataSet

                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
                If strMnuID = "" Then
                    If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                        ' Compared with the business date in strBusnDt. A maturity date of that
                        ' day passes, the day before gives status 0. No
                        ' message is appended here. Convert.ToDateTime uses the current culture,
                        ' and an unparsable value throws.
                        If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                            StrLclRet(0) = "0"
                        End If
                    End If
                    If StrLclRet(0) = "0" Then
                        IntResult = 0
                    End If


                ElseIf strMnuID = "DM14" Then
                    'Validation
                End If

                StrRet(0) = CStr(IntResult)
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
                Return StrRet
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Asks FnGenHdrDetails for the branch, product and account header values of the business
        ''' XML and converts the XML result to a DataSet; FnKeyFieldValdtion loops over its first
        ''' table.
        ''' </summary>
        Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
            Try

                Dim strHDRelTag As String
                Dim intTotHdrCnt As Integer

                ' Header columns that the key-field loop reads from each row.
                strHDRelTag = "BrID,PrdID,AcctID"
                ' Reading TBLCONTROL from dsDep requires the request to have been parsed first; a
                ' missing row throws.
                intTotHdrCnt = CInt(dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt"))
                'FnXMLToDS
                Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHDRelTag, strOprBrID, "", "", ""), "")
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
