' Validates a fund-position account request received as XML, in two stages. Each stage returns an
' array whose first element is a flag ("0" for failure, "-1" for success) and whose second element
' is the request XML rebuilt with any validation messages appended. FnKeyvaldtn checks the branch,
' the product and the account key. FnRecordValidation checks the GL head code, then the account
' opening date against the business date, then the account ID for the "GC" operation. Both methods
' parse the XML into header collections and a DataSet, store header values such as user, menu and
' language in instance fields, and collect messages in strerrmsg, reading the schema and caption
' properties along the way.
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper

''''Assignment OF Namespace and class Name 
Public Class BL_FundPosition
    Dim colParam As Collection
    Dim strerrmsg As String

    ''' <summary>
    ''' _ScrXmlSchema is the schema given to the XML parser; _XMLSchema holds the caption schema
    ''' that FnReadCaption uses to name fields inside messages.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
    ''' <summary>
    ''' Header values taken from each request; each validation method overwrites them, so they
    ''' reflect only the latest call on this instance.
    ''' </summary>
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid As String
    Dim stracctid As String
    Dim strMnuID As String
    Dim strOprBrID As String
    Dim strLang As String
    Dim strBusnDt As String
    Dim strOPRTN As String
    Dim strDatetime As String
    Dim strReadMsg As String
    Dim StrMsg As String
    Dim StrMsgParam As String
    Dim Strappend As String
    Dim StrtblNm As String
    Dim StrFldNm As String


    Dim ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objdal As New clsDALBusnValidation
    Dim objdal1 As New DALINTAcctMaster
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Culture used to parse dates in FnRecordValidation, so both the opening date and the business
    ''' date are read in hi-IN date order whatever the server culture is.
    ''' </summary>
    Dim Cinfo As New Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        Try

            Dim ColnEntVar() As Collection
            Dim dsData As New DataSet
            ' Each array has three slots, but only index 0 (the flag) and index 1 (the rebuilt
            ' XML) are filled.
            Dim IntResult() As String = New String(2) {}
            Dim strResult() As String = New String(2) {}
            Dim result() As String = New String(2) {}
            Dim strProName As String
            Dim strHeadname As String
            Dim StrStatus As String
            Dim objBusns As clsDALBusnValidation
            Dim Msg, prdname As String
            Dim strTblName As String

            ' IntResult tracks the branch check, result the product check and strResult the
            ' account check. Any one set to "0" fails the reply.
            strResult(0) = "-1"
            result(0) = "-1"

            objxml.FuncGetXMLString(strxml, ColnEntVar, dsData, strerrmsg, ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrID")
            ' Key passed to every data-access call; for example user "U1", menu "M2" and date-time
            ' "T3" give "U1M2T3".
            struniqueid = strcrtdby & strMnuID & strDatetime

            StrtblNm = "INT_tAcctMst"
            ' Key values come only from the first row of the first table in the parsed DataSet.
            Dim Strbrid As String = dsData.Tables(0).Rows(0).Item("BrID")
            Dim objDALSamComnMast As New DAL_SAMCommon
            Dim blChk As Boolean
            ' A failed branch check only sets the flag and appends V012, so the product and
            ' account checks still run and every error is reported in one reply.
            blChk = objDALSamComnMast.FnIsValidBrId(struniqueid, Strbrid, strOprBrID, strMnuID)

            If blChk = True Then
            Else
                IntResult(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"), "")
            End If

            Dim strPrdid As String = dsData.Tables(0).Rows(0).Item("PrdID")
            ' An empty string from the product lookup is taken to mean the product does not exist.
            If objdal1.FnChkProductID(struniqueid, strPrdid) = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                result(0) = "0"
            End If

            ' The account lookup runs only when the product check passed.
            If result(0) = "-1" Then
                colParam = New Collection
                colParam.Add(dsData.Tables(0).Rows(0).Item("BrID"))
                colParam.Add(dsData.Tables(0).Rows(0).Item("PrdID"))
                colParam.Add(dsData.Tables(0).Rows(0).Item("AcctID"))
                ' The array returned by FuncCheckAcctID replaces strResult, and its first element
                ' decides the outcome; the parameters are added in BrID, PrdID, AcctID order.
                strResult = objdal.FuncCheckAcctID(struniqueid, colParam)
                Dim strfieldname As String
                Dim strcapid As String
                Dim strcaption As String
                ' With tag "N", a lookup result of "-1" fails with V023, which names the AcctID
                ' caption; with any other tag, "0" fails with V015. The remaining pairs pass: for
                ' example, tag "N" with "0" reaches the Else and leaves "-1".
                If strResult(0) = "-1" And strOPRTN = "N" Then
                    strfieldname = "AcctID"
                    strcapid = clsXMLMessage.FnReadCaption(_XMLSchema, strTblName, strfieldname)
                    Msg = objttdev.FNReadResource("V023", strLang, "MSG")
                    strcaption = clsXMLMessage.FnAssgnMsgParam(strcapid, Msg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strcaption, "")
                    strResult(0) = "0"
                ElseIf strResult(0) = "0" And strOPRTN <> "N" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                Else
                    strResult(0) = "-1"
                End If
            Else
                ' A failed product check also marks the account check as failed, without adding a
                ' second message.
                strResult(0) = "0"
            End If

            ' The reply fails if any flag is "0".
            If strResult(0) = "0" Or result(0) = "0" Or IntResult(0) = "0" Then
                IntResult(0) = "0"
            Else
                IntResult(0) = "-1"
            End If

            ' The rebuilt XML carries every message appended above back to the caller.
            IntResult(1) = objxml.FuncSetXMLString(ColnEntVar, dsData, strerrmsg)
            Return IntResult
        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnRecordValidation(ByVal strxml As Object) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim dsData As New DataSet
            Dim strResult() As String = New String(2) {}
            Dim StrStatus As String
            Dim objBusns As clsDALBusnValidation
            Dim intStatus As Integer
            Dim strhead As String
            Dim strCode As String
            Dim strOpnDt As DateTime
            Dim strcurDt As DateTime
            Dim StrFieldname As String
            Dim IntResult() As String = New String(2) {}
            Dim stroperation As String
            Dim fieldname As String
            Dim capid As String
            Dim Msg As String
            Dim strcaption As String
            Dim strTblName As String

            strResult(0) = "-1"

            objxml.FuncGetXMLString(strxml, ColnEntVar, dsData, strerrmsg, ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            struniqueid = strcrtdby & strMnuID & strDatetime
            StrtblNm = "INT_tAcctMst"
            Dim Strprdid As String = dsData.Tables(0).Rows(0).Item("PrdID")
            strCode = dsData.Tables(0).Rows(0).Item("GLHeadId")
            ' FnChkHeadCode checks the GL head code against the product; "0" or empty fails with
            ' V011, but the date check still runs.
            strhead = objdal1.FnChkHeadCode(struniqueid, Strprdid, strCode)
            If strhead = "0" Or strhead = "" Then
                strResult(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"), "")
            End If

            ' The opening date is read from the table named INT_tAcctMst, while the product and
            ' head code come from the first table.
            strOpnDt = Convert.ToDateTime(dsData.Tables(StrtblNm).Rows(0).Item("AcctOpenDt"), Cinfo)
            strcurDt = Convert.ToDateTime(strBusnDt, Cinfo)

            ' DateDiff counts whole days from the opening date to the business date. An opening
            ' date one day after the business date gives -1 and fails; the same day gives 0 and
            ' passes.
            If DateDiff("d", strOpnDt, strcurDt) < 0 Then
                strResult(0) = "0"
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The two message parameters, the opening-date caption and "Business Date", are
                ' joined with "|" for FnAssgnMsgParam.
                StrMsgParam = StrMsgParam & "|Business Date"
                Msg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", Msg, "")
            End If

            ' The account lookup runs only when every earlier check passed and the tag is "GC";
            ' here a result of "-1" fails with V023, whereas FnKeyvaldtn fails tags other than "N"
            ' on "0".
            If strResult(0) = "-1" And strOPRTN = "GC" Then
                colParam = New Collection
                colParam.Add(dsData.Tables(0).Rows(0).Item("BrID"))
                colParam.Add(dsData.Tables(0).Rows(0).Item("PrdID"))
                colParam.Add(dsData.Tables(0).Rows(0).Item("AcctID"))
                strResult = objdal.FuncCheckAcctID(struniqueid, colParam)
                If strResult(0) = "-1" Then
                    fieldname = "AcctID"
                    capid = clsXMLMessage.FnReadCaption(_XMLSchema, strTblName, fieldname)
                    Msg = objttdev.FNReadResource("V023", strLang, "MSG")
                    strcaption = clsXMLMessage.FnAssgnMsgParam(capid, Msg)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strcaption, "")
                    strResult(0) = "0"
                Else
                    strResult(0) = "-1"
                End If
            End If

            If strResult(0) = "0" Then
                IntResult(0) = "0"
            Else
                IntResult(0) = "-1"
            End If
            IntResult(1) = objxml.FuncSetXMLString(ColnEntVar, dsData, strerrmsg)
            Return IntResult
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Schema passed to FuncGetXMLString whenever a request is parsed.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Caption schema kept in _XMLSchema and read by FnReadCaption when a message names a field.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal Value As String)
            _XMLSchema = Value
        End Set
    End Property

End Class
