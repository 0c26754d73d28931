#Region " Imports "
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math

Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_INTACCTS.DAL_PanelValuers

#End Region
Namespace INTACCTS.BL
''' <summary>
''' Validates file review register key fields and records taken from request XML. Each public method
''' returns two elements: a status, where "-1" means passed and "0" means failed, and then the
''' rebuilt XML carrying any validation messages.
''' </summary>
Public Class BL_FileRevReg

#Region " Variable Declarations "

    ''' <summary>
    ''' Calls on one instance share these fields, so each public method resets IntResult,
    ''' StrLclRet(0) and dsDep before it parses anything.
    ''' </summary>
    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private StrErrMsg As String
    Private XMLSchema As String
    Private strBsnsXML As String
    ''' <summary>
    ''' Never reassigned in this class, so message texts are always read in en-US.
    ''' </summary>
    Private strLang As String = "en-US"
    Private dsHdrDet As DataSet
    Private dsDep As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private inti As Integer
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp

#End Region

#Region " Type Declarations "

#End Region

#Region " Constants "

#End Region

#Region " Properties "

    ''' <summary>
    ''' Passed as the schema to every XML parse, so set it before calling the validation methods.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()

        Try
            ' -1 marks success, and any failed check drops it to 0.
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet

            'Get the xml values
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            'Get the Menu id from the collection
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            'Get the Business XML
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")

            'Build the header details of the screen
            dsHdrDet = New DataSet
            ' The header rows carry the BrID, PrdID and AcctID columns that the checks below read.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                'Chk the Valid Branch/All branches
                Dim objDAL As New DAL_SAMCommon
                Dim BoolResult As Boolean

                ' Branch access also depends on the menu id, so the same branch can pass for one
                ' screen and fail for another.
                BoolResult = objDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)

                If BoolResult Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    'Append the Validaion error message
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                StrLclRet(0) = "-1"
                'Check Is valid Product ID
                If objBLVldn.Fn_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    'Append the Validaion error message
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"), "")
                End If

                StrLclRet(0) = "-1"
                'Check Is valid Account No
                If objBLVldn.Fn_SAM_sSelChkACNo(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then StrLclRet(0) = "0"
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    'Append the Validaion error message
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"), "")
                End If
            Next

            ' Stored as the string "-1" or "0" for the caller.
            StrRet(0) = IntResult
            ' Messages are appended to StrErrMsg, so they go back inside the returned XML rather
            ' than as a separate value.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        'Purpose         :   to return the XML after the Business validation
        'ColnEntVar()    :   This object stores all the values that are passed through the XML
        Try
            IntResult = -1
            StrLclRet(0) = "-1"

            dsDep = New DataSet

            'Get the xml values
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            'Get the Menu id from the collection
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            ' Only requests with an empty menu id get the maturity date check.
            If strMnuID = "" Then
                ' An empty maturity date skips the check and leaves the status at -1.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The business date has no time part, so a maturity date equal to it passes.
                    ' The text is parsed with the server's current culture.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        StrLclRet(0) = "0"
                    End If
                End If
                ' A past maturity date sets status 0 without appending a message, so the caller
                ' gets no reason text.
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf strMnuID = "DM14" Then

            End If
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            'Build the header details of the screen

            Dim strHdrDet As String
            ' These names choose the header fields, and the key checks read exactly these three.
            Dim strHdrInLine As String = "BrID,PrdID,AcctID"
            Dim intHdrCnt As Integer = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            strHdrDet = objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrInLine, strOprBrID, "", "", "")
            'Return the header details dataset

            Return objTDll.FnXMLToDS(strHdrDet, "")

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

End Class
End Namespace
