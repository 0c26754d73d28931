' Validates a transaction request's input XML and returns it as XML with a pass flag and any
' messages. FnKeyFieldValdtion parses the request into dsDep and the entity collection, builds
' header rows through FnBuildHdrXML, and checks branch, product and account on each row.
' FnRecordValdtion compares the maturity date with the business date. Both return the shared
' StrRet array, with "-1" or "0" in slot 0 and the rebuilt XML in slot 1. strLang is never
' reassigned in this class, so messages are always read from the en-US resources.
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTBusnsRules
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTBusnsRules.clsBusnsOprtnComp
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONO.DAL_INTACCTS

Namespace INTACCTS.BL
    Public Class BL_BoTransaction


        'Collection variables' 

        Private IntResult As Integer

        Private strMnuID As String

        Private strOPRTN As String

        Private strBusnDt As String

        ''' <summary>
        ''' The bound 2 gives three slots. The same array object is returned by every call, so a
        ''' caller that keeps an earlier result sees it overwritten.
        ''' </summary>
        Private StrRet(2) As String

        ''' <summary>
        ''' Per-check flag: "-1" while a check passes and "0" after it fails. It is reset to "-1"
        ''' before the product check and again before the account check on each row.
        ''' </summary>
        Private StrLclRet(2) As String

        ''' <summary>
        ''' Each failed check stores back the text FuncAppendMessage returns. FuncSetXMLString then
        ''' carries the accumulated messages into the reply XML.
        ''' </summary>
        Private StrErrMsg As String

        Private XMLSchema As String

        Private strBsnsXML As String

        Private strLang As String = "en-US"

        Private dsHdrDet As DataSet

        Private dsDep As DataSet

        Private colParam As Collection

        Private ColnEntVar() As Collection

        Private inti As Integer

        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objBSyGen As New WELNONOGEN.clsWELNONOGEN
        Private objBLVldn As New clsBLBusnValidation
        Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBsnscmp As New clsBusnsOprtnComp

        Public Property ScrXmlSchema() As String
            Get
                Return XMLSchema
            End Get
            Set(ByVal value As String)
                XMLSchema = value
            End Set
        End Property

        ''''Main loop for validating the input XML string''''

        Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
            ' Continues past failures, so one call can report V012, V009 and V015 for several
            ' rows, and IntResult stays 0 once any check fails. Example: three rows with one
            ' unknown account give slot 0 "0" and one V015 message.
            Try
                'Counters initialisation
                IntResult = -1
                StrLclRet(0) = "-1"

                'Dataset for fetching the multi entries

                dsDep = New DataSet
                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' Needs a TBLCONTROL table with at least one row. Otherwise this lookup throws,
                ' and the Catch rethrows the exception.
                strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

                dsHdrDet = New DataSet

                'Dataset for checking all header parameter


                dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
                'function call to generate the Header detail Dataset

                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                    Dim objGenVal As New DAL_SAMCommon

                    ' Only a False result acts. The branch check then fails the call and appends
                    ' V012.
                    If objGenVal.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID) = True Then
                    Else
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                        ' Event Number, Event name, Event Type, Defined Message, The Variable String


                    End If
                    StrLclRet(0) = "-1"
                    If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "" Then
                        StrLclRet(0) = "0"

                    End If

                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                        'function check the inputed product is present in the DB table
                    End If
                    StrLclRet(0) = "-1"
                    'validating the saving account no
                    If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "" Then
                        StrLclRet(0) = "0"


                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                    End If

                Next
                ' The integer is converted to text here, so slot 0 reads "-1" or "0".
                StrRet(0) = IntResult
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
                Return StrRet

            Catch ex As Exception

                Throw

            End Try

        End Function

        '' record level validations

        Public Function FnRecordValdtion(ByVal strxml As String) As String()
            Try
                ' Counters initialisation
                IntResult = -1
                StrLclRet(0) = "-1"

                'Functions  for generate the output dataset. When the function is recalled the output dataset holds 
                'next multiple dataset information is generated
                dsDep = New DataSet
                ' Refills the ColnEntVar and dsDep fields, replacing what FnKeyFieldValdtion left
                ' there.
                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
                'Accessing the multiple dataset values
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
                'Checking whether Matured DT is null or not

                If strMnuID = "" Then
                    ' Only the first row of the first table is read. An empty MatDt skips the
                    ' test, and the result stays -1.
                    If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                        ' Comparing with the business date lets a maturity date on that day pass.
                        ' Unparseable text throws and is rethrown.
                        If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                            'matured date is checked with business date
                            StrLclRet(0) = "0"
                        End If
                    End If
                    If StrLclRet(0) = "0" Then
                        IntResult = 0
                    End If
                Else

                    If strMnuID = "DM14" Then
                    End If
                End If

                ' No message is appended for an early maturity date, so the failure shows only in
                ' slot 0.
                StrRet(0) = IntResult
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
                Return StrRet

            Catch ex As Exception
                Throw

            End Try

        End Function

        ''' <summary>
        ''' Needs dsDep already filled by FuncGetXMLString, because it reads HdrCnt from TBLCONTROL.
        ''' FnXMLToDS turns the XML from FnGenHdrDetails into the DataSet whose first table the loop
        ''' walks, using the three columns named in strHdr.
        ''' </summary>
        Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet

            Try
                Dim intHdrCnt As Integer
                Dim strHdr As String = "BrID,PrdID,AcctID"

                intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
                Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdr, strOprBrID, "", "", ""), "")

            Catch ex As Exception

                Throw
            End Try
        End Function
    End Class
End Namespace
