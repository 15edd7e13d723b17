' Stand-in for the maker's TTDeveloper.StrManip framework class: message texts and the XML <-> DataSet
' conversions. A message's text comes from Messages.txt beside the program (lines CODE.LANG=text);
' an XML message is a root whose child elements are rows: element name = table, attributes = columns.
Imports System.Xml.Linq

Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip
        ' Text of a message code in a language, en-US when none is given; "" for an unknown code.
        Public Function FNReadResource(ByVal strCode As String, ByVal strLang As String, ByVal strType As String) As String
            If strLang = "" Then strLang = "en-US"
            Dim strKey As String = strCode & "." & strLang & "="
            For Each strLine As String In IO.File.ReadLines(IO.Path.Combine(AppContext.BaseDirectory, "Messages.txt"))
                If strLine.StartsWith(strKey, StringComparison.OrdinalIgnoreCase) Then Return strLine.Substring(strKey.Length)
            Next
            Return ""
        End Function

        Public Function FnXMLToDS(ByVal strXml As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            FnFillDS(ds, strXml, strSchema)
            Return ds
        End Function

        ' Reads the schema (if any), then one row per child element of the root: attributes, or
        ' child elements that hold only text, are the columns. Text columns left out are "".
        Friend Sub FnFillDS(ByVal ds As DataSet, ByVal strXml As String, ByVal strSchema As String)
            If strSchema <> "" Then ds.ReadXmlSchema(New IO.StringReader(strSchema))
            If strXml = "" Then Return
            Dim root As XElement = XDocument.Parse(strXml).Root
            ds.DataSetName = root.Name.LocalName
            For Each el As XElement In root.Elements()
                Dim strTbl As String = el.Name.LocalName
                If Not ds.Tables.Contains(strTbl) Then ds.Tables.Add(strTbl)
                Dim dt As DataTable = ds.Tables(strTbl)
                Dim fields As New List(Of KeyValuePair(Of String, String))
                For Each att As XAttribute In el.Attributes()
                    fields.Add(New KeyValuePair(Of String, String)(att.Name.LocalName, att.Value))
                Next
                For Each sub1 As XElement In el.Elements()
                    If Not sub1.HasElements Then fields.Add(New KeyValuePair(Of String, String)(sub1.Name.LocalName, sub1.Value))
                Next
                Dim row As DataRow = dt.NewRow()
                For Each fld As KeyValuePair(Of String, String) In fields
                    If Not dt.Columns.Contains(fld.Key) Then dt.Columns.Add(fld.Key, GetType(String))
                    If fld.Value <> "" OrElse dt.Columns(fld.Key).DataType Is GetType(String) Then row(fld.Key) = fld.Value
                Next
                For Each col As DataColumn In dt.Columns
                    If col.DataType Is GetType(String) AndAlso row.IsNull(col) Then row(col) = ""
                Next
                dt.Rows.Add(row)
            Next
        End Sub

        ' Rows as elements with attributes, under a root named after the DataSet.
        Public Function FnXMLInAttrFrmt(ByVal ds As DataSet) As String
            Return FnDSToElement(ds).ToString()
        End Function

        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return FnXMLInAttrFrmt(ds)
        End Function

        ' Rows as elements whose columns are child elements.
        Public Function FnXMLInEltFrmt(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function

        Friend Function FnDSToElement(ByVal ds As DataSet) As XElement
            Dim root As New XElement(ds.DataSetName)
            For Each dt As DataTable In ds.Tables
                For Each row As DataRow In dt.Rows
                    Dim el As New XElement(dt.TableName)
                    For Each col As DataColumn In dt.Columns
                        If Not row.IsNull(col) Then el.SetAttributeValue(col.ColumnName, Convert.ToString(row(col), Globalization.CultureInfo.InvariantCulture))
                    Next
                    root.Add(el)
                Next
            Next
            Return root
        End Function
    End Class
End Namespace
