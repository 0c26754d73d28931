Imports System.Data
Imports System.IO
Imports System.Xml.Linq

Namespace FRW.TTBusnsRules
    ''' <summary>
    ''' Business operation helpers shared by the screens.
    ''' </summary>
    Public Class clsBusnsOprtnComp
        ''' <summary>
        ''' One row per HDR element of the business XML (&lt;BO&gt;&lt;HDR&gt;...&lt;/HDR&gt;&lt;/BO&gt;), with the
        ''' comma-separated fields as columns ("" where the HDR lacks one). Returns the DataSet's XML
        ''' with its schema, so that a header with no rows still gives its table.
        ''' </summary>
        Public Function FnGenHdrDetails(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strFields As String, ByVal strOprBrID As String, Optional ByVal strArg1 As String = "", Optional ByVal strArg2 As String = "", Optional ByVal strArg3 As String = "") As String
            Dim ds As New DataSet("HDRDET")
            Dim tbl As DataTable = ds.Tables.Add("HDR")
            Dim fields() As String = strFields.Split(","c)
            For Each fld As String In fields
                tbl.Columns.Add(fld.Trim(), GetType(String))
            Next
            For Each hdr As XElement In XElement.Parse(strBsnsXML).Elements("HDR")
                Dim row As DataRow = tbl.NewRow()
                For Each dc As DataColumn In tbl.Columns
                    row(dc) = If(hdr.Element(dc.ColumnName)?.Value, "")
                Next
                tbl.Rows.Add(row)
            Next
            Dim sw As New StringWriter
            ds.WriteXml(sw, XmlWriteMode.WriteSchema)
            Return sw.ToString()
        End Function
    End Class
End Namespace
