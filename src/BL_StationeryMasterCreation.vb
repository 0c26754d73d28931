' Validates a stationery-master request before it is saved. The request XML is parsed twice: once
' against the screen schema into the record rows, and once into a header table holding user, menu,
' branch and language. Three DAL checks then run in order, on the branch, the product, and the
' branch/product/proposal combination. Every check runs even when an earlier one fails, so one
' reply can carry several localized messages. The shared error string is reset after every call.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Collections.CollectionBase
Imports System.Globalization

Imports System
Imports System.Math
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic
Imports System.Xml
Imports Microsoft.VisualBasic.CallType
Imports System.Security.Cryptography.MD5
Imports System.Security.Cryptography.RSA
Imports WELNONOFRW
Imports WELNONO.INTACCTS_DAL
Public Class BL_StationeryMasterCreation

    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objxml As New FRW.TTXMLMessage.clsXMLMessage
    Private objdal As New DAL_StationeryMasterCreation
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private Cinfo As New CultureInfo("hi-IN", True)
    Private objttdev As New FRW.TTDeveloper.StrManip
    Private DSObj As DataSet
    Private objds As DataSet
    Private DRSQL As SqlDataReader
    Private DROLE As OleDbDataReader
    Private colResult() As Collection
    Private colParam As Collection
    Private lngRows As Long
    Private lngCols As Long
    Private lngloop As Long
    ''' <summary>
    ''' Message XML built up during FnRecValdtn. It is Nothing on a fresh instance and holds an
    ''' empty ERRMSG element after any earlier call.
    ''' </summary>
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private _XMLSchema As String
    Private strscreen As String
    Private strcrtdby As String
    Private strcrtddt As String
    Private intResult As Integer
    Private struniqueid As String
    Private stracctid As String
    Private strMnuID As String
    Private strrec As String
    Private mode As String
    Private strLang As String
    Private strBusnDt As String
    Private strOPRTN As String
    Private strDatetime As String
    Private strerrmsg1 As String
    Private StrMsg As String
    Private StrMsgParam As String
    Private Strappend As String
    Private StrtblNm As String
    Private StrFldNm As String
    Private GDate As Date
    Private GDDate As Date
    ' Func to validate modify
    Public Function FnRecValdtn(ByVal struniqueid As String, ByVal strxml As String) As String()
        ' Returns two values: "0" and the reply XML when any check failed, or "-1" and Nothing
        ' when all passed. Callers receive the XML only in the failure case.
        Try
            Dim objdalcmn As DAL_SAMCommon

            Dim dsxml As New DataSet
            Dim intretval As Integer
            Dim intResult As Integer
            Dim colParam() As Collection
            Dim retval As String
            Dim retval1 As String

            Dim colref As String
            Dim dsref As DataSet
            Dim dsxmlres As DataSet
            Dim writexml As String

            Dim drCur As DataRow
            Dim vFnret As String = ""
            Dim strret() As String
            Dim strValues() As String
            Dim strevlogdt As String
            Dim ev1
            Dim ev2
            Dim ev3
            Dim strmodetag As String
            Dim custcategory As String
            Dim strbrID As String
            Dim strdebtcode As String
            Dim strdesc As String
            Dim strbankname As String
            Dim strbankbrname As String
            Dim AcctClsSetID As String
            Dim retstring() As String
            Dim Errflag As String
            Dim temp
            Dim prdid As String

            dsxml = New DataSet
            strret = New String(2) {}
            strValues = New String(2) {}

            dsxml = New DataSet
            Errflag = "-1"
            dsref = New DataSet
            dsxmlres = New DataSet

            'Get the data from xml in dataset
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)

            ' Second parse with no schema; the first table of dsref holds the ev* header fields
            ' read below.
            objxml.FuncGetXMLString(strxml, dsref, dsxmlres, strerrmsg)

            strLang = dsref.Tables(0).Rows(0)("evUsrBrwLang")
            temp = dsref.Tables(0).Rows(0)("evOprtnTag")
            drCur = dsxml.Tables(0).Rows(0)
            With drCur
                ev3 = dsref.Tables(0).Rows(0)("evUsrId") + dsref.Tables(0).Rows(0)("evMnuId") + _
                    Replace((dsref.Tables(0).Rows(0)("evDateTime")), " ", "")
            End With

            ' Record keys come from the first row of the table named "Table" in the schema-parsed
            ' data; a missing table or row throws.
            strbrID = dsxml.Tables("Table").Rows(0)("BrID")
            prdid = dsxml.Tables("Table").Rows(0)("PrdID")
            stracctid = dsxml.Tables("Table").Rows(0)("ProposalNo")

            ev1 = dsref.Tables(0).Rows(0)("evBrId")
            ev2 = dsref.Tables(0).Rows(0)("evMnuId")
            objdalcmn = New DAL_SAMCommon
            ' The branch passes only when the common DAL returns exactly "True"; any other value
            ' adds V012.
            retval = objdalcmn.FnIsValidBrId(struniqueid, strbrID, ev1, ev2)
            If retval <> "True" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objttdev.FNReadResource("V012", strLang, "MSG"), "")
                Errflag = "0"

            End If
            ' The product check passes only on "-1"; every other return adds V009.
            retval = objdal.FnPayoutPrdIDchk(struniqueid, prdid)
            If (retval <> "-1") Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", _
                objttdev.FNReadResource("V009", strLang, "MSG"), "")
                Errflag = "0"
            End If

            ' Account outcomes: "2" adds V285, "0" adds V015, and any other value passes. The keys
            ' follow the message, so BrID 01, PrdID P2 and ProposalNo 345 give the suffix "
            ' 01|P2|345".
            retval = objdal.FnPayoutAcctIDchk(struniqueid, strbrID, prdid, stracctid)
            If (retval = "2") Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V285", "VALIDATION", _
                objttdev.FNReadResource("V285", strLang, "MSG") + " " + strbrID + "|" + prdid + "|" + stracctid, "")
                Errflag = "0"
            ElseIf (retval = "0") Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", _
                objttdev.FNReadResource("V015", strLang, "MSG") + " " + strbrID + "|" + prdid + "|" + stracctid, "")
                Errflag = "0"
            End If

            ' The reply is serialised before the flag is tested, but it is returned only when
            ' Errflag was set to "0".
            writexml = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            If Errflag = "0" Then
                strret(0) = "0"
                strret(1) = writexml
            Else
                strret(0) = "-1"
                strret(1) = Nothing
            End If
            Return strret
        Catch ex As Exception
            Throw
        Finally
            ' Runs on success and on exception alike, so the next call starts from an empty ERRMSG
            ' element.
            strerrmsg = "<ERRMSG></ERRMSG>"
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by _XMLSchema, a different field from the one behind ScrXmlSchema.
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
