' Runs two validation passes over an account record sent as XML and returns a pass/fail flag along
' with the XML rebuilt around any messages. Each method first parses the XML into event values and
' a DataSet and loads the user, menu, language and operation values into class fields. It then
' calls the data-access lookups and passes each failure through FuncAppendMessage into the
' strerrmsg field. FnKeyvaldtn covers the branch, the product and the account ID by operation tag.
' FnRecordValidation covers the GL head, the open date against the business date, and the account
' ID for "GC".
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Collections.ObjectModel
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
''' <summary>
''' The parsed context lives in instance fields, so each call replaces the values left by the one
''' before.
''' </summary>
Public Class BL_Educationlon
    Dim colParam As Collection
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
    Dim strscreen, strcrtdby, strcrtddt As String
    Dim intResult As Integer

    Dim struniqueid, stracctid As String
    ''' <summary>
    ''' Set at the start of each method from the event collection and read by the checks that follow
    ''' in the same call.
    ''' </summary>
    Dim strMnuID, strOprBrID, strLang, strBusnDt, strOPRTN, strDatetime, strReadMsg, StrMsg, StrMsgParam, Strappend As String

    Dim StrtblNm, StrFldNm As String
    Dim ObjWELNONO As New clsWELNONO
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Answers FuncCheckAcctID lookups on branch, product and account.
    ''' </summary>
    Dim objdal As New clsDALBusnValidation
    ''' <summary>
    ''' Answers FnChkProductID and FnChkHeadCode lookups.
    ''' </summary>
    Dim objdal1 As New DALINTAcctMaster
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' The hi-IN culture governs the conversion of both the open date and the business date.
    ''' </summary>
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As New FRW.TTDeveloper.StrManip
    '-----------------------------------------------------------------------------------------------------------
    '                               KeyField Validation
    '-----------------------------------------------------------------------------------------------------------
    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        Dim objArrData() As Collection
        Dim arrData(), objArrDataValid() As String
        Dim ds As DataSet
        Dim strOutput() As String
        Try
            '-----------------------------------------------------------------------------------------
            ds = New DataSet
            ' Slot 0 returns "0" for fail or "-1" for pass, and slot 1 returns the rebuilt XML.
            ' Slot 2 stays empty.
            strOutput = New String(2) {}
            objArrDataValid = New String(2) {}
            arrData = New String(2) {}
            ' Both flags begin as "-1"; a flag fails the record only when it holds "0".
            arrData(0) = "-1"
            objArrDataValid(0) = "-1"
            ' The screen schema from ScrXmlSchema is used to parse strxml into objArrData and ds.
            objxml.FuncGetXMLString(strxml, objArrData, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(objArrData, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(objArrData, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(objArrData, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(objArrData, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(objArrData, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(objArrData, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(objArrData, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(objArrData, "evBrID")
            ' User, menu and timestamp are concatenated into the key, for example "U7", "M12" and
            ' "1030" give "U7M121030". Every data-access call in this class takes the key first.
            struniqueid = strcrtdby & strMnuID & strDatetime

            Dim StrBrID As String
            StrtblNm = "INT_tAcctMst"
            '------------------------------------------------------------------------
            'Branch Validation
            '------------------------------------------------------------------------
            StrBrID = ds.Tables(0).Rows(0)("BrID")
            Dim objclscommon As New DAL_SAMCommon
            Dim Isvalid_Branch As Boolean
            ' A branch failure is recorded directly in strOutput(0), which the final test checks
            ' alongside arrData and objArrDataValid.
            Isvalid_Branch = objclscommon.FnIsValidBrId(struniqueid, StrBrID, strOprBrID, strMnuID)
            If Isvalid_Branch = True Then
            Else
                strOutput(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012",
                                             "Validation", objttdev.FNReadResource("V012", strLang, "MSG"), "")
            End If
            Dim prodid As String
            prodid = ds.Tables(0).Rows(0)("PrdID")
            ' An empty string from FnChkProductID means the product failed; the account lookup is
            ' then skipped.
            If (objdal1.FnChkProductID(struniqueid, prodid) = "") Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009",
                                       "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                objArrDataValid(0) = "0"
            End If
            ' The account lookup runs only when the product passed; otherwise the flag becomes
            ' "0".
            If objArrDataValid(0) = "-1" Then
                'Account ID Validation
                colParam = New Collection
                ' The values go in as BrID, PrdID, AcctID, the order in which FuncCheckAcctID
                ' receives them.
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                ' The returned array takes the place of arrData, and its slot 0 becomes the
                ' account flag.
                arrData = objdal.FuncCheckAcctID(struniqueid, colParam)
                ' When the operation is "N" and the lookup returns "-1", V023 is raised with the
                ' AcctID caption and the flag turns to "0".
                If (arrData(0) = "-1") And (strOPRTN = "N") Then
                    Dim strMsgParam, strCaption, StrErrText, strFldName As String
                    Dim strBrName As String
                    strFldName = "AcctID"
                    strCaption = clsXMLMessage.FnReadCaption(_XMLSchema, strBrName, strFldName)
                    StrErrText = objttdev.FNReadResource("V023", strLang, "MSG")
                    strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, StrErrText)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsgParam, "")
                    arrData(0) = "0"
                ElseIf (arrData(0) = "0") And (strOPRTN <> "N") Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015",
                                     "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                Else
                    ' All other outcomes pass, for example "0" with "N", or "-1" with a tag other
                    ' than "N".
                    arrData(0) = "-1"
                End If
            Else
                arrData(0) = "0"
            End If
            ' One "0" in any flag fails the record; messages from every failed check are
            ' returned together.
            If (arrData(0) = "0") Or (objArrDataValid(0) = "0") Or (strOutput(0) = "0") Then
                strOutput(0) = "0"
            Else : strOutput(0) = "-1"
            End If
            ' The XML is rebuilt from the parsed data and every accumulated message, whatever the
            ' flag.
            strOutput(1) = objxml.FuncSetXMLString(objArrData, ds, strerrmsg)
            Return strOutput

        Catch ex As Exception
            ' The original exception is rethrown as is, and the DataSet is still disposed in
            ' Finally.
            Throw
        Finally
            If Not IsNothing(ds) Then
                ds.Dispose()
            End If
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------
    '                FUNCTION FOR RECORD VALIDATIONS
    '----------------------------------------------------------------------------------------------------------

    Public Function FnRecordValidation(ByVal strxml) As String()
        Dim objArrData() As Collection
        Dim ds As DataSet
        Dim arrData() As String

        Dim strOutput() As String
        Dim strPrdID As String

        Try
            ds = New DataSet
            strOutput = New String(2) {}
            arrData = New String(2) {}
            ' Slot 0 is the only flag used here, and it starts as a pass.
            arrData(0) = "-1"
            objxml.FuncGetXMLString(strxml, objArrData, ds, strerrmsg, _ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(objArrData, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(objArrData, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(objArrData, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(objArrData, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(objArrData, "evUsrBrwLang")
            ' The business date is needed for the open-date check and is not read by FnKeyvaldtn.
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(objArrData, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(objArrData, "evDateTime")
            struniqueid = strcrtdby & strMnuID & strDatetime

            StrtblNm = "INT_tAcctMst"
            '--------------------------------HEAD Validation-----------------------
            strPrdID = ds.Tables(0).Rows(0)("PrdID")
            Dim glhead As String
            Dim strHeadChk As String
            glhead = ds.Tables(0).Rows(0)("GLHeadId")

            strHeadChk = objdal1.FnChkHeadCode(struniqueid, strPrdID, glhead)


            ' An empty string and "0" from FnChkHeadCode both fail the head check with V011.
            If strHeadChk = "0" Or strHeadChk = "" Then
                arrData(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"), "")
            End If
            Dim DtAcctOpenDt As DateTime
            Dim DtBusinessDt As DateTime
            ' The open date comes from the table named INT_tAcctMst, not table 0, so the parsed
            ' DataSet must include that table name.
            DtAcctOpenDt = Convert.ToDateTime(ds.Tables(StrtblNm).Rows(0)("AcctOpenDt"), Cinfo)
            DtBusinessDt = Convert.ToDateTime(strBusnDt, Cinfo)
            ' DateDiff returns the whole days from the open date to the business date. For
            ' example, an open date of 5 June with business date 3 June gives -2 and fails with
            ' V007, while equal dates give 0 and pass.
            If (DateDiff("d", DtAcctOpenDt, DtBusinessDt) < 0) = True Then
                arrData(0) = "0"
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The pipe separates the two parameters for V007: the open-date caption and
                ' "Business Date".
                StrMsgParam = StrMsgParam & "|Business Date"
                StrMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", StrMsg, "")
            End If

            ' The account check runs only when both earlier checks passed and the operation tag is
            ' "GC".
            If ((arrData(0) = "-1") And (strOPRTN = "GC")) Then

                '----------------- Account ID Validation ----------------
                colParam = New Collection
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                arrData = objdal.FuncCheckAcctID(struniqueid, colParam)
                ' A "-1" from the lookup always fails here with V023; FnKeyvaldtn applies that
                ' rule only to "N".
                If arrData(0) = "-1" Then
                    Dim strMsgParam, strCaption, StrErrText, strFldName As String
                    Dim strBrName As String
                    strFldName = "AcctID"
                    strCaption = clsXMLMessage.FnReadCaption(_XMLSchema, strBrName, strFldName)
                    StrErrText = objttdev.FNReadResource("V023", strLang, "MSG")
                    strMsgParam = clsXMLMessage.FnAssgnMsgParam(strCaption, StrErrText)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsgParam, "")
                    arrData(0) = "0"
                Else
                    ' Any result other than "-1" is treated as a pass.
                    arrData(0) = "-1"
                End If
            End If
            ' The outcome depends on arrData(0) alone, so for tags other than "GC" only the head
            ' and date checks count.
            If arrData(0) = "0" Then
                strOutput(0) = "0"
            Else : strOutput(0) = "-1"
            End If
            strOutput(1) = objxml.FuncSetXMLString(objArrData, ds, strerrmsg)
            Return strOutput
        Catch ex As Exception
            Throw
        End Try

    End Function

#Region "Porperty"
    ''' <summary>
    ''' Holds the schema used when both methods parse their input XML; assign it before calling
    ''' either method.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return (_ScrXmlSchema)
        End Get

        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the XML that supplies field captions for the V023 and V007 message parameters.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return (_XMLSchema)
        End Get

        Set(ByVal Value As String)
            _XMLSchema = Value
        End Set
    End Property

#End Region

End Class
