' Validates a charge registration request that arrives as XML and returns a result code with the
' request rebuilt as XML. FnKeyFieldValdtion parses the request into dsDep and ColnEntVar, lets
' FnBuildHdrXML turn the BOXML text into header rows, and tests branch, product and account on
' each row, appending a coded message per failure. FnRecordValdtion checks the maturity date
' against the business date. Both reuse the instance's fields, so the state of one call is
' replaced by the next.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.INTACCTS.BL.BL_PariSecChrgReg
Imports WELNONO.INTACCTS.DAL

Namespace INTACCTS.BL
  Public Class BL_PariSecChrgReg
    Private IntResult As Int32
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' The caller receives this very array, so its contents change when the instance is called
    ''' again.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private strBsnsXML As String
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
    ''' <summary>
    ''' Schema text handed to every FuncGetXMLString call here; set it before validating.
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
        ' No early exit: all rows are checked and every failure adds its own message, so StrErrMsg
        ' can hold several codes. Example: one row with an unknown branch and an unknown product
        ' yields V012 and V009, with "0" in slot 0.
        For inti = 0 To (dsHdrDet.Tables(0).Rows.Count - 1)

          objDALCom = New DAL_SAMCommon
          ' Validity is judged with the operating branch and the request's menu id, not just the
          ' branch in the row.
          bIsValidBrId = objDALCom.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), strOprBrID, strMnuID)
          If bIsValidBrId Then
          Else
            IntResult = 0
            StrLclRet(0) = "0"
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
          End If
          ' Cleared before each lookup so each check reports only its own result.
          StrLclRet(0) = "-1"
          If (objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "") Then
            StrLclRet(0) = "0"
          End If
          If Not (StrLclRet(0) = "-1") Then
            IntResult = 0
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
          End If
          StrLclRet(0) = "-1"
          If (objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "") Then
            StrLclRet(0) = "0"
          End If
          If Not (StrLclRet(0) = "-1") Then
            IntResult = 0
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
          End If
        Next
        ' Stored as text: "0" if any row failed, "-1" otherwise.
        StrRet(0) = IntResult
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
      Try
        IntResult = -1
        StrLclRet(0) = "-1"
        dsDep = New DataSet
        '-- Converts XML string to Dataset and Fetches value from XML 
        objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
        strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
        strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

        ' Record-level checks run only when the request carries no evMnuId.
        If (strMnuID = "") Then
          ' -- It Means its From Record Validation
          ' -- Maturity Date Greater than Application date Or Equal
          If dsDep.Tables(0).Rows(0).Item("MatDt") <> "" Then
            ' The date is compared with the business date, so that day passes and the day before
            ' fails. A date string that cannot be parsed throws.
            If Convert.ToDateTime(dsDep.Tables(0).Rows(0).Item("MatDt")) < Convert.ToDateTime(strBusnDt) Then
              ' Only the result code marks this failure; no message is added to StrErrMsg.
              StrLclRet(0) = "0"
            End If
          End If

          ' -- If All Record Level Validation Is TRUE Sets 0
          If (StrLclRet(0) = "0") Then IntResult = 0

        ElseIf (strMnuID = "DM14") Then

        End If
        ' An empty MatDt skips the date test, so with no evMnuId the result is "-1".
        StrRet(0) = IntResult
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function
    ''' <summary>
    ''' Requests BrID, PrdID and AcctID per header entry from the business component and returns the
    ''' rows as a DataSet. It reads the TBLCONTROL row of dsDep, so the request must be parsed
    ''' before it is called.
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
  End Class
End Namespace
