' Checks the key fields and the record of a one-time set registration received as XML, returning a
' result code with the request re-serialized. FnKeyFieldValdtion parses the request, gets header
' rows through FnBuildHdrXML and tests branch, product and account on every row, collecting each
' failure as a coded message. FnRecordValdtion compares the maturity date with the business date.
' FnKeyvaldtn and FnChkExists parse into local copies, but they set the shared strLang, which
' picks the language of messages read later on the same instance.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.INTACCTS.BL.BL_OneTimeSetReg
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.INTACCTS.DAL
Imports WELNONO.DAL_INTACCTS
Imports WELNONO.INTACCTS.DAL.DAL_SAM

Namespace INTACCTS.BL
  Public Class BL_OneTimeSetReg
    Private IntResult As Int32
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Handed back to callers without copying, so each call rewrites the array a previous caller
    ''' received.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private strBsnsXML As String
    ''' <summary>
    ''' Language for message text read through FNReadResource; FnKeyvaldtn and FnChkExists overwrite
    ''' it with the request's evUsrBrwLang value.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet
    Private dsDep As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private inti As Int32
    Private objXMLMsg As New clsXMLMessage
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New StrManip             'This object used for calling all user defined functions
    Private objBsnscmp As New clsBusnsOprtnComp
    Dim objDAL As New DAL_OneTimeSetReg
    ''' <summary>
    ''' Same type as objBSyGen; FnKeyvaldtn and FnChkExists read their entity values through this
    ''' instance instead.
    ''' </summary>
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Schema used by every parse in this class, including the two methods that read it through
    ''' this property, so set it before any call.
    ''' </summary>
    Public Property ScrXmlSchema() As String
      Get
        Return XMLSchema
      End Get
      Set(ByVal value As String)
        XMLSchema = value
      End Set
    End Property
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
      Try
        Dim objDALCom As DAL_SAMCommon
        Dim bIsValidBrId As Boolean
        ' IntResult -1 means no failure yet; any failed check sets it to 0, and it stays 0 for the
        ' rest of the loop.
        IntResult = -1
        StrLclRet(0) = "-1"
        dsDep = New DataSet
        '-- Converts XML string to Dataset and Fetches value from XML 
        objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
        '-- Write Business Validations to be done
        strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
        strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
        ' - To Get Header Grid Details
        dsHdrDet = New DataSet
        dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
        ' Every header row gets all three checks with no early exit, so messages pile up. Example:
        ' two rows, the first with an unknown product and the second with an unknown account, give
        ' V009 then V015 in StrErrMsg and "0" in slot 0.
        For inti = 0 To (dsHdrDet.Tables(0).Rows.Count - 1)

          objDALCom = New DAL_SAMCommon
          ' Branch validity is judged with the operating branch and the menu id as well as the
          ' branch in the row.
          bIsValidBrId = objDALCom.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
          If bIsValidBrId Then
          Else
            IntResult = 0
            StrLclRet(0) = "0"
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
          End If
          ' Reset before each lookup so the product and account outcomes do not carry over from
          ' the previous check or row; a branch failure survives only through IntResult and its
          ' message.
          StrLclRet(0) = "-1"
          If (objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "") Then
            StrLclRet(0) = "0"
          End If
          If Not (StrLclRet(0) = "-1") Then
            IntResult = 0
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
          End If
          StrLclRet(0) = "-1"
          ' The account must match the branch and product of its row.
          If (objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "") Then
            StrLclRet(0) = "0"
          End If
          If Not (StrLclRet(0) = "-1") Then
            IntResult = 0
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
          End If
        Next

        ' The Int32 becomes text: "0" after any failure, "-1" when every row passed.
        StrRet(0) = IntResult
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function

    ''' <summary>
    ''' Parses into locals that hide the fields of the same names, so the instance's dsDep,
    ''' ColnEntVar and StrRet are untouched; strLang is not hidden and is overwritten here.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

      Dim ColnEntVar() As Collection
      Dim MainDs As New DataSet
      Dim intResult As Int32
      Dim objXMLMsg As New clsXMLMessage
      Dim strmenuid, struserid, strlogdt, strdatetime, struserbrowlang As String
      Dim StrRet(2) As String
      Dim StrLclRet(2) As String
      Try
        objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, MainDs, StrErrMsg, ScrXmlSchema)
        strmenuid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
        struserid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
        strlogdt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
        strdatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
        strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

        If (StrRet(0) = "0") Then
          StrRet(0) = "0"
        Else
          StrRet(0) = "-1"
        End If

        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, MainDs, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function
    ''' <summary>
    ''' Like FnKeyvaldtn, parses the request into its own locals, reads the same entity values and
    ''' updates the shared strLang; slot 1 of the result carries the re-serialized request.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
      Dim strmenuid, struserid, strlogdt, strdatetime As String
      Dim strMainReturn() As String
      Dim strKeyDs As New DataSet
      Dim intResult As Int32
      Dim StrRet(2) As String
      Dim StrLclRet(2) As String
      Dim ColnEntVar() As Collection
      Dim MainDs As New DataSet
      Dim objXMLMsg As New clsXMLMessage
      Dim strvalues As String
      Try

        objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, MainDs, StrErrMsg, ScrXmlSchema)
        strmenuid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
        struserid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
        strlogdt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
        strdatetime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
        strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
        If StrLclRet(0) = "0" Then
          StrLclRet(0) = "0"
          StrLclRet(1) = StrErrMsg
          StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, MainDs, StrErrMsg)
        End If
        If StrLclRet(0) = "0" Then
          StrRet(0) = "0"
        Else
          StrRet(0) = "-1"
        End If
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, MainDs, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
      Try
        ' The shared result is reset before parsing so nothing from an earlier call leaks into
        ' this one.
        IntResult = -1
        StrLclRet(0) = "-1"
        dsDep = New DataSet
        '-- Converts XML string to Dataset and Fetches value from XML 
        objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
        strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
        strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

        ' An empty evMnuId in the request selects the record-level checks.
        If (strMnuID = "") Then
          ' -- It Means its From Record Validation
          ' -- Maturity Date Greater than Application date Or Equal
          If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
            ' The date is compared with the business date, so a maturity date on that day
            ' passes and the day before fails. A date string that cannot be parsed throws.
            If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
              ' No message is appended for this failure; the caller sees it only as result code
              ' "0".
              StrLclRet(0) = "0"
            End If
          End If

          ' -- If All Record Level Validation Is TRUE Sets 0
          If (StrLclRet(0) = "0") Then IntResult = 0

        ElseIf (strMnuID = "DM14") Then

        End If
        ' Example, with no evMnuId: MatDt one day before evBusnsDt gives "0"; an empty MatDt skips
        ' the comparison and gives "-1".
        StrRet(0) = IntResult
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function
    ''' <summary>
    ''' Builds the header rows the key-field loop walks, one per entry with BrID, PrdID and AcctID,
    ''' through the business component, and converts the returned XML into a DataSet. It reads the
    ''' first TBLCONTROL row of dsDep, so the request must be parsed before this is called.
    ''' </summary>
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
      Try
        Dim strHdrFields As String
        Dim inthdrcnt As Int32

        strHdrFields = "BrID,PrdID,AcctID"
        inthdrcnt = dsDep.Tables("TBLCONTROL").Rows(0).Item("HdrCnt")
        Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrFields, strOprBrID, "", "", ""), "")
      Catch ex As Exception
        Throw
      End Try


    End Function
    Public Property ScrXmlCaption() As String
  End Class
End Namespace
