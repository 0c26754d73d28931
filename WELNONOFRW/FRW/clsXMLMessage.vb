Imports System.Data
Imports System.IO
Imports System.Xml.Linq

Namespace FRW.TTXMLMessage
    ''' <summary>
    ''' Reads a screen XML into session values and tables, and writes the reply XML with its
    ''' messages. Session values travel as one Collection each, holding "Name" and "Value".
    ''' </summary>
    Public Class clsXMLMessage
        Private Const ENTVAR As String = "ENTVAR"

        ''' <summary>
        ''' ENTVAR's children become the session values; every other child of the root is a row of
        ''' the table of its name. ds is emptied and filled in place (a Nothing ds gets a new one).
        ''' A non-empty schema (XSD) is read into the DataSet before the data. strErrMsg starts afresh.
        ''' </summary>
        Public Sub FuncGetXMLString(ByVal strXML As String, ByRef ColnEntVar() As Collection, ByRef ds As DataSet, ByRef strErrMsg As String, Optional ByVal strSchema As String = "")
            Dim root As XElement = FnFillDataSet(strXML, ds, strSchema)
            strErrMsg = ""
            Dim lst As New List(Of Collection)
            For Each ev As XElement In root.Elements(ENTVAR).Elements()
                Dim col As New Collection
                col.Add(ev.Name.LocalName, "Name")
                col.Add(ev.Value, "Value")
                lst.Add(col)
            Next
            ColnEntVar = lst.ToArray()
        End Sub

        ''' <summary>
        ''' The same reading; the session values come as one row of dsEnv.Tables(0).
        ''' </summary>
        Public Sub FuncGetXMLString(ByVal strXML As String, ByRef dsEnv As DataSet, ByRef ds As DataSet, ByRef strErrMsg As String, Optional ByVal strSchema As String = "")
            Dim root As XElement = FnFillDataSet(strXML, ds, strSchema)
            strErrMsg = ""
            dsEnv = New DataSet
            Dim tbl As DataTable = dsEnv.Tables.Add(ENTVAR)
            Dim row As DataRow = tbl.NewRow()
            For Each ev As XElement In root.Elements(ENTVAR).Elements()
                If Not tbl.Columns.Contains(ev.Name.LocalName) Then tbl.Columns.Add(ev.Name.LocalName, GetType(String))
                row(ev.Name.LocalName) = ev.Value
            Next
            tbl.Rows.Add(row)
        End Sub

        Private Function FnFillDataSet(ByVal strXML As String, ByRef ds As DataSet, ByVal strSchema As String) As XElement
            Dim root As XElement = XElement.Parse(strXML)
            If ds Is Nothing Then ds = New DataSet
            ds.Reset()
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            ds.DataSetName = root.Name.LocalName
            For Each el As XElement In root.Elements()
                If el.Name.LocalName = ENTVAR Then Continue For
                Dim tbl As DataTable = ds.Tables(el.Name.LocalName)
                If tbl Is Nothing Then tbl = ds.Tables.Add(el.Name.LocalName)
                Dim row As DataRow = tbl.NewRow()
                For Each fld As XElement In el.Elements()
                    If Not tbl.Columns.Contains(fld.Name.LocalName) Then tbl.Columns.Add(fld.Name.LocalName, GetType(String))
                    If fld.Value <> "" OrElse tbl.Columns(fld.Name.LocalName).DataType Is GetType(String) Then row(fld.Name.LocalName) = fld.Value
                Next
                tbl.Rows.Add(row)
            Next
            Return root
        End Function

        ''' <summary>
        ''' The reply: ENTVAR from ColnEntVar (left out when it is Nothing), the tables, then the
        ''' ERRMSG fragment when there is one.
        ''' </summary>
        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal ds As DataSet, ByVal strErrMsg As String) As String
            Dim root As New XElement(If(ds Is Nothing OrElse ds.DataSetName = "", "WELNONO", ds.DataSetName))
            If ColnEntVar IsNot Nothing Then
                Dim env As New XElement(ENTVAR)
                For Each col As Collection In ColnEntVar
                    env.Add(New XElement(CStr(col("Name")), col("Value")))
                Next
                root.Add(env)
            End If
            If ds IsNot Nothing Then
                For Each tbl As DataTable In ds.Tables
                    For Each row As DataRow In tbl.Rows
                        Dim el As New XElement(tbl.TableName)
                        For Each dc As DataColumn In tbl.Columns
                            el.Add(New XElement(dc.ColumnName, Convert.ToString(row(dc))))
                        Next
                        root.Add(el)
                    Next
                Next
            End If
            If Not String.IsNullOrEmpty(strErrMsg) Then root.Add(XElement.Parse(strErrMsg))
            Return root.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>
        ''' Adds one MSG to the ERRMSG element of strErrMsg; an empty strErrMsg starts the element.
        ''' </summary>
        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal strCode As String, ByVal strType As String, ByVal strText As String, Optional ByVal strParam As String = "") As String
            Dim errEl As XElement = If(String.IsNullOrEmpty(strErrMsg), New XElement("ERRMSG"), XElement.Parse(strErrMsg))
            errEl.Add(New XElement("MSG", New XElement("CODE", strCode), New XElement("TYPE", strType), New XElement("TEXT", strText), New XElement("PARAM", strParam)))
            Return errEl.ToString(SaveOptions.DisableFormatting)
        End Function

        ''' <summary>
        ''' The caption of a field from the caption XML (&lt;CAPTIONS&gt;&lt;table&gt;&lt;field&gt;caption...).
        ''' An empty table means the first table that has the field; no caption gives the field's name.
        ''' </summary>
        Public Shared Function FnReadCaption(ByVal strCaptionXML As String, ByVal strTable As String, ByVal strField As String) As String
            If String.IsNullOrEmpty(strCaptionXML) Then Return strField
            For Each tbl As XElement In XElement.Parse(strCaptionXML).Elements()
                If String.IsNullOrEmpty(strTable) OrElse tbl.Name.LocalName = strTable Then
                    Dim fld As XElement = tbl.Element(strField)
                    If fld IsNot Nothing Then Return fld.Value
                End If
            Next
            Return strField
        End Function

        ''' <summary>
        ''' Fills {0}, {1}, ... of the template with the "|"-separated parameters in order.
        ''' </summary>
        Public Shared Function FnAssgnMsgParam(ByVal strParams As String, ByVal strTemplate As String) As String
            Dim values() As String = If(strParams, "").Split("|"c)
            For i As Integer = 0 To values.Length - 1
                strTemplate = strTemplate.Replace("{" & i & "}", values(i))
            Next
            Return strTemplate
        End Function
    End Class
End Namespace
