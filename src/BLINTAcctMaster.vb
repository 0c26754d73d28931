' Validates an account-master request, sent as XML, before it is saved. FnKeyvaldtn checks the key
' fields: branch, product and account ID. FnRecordValidation checks the record itself: the GL head
' against the product, the opening date against the business date, and the account ID when the
' operation is "GC". Both methods parse the request into a parameter collection and a DataSet,
' then read session values into the class fields. From user, menu and date-time they build the
' unique id that every data-layer check receives. Each failed check appends a coded, localized
' message to the shared strerrmsg, and element 0 of the returned array carries the overall result.
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO

Public Class BLINTAcctMaster

#Region "Global Variable Declaration Section"
    ''' <summary>
    ''' Rebuilt before each account check with BrID, PrdID and AcctID, in that order, from the first
    ''' row of the request's first table.
    ''' </summary>
    Dim colParam As Collection
    ''' <summary>
    ''' Holds the accumulated validation messages; it is passed to the XML parser and is written
    ''' back into the returned XML.
    ''' </summary>
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _XMLSchema As String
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
    Dim objxml As New TTXMLMessage.clsXMLMessage
    Dim objdal As New clsDALBusnValidation
    Dim objdal1 As New DALINTAcctMaster
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Culture used to parse AcctOpenDt and the business date, so their day and month order follows
    ''' the hi-IN format.
    ''' </summary>
    Dim Cinfo As New Globalization.CultureInfo("hi-IN", True)
    Dim objttdev As New TTDeveloper.StrManip
#End Region

#Region "Method"

#Region "Method For Checking Of Key Validation at the Time of Modification and Authorization"

    ''' <summary>
    ''' Runs the branch, product and account checks in order, collecting a message for each failure.
    ''' It returns element 0 as "-1" if all pass or "0" if any fails, and element 1 as the rebuilt
    ''' request XML.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal strxml As String) As String()
        Dim objSAMCommon As DAL_SAMCommon
        Dim dsxml As DataSet
        Dim strProdCode As String
        Dim strGLHeadID As String
        Dim strBrID As String
        Dim colParametersSDepst As Collection()


        Try
            dsxml = New DataSet
            Dim ErrObj(2) As String
            Dim ValueArray(2) As String
            Dim strOutPara(2) As String
            ' "-1" means passed and "0" means failed. strOutPara tracks the branch check, ErrObj
            ' the account check and ValueArray the product check.
            ErrObj(0) = "-1"
            ValueArray(0) = "-1"


            ' Fills colParametersSDepst with the session values and dsxml with the record; row 0
            ' of the first table is the record being checked.
            objxml.FuncGetXMLString(strxml, colParametersSDepst, dsxml, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evScrId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evUsrId")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evMnuId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evUsrBrwLang")
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evOprtnTag")
            strOprBrID = objWELNONOGEN.FnRtnEntColValue(colParametersSDepst, "evBrID")
            ' The id is a plain concatenation, so user "ADM", menu "AM01" and date-time "1030"
            ' give "ADMAM011030".
            struniqueid = strcrtdby + strMnuID + strDatetime
            StrtblNm = "INT_tAcctMst"
            strBrID = CType(dsxml.Tables(0).Rows(0)("BrID"), String)
            objSAMCommon = New DAL_SAMCommon
            Dim FlgValue As Boolean
            ' Compares the record's branch with the operator's branch for this menu; a failure is
            ' recorded but the later checks still run.
            FlgValue = objSAMCommon.FnIsValidBrId(struniqueid, strBrID, strOprBrID, strMnuID)
            If Not FlgValue Then
                strOutPara(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "Validation", objttdev.FNReadResource("V012", strLang, "MSG"), "")
            End If


            strProdCode = CType(dsxml.Tables(0).Rows(0)("PrdID"), String)
            ' An empty string from the product lookup counts as an unknown product.
            If (objdal1.FnChkProductID(struniqueid, strProdCode) = "") Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objttdev.FNReadResource("V009", strLang, "MSG"), "")
                ValueArray(0) = "0"
            End If

            ' The account check runs only when the product passed; otherwise ErrObj is forced to
            ' "0" below.
            If ValueArray(0) = "-1" Then
                colParam = New Collection
                colParam.Add(dsxml.Tables(0).Rows(0)("BrID"))
                colParam.Add(dsxml.Tables(0).Rows(0)("PrdID"))
                colParam.Add(dsxml.Tables(0).Rows(0)("AcctID"))
                ErrObj = objdal.FuncCheckAcctID(struniqueid, colParam)
                ' The check's result is read by operation: for new entries ("N") a "-1" is the
                ' failure case, and for other operations a "0" is.
                If (ErrObj(0) = "-1" And strOPRTN = "N") Then
                    Dim StrFldNm As String
                    Dim StrErrCaption As String
                    Dim StrErrText As String
                    Dim StrMsgParam As String
                    StrFldNm = "AcctID"
                    Dim StrTblName As String
                    StrErrCaption = clsXMLMessage.FnReadCaption(_XMLSchema, StrTblName, StrFldNm)
                    StrErrText = objttdev.FNReadResource("V023", strLang, "MSG")
                    StrMsgParam = clsXMLMessage.FnAssgnMsgParam(StrErrCaption, StrErrText)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsgParam, "")
                    ErrObj(0) = "0"
                ElseIf (ErrObj(0) = "0" And strOPRTN <> "N") Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objttdev.FNReadResource("V015", strLang, "MSG"), "")
                Else
                    ' All other combinations of check result and operation count as passed.
                    ErrObj(0) = "-1"
                End If
            Else
                ErrObj(0) = "0"
            End If

            ' A failure in any flag fails the whole call.
            If ErrObj(0) = "0" Or ValueArray(0) = "0" Or strOutPara(0) = "0" Then
                strOutPara(0) = "0"
            Else
                strOutPara(0) = "-1"
            End If
            ' Element 1 is the request XML rebuilt with strerrmsg, so the caller gets the messages
            ' along with the data.
            strOutPara(1) = objxml.FuncSetXMLString(colParametersSDepst, dsxml, strerrmsg)
            Return strOutPara
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Method for Record Validation"

    ''' <summary>
    ''' Checks the record contents and returns the same two-element result shape as FnKeyvaldtn.
    ''' Failed checks do not stop the later ones, except the account check, which needs the earlier
    ''' checks to have passed.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strxml As Object) As String()
        Dim ErrObj(2) As String
        Dim StrMsg As String
        Dim StrTblName As String

        Dim ds As DataSet
        Dim dtinput As DateTime
        Dim dtsbusdate As DateTime
        Dim colParamfrgDeposit As Collection()

        Dim strHeadChk As String
        Dim strBrID, strProdCode, strGLHeadID As String


        Try
            ds = New DataSet

            Dim ValueArray(2) As String
            ErrObj(0) = "-1"
            objxml.FuncGetXMLString(strxml, colParamfrgDeposit, ds, strerrmsg, _ScrXmlSchema)
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evOprtnTag")
            strMnuID = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evMnuId")
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evUsrBrwLang")
            ' The business date is needed only here, for the opening-date comparison.
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evBusnsDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colParamfrgDeposit, "evDateTime")
            struniqueid = strcrtdby + strMnuID + strDatetime
            StrtblNm = "INT_tAcctMst"

            strProdCode = CType(ds.Tables(0).Rows(0)("PrdID"), String)
            strGLHeadID = CType(ds.Tables(0).Rows(0)("GLHeadId"), String)

            strHeadChk = objdal1.FnChkHeadCode(struniqueid, strProdCode, strGLHeadID)
            ' A "0" or empty result from the GL head check both mean the head does not belong to
            ' the product.
            If (strHeadChk = "0" Or strHeadChk = "") Then
                ErrObj(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V011", "VALIDATION", objttdev.FNReadResource("V011", strLang, "MSG"), "")
            End If

            ' BSInput Date validation(Input Date should not be greater than business date)

            dtinput = Convert.ToDateTime(ds.Tables(StrtblNm).Rows(0)("AcctOpenDt"), Cinfo)
            dtsbusdate = Convert.ToDateTime(strBusnDt, Cinfo)

            ' DateDiff returns business date minus opening date in days, so an opening day of 15
            ' against business day 10 gives -5 and fails; equal dates give 0 and pass.
            If (DateDiff("d", dtinput, dtsbusdate) < 0) Then
                ErrObj(0) = "0"
                StrMsgParam = clsXMLMessage.FnReadCaption(_XMLSchema, StrtblNm, "AcctOpenDt")
                ' The V007 text takes pipe-separated parameters: the opening-date caption and the
                ' literal "Business Date".
                StrMsgParam = StrMsgParam + "|" + "Business Date"
                StrMsg = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objttdev.FNReadResource("V007", strLang, "MSG"))
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V007", "VALIDATION", StrMsg, "")
            End If

            ' The account check runs only for the "GC" operation and only when the head and date
            ' checks passed.
            If ErrObj(0) = "-1" And strOPRTN = "GC" Then
                colParam = New Collection
                colParam.Add(ds.Tables(0).Rows(0)("BrID"))
                colParam.Add(ds.Tables(0).Rows(0)("PrdID"))
                colParam.Add(ds.Tables(0).Rows(0)("AcctID"))
                ErrObj = objdal.FuncCheckAcctID(struniqueid, colParam)
                ' In this method a "-1" from the account check is treated as a failure and
                ' reported as V023.
                If (ErrObj(0) = "-1") Then
                    Dim StrFldNm As String
                    Dim StrErrCaption As String
                    Dim StrErrText As String

                    StrFldNm = "AcctID"
                    StrErrCaption = clsXMLMessage.FnReadCaption(_XMLSchema, StrTblName, StrFldNm)
                    StrErrText = objttdev.FNReadResource("V023", strLang, "MSG")
                    StrMsg = clsXMLMessage.FnAssgnMsgParam(StrErrCaption, StrErrText)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", StrMsg, "")
                    ErrObj(0) = "0"
                Else
                    ErrObj(0) = "-1"
                End If
            End If

            ' Reduces the outcome to element 0 of the returned array, with "0" for any failure and
            ' "-1" otherwise.
            If ErrObj(0) = "0" Then
                ValueArray(0) = "0"
            Else
                ValueArray(0) = "-1"
            End If
            ValueArray(1) = objxml.FuncSetXMLString(colParamfrgDeposit, ds, strerrmsg)
            Return (ValueArray)
        Catch
            Throw
        End Try
    End Function
#End Region

#End Region


#Region "Properties Section"
    '#################### START OF PROPERTY SECTION FOR SCREEN CONTROL VALUES ####################################

    ''' <summary>
    ''' Property for schema and relational information of XML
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
    ''' Property for schema and relational information of XML
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ' Backed by _XMLSchema, which both validations pass to FnReadCaption to get field
            ' captions for their messages.
            Return _XMLSchema
        End Get
        Set(ByVal Value As String)
            _XMLSchema = Value
        End Set
    End Property

#End Region

End Class
