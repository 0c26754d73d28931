' Validates the INT_tBnkGuarntReg row of the bank guarantee register screen. It parses the request
' XML into entity values and a DataSet, then checks the row through data-layer lookups.
' FnKeyFieldValdtion checks branch and product and, for operations other than "N", the account ID;
' FnRecordValidation checks the customer ID; FnChkDelBnkGuarntReg fails with V099 unless the data
' layer's FnBnkGuarntRegChk returns "-1". Each returns a string array with status in index 0 ("0"
' fail, "-1" pass) and XML or message text in index 1, while FuncSelectDetails and FuncInitComp
' forward straight to the data layer.
Namespace INTACCTS.BL
Public Class BLINTAcctBnkGuarReg
#Region "Declaration Area"
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDAL As New WELNONO.INTACCTS.DAL.DALINTAcctBnkGuarReg
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBLValdn As New clsDALBusnValidation
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim P_strType As String
    Dim P_CnStr As String
    ''' <summary>
    ''' Shared by all three validation methods on the instance; each appends to it and none of them
    ''' resets it before appending.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim struniqueid As String	    'used  for storing unique id
    Dim strMnuId As String
    Dim strlang As String
    Dim mode As String
    Dim retval As String
    Dim intretval As Integer
    Dim intResult As Integer
    Dim CusId As String
    Dim Brid As String
    Dim strretval As String = "-1"
    'Variables used for getting the values from xml
    Dim ColnEntVar() As Collection	'To capture the node values for xml into entity variables
    Dim strScrID As String		    'Screen ID
    Dim strUID As String			'user id
    Dim strLogDt As String
    Dim strBusDt As String			'current date
    Dim strOPRTN As String			'operation
    Dim SectorCode As String
    Dim StrtblNm As String			'table name
    Dim StrFldNm As String			'field name
    Dim StrMsgParam As String		'message param
    Dim strerrmsg1 As String
    Dim strret1 As String
    Dim XMLSchema As String			'Used to store the xml schema (i.e, xml caption)
    Dim strBrID As String
    Dim strPrdID As String
    Dim strAcctID As String
    Dim strAlterAcctID As String
    Dim strCusBrID As String
    Dim strCusID As String
    Dim strAppRegNo As String
    Dim strIntDiv(2) As String				    'intitialization of variable
    Dim strIntDivVal(2) As String
    ''' <summary>
    ''' strLclRet and strRet are instance arrays used by FnKeyFieldValdtion; strRet itself is
    ''' returned, so a later call on the same instance overwrites the array a caller already holds.
    ''' </summary>
    Dim strLclRet(2) As String
    Dim strGroupID(2) As String
    Dim strRet(2) As String
    ''' <summary>
    ''' Instance DataSet filled by FnKeyFieldValdtion; the other methods declare a local ds of their
    ''' own.
    ''' </summary>
    Dim ds As New DataSet
#End Region
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    ''' <summary>
    ''' Forwards component initialisation to the data-layer object and rethrows any exception
    ''' unchanged.
    ''' </summary>
    Public Function FuncInitComp()
        Try

            objDAL.FuncInitComp()
        Catch
            Throw
        Finally

        End Try


    End Function


    ''' <summary>
    ''' Passes the key fields straight to the data layer's select and returns its string result.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal Brid As String, ByVal prdid As String, ByVal acctid As String) As String
        Try
            Return objDAL.FuncINT_sSelBnkGuarntReg(UniqueId, Brid, prdid, acctid)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the caller's strUnqID for every lookup rather than building one from the XML values.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Dim strStackTrace As String
        Try
            ' Status starts as pass and any failing check sets it to "0"; the branch and product
            ' checks are independent, so V012 and V009 can both be appended in one call.
            strLclRet(0) = "-1"
            'Read & Populate values from XML into entity variables
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, "")
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuId = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' An empty branch name from the lookup means the BrID is unknown.
            If objBLValdn.Fn_SAM_sSelBrName(strUnqID, ds.Tables("INT_tBnkGuarntReg").Rows(0)("BrID")) = "" Then
                strLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
            End If
            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("INT_tBnkGuarntReg").Rows(0)("PrdID")) = "" Then
                strLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")
            End If
            ' For a new ("N") operation or an empty AcctID the account lookup is skipped, and the
            ' status comes only from the branch and product checks.
            If strOPRTN <> "N" Then
                If ds.Tables("INT_tBnkGuarntReg").Rows(0)("AcctID") <> "" Then  'first field key
                    StrtblNm = "INT_tBnkGuarntReg"
                    StrFldNm = "AcctID"
                    strAcctID = ds.Tables("INT_tBnkGuarntReg").Rows(0)("AcctID")
                    strPrdID = ds.Tables("INT_tBnkGuarntReg").Rows(0)("PrdID")
                    ' A "0" in index 0 of the lookup result fails: V002 is filled with the AcctID
                    ' caption read from ScrXmlCaption.
                    If objDAL.FnCheckAcctID(strUnqID, strPrdID, strAcctID)(0) = "0" Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                        strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "Validation", strret1, "")
                        strLclRet(1) = strerrmsg
                        strRet(0) = "0"
                    End If
                End If
            End If

            ' Index 0 gets the combined status and index 1 the XML rebuilt with all appended
            ' messages.
            strRet(0) = strLclRet(0)
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return strRet
        Catch ex As Exception
            strStackTrace = Err.Description
            Throw
        End Try
    End Function

    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        ' These locals shadow the instance fields of the same names, so this method neither reads
        ' nor changes the data FnKeyFieldValdtion stored.
        Dim ColnEntVar() As Collection     'user entered values of the screen
        Dim ds As New DataSet         'contains hidden fields, variables and many more............
        Dim strStr As String
        Dim strLang As String               'lang = 'ENG' etc
        Dim strtblname As String            'table  name
        Dim strColNm As String              'column name
        Dim strColvalue As String           'value corresponding to fieldname (column name)
        Dim FunckeyValChk(2) As String
        Dim FuncIsValidCusID(2) As String

        Try
            'Read values from the xml
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            strStr = ""
            StrMsgParam = ""
            strerrmsg1 = ""
            strtblname = "INT_tBnkGuarntReg"
            strColNm = "CusID"
            strColvalue = ds.Tables("INT_tBnkGuarntReg").Rows(0)("CusID")

            'not empty
            If Not (strColvalue = "") Then
                FuncIsValidCusID = objDAL.FuncIsValidCusID(strunqid, strColvalue)

                'whether customer ( strColvalue ) is valid or not ?
                If FuncIsValidCusID(0) = "0" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtblname, strColNm)
                    'In case not Valid ID  -- not exists-->
                    'Read the error message V002
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    strStr = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    'Append the error msg into error msg string
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strStr, "")
                End If
            End If
            ' Worked case: CusID "C1" with a lookup result of "0" gives status "0" and one V002
            ' message that names the CusID caption.
            If FuncIsValidCusID(0) = "0" Then
                FunckeyValChk(0) = "0"
            Else
                FunckeyValChk(0) = "-1"
            End If

            FunckeyValChk(1) = strerrmsg
            ' Index 1 ends up holding the rebuilt XML, which carries the appended messages.
            FunckeyValChk(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return FunckeyValChk
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' On failure, index 1 holds the raw message string rather than rebuilt XML, unlike the other
    ''' validators in this class.
    ''' </summary>
    Public Function FnChkDelBnkGuarntReg(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ColnEntVar() As Collection
            Dim ds As New DataSet
            Dim FunckeyValChk(2) As String
            Dim strModChk(2) As String
            objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")         'FRW
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")         'FRW
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")      'data column
            strMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")          'FRW

            strBrID = ds.Tables("INT_tBnkGuarntReg").Rows(0)("BrID")
            strPrdID = ds.Tables("INT_tBnkGuarntReg").Rows(0)("PrdID")
            strAcctID = ds.Tables("INT_tBnkGuarntReg").Rows(0)("AcctID")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strModChk = objDAL.Fn_schkModBnkGuarntReg(struniqueid, strBrID, strPrdID, strAcctID)

            ' Copies this object's schema and caption onto the data-layer object before
            ' FnBnkGuarntRegChk is called, so that call works with the same screen XML settings.
            objDAL.ScrXmlCaption = Me.ScrXmlCaption
            objDAL.ScrXmlSchema = Me.ScrXmlSchema

            retval = objDAL.FnBnkGuarntRegChk(struniqueid, strBrID, strPrdID, strAcctID)
            ' Any result other than "-1" fails with V099, including Nothing, which compares as an
            ' empty string; "-1" passes. The two branches cover every value, so each call returns
            ' from one of them.
            If Not retval = "-1" Then
                FunckeyValChk(0) = "0"

                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V099", "VALIDATION", objttdev.FNReadResource("V099", strlang, "MSG"), "")
                FunckeyValChk(1) = strerrmsg
                Return FunckeyValChk
            End If

            If retval = "-1" Then
                FunckeyValChk(0) = "-1"
                FunckeyValChk(1) = strerrmsg
                Return FunckeyValChk
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
