' Validates screen submissions for two registers. Each request arrives as an XML string that
' clsXMLMessage parses into session-variable collections (ColnEntVar) and a DataSet. Each answer
' is a string array: slot 0 holds "-1" when the checks pass or "0" when they fail, and slot 1
' holds the XML rebuilt with any appended error messages. Key-field validation expands the
' business XML into BrID/PrdID/AcctID header rows through FnBuildHdrXML and checks branch, product
' and account for each row. Record validation compares a maturity date with the business date.
' Both classes keep parse results, flags and the returned array in instance fields, so the next
' call on the same object overwrites them.
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_INTACCTS
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSubSysFramework
Imports WELNONOFRW.FRW.TTXMLMessage
Namespace INTACCTS.BL
Public Class BL_SARPERREG
    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    ''' <summary>
    ''' The validation methods return this field array itself, so a caller holding an earlier result
    ''' sees its slots change when the same instance validates again.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' Only slot 0 is used, as a per-check failure flag that is reset to "-1" before each check.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Language used for resource message lookups. It stays en-US unless FnKeyvaldtn or FnChkExists
    ''' has copied evUsrBrwLang into it on this instance.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsHdrDet As DataSet
    Dim dsDep As DataSet
    Dim colParam As Collection
    ''' <summary>
    ''' Session-variable collections from the last parsed request; FnRtnEntColValue reads named
    ''' values such as evMnuId and evBusnsDt from them.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim inti As Integer
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_SARPERREG
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim strXMLCaption As String
    ''' <summary>
    ''' Schema passed to every XML parse in this class, so set it before calling any validation
    ''' method.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Checks every header row of the submitted business XML. A row can add up to three messages
    ''' (V012, V009, V015), and any single failure makes the whole result "0".
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try

            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The business XML comes from the first TBLCONTROL row. If that table or row is
            ' absent, an exception is raised and the Catch rethrows it unchanged.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            dsHdrDet = New DataSet
            ' This must follow the parse, because FnBuildHdrXML reads dsDep.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' Messages accumulate across rows: with two rows whose products are both unknown, V009
            ' is appended twice and slot 0 is "0".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim blnIsValid As Boolean
                Dim objIsValid As New DAL_SAMCommon
                ' A rejected branch sets the failure but does not skip the product and account
                ' checks for the same row.
                blnIsValid = objIsValid.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If blnIsValid = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                ' StrLclRet(0) was set back to "-1" above, so a failed branch check or an earlier
                ' row does not add this message.
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                ' The account is looked up together with its branch and product, so an account
                ' number that exists under another product still yields an empty result and V015.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next
            ' IntResult is an Integer, so assigning it to a String slot yields "-1" or "0".
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the request and reads menu, user, login date and date-time into locals that are
    ''' discarded. Of these reads, only strLang outlives the call, because it updates the field that
    ''' later message lookups use.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try

            Dim dsPrd As DataSet
            Dim ColnEntVar() As Collection
            Dim strMnuID As String
            Dim strUsrId As String
            Dim strLogDt As String
            Dim StrDtTme As String
            Dim StrRet() As String

            Dim StrArrRet() As String
            Dim objXmlMsg As clsXMLMessage


            dsPrd = New DataSet
            StrArrRet = New String(2) {}
            StrRet = New String(2) {}
            objXmlMsg = New clsXMLMessage

            ' Parses with a new clsXMLMessage instead of the shared objXMLMsg, although StrErrMsg
            ' is still the shared field.
            objXmlMsg.FuncGetXMLString(strxml, ColnEntVar, dsPrd, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrDtTme = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If StrArrRet(0) = "0" Then
                StrArrRet(0) = "0"
            Else
                StrArrRet(0) = "-1"
            End If
            ' Slot 1 returns the request XML re-serialised with the current StrErrMsg.
            StrArrRet(1) = objXmlMsg.FuncSetXMLString(ColnEntVar, dsPrd, StrErrMsg)
            Return StrArrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' StrRet is a local here that hides the field of the same name, so this method never alters
    ''' the array returned by the validation methods.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try

            Dim dsPrd As DataSet
            Dim ColnEntVar() As Collection
            Dim strMnuID As String
            Dim strUsrId As String
            Dim strLogDt As String
            Dim StrDtTme As String
            Dim StrRet() As String
            Dim StrArrRet() As String
            Dim objXmlMsg As clsXMLMessage
            dsPrd = New DataSet
            StrArrRet = New String(2) {}
            StrRet = New String(2) {}
            objXmlMsg = New clsXMLMessage
            objXmlMsg.FuncGetXMLString(strxml, ColnEntVar, dsPrd, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrDtTme = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' As in FnKeyvaldtn, this changes the language of later resource messages on this
            ' instance.
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If StrRet(0) = "0" Then
                StrRet(0) = "0"
                StrRet(1) = StrErrMsg
                StrRet(1) = objXmlMsg.FuncSetXMLString(ColnEntVar, dsPrd, StrErrMsg)
            End If
            If StrRet(0) = "0" Then
                StrArrRet(0) = "0"
            Else
                StrArrRet(0) = "-1"
            End If
            StrArrRet(1) = objXmlMsg.FuncSetXMLString(ColnEntVar, dsPrd, StrErrMsg)
            Return StrArrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Validates the record's maturity date against the business date. No message is appended, so a
    ''' caller sees a failure only as "0" in slot 0.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' The date check runs only when the request carries an empty evMnuId; with any menu ID
            ' the result stays "-1".
            If strMnuID = "" Then
                ' Only the first row of the first table is examined.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' Compares against the business date, evBusnsDt. Because the test is strict, an
                    ' entry maturing on it passes. For example, if it is 10 June, 9 June gives "0"
                    ' and 10 June gives "-1". Convert.ToDateTime parses with the
                    ' current culture, and an unparseable value throws.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            End If
            ' Slot 0 becomes "0" only when a non-empty maturity date fell before the business
            ' date.
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the business XML into a DataSet whose first table holds the BrID, PrdID and AcctID
    ''' columns read by FnKeyFieldValdtion.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strHdrColNames As String
            Dim intHdrCount As Integer
            strHdrColNames = "BrID,PrdID,AcctID"
            ' dsDep must already hold the parsed request, because this reads its TBLCONTROL table.
            intHdrCount = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            ' FnGenHdrDetails returns XML, which FnXMLToDS converts, so a parse problem at either
            ' stage surfaces as an exception through the rethrowing Catch.
            FnBuildHdrXML = objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrColNames, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption() As String
        Get
            Return strXMLCaption
        End Get
        Set(ByVal value As String)
            strXMLCaption = value
        End Set
    End Property
End Class
''' <summary>
''' Repeats the key-field and record validation of BL_SARPERREG with the same fields. strLang is
''' never reassigned here, so every resource message is read in en-US.
''' </summary>
Public Class BL_SLPLRegister
    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim strBsnsXML As String
    Dim strLang As String = "en-US"
    Dim dsHdrDet As DataSet
    Dim dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim inti As Integer
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Same per-row branch, product and account checks as BL_SARPERREG, returning its shared StrRet
    ''' field array.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try

            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            dsHdrDet = New DataSet
            ' FnBuildHdrXML here also depends on dsDep being loaded just above.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' Each failing row adds its own messages, and one bad row among many still makes the
            ' result "0".
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                Dim blnIsValid As Boolean
                Dim objIsValid As New DAL_SAMCommon
                blnIsValid = objIsValid.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If blnIsValid = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                ' StrLclRet(0) was set back to "-1" above, so a failed branch check or an earlier
                ' row does not add this message.
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If
                StrLclRet(0) = "-1"
                ' The account must match the branch and product of the same row.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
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
    ''' The maturity date is checked only for requests without a menu ID.
    ''' </summary>
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' With a non-empty evMnuId the date is ignored, and slot 0 returns "-1" even for a
            ' past maturity.
            If strMnuID = "" Then
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' Compares against the business date with a strict test, so an entry maturing
                    ' on it passes.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            End If
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the BrID/PrdID/AcctID header DataSet from the business XML, reading TBLCONTROL from
    ''' dsDep.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strHdrColNames As String
            Dim intHdrCount As Integer
            strHdrColNames = "BrID,PrdID,AcctID"
            intHdrCount = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            FnBuildHdrXML = objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrColNames, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class

End Namespace
