' Validates loan master entries. FnKeyFieldValdtion checks the branch, product and account of
' every generated header row, and FnRecordValdtion compares the maturity date with the business
' date. Both parse the request into the shared dsDep and ColnEntVar fields. Both track failure in
' IntResult (-1 passed, 0 failed) and return the StrRet field with that status as text plus the
' re-serialised XML. FnBuildHdrXML reads dsDep, so it works only after FnKeyFieldValdtion has
' parsed the request.
Imports System.Data
Imports WELNONOFRW.FRW
Imports WELNONO.INTACCTS.DAL

Namespace INTACCTS.BL
    Public Class BL_LoanMasterEntry
        Dim IntResult As Integer
        Dim strMnuID, strOPRTN, strBusnDt As String
        ''' <summary>
        ''' StrRet itself is returned, not a copy, so a later call on the same instance overwrites
        ''' the array an earlier caller holds. StrLclRet(0) is a scratch flag that is reset before
        ''' each check.
        ''' </summary>
        Dim StrRet(2), StrLclRet(2), StrErrMsg, XMLSchema, strBsnsXML As String
        ''' <summary>
        ''' Messages are always read in en-US; the language is never taken from the request.
        ''' </summary>
        Dim strLang As String = "en-US"
        Dim dsHdrDet, dsDep As DataSet
        Dim colParam As Collection
        Dim ColnEntVar() As Collection
        Dim inti As Integer
        Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
        Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
        Dim objBLVldn As New clsBLBusnValidation
        Dim objTDll As New TTDeveloper.StrManip
        Dim objBsnscmp As New clsBusnsOprtnComp

        Property ScrXmlSchema() As String
            Get
                Return XMLSchema
            End Get
            Set(ByVal value As String)
                XMLSchema = value
            End Set
        End Property
        Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
            Try

                IntResult = -1
                StrLclRet(0) = "-1"
                dsDep = New DataSet

                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' BOXML in the first TBLCONTROL row is the business XML from which the header rows
                ' are generated.
                strBsnsXML = CType(dsDep.Tables("TBLCONTROL").Rows(0)("BOXML"), String)

                dsHdrDet = New DataSet
                dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                    Dim objSAMCommon As New DAL_SAMCommon
                    ' A failed branch check sets IntResult to 0 and appends V012. Resetting
                    ' StrLclRet(0) afterwards does not undo this, because only IntResult feeds the
                    ' result.
                    Dim bIsValidBrID As Boolean = objSAMCommon.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                    If bIsValidBrID Then
                    Else
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                    End If
                    StrLclRet(0) = "-1"
                    ' An empty product name appends V009 for this row.
                    If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                        StrLclRet(0) = "0"
                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                    End If

                    StrLclRet(0) = "-1"
                    ''Check the existence of Account Number
                    If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                        StrLclRet(0) = "0"
                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                    End If

                Next
                ' The integer becomes text, so -1 turns into "-1". Example: with two rows where
                ' the second has an unknown product, one V009 is appended and "0" is returned.
                ' Slot 1 is built from dsDep, not from the generated header rows.
                StrRet(0) = IntResult
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
                Return StrRet

            Catch ex As Exception
                Throw
            End Try
        End Function

        Function FnRecordValdtion(ByVal strxml As String) As String()
            Try

                IntResult = -1
                StrLclRet(0) = "-1"
                dsDep = New DataSet

                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

                If strMnuID = "" Then
                    ' Both dates are parsed with the current thread culture, not a fixed one.
                    If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                        ' The maturity date is compared with the business date, evBusnsDt.
                        ' An empty MatDt skips the check.
                        If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                            ' A maturity date even one day before the business date gives "0". No
                            ' message is appended, so slot 1 carries no explanation.
                            StrLclRet(0) = "0"
                        End If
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

        Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet

            Try
                Dim Fields As String

                Dim IntHdrCnt As Integer

                ' These are the columns FnKeyFieldValdtion reads from Tables(0) of the generated
                ' DataSet.
                Fields = "BrID,PrdID,AcctID"

                IntHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
                ' FnGenHdrDetails builds header XML from the business XML for the listed fields
                ' and the operating branch. FnXMLToDS turns it into the DataSet the loop walks.
                Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, Fields, strOprBrID, "", "", ""), "")


            Catch ex As Exception
                Throw
            End Try
        End Function

    End Class
End Namespace
