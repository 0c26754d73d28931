' Business-layer checks for instrument-type records keyed by Code. Each check unpacks an XML
' request through objxml into a parameter collection and a DataSet, using the screen schema. It
' then asks the DAL object whether that Code is a duplicate or is still in use. On a hit it
' appends a localized validation message, then packs the parameters, data and messages back into
' XML. Callers set ScrXmlSchema, and ScrXmlCaption for the insert and delete checks, before any
' check runs, because the parser and the DAL receive them.
Imports System
Imports System.Data.OleDb
Imports System.Collections.CollectionBase
Imports WELNONOFRW

Namespace BL_INTACCTS
Public Class BL_TDS_VendorMaster

    Dim objErr As New FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' Data-access counterpart. FuncInitComp and FuncSelectDetails pass straight through to it, and
    ''' each check calls one of its Fn_schk functions.
    ''' </summary>
    Private objDAL As New DAL_INTACCTS.DAL_TDS_VendorMaster
    Private ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objttdev As New FRW.TTDeveloper.StrManip
    Dim objxml As New FRW.TTXMLMessage.clsXMLMessage

    Private P_CnStr As String
    Dim _ScrXmlSchema As String
    Private P_strType As String
    Dim mode As String
    Dim strlang As String

    ''' <summary>
    ''' Message XML built by FuncAppendMessage and written into the reply by FuncSetXMLString; it is
    ''' an instance field, so every check on the same object appends to it.
    ''' </summary>
    Dim strerrmsg As String
    Private _ScrXmlCaption As String
    Dim dsxml As DataSet
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim strscreen As String
    Dim struniqueid As String
    Dim strMnuId As String
    Dim retval As String
    Dim intretval As Integer
    Dim intResult As Integer

    ''' <summary>
    ''' Delegates initialisation to the DAL and rethrows any exception unchanged; it has no declared
    ''' return type and returns nothing explicitly.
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
    ''' Forwards the unique id and the raw values string to the DAL selection and returns its string
    ''' as is.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal values As String) As String
        Try
            Return objDAL.FuncBRS_sSelInstrType(UniqueId, values)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Insert check returning a three-slot array: slot 0 is "0" when the DAL reports the Code as
    ''' already present and "-1" otherwise, slot 1 is the reply XML, and slot 2 stays empty.
    ''' </summary>
    Public Function FnChkInsInstrType(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim colParam() As Collection
        Dim dsxml As DataSet
        Dim intretval As Integer
        Dim intResult As Integer
        Dim retval As String
        Dim writexml As String
        Dim strret() As String
        Dim strModuleID As String
        Dim strFieldNm As String
        Dim Instrtype As String
        Dim Strfldval As String
        Dim strmnuid As String
        Dim strEntButStatus As String
        Dim strResultStatus() As String
        Dim strCode As String
        Dim Fld As String
        Dim msg As String

        Try
            dsxml = New DataSet
            strret = New String(2) {}
            strResultStatus = New String(2) {}
            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            ' Only the first row of the first table is checked; an empty table throws here, and
            ' the exception reaches the caller.
            strCode = dsxml.Tables(0).Rows(0)("Code")
            Dim tbl As String = "SAM_tInstrType"
            Dim fldnm As String = "Code"
            'Check duplicity
            strResultStatus = objDal.Fn_schkInsInstrType(struniqueid, strCode)
            Dim Msgprm As String
            If strResultStatus(0) = "0" Then
                ' The message parameter is the screen caption of SAM_tInstrType.Code taken from
                ' ScrXmlCaption, so V023 names the field as the user sees it.
                Fld = objxml.FnReadCaption(_ScrXmlCaption, tbl, fldnm)
                msg = objttdev.FNReadResource("V023", strlang, "MSG")
                Msgprm = objxml.FnAssgnMsgParam(Fld, msg)
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", _
                   Msgprm, "")
                strResultStatus(1) = strerrmsg
                strret(0) = "0"
            End If

            ' Example: the DAL returns {"0", ...}, so V023 is appended and the result is {"0",
            ' reply XML}; any other slot-0 value gives {"-1", reply XML} with no new message.
            If strResultStatus(0) = "0" Then
                strret(0) = "0"
            Else
                strret(0) = "-1"
            End If

            strret(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)

            Return strret
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Modify check with the same result shape. Slot 0 is "0" when the DAL's modify check on Code
    ''' returns "0", and V017 is then appended; otherwise slot 0 is "-1".
    ''' </summary>
    Public Function FnChkModInstrType(ByVal strxml As String, ByVal struniqueid As String) As String()
        Dim colParam() As Collection
        Dim dsxml As DataSet
        Dim intretval As Integer
        Dim intResult As Integer
        Dim retval As String
        Dim writexml As String
        Dim strResultStatus() As String
        Dim strret() As String
        Dim strmsg As String
        Dim strCode As String

        Try
            dsxml = New DataSet
            strret = New String(2) {}
            strResultStatus = New String(2) {}

            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)

            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            strCode = dsxml.Tables(0).Rows(0)("Code")

            'Check dependancy
            strResultStatus = objDal.Fn_schkModInstrType(struniqueid, strCode)
            If strResultStatus(0) = "0" Then
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", _
                        objttdev.FNReadResource("V017", strlang, "MSG"), "")
                strret(1) = strerrmsg
                strret(0) = "0"
            End If


            If strResultStatus(0) = "0" Then
                strret(0) = "0"
            Else
                strret(0) = "-1"
            End If

            'Fill the dta form to write in to XML
            strret(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)

            Return strret
        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Schema handed to FuncGetXMLString when parsing every request, so it must be set before any
    ''' check.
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
    ''' Delete check; unlike the other two checks, it takes the unique id first and the XML second.
    ''' It uses the DAL's modify check on Code and returns the DAL's own array, with slot 0 kept as
    ''' the DAL status and slot 1 replaced by the reply XML.
    ''' </summary>
    Public Function FnChkDelInstrType(ByVal struniqueid As String, ByVal strxml As String) As String()
        Dim colParam() As Collection
        Dim dsxml As DataSet
        Dim intretval As Integer
        Dim intResult As Integer
        Dim retval As String
        Dim writexml As String
        Dim strret() As String
        Dim strResult() As String

        Try
            dsxml = New DataSet
            strResult = New String(2) {}
            strret = New String(2) {}

            objxml.FuncGetXMLString(strxml, colParam, dsxml, strerrmsg, _ScrXmlSchema)
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(colParam, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(colParam, "evUsrBrwLang")
            strMnuId = objWELNONOGEN.FnRtnEntColValue(colParam, "evMnuId")
            mode = objWELNONOGEN.FnRtnEntColValue(colParam, "evOprtnTag")

            ' Caption and schema are copied onto the DAL object before its check runs.
            objDAL.ScrXmlCaption = _ScrXmlCaption
            objDAL.ScrXmlSchema = _ScrXmlSchema
            strResult = objDAL.Fn_schkModInstrType(struniqueid, dsxml.Tables(0).Rows(0)("Code"))
            If strResult(0) = "0" Then strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "VALIDATION", objttdev.FNReadResource("V017", strlang, "MSG"), "")
            strResult(1) = objxml.FuncSetXMLString(colParam, dsxml, strerrmsg)
            Return strResult

        Catch
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Caption XML read by FnReadCaption in the insert check and passed to the DAL in the delete
    ''' check.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption

        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

End Class
End Namespace
