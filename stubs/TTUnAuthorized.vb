' Stand-in for the maker's TTUnAuthorized framework class: it reads the records waiting for
' authorisation from its own table, FRW_tUnAuth, in the loan database.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONOFRW.FRW.TTUnAuthorized
    Public Class TTUnAuthorized
        ' strKey is the screen's key, e.g. "BrID|PrdID|AcctID". Element 0 is "1" when records
        ' wait for authorisation (element 1 holds them) and "-1" when none wait.
        Public Function FnFetchFrmUnAuth(ByVal strUnqID As String, ByVal strMnuID As String, ByVal strKey As String, ByVal strOprBrID As String) As String()
            Dim dt As DataTable = New DataAccess().FnGetDataTable("SELECT MnuID, KeyVal, OprBrID, UsrID FROM FRW_tUnAuth WHERE MnuID = @p0 AND KeyVal = @p1 AND OprBrID = @p2", strMnuID, strKey, strOprBrID)
            Dim ds As New DataSet("UNAUTH")
            dt.TableName = "FRW_tUnAuth"
            ds.Tables.Add(dt)
            Return New String() {If(dt.Rows.Count > 0, "1", "-1"), New StrManip().FnDSToXML(ds)}
        End Function
    End Class
End Namespace
