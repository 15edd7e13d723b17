' Stand-in for the maker's TTXMLMessage.clsXMLMessage framework class: reads a screen's XML message
' into a DataSet and its entity variables (the ENTVAR element), writes it back, builds the
' <MESSAGES> document and fills message texts with captions (<CAPTIONS><Table Column="Caption"/>).
Imports System.Xml.Linq
Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage
        Private Const EntTable As String = "ENTVAR"

        ' Fills ds (emptied first) with the record's tables and ColnEntVar with one Collection (NAME, VALUE) per
        ' entity variable.
        Public Sub FuncGetXMLString(ByVal strXml As String, ByRef ColnEntVar() As Collection, ByRef ds As DataSet, ByRef strErrMsg As String, Optional ByVal strSchema As String = "")
            Dim dtEnt As DataTable = FnSplitEnt(strXml, ds, strSchema)
            Dim colns As New List(Of Collection)
            If dtEnt IsNot Nothing AndAlso dtEnt.Rows.Count > 0 Then
                For Each col As DataColumn In dtEnt.Columns
                    Dim coln As New Collection
                    coln.Add(col.ColumnName, "NAME")
                    coln.Add(dtEnt.Rows(0)(col), "VALUE")
                    colns.Add(coln)
                Next
            End If
            ColnEntVar = colns.ToArray()
        End Sub

        ' The same, with the entity variables as dsEnv.Tables(0).Rows(0).
        Public Sub FuncGetXMLString(ByVal strXml As String, ByRef dsEnv As DataSet, ByRef ds As DataSet, ByRef strErrMsg As String)
            Dim dtEnt As DataTable = FnSplitEnt(strXml, ds, "")
            If dsEnv Is Nothing Then dsEnv = New DataSet
            If dtEnt IsNot Nothing Then dsEnv.Tables.Add(dtEnt)
        End Sub

        Private Function FnSplitEnt(ByVal strXml As String, ByRef ds As DataSet, ByVal strSchema As String) As DataTable
            If ds Is Nothing Then ds = New DataSet
            ds.Clear()
            Call New StrManip().FnFillDS(ds, strXml, strSchema)
            If Not ds.Tables.Contains(EntTable) Then Return Nothing
            Dim dtEnt As DataTable = ds.Tables(EntTable)
            ds.Tables.Remove(dtEnt)
            Return dtEnt
        End Function

        ' Writes the entity variables, the record and the messages of strErrMsg back as one message.
        Public Function FuncSetXMLString(ByVal ColnEntVar() As Collection, ByVal ds As DataSet, ByVal strErrMsg As String) As String
            Dim root As XElement = New StrManip().FnDSToElement(ds)
            Dim ent As New XElement(EntTable)
            If ColnEntVar IsNot Nothing Then
                For Each coln As Collection In ColnEntVar
                    ent.SetAttributeValue(CStr(coln("NAME")), CStr(coln("VALUE")))
                Next
            End If
            root.AddFirst(ent)
            If strErrMsg <> "" Then root.Add(XDocument.Parse(strErrMsg).Root.Elements())
            Return root.ToString()
        End Function

        ' Appends <MESSAGE CODE=".." TYPE="..">text</MESSAGE> to the <MESSAGES> document in strErrMsg.
        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal strCode As String, ByVal strType As String, ByVal strText As String, Optional ByVal strParam As String = "") As String
            Dim doc As XDocument = If(strErrMsg = "", New XDocument(New XElement("MESSAGES")), XDocument.Parse(strErrMsg))
            If strParam <> "" Then strText = FnAssgnMsgParam(strParam, strText)
            doc.Root.Add(New XElement("MESSAGE", New XAttribute("CODE", strCode), New XAttribute("TYPE", strType), strText))
            Return doc.Root.ToString()
        End Function

        ' The caption of a table's column, "" when the captions do not name it.
        Public Shared Function FnReadCaption(ByVal strCaptions As String, ByVal strTable As String, ByVal strColumn As String) As String
            If strCaptions = "" Then Return ""
            For Each el As XElement In XDocument.Parse(strCaptions).Root.Elements()
                If String.Equals(el.Name.LocalName, strTable, StringComparison.OrdinalIgnoreCase) Then
                    For Each att As XAttribute In el.Attributes()
                        If String.Equals(att.Name.LocalName, strColumn, StringComparison.OrdinalIgnoreCase) Then Return att.Value
                    Next
                End If
            Next
            Return ""
        End Function

        ' Fills the slots {0}, {1}, ... of strText with the "|"-separated strParams in order.
        Public Shared Function FnAssgnMsgParam(ByVal strParams As String, ByVal strText As String) As String
            Dim params() As String = If(strParams, "").Split("|"c)
            For i As Integer = 0 To params.Length - 1
                strText = Replace(strText, "{" & i & "}", params(i))
            Next
            Return strText
        End Function

        ' The text of an error number with the caption of the control that raised it.
        Public Function FnGetMsg(ByVal strErrNo As String, ByVal strLang As String, ByVal strCtrl As String, ByVal strTable As String, ByVal strCaptions As String) As String
            Return FnAssgnMsgParam(FnReadCaption(strCaptions, strTable, strCtrl), New StrManip().FNReadResource(strErrNo, strLang, "MSG"))
        End Function
    End Class
End Namespace
