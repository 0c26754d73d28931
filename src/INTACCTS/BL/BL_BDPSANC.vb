' Validates a request's input XML for one screen and returns it as XML with a pass flag and any
' messages. FnKeyFieldValdtion parses the request into dsDep and the entity collection. It then
' builds a header dataset from the embedded business XML through FnBuildHdrXML and checks branch,
' product and account on each header row. FnRecordValdtion compares the maturity date with the
' business date. Each public function returns a string array with "-1" for pass or "0" for fail in
' slot 0 and the rebuilt XML in slot 1. Results, messages, parsed data and the message language
' live in instance fields, so calls on one instance share them, and FnBuildHdrXML must follow the
' parse that fills dsDep.
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTBusnsRules
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTBusnsRules.clsBusnsOprtnComp
Imports WELNONO.WELNONOGEN.clsWELNONOGEN
Imports WELNONO.DAL_INTACCTS

Namespace INTACCTS.BL
    Public Class BL_BDPSANC


        'Collection variables' 

        Private IntResult As Integer

        Private strMnuID As String

        Private strOPRTN As String

        Private strBusnDt As String

        ''' <summary>
        ''' Result array for the validation functions. The bound 2 gives three slots: slot 0 takes
        ''' the pass flag, slot 1 the rebuilt XML, and slot 2 is not set here. The same array object
        ''' is returned by each call, so a caller that keeps an earlier result sees it overwritten.
        ''' </summary>
        Private StrRet(2) As String

        ''' <summary>
        ''' Slot 0 is the check flag: "-1" while checks pass and "0" once one fails; it is set back
        ''' to "-1" before each header row's product check and again before its account check.
        ''' </summary>
        Private StrLclRet(2) As String

        ''' <summary>
        ''' Validation messages accumulate here. Each failed check stores back the text
        ''' FuncAppendMessage returns, and FuncSetXMLString carries the whole list into the returned
        ''' XML.
        ''' </summary>
        Private StrErrMsg As String

        Private XMLSchema As String

        Private XMLCaption As String

        Private strBsnsXML As String

        ''' <summary>
        ''' Language used by FNReadResource for message text. FnKeyvaldtn and FnChkExists overwrite
        ''' it with evUsrBrwLang, and that value stays for later FnKeyFieldValdtion calls on this
        ''' instance.
        ''' </summary>
        Private strLang As String = "en-US"

        Private dsHdrDet As DataSet

        Private dsDep As DataSet

        Private colParam As Collection

        ''' <summary>
        ''' Entity values parsed from the request, such as evMnuId and evBusnsDt. FuncGetXMLString
        ''' fills it, and it is handed back to FuncSetXMLString to build the reply.
        ''' </summary>
        Private ColnEntVar() As Collection

        Private inti As Integer

        Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Private objBSyGen As New WELNONOGEN.clsWELNONOGEN
        Private objBLVldn As New clsBLBusnValidation
        Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objBsnscmp As New clsBusnsOprtnComp
        Private objDAL As New DAL_BDPSANC
        Private objWELNONOGEN As New clsWELNONOGEN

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
            ' Runs all three checks on every header row and keeps going after a failure, so one
            ' call can report several messages. IntResult drops to 0 on any failure and does not
            ' return to -1 within the call. Example: with two rows where only the second has an
            ' unknown product, slot 0 is "0" and one V009 message is added.
            Try
                'Counters initialisation
                IntResult = -1
                StrLclRet(0) = "-1"

                'Dataset for fetching the multi entries

                dsDep = New DataSet
                objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' Needs a TBLCONTROL table with at least one row in the parsed request. Without it
                ' this lookup throws, and the Catch rethrows the exception.
                strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")

                dsHdrDet = New DataSet

                'Dataset for checking all header parameter


                dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
                'function call to generate the Header detail Dataset

                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                    Dim objGenVal As New DAL_SAMCommon

                    ' Only a False result acts. The branch check then fails the whole call and
                    ' appends V012.
                    If objGenVal.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID) = True Then
                    Else
                        IntResult = 0
                        StrLclRet(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                        ' Event Number, Event name, Event Type, Defined Message, The Variable String


                    End If
                    StrLclRet(0) = "-1"
                    ' An empty product name means the product was not found, which fails the row
                    ' with V009.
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
                        ' Reached when the account lookup for this row's branch, product and
                        ' account returns an empty string, which leads to V015.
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


        Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
            ' Parses the request into its own dataset and a local ColnEntVar that shadows the
            ' field, so the entity data held by the other functions is left alone. It also records
            ' the browser language in strLang.
            Try

                Dim dsDetails As New DataSet
                Dim arrStrFinal(2) As String
                Dim arrStrRetMand(2) As String
                Dim objXmlMsgChk As New clsXMLMessage
                Dim ColnEntVar() As Collection
                objXmlMsgChk.FuncGetXMLString(strxml, ColnEntVar, dsDetails, StrErrMsg, ScrXmlSchema)


                Dim strMenuId As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim strUsrId As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                Dim strLogDt As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                Dim strDateTime As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")

                strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                ' arrStrFinal was just created, so slot 0 holds Nothing here, and the Else branch
                ' sets it to "-1".
                If arrStrFinal(0) = "0" Then
                    arrStrFinal(0) = "0"
                Else
                    arrStrFinal(0) = "-1"
                End If
                arrStrFinal(1) = objXmlMsgChk.FuncSetXMLString(ColnEntVar, dsDetails, StrErrMsg)
                Return arrStrFinal

            Catch ex As Exception
                Throw

            End Try


        End Function
        'record level function
        Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
            ' Parses the request like FnKeyvaldtn and also sets strLang. arrStrRetMand is new, so
            ' its slot 0 is Nothing, the first block is skipped, and slot 0 of the result becomes
            ' "-1".
            Try
                Dim dsDetails As New DataSet
                Dim arrStrFinal(2) As String
                Dim arrStrRetMand(2) As String
                Dim objXmlMsgChk As New clsXMLMessage

                Dim ColnEntVar() As Collection
                objXmlMsgChk.FuncGetXMLString(strxml, ColnEntVar, dsDetails, StrErrMsg, ScrXmlSchema)

                Dim strMenuId As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim strUsrId As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
                Dim strLogDt As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
                Dim strDateTime As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
                strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

                If arrStrRetMand(0) = "0" Then
                    arrStrRetMand(0) = "0"
                    arrStrRetMand(1) = StrErrMsg
                    arrStrRetMand(1) = objXmlMsgChk.FuncSetXMLString(ColnEntVar, dsDetails, StrErrMsg)
                End If

                If arrStrRetMand(0) = "0" Then
                    arrStrFinal(0) = "0"
                Else
                    arrStrFinal(0) = "-1"
                End If
                ' The reply is built from the locally parsed collection and dataset together with
                ' the shared StrErrMsg.
                arrStrFinal(1) = objXmlMsgChk.FuncSetXMLString(ColnEntVar, dsDetails, StrErrMsg)
                Return arrStrFinal

            Catch ex As Exception
                Throw
            End Try
        End Function

        '' record level validations

        Public Function FnRecordValdtion(ByVal strxml As String) As String()
            ' Record-level check. It runs only when evMnuId is empty, and a maturity date before
            ' the business date sets the result to 0.
            Try
                ' Counters initialisation
                IntResult = -1
                StrLclRet(0) = "-1"

                'Functions  for generate the output dataset. When the function is recalled the output dataset holds 
                'next multiple dataset information is generated
                dsDep = New DataSet
                ' Refills the ColnEntVar and dsDep fields, replacing whatever FnKeyFieldValdtion
                ' left there.
                objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
                'Accessing the multiple dataset values
                strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
                'Checking whether Matured DT is null or not

                If strMnuID = "" Then
                    ' Only the first row of the first table is read. An empty MatDt skips the date
                    ' test, and the result stays -1.
                    If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
                        ' The business date has no time part, so a maturity date on it still passes.
                        ' Text that Convert.ToDateTime cannot parse with the current culture
                        ' throws, and the exception is rethrown.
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
        ''' strHdr names the three columns the caller reads from each row. FnXMLToDS turns the XML
        ''' returned by FnGenHdrDetails into the DataSet whose first table the loop walks.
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
