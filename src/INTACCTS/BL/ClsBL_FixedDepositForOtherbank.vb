' Validates fixed deposit key fields and records taken from request XML and hands back a
' two-element result: a status, where "-1" means passed and "0" means failed, then the rebuilt XML
' carrying any messages. Each public method parses the XML into an entity-variable collection
' array and a DataSet, checks values, and then serializes both back with the accumulated message
' text. FnKeyFieldValdtion and FnRecordValdtion work through class-level fields (ColnEntVar,
' dsDep, StrErrMsg, StrRet), and FnBuildHdrXML reads dsDep, so it only works after
' FnKeyFieldValdtion has parsed the request. ScrXmlSchema should be set before any call because
' every parse passes it along.
#Region " Imports "

Imports System.Data.SqlClient
Imports WELNONO.WELNONOGEN
Imports FRW = WELNONOFRW.FRW
Imports WELNONO.DAL_INTACCTS
Imports WELNONO.DAL_INTACCTS.DAL_PanelValuers
Imports System.Math

#End Region
Namespace INTACCTS.BL
Public Class ClsBL_FixedDepositForOtherbank

#Region " Variable Declarations "

    Private IntResult As Integer
    Private strMnuID As String
    Private strOPRTN As String
    Private strBusnDt As String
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
    Private inti As Integer
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objBSyGen As New clsWELNONOGEN
    Private objBLVldn As New clsBLBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objDAL As New DAL_INTACCTS.DAL_PanelValuers
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private XMLCaption As String
#End Region

#Region " Type Declarations "

#End Region

#Region " Constants "

#End Region

#Region " Properties "

    ''' <summary>
    ''' The schema set here is handed to every FuncGetXMLString call in this class.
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

    ''' <summary>
    ''' For each header row, checks the branch, the product and the account in that order, and
    ''' appends one message for each failed check. IntResult starts at -1 and only ever moves to 0,
    ''' so one bad row fails the whole request.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()

        Try
            IntResult = -1
            StrLclRet(0) = "-1"

            ' A new DataSet is made on each call so that tables from an earlier request are not
            ' mixed into this one.
            dsDep = New DataSet

            'Get the xml values
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)

            'Get the Menu id from the collection
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            'Get the Business XML
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")

            'Build the header details of the screen
            dsHdrDet = New DataSet
            ' Needs row 0 of TBLCONTROL, with BOXML and HdrCnt, to be present; if it is missing,
            ' the exception is rethrown to the caller.
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)

            ' This local objDAL is a DAL_SAMCommon and hides the class field of the same name,
            ' which is a DAL_PanelValuers.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                'Chk the Valid Branch/All branches
                Dim objDAL As New DAL_SAMCommon
                Dim BoolResult As Boolean

                BoolResult = objDAL.FnIsValidBrId(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), strOprBrID, strMnuID)

                If BoolResult Then
                Else
                    IntResult = 0
                    StrLclRet(0) = "0"
                    'Append the Validaion error message
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strLang, "MSG"), "")
                End If

                ' StrLclRet(0) is reset before each check so that an earlier failure does not also
                ' raise this check's message.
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

            ' The Integer is stored as text: -1 becomes "-1" and 0 becomes "0".
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Parses the request and reads the session values into locals, but returns no validation
    ''' result of its own. Only the status and the rebuilt XML leave the method.
    ''' </summary>
    Public Function FnKeyvaldtn(ByVal struniqueid As String, ByVal strxml As String) As String()

        Try
            Dim objDsMain As New DataSet
            Dim strArr(2), strArr1(2) As String
            Dim colLclEntVar() As Collection
            Dim StrErrMessage As String
            Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
            Dim strUsrID, strLogDt, strDateTime As String
            Dim strOprBrID As String
            Dim strSuccessMsg As String
            Dim strMnuID As String

            ' Uses local collections and a local XML helper, so the class-level parsed state is
            ' left untouched. StrErrMsg, however, is the shared field.
            objXMLMsg.FuncGetXMLString(strxml, colLclEntVar, objDsMain, StrErrMsg, ScrXmlSchema)

            strMnuID = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evMnuId")
            strUsrID = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evDateTime")
            ' strLang is a class field, so the browser language stored here also changes which
            ' language later resource lookups in FnKeyFieldValdtion use.
            strLang = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evUsrBrwLang")

            ' strArr(0) is assigned only inside this test, so on entry it holds Nothing, which VB
            ' compares as unequal to "0". The method therefore reports "-1".
            If strArr(0) = "0" Then
                strArr(0) = "0"
            Else
                strArr(0) = "-1"
            End If
            strArr(1) = objXMLMsg.FuncSetXMLString(colLclEntVar, objDsMain, StrErrMsg)
            Return strArr
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs the maturity check only when the request carries no menu id.
    ''' </summary>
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

            If strMnuID = "" Then
                ' An empty maturity date skips the comparison and passes.
                If dsDep.Tables(0).Rows(0)("MatDt") <> "" Then
                    ' The business date has no time part, so a maturity date equal to it passes.
                    ' The text is parsed with the server's current culture.
                    If Convert.ToDateTime(dsDep.Tables(0).Rows(0)("MatDt")) < Convert.ToDateTime(strBusnDt) Then
                        ' For example, a maturity date one day before the business date sets the
                        ' failure flag. No message is appended, so the returned XML shows only
                        ' what parsing produced.
                        StrLclRet(0) = "0"
                    End If
                End If
                If StrLclRet(0) = "0" Then
                    IntResult = 0
                End If
            ElseIf strMnuID = "DM14" Then

            End If
            ' StrRet is a shared field, so every call returns the same array instance, overwritten
            ' by the next call.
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
            ' These column names are the ones FnKeyFieldValdtion reads from each returned row.
            Dim strHdrInLine As String = "BrID,PrdID,AcctID"
            Dim intHdrCnt As Integer = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            ' The header text is produced from the business XML and converted to a DataSet.
            ' Callers read only its first table.
            strHdrDet = objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrInLine, strOprBrID, "", "", "")
            'Return the header details dataset

            Return objTDll.FnXMLToDS(strHdrDet, "")

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Follows the same parse-and-rebuild pattern as FnKeyvaldtn and returns a status of "0" or
    ''' "-1" together with the re-serialized XML.
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim objDSTax As New DataSet
            Dim colLclEntVar() As Collection
            Dim strUsrID, strLogDt, strDateTime, strBrwLang As String
            Dim strMnuID As String
            Dim strArr(2), strArr1(2) As String
            Dim strOprBrID As String
            Dim strSuccessMsg As String
            Dim strModeXML As String

            Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage

            objXMLMsg.FuncGetXMLString(strxml, colLclEntVar, objDSTax, StrErrMsg, ScrXmlSchema)

            strMnuID = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evMnuId")
            strUsrID = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evUsrId")
            strLogDt = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evDateTime")
            strLang = objWELNONOGEN.FnRtnEntColValue(colLclEntVar, "evUsrBrwLang")

            'To check the Hierarchy Based Mode
            If strArr(0) = "0" Then

                strArr(0) = "0"
                strArr(1) = StrErrMsg
                strArr(1) = objXMLMsg.FuncSetXMLString(colLclEntVar, objDSTax, StrErrMsg)
            End If

            'To set the Return Value
            If strArr(0) = "0" Then
                strArr1(0) = "0"
            Else
                strArr1(0) = "-1"
            End If

            ' The XML is rebuilt from the local DataSet, so the values in the request are echoed
            ' back unchanged.
            strArr1(1) = objXMLMsg.FuncSetXMLString(colLclEntVar, objDSTax, StrErrMsg)
            Return strArr1
        Catch ex As Exception
            Throw
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Stores a caption string. Nothing else in this class reads it.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = XMLCaption
        End Get
        Set(ByVal value As String)
            XMLCaption = value
        End Set
    End Property

End Class
End Namespace
