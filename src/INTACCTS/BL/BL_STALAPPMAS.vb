' Validates header-level requests for an account master screen. FnKeyFieldValdtion unpacks the
' request and expands the embedded business XML into header rows through FnBuildHdrXML. It then
' checks branch, product and account number for every row. FnRecordValdtion checks the maturity
' date against the business date. Results come back as a two-slot array: "0" or "-1" in slot 0 and
' the request XML with appended messages in slot 1. The methods share class fields for the parsed
' DataSet, message text, language and return arrays, and FnBuildHdrXML reads dsDep, which its
' caller fills.
Imports System.Xml
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_INTACCTS
Imports WELNONO.WELNONOGEN
Namespace INTACCTS.BL
Public Class BL_STALAPPMAS

    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Three-slot arrays (0 to 2). StrRet is the array FnKeyFieldValdtion and FnRecordValdtion
    ''' return, so each call overwrites and returns the same instance; StrLclRet holds the per-check
    ''' flag.
    ''' </summary>
    Private StrRet(2), StrLclRet(2) As String
    Private StrErrMsg, XMLSchema, strBsnsXML As String
    ''' <summary>
    ''' Language for message lookups. FnKeyvaldtn and FnChkExists replace it with the browser
    ''' language from the request; FnKeyFieldValdtion and FnRecordValdtion never set it and use
    ''' whatever value is current.
    ''' </summary>
    Private strLang As String = "en-US"
    ''' <summary>
    ''' dsDep holds the parsed request and is read by FnBuildHdrXML for its TBLCONTROL table;
    ''' dsHdrDet holds the expanded header rows.
    ''' </summary>
    Dim dsHdrDet, dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Private inti As Integer
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN()
    Dim objBLVldn As New clsBLBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_STALAPPMAS
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private strXmlCaption As String

    ''' <summary>
    ''' Schema used to parse request XML in every method, read either directly as XMLSchema or
    ''' through this property.
    ''' </summary>
    Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the three key checks for each header row and reports failure if any row fails any
    ''' check. Messages are appended per failing row, so two rows with the same bad branch add V012
    ''' twice.
    ''' </summary>
    Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            Dim blnValidBrnID As Boolean
            Dim objDAL As DAL_SAMCommon
            ' IntResult starts at -1 (pass) and is only ever set to 0, so one failure anywhere
            ' decides the result.
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The business XML to expand comes from the BOXML column of the first TBLCONTROL row.
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            dsHdrDet = New DataSet
            ' Must follow the parse above, because FnBuildHdrXML also reads TBLCONTROL from dsDep.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                'This function checks the BranchID is in Branch Master
                objDAL = New DAL_SAMCommon
                ' A new DAL object is created for each row; an invalid branch records V012, but
                ' that row's product and account checks still run.
                blnValidBrnID = objDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)
                If blnValidBrnID = True Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If


                ' StrLclRet(0) is reset before each check so that a failure in one check does not
                ' trigger the next check's message.
                StrLclRet(0) = "-1"
                'this validation function  checks if the ProductName is in the ProductMst else disply this message.
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If

                StrLclRet(0) = "-1"
                'this validation function  checks if the account number exists else disply this message.
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next

            ' Converted to text as "-1" when every row passed or "0" otherwise; with zero header
            ' rows the loop does not run and the result is "-1".
            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)

            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Parses the request into a local DataSet, refreshes the menu, user and language values, and
    ''' returns the rebuilt XML in slot 1; the closing test maps slot 0 to "-1" unless it already
    ''' holds "0".
    ''' </summary>
    Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsKeyFrmVal As DataSet

            Dim strReturnValue(2) As String
            Dim strAcctId As String
            Dim indx As Integer
            Dim objttxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()
            Dim strMnuID As String
            Dim strPlcMort As String
            Dim strcrtdby As String
            Dim strcrtddt As String
            Dim strScrId As String
            Dim strDateTime As String

            dsKeyFrmVal = New DataSet()
            Dim ColnEntVar() As Collection
            Dim intLclResult As Integer

            Dim strBrnID, strPrdId, strAcctOpenDt As String
            Dim blnValidBrnId As Boolean

            Dim strGLHeadId As String
            Dim strAcctHead(2) As String

            objttxml.FuncGetXMLString(strxml, ColnEntVar, dsKeyFrmVal, StrErrMsg, ScrXmlSchema)

            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' Overwrites the class-level language, so later calls to any method on this instance
            ' look up messages in this language.
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            'end of get main_master value

            If strReturnValue(0) = "0" Then
                strReturnValue(0) = "0"
            Else
                strReturnValue(0) = "-1"

            End If

            strReturnValue(1) = objttxml.FuncSetXMLString(ColnEntVar, dsKeyFrmVal, StrErrMsg)
            Return strReturnValue
        Catch
            Throw
        End Try

    End Function

    'Function Purpose : Checks whether the record exists before data load
    'Function Parameters : Unique id and input xml string which contains the keyfieldXML
    Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim dsKeyFrmVal As DataSet

            Dim strReturnValue(2) As String
            Dim indx As Integer
            Dim objttxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()
            Dim strMnuID As String
            Dim strcrtdby As String
            Dim strcrtddt As String
            Dim strDateTime As String
            dsKeyFrmVal = New DataSet()
            Dim ColnEntVar() As Collection
            Dim StrRetVal(2) As String

            objttxml.FuncGetXMLString(strxml, ColnEntVar, dsKeyFrmVal, StrErrMsg, ScrXmlSchema)
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' Also replaces the shared strLang, as FnKeyvaldtn does.
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            If strReturnValue(0) = "0" Then

                strReturnValue(0) = "0"
                strReturnValue(1) = StrErrMsg
                strReturnValue(1) = objttxml.FuncSetXMLString(ColnEntVar, dsKeyFrmVal, StrErrMsg)
            End If

            ' Only StrRetVal is returned: slot 0 is "0" when strReturnValue(0) is "0", otherwise
            ' "-1", and slot 1 is the rebuilt XML.
            If strReturnValue(0) = "0" Then
                StrRetVal(0) = "0"
            Else
                StrRetVal(0) = "-1"
            End If

            StrRetVal(1) = objttxml.FuncSetXMLString(ColnEntVar, dsKeyFrmVal, StrErrMsg)

            Return StrRetVal

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks the maturity date against the business date from the request context, and only for
    ''' requests with an empty menu id; for any other menu id the result stays "-1".
    ''' </summary>
    Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' The business date is taken from evBusnsDt as a string and converted later with the
            ' current culture.
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            If strMnuID = "" Then
                ' An empty maturity date skips the comparison and counts as a pass.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The date is parsed with the current culture, not hi-IN. It is compared with
                    ' the business date, so a maturity on that day passes and the day before
                    ' fails. A failure sets the flag but adds no message.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If

            ElseIf strMnuID = "DM14" Then
            End If
            ' Slot 0 becomes "0" only for an empty menu id with a maturity date before the
            ' business date.
            StrRet(0) = CStr(IntResult)
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Expands the business XML into a DataSet of header rows with columns BrID, PrdID and AcctID,
    ''' which FnKeyFieldValdtion reads by name.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strHdrFlds As String
            Dim intHdrCnt As Integer
            strHdrFlds = "BrID,PrdID,AcctID"
            ' Reads HdrCnt from the first TBLCONTROL row of dsDep, so dsDep must already hold a
            ' parsed request containing that table.
            intHdrCnt = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            ' FnGenHdrDetails returns the header details as XML, and FnXMLToDS converts them to a
            ' DataSet; the three trailing arguments are passed empty.
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrFlds, strOprBrID, "", "", ""), "")
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stores a caption schema string on the instance.
    ''' </summary>
    Property ScrXmlCaption As String
        Get
            Return strXmlCaption
        End Get
        Set(ByVal value As String)
            strXmlCaption = value
        End Set
    End Property
End Class
End Namespace
