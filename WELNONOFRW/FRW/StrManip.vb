Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Resources

Namespace FRW.TTDeveloper
    ''' <summary>
    ''' Message texts from the framework's resource files, and XML to DataSet.
    ''' </summary>
    Public Class StrManip
        ''' <summary>
        ''' The text of a message code in a language, from the resource set strMsgType (MSG: the
        ''' messages). A language with no texts of its own falls back to the neutral texts.
        ''' </summary>
        Public Function FNReadResource(ByVal strCode As String, ByVal strLang As String, ByVal strMsgType As String) As String
            Dim culture As CultureInfo = CultureInfo.InvariantCulture
            Try
                If Not String.IsNullOrEmpty(strLang) Then culture = CultureInfo.GetCultureInfo(strLang)
            Catch ex As CultureNotFoundException
            End Try
            Dim rm As New ResourceManager("WELNONOFRW." & strMsgType, GetType(StrManip).Assembly)
            Return rm.GetString(strCode, culture)
        End Function

        ''' <summary>
        ''' The DataSet that the XML holds; a non-empty schema (XSD) is read first.
        ''' </summary>
        Public Function FnXMLToDS(ByVal strXML As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            ds.ReadXml(New StringReader(strXML))
            Return ds
        End Function
    End Class
End Namespace
