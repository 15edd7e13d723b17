Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO.DAL_Loans
    ' Data class of the document type master, LON_tDocumentType.
    Public Class DAL_DocType
        Private objDA As New DataAccess

        ' 1 when the document code is in the master, -1 when it is not.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strDocCode As String) As Integer
            Return If(objDA.FnGetDataTable("SELECT DocCode FROM LON_tDocumentType WHERE DocCode = @p0", strDocCode).Rows.Count > 0, 1, -1)
        End Function

        ' 1 when a new document type (operation N, NC or GC) takes a description that a document
        ' type already holds; -1 otherwise.
        Public Function FnChkDesc(ByVal strUnqID As String, ByVal strDocName As String, ByVal strOpertn As String) As Integer
            If strOpertn <> "N" And strOpertn <> "NC" And strOpertn <> "GC" Then Return -1
            Return If(objDA.FnGetDataTable("SELECT DocCode FROM LON_tDocumentType WHERE DocName = @p0", strDocName).Rows.Count > 0, 1, -1)
        End Function

        ' Element 0 "1" when the high level is not a document code in the master, "-1" when it is.
        Public Function FnchkHghLvl(ByVal strUnqID As String, ByVal strHighLevel As String) As String()
            Return New String() {If(FnKeyfldExist(strUnqID, strHighLevel) = 1, "-1", "1"), ""}
        End Function
    End Class
End Namespace
