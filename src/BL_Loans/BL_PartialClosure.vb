' Validates the key fields of a loan partial-closure request given as XML and returns a result
' code with the request re-serialized. FnKeyFieldValdtion parses the request into dsDep and
' ColnEntVar. It has FnBuildHdrXML turn the BOXML text of the TBLCONTROL row into header rows,
' then checks branch, product and account row by row until one fails. Failures become coded
' messages in StrErrMsg. The parse and result fields are shared by all calls on one instance, and
' each call overwrites them.
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.BL_Loans.BL_PartialClosure
Imports WELNONO.BL_Loans.DAL_PrtCls
Imports WELNONO.BusinessObjects.Common
Imports WELNONOFRW.FRW.TTBO
Namespace BL_Loans
  Public Class BL_PartialClosure
    Private IntResult As Int32
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    ''' <summary>
    ''' Returned to callers without copying, so a later call on the same instance rewrites the slots
    ''' an earlier caller still holds.
    ''' </summary>
    Private StrRet(2) As String
    ''' <summary>
    ''' Per-check flag: "-1" while nothing has failed, "0" once a lookup has returned an empty name.
    ''' </summary>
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
    Private objBLVldn As New clsDALBusnValidation
    Private objILP As New clsInstLdgrPosting
    Private objTDll As New StrManip             'This object used for calling all user defined functions
    Private objBsnscmp As New clsBusnsOprtnComp
    ''' <summary>
    ''' Schema text handed to FuncGetXMLString when a request is parsed; set it before calling
    ''' either validation method.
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

        ' IntResult stays -1 while checks pass and drops to 0 when a message is appended.
        IntResult = -1
        StrLclRet(0) = "-1"
        dsDep = New DataSet
        '-- Converts XML string to Dataset and Fetches value from XML 
        objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
        '-- Write Business Validations to be done
        strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0).Item("BOXML")
        ' - To Get Header Grid Details
        dsHdrDet = New DataSet
        dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
        ' StrLclRet(0) is not reset inside the loop, so after one failure the remaining checks of
        ' that row are skipped and the loop ends. Example: with three rows where row two has an
        ' unknown branch, V012 is appended and row three is never checked.
        For inti = 0 To (dsHdrDet.Tables(0).Rows.Count - 1)


          ' An empty branch name from the lookup means the branch in the row was not found.
          If (objBLVldn.Fn_SAM_sSelBrName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID")) = "") Then
            StrLclRet(0) = "0"
          End If
          If Not (StrLclRet(0) = "-1") Then
            IntResult = 0
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "PROCESS", objTDll.FNReadResource("V012", strLang, "MSG"), "")
          End If

          If IntResult <> 0 Then


            If (objBLVldn.Fn_SAM_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("PrdID")) = "") Then
              StrLclRet(0) = "0"
            End If
            If Not (StrLclRet(0) = "-1") Then
              IntResult = 0
              StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
            End If
          End If

          If IntResult <> 0 Then


            ' The account is checked against the branch and product of its own row together.
            If (objBLVldn.Fn_SAM_sSelAcctID(strUniqueID, dsHdrDet.Tables(0).Rows(inti).Item("BrID"), dsHdrDet.Tables(0).Rows(inti).Item("PrdID"), dsHdrDet.Tables(0).Rows(inti).Item("AcctID")) = "") Then
              StrLclRet(0) = "0"
            End If
            If Not (StrLclRet(0) = "-1") Then
              IntResult = 0
              StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
            End If
          End If
          If IntResult = 0 Then Exit For

        Next
        ' Slot 0 is "0" when a message was appended and "-1" when all rows passed.
        If IntResult = 0 Then
          StrRet(0) = "0"
        Else

          StrRet(0) = "-1"
        End If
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
        If (StrLclRet(0) = "0") Then IntResult = 0
        StrRet(0) = IntResult
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
        Return StrRet
      Catch ex As Exception
        Throw
      End Try
    End Function
    ''' <summary>
    ''' Asks the business component for BrID, PrdID and AcctID per header entry and loads the
    ''' returned XML as a DataSet, whose first table the caller walks. It reads dsDep, so the
    ''' request must be parsed first; a TBLCONTROL table without rows throws.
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
