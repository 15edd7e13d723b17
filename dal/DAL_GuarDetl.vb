Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data class of the guarantor screen: guarantors (LON_tGuarDetl) linked to loan accounts
    ' (LON_tGuarAcctLink, the screen's table, which FnchkFlds reads).
    Public Class DAL_GuarDetl
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tGuarAcctLink")
        End Sub

        ' The account check with the calling screen's parent menu: from every screen the account must
        ' be held under the branch and product.
        Public Overloads Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strParentMnuID As String) As String
            Return FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID)
        End Function

        ' Checks each row of the guarantor grid (XML, one element a row): its GuarID must be in the
        ' guarantor master. Element 0 "1" and the errors as XML, rows ERROR with ERRORNO, CTRL and
        ' VALUE, when a row fails; "-1" when every row passed.
        Public Function FnChkGuarDetl(ByVal strUnqID As String, ByVal strGrdXml As String) As String()
            Dim objStr As New StrManip
            Dim dsGrd As DataSet = objStr.FnXMLToDS(strGrdXml)
            Dim dsErr As New DataSet("ERRORS")
            Dim dtErr As DataTable = dsErr.Tables.Add("ERROR")
            dtErr.Columns.Add("ERRORNO")
            dtErr.Columns.Add("CTRL")
            dtErr.Columns.Add("VALUE")
            For Each dt As DataTable In dsGrd.Tables
                For Each row As DataRow In dt.Rows
                    Dim strGuarID As String = If(dt.Columns.Contains("GuarID"), CStr(row("GuarID")), "")
                    If FnFound(objDA.FnGetDataTable("SELECT GuarID FROM LON_tGuarDetl WHERE GuarID = @p0", strGuarID)) <> "-1" Then
                        dtErr.Rows.Add("V002", "GuarID", strGuarID)
                    End If
                Next
            Next
            If dtErr.Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", objStr.FnDSToXML(dsErr)}
        End Function
    End Class
End Namespace
