' The general module: reads the screen's entity variables (evMnuId, evUsrBrwLang, ...).
Namespace WELNONO.WELNONOGEN
    Public Class clsWELNONOGEN
        ' The value of one entity variable of the message, "" when the message has none of that name.
        Public Function FnRtnEntColValue(ByVal ColnEntVar() As Collection, ByVal strName As String) As String
            If ColnEntVar IsNot Nothing Then
                For Each coln As Collection In ColnEntVar
                    If String.Equals(CStr(coln("NAME")), strName, StringComparison.OrdinalIgnoreCase) Then Return CStr(coln("VALUE"))
                Next
            End If
            Return ""
        End Function
    End Class
End Namespace

Namespace WELNONO.DAL_WELNONO
    ' The module's general data class; the BL creates it and calls none of its members.
    Public Class clsWELNONO
    End Class
End Namespace
