' Validates an account-master request. FnKeyvaldtn checks the key fields (branch, product and
' account ID), and FnRecordValidation checks the record (head code, opening date, and the account
' ID on GC). Each method parses the XML against ScrXmlSchema and builds a unique ID for the DAL
' calls. Each appends coded messages to strerrmsg and returns a three-slot array of status and
' re-serialised XML. Slot 0 is "0" when any check failed and "-1" otherwise. Captions for message
' parameters are read from the schema set through ScrXmlCaption.
Imports System.Globalization
Imports System.Data
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_WELNONO
Public Class BL_MedicalAid
    Dim colParam As Collection
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
    Dim strscreen, strcrtdby, strcrtddt As String
    Dim intResult As Integer
    Dim struniqueid, stracctid As String
    Dim strMnuID, strOprBrID, strLang, strBusnDt, strOPRTN, strDatetime, strReadMsg As String
    Dim StrMsg, StrMsgParam, Strappend As String
    Dim StrtblNm, StrFldNm As String


    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objdal As New clsDALBusnValidation
    Dim objdal1 As New DALINTAcctMaster
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN


    ''' <summary>
    ''' Dates are parsed with hi-IN culture, day before month, whatever the server culture is. The
    ''' True argument lets user overrides of that culture apply.
    ''' </summary>
    Dim Cinfo As CultureInfo = New CultureInfo("hi-IN", True)
    Dim objttdev As New TTDeveloper.StrManip

    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        Try

            Dim bIsValidBrID As Boolean
            Dim eleval() As Collection
            Dim dsxml As New DataSet
            Dim strret(2) As String
            Dim brID, Prdid As String
            Dim bRet(2), sRet(2) As String


            ' strret tracks the branch check, bRet the account check and sRet the product check.
            ' "-1" means passed.
            bRet(0) = "-1"
            sRet(0) = "-1"

            objxml.FuncGetXMLString(strxml, eleval, dsxml, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(eleval, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(eleval, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(eleval, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(eleval, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(eleval, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(eleval, "evBrID")

            ' The unique ID is a plain concatenation of user, menu and timestamp; for example
            ' "U1", "M5" and "T9" give "U1M5T9". Every DAL call below receives it.
            struniqueid = strcrtdby & strMnuID & strDatetime
            StrtblNm = "INT_tAcctMst"
            ' Key fields come from the first row of the first table, so a request without that row
            ' throws here.
            brID = dsxml.Tables(0).Rows(0)("BrID")

            Dim objSAMCommon As New DAL_SAMCommon
            ' The record's branch is checked against the operating branch from evBrID for this
            ' menu. A failure sets strret(0) to "0" at once, while a pass leaves it Nothing until
            ' the final combination.
            bIsValidBrID = objSAMCommon.FnIsValidBrId(struniqueid, brID, strOprBrID, strMnuID)
            If bIsValidBrID Then
            Else
                strret(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"), "")
            End If


            Prdid = dsxml.Tables(0).Rows(0)("PrdID")
            ' An empty result from the product lookup appends V009 and marks the product check as
            ' failed.
            If objdal1.FnChkProductID(struniqueid, Prdid) = "" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                sRet(0) = "0"
            End If


            ' The account lookup runs only when the product passed. Otherwise bRet is forced to
            ' "0" so the status fails without adding a second message.
            If sRet(0) = "-1" Then
                colParam = New Collection
                colParam.Add(dsxml.Tables(0).Rows(0)("BrID"))
                colParam.Add(dsxml.Tables(0).Rows(0)("PrdID"))
                colParam.Add(dsxml.Tables(0).Rows(0)("AcctID"))
                ' bRet is replaced by the array the DAL returns, so its starting "-1" no longer
                ' applies.
                bRet = objdal.FuncCheckAcctID(struniqueid, colParam)

                ' For operation N, a "-1" from the lookup counts as a failure, and the AcctID
                ' caption is put into the V023 text. For other operations a "0" gives V015 and
                ' stays failed. The remaining combinations count as passed.
                If bRet(0) = "-1" And (strOPRTN = "N") Then
                    Dim msgId As String = "AcctID"
                    Dim msgcapt As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, Nothing, msgId)
                    Dim msgdesc As String = objttdev.FNReadResource("V023", strLang, "MSG")
                    Dim strMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(msgcapt, msgdesc)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsg, "")
                    bRet(0) = "0"
                ElseIf bRet(0) = "0" And strOPRTN <> "N" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                Else
                    bRet(0) = "-1"
                End If
            Else
                bRet(0) = "0"
            End If

            ' Example: branch valid, product found, operation E and lookup "0". Only bRet is "0",
            ' but slot 0 still becomes "0" because any single failure fails the whole request.
            If bRet(0) = "0" Or sRet(0) = "0" Or strret(0) = "0" Then
                strret(0) = "0"
            Else
                strret(0) = "-1"
            End If
            strret(1) = objxml.FuncSetXMLString(eleval, dsxml, strerrmsg)

            Return strret

        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnRecordValidation(ByVal strxml) As String()
        Try
            Dim eleval() As Collection
            Dim dsxml As New DataSet

            Dim strret(2) As String
            Dim strGLId, strHdCode As String
            Dim dtBusnDt, dtCrtdDt As DateTime
            Dim strHeadChk As String

            Dim bRet(2) As String
            bRet(0) = "-1"

            objxml.FuncGetXMLString(strxml, eleval, dsxml, strerrmsg, _ScrXmlSchema)

            strOPRTN = objWELNONOGEN.FnRtnEntColValue(eleval, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(eleval, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(eleval, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(eleval, "evUsrBrwLang")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(eleval, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(eleval, "evDateTime")

            struniqueid = strcrtdby & strMnuID & strDatetime
            StrtblNm = "INT_tAcctMst"

            strHdCode = dsxml.Tables(0).Rows(0)("PrdID")
            strGLId = dsxml.Tables(0).Rows(0)("GLHeadId")

            ' PrdID is sent as the head code together with GLHeadId. A result of "0" or "" appends
            ' V011, but the date check still runs afterwards.
            strHeadChk = objdal1.FnChkHeadCode(struniqueid, strHdCode, strGLId)

            If strHeadChk = "0" Or strHeadChk = "" Then
                bRet(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"), "")

            End If
            ' AcctOpenDt is read from the table named INT_tAcctMst rather than from Tables(0), so
            ' the parsed DataSet must contain a table with that name.
            dtCrtdDt = Convert.ToDateTime(dsxml.Tables(StrtblNm).Rows(0)("AcctOpenDt"), Cinfo)
            dtBusnDt = Convert.ToDateTime(strBusnDt, Cinfo)
            ' DateDiff counts days from the opening date to the business date. For example,
            ' opening on the 15th with a business date of the 10th gives -5, which appends V007.
            If DateDiff("d", dtCrtdDt, dtBusnDt) < 0 Then
                bRet(0) = "0"
                StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The V007 text takes two parameters joined by "|": the AcctOpenDt caption and the
                ' fixed words Business Date.
                StrMsgParam = StrMsgParam & "|Business Date"
                Dim strDtMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", strDtMsg, "")

            End If

            ' The account-ID check runs only for operation GC and only when the head-code and date
            ' checks passed. A "-1" from the lookup then becomes V023 and status "0".
            If bRet(0) = "-1" And strOPRTN = "GC" Then
                colParam = New Collection
                colParam.Add(dsxml.Tables(0).Rows(0)("BrID"))
                colParam.Add(dsxml.Tables(0).Rows(0)("PrdID"))
                colParam.Add(dsxml.Tables(0).Rows(0)("AcctID"))
                bRet = objdal.FuncCheckAcctID(struniqueid, colParam)

                If bRet(0) = "-1" Then
                    Dim msgId As String = "AcctID"
                    Dim msgcapt As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_XMLSchema, Nothing, msgId)
                    Dim msgdesc As String = objttdev.FNReadResource("V023", strLang, "MSG")
                    Dim strMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(msgcapt, msgdesc)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsg, "")
                    bRet(0) = "0"
                Else
                    bRet(0) = "-1"
                End If
            End If

            If bRet(0) = "0" Then
                strret(0) = "0"
            Else
                strret(0) = "-1"
            End If
            strret(1) = objxml.FuncSetXMLString(eleval, dsxml, strerrmsg)

            Return strret

        Catch ex As Exception
            Throw
        End Try
    End Function

    Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored in _XMLSchema, which FnReadCaption uses to find the field captions for
    ''' V023 and V007. If it has not been set, Nothing is passed.
    ''' </summary>
    Property ScrXmlCaption() As String
        Get
            Return _XMLSchema
        End Get
        Set(ByVal value As String)
            _XMLSchema = value
        End Set
    End Property
End Class
