' Parses a screen's XML message, checks the branch, product and account of each header row built
' from its BOXML, and returns a status code with the message rebuilt as XML. FnKeyFieldValdtion
' drives this and calls FnBuildHdrXML for the rows. State is held in class fields (dsDep,
' ColnEntVar, IntResult, StrErrMsg, StrRet) shared by every method. That is why each validation
' resets IntResult and replaces dsDep first. ScrXmlSchema has to be set before any method that
' parses XML.
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace INTACCTS.BL
Public Class BL_FileReviewupto15lakhs
    ''' <summary>
    ''' Holds -1 while all checks pass and 0 after any failure. Nothing in a call sets it back to -1
    ''' once it is 0.
    ''' </summary>
    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    ''' <summary>
    ''' This field array is what callers receive. Slot 0 holds the status text and slot 1 holds the
    ''' XML reply. Each call on this object overwrites both slots.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim XMLCaption As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Message lookups use this language. Its default is "en-US", and FnKeyvaldtn or FnChkExists
    ''' overwrites it with the language sent in a message.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsHdrDet, dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection, inti As Integer
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_INTACCTS.DAL_PanelValuers
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property


    ''' <summary>
    ''' The branch, product and account checks all run for every header row, so failures in one row
    ''' do not skip later rows. For example, with three rows where the first has an invalid branch
    ''' and the third an unknown account, the call returns "0" with one V012 and one V015 message.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet
            ' ColnEntVar and dsDep are read right after this call, so the parse has to happen
            ' before the menu id and BOXML lookups.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)


            ' If FnBuildHdrXML yields no rows, no check runs and "-1" is returned.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim objsamcom As New DAL_SAMCommon


                Dim blnFound As Boolean = objsamcom.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If blnFound = False Then
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"))
                End If


                ' The per-check flag goes back to "-1" here, so only an unknown product can
                ' trigger V009. An earlier branch failure is already recorded in IntResult.
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"))

                End If


                StrLclRet(0) = "-1"
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"))

                End If


            Next inti
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the user, dates and language from the message and rebuilds the XML. StrArr(0) is
    ''' Nothing at the test, and comparing Nothing with "0" is false, so "-1" is returned. strLang
    ''' keeps the new language for later calls.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim ColnEntVar() As Collection
        Dim dsKeyFldDet As New DataSet
        Dim inti As Integer
        Dim objXMLMsg As New clsXMLMessage
        Dim strAgnstID, strUsrid, strLogDt, strDateTime, strCnt, strQueueID, strCntDesc As String
        Dim StrRet(2) As String
        Dim StrAdd, StrModify, StrDelete, StrPnlId As String
        Dim StrArr(2) As String
        Dim strMnId As String


        Try

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsKeyFldDet, StrErrMsg, ScrXmlSchema)
            strMnId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If StrArr(0) = "0" Then
                StrArr(0) = "0"
            Else
                StrArr(0) = "-1"

            End If
            StrArr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsKeyFldDet, StrErrMsg)
            Return StrArr

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The first If needs StrRet(0) to equal "0" before that branch can assign it. The local array
    ''' starts empty, so the Else path gives "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Dim ColnEntVar() As Collection
        Dim dsKeyFldDet As New DataSet
        Dim inti As Integer
        Dim objXMLMsg As New clsXMLMessage
        Dim strAgnstID, strUsrid, strLogDt, strDateTime, strCnt, strQueueID, strCntDesc As String
        Dim StrRet(2), StrArr(2) As String


        Try
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsKeyFldDet, StrErrMsg, ScrXmlSchema)
            Dim strMnId As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsKeyFldDet, StrErrMsg)

            End If
            If StrRet(0) = "0" Then
                StrArr(0) = "0"
            Else
                StrArr(0) = "-1"

            End If
            StrArr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsKeyFldDet, StrErrMsg)
            Return StrArr

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Only an empty menu id leads to the maturity-date test on MatDt in the first row of the first
    ''' table. "DM14" and other menu ids return "-1". If MatDt is filled, evBusnsDt must convert to
    ''' a date, or the exception is rethrown.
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
                    ' Only a date strictly before the business date fails. For example, the day
                    ' before gives "0", while that date or later leaves "-1".
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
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

    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strKeyFld As String = "BrID,PrdID,AcctID"
            Dim intHdrCnt As Integer
            ' Depends on dsDep loaded by FnKeyFieldValdtion, so this throws if TBLCONTROL or its
            ' HdrCnt column is missing or the table is empty.
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strKeyFld, strOprBrID))
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return XMLCaption
        End Get
        Set(ByVal Value As String)
            XMLCaption = Value
        End Set
    End Property
End Class
End Namespace
