Namespace WELNONO.DAL_Loans
    ' Data class of the asset class screen (LON_tAssetClass: AssetCode, AssetDesc, LowBound,
    ' UpperBound). A check answers "-1" when it passed and "1" when it did not.
    Public Class Dal_AstClsEnt
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tAssetClass")
        End Sub

        ' "-1" when an asset class of that code exists, "1" when none does.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strAssetCode As String) As String
            Return If(FnFound(objDA.FnGetDataTable("SELECT AssetCode FROM LON_tAssetClass WHERE AssetCode = @p0", strAssetCode)) = "-1", "-1", "1")
        End Function

        ' "1" when a new asset class (operation NC or GC) takes a description that another class
        ' already has; "-1" otherwise (other operations keep their own description).
        Public Function FnChkDesc(ByVal strUnqID As String, ByVal strAssetDesc As String, ByVal strOprtnTag As String) As String
            If strOprtnTag <> "NC" And strOprtnTag <> "GC" Then Return "-1"
            Return If(FnFound(objDA.FnGetDataTable("SELECT AssetCode FROM LON_tAssetClass WHERE AssetDesc = @p0", strAssetDesc)) = "-1", "1", "-1")
        End Function

        ' Element 0 "1" when the lower bound is above the upper bound or the range overlaps the
        ' range of another asset class; "-1" otherwise.
        Public Function Fnchkbound(ByVal strUnqID As String, ByVal strAssetCode As String, ByVal strLowBound As String, ByVal strUpperBound As String, ByVal strOprtnTag As String) As String()
            If Val(strLowBound) > Val(strUpperBound) Then Return New String() {"1", ""}
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT AssetCode FROM LON_tAssetClass WHERE AssetCode <> @p0 AND CAST(@p1 AS REAL) <= UpperBound AND CAST(@p2 AS REAL) >= LowBound", strAssetCode, strLowBound, strUpperBound)
            Return New String() {If(dt.Rows.Count > 0, "1", "-1"), ""}
        End Function
    End Class
End Namespace
