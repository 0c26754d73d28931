' Validates incoming screen XML for a record before it is processed. Each public validator parses
' the request XML, reads control values such as the menu ID, runs its checks, and returns a string
' array. Slot 0 of that array is "-1" when every check passed or "0" when one failed, and slot 1
' is the XML rebuilt by FuncSetXMLString with any appended messages. ScrXmlSchema must be set
' before any validator runs, since each one passes it to the parser. FnBuildHdrXML reads the
' shared dsDep field, so it only works after FnKeyFieldValdtion has filled it.
Imports WELNONOFRW.FRW.CHECKACTION
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTXMLCOMMON
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.DAL_INTACCTS
Namespace INTACCTS.BL
Public Class BL_ARCPERREG
    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    Private StrRet(2) As String       'One for success or failure//error msg//Account Master XML
    Private StrLclRet(2) As String
    ''' <summary>
    ''' Accumulated validation messages; the validators append to it and pass it to
    ''' FuncSetXMLString. No method here clears it before parsing, so what it holds at parse time
    ''' depends on the parser and on earlier calls to this instance.
    ''' </summary>
    Private StrErrMsg As String
    Private XMLSchema As String

    '--------LoanOper Related Variable
    Private strBsnsXML As String
    ''' <summary>
    ''' Language for resource message lookups. FnKeyvaldtn and FnChkExists overwrite it from
    ''' evUsrBrwLang, and that value then applies to later calls on the same instance.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet         'HdrValues in DS
    Private dsDep As DataSet
    Private colParam As Collection      'For multi connection
    Private ColnEntVar() As Collection
    Private inti As Integer
    '-------
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objBLVldn As New clsBLBusnValidation
    Private objTDll As New StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New DAL_ARCPERREG
    Private objWELNONOGEN As New clsWELNONOGEN
    Private strXMLCaption As String


    Public Property ScrXmlSchema As String
        Get
            Return XMLSchema
        End Get
        Set(value As String)
            XMLSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Checks every header row derived from the business XML. The row's branch must be valid for
    ''' the operating branch and menu, its product must have a name, and its branch, product and
    ''' account must resolve to an account. Each failed check appends its own message, so one row
    ''' failing all three adds V012, V009 and V015. Example: two rows where only the second has an
    ''' unknown product give "0" and one V009 message.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' Assumes a TBLCONTROL table with at least one row; a missing table or row throws, and
            ' the exception is rethrown to the caller.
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

                ' The flag is reset before each check so that a failure in one check does not mark
                ' the next; the overall outcome is carried by IntResult, which stays 0 once any
                ' check fails.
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

            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try

    End Function
    '****************************************************************************


    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Parses the request into local copies of the parser outputs, reads session values from
        ' the entity variables, and stores the browser language in the strLang field. No check
        ' uses them; slot 0 comes out as "-1" because strRet(0) is unset when compared, and slot 1
        ' is the rebuilt XML.
        Try
            Dim DsChk As New DataSet
            Dim strRet(2), strRtn(2) As String
            Dim objXMLMsg As New clsXMLMessage
            Dim strUsrId, strLogDt, strDateTime As String
            Dim strMnuid As String

            Dim ColnEntVar As Collection()

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, DsChk, StrErrMsg, ScrXmlSchema)

            strMnuid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strUsrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If strRet(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If

            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, DsChk, StrErrMsg)
            Return strRet


        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Follows the same path as FnKeyvaldtn: it parses into locals, reads session values, sets
    ''' strLang and returns the rebuilt XML in slot 1. strRtn(0) is not assigned before either
    ''' comparison, so the first block does not run and slot 0 is "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsChk As New DataSet
            Dim strRet(2), strRtn(2) As String
            Dim objXMLMsg As New clsXMLMessage

            Dim ColnEntVar As Collection()
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsChk, StrErrMsg, ScrXmlSchema)
            Dim strMnuid As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            Dim strUsrId As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            Dim strLogDt As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            Dim strDateTime As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            If strRtn(0) = "0" Then

                strRtn(0) = "0"
                strRtn(1) = StrErrMsg
                strRtn(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsChk, StrErrMsg)

            End If


            If strRtn(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If

            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsChk, StrErrMsg)
            Return strRet


        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Checks the maturity date in the first row of the first parsed table, but only when the
    ''' request carries no menu ID; with DM14 or any other menu ID nothing is checked and the result
    ''' is "-1". Example: an empty evMnuId with an empty MatDt skips the comparison and returns
    ''' "-1".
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
                    ' Compared with the business date in strBusnDt. A maturity date of that day
                    ' passes, the day before gives status 0 with no message. An unparsable date
                    ' throws.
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
    ''' Builds the header DataSet that FnKeyFieldValdtion iterates. FnGenHdrDetails produces XML
    ''' from the business XML restricted to the listed header tags, and FnXMLToDS turns it into a
    ''' DataSet whose first table gives one row per header.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try

            Dim strHDRelTag As String
            Dim intTotHdrCnt As Integer

            ' Header columns that the key-field loop reads from each row.
            strHDRelTag = "BrID,PrdID,AcctID"
            ' Reads dsDep, so the request must already be parsed into that field; a missing
            ' TBLCONTROL row throws here.
            intTotHdrCnt = CInt(dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt"))
            'FnXMLToDS
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHDRelTag, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlCaption As String
        Get
            Return strXMLCaption
        End Get
        Set(value As String)
            strXMLCaption = value
        End Set
    End Property
End Class
End Namespace
