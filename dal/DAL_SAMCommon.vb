Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO
    ' Data checks that the screens of every module share.
    Public Class DAL_SAMCommon
        Protected objDA As New DataAccess

        ' True when the branch is in the branch master and the operating branch may work on it in
        ' this menu: its own branch always, another one where SAM_tBrAccess grants it.
        Public Function FnIsValidBrId(ByVal strUnqID As String, ByVal strBrID As String, ByVal strOprBrID As String, ByVal strMnuID As String) As Boolean
            Return objDA.FnGetDataTable("SELECT BrID FROM SAM_tBranch WHERE BrID = @p0 AND (BrID = @p1 OR EXISTS (SELECT 1 FROM SAM_tBrAccess WHERE OprBrID = @p1 AND MnuID = @p2 AND BrID = @p0))", strBrID, strOprBrID, strMnuID).Rows.Count > 0
        End Function

        ' "-1" when the look-up found a row, "0" when not: the answer of a check that passed or failed.
        Protected Function FnFound(ByVal dt As DataTable) As String
            Return If(dt.Rows.Count > 0, "-1", "0")
        End Function
    End Class

    ' Look-ups that return a name for an id, "" when the id is unknown.
    Public Class clsDALBusnValidation
        Private objDA As New DataAccess

        Public Function Fn_SAM_sSelProductName(ByVal strUnqID As String, ByVal strPrdID As String) As String
            Return FnFirst(objDA.FnGetDataTable("SELECT PrdName FROM SAM_tProduct WHERE PrdID = @p0", strPrdID))
        End Function

        Public Function Fn_SAM_sSelBrName(ByVal strUnqID As String, ByVal strBrID As String) As String
            Return FnFirst(objDA.FnGetDataTable("SELECT BrName FROM SAM_tBranch WHERE BrID = @p0", strBrID))
        End Function

        Public Function Fn_SAM_sSelAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return FnFirst(objDA.FnGetDataTable("SELECT AcctID FROM LON_tAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID))
        End Function

        ' colParam holds the key: branch, product, account. Element 0 "-1" when the loan account is
        ' held under that branch and product, "0" otherwise.
        Public Function FuncCheckAcctID(ByVal strUnqID As String, ByVal colParam As Collection) As String()
            Dim strAcctID As String = Fn_SAM_sSelAcctID(strUnqID, colParam(1), colParam(2), colParam(3))
            Return New String() {If(strAcctID <> "", "-1", "0"), ""}
        End Function

        Private Function FnFirst(ByVal dt As DataTable) As String
            Return If(dt.Rows.Count > 0, CStr(dt.Rows(0)(0)), "")
        End Function
    End Class
End Namespace
