Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace WELNONO.DAL_Loans
    ' Data class of the demand header screen (LON_tDemandHdr) and of the charges a product levies.
    Public Class DAL_DemandCharges
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tDemandHdr")
        End Sub

        ' Element 0 "1" and a V017 message when LON_tDemandHdr already holds a demand header of
        ' that id for the account; "-1" otherwise.
        Public Overloads Function FnchkFlds(ByVal strUnqID As String, ByVal strScrID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strDemandHdrID As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT DemandHdrID FROM LON_tDemandHdr WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND DemandHdrID = @p3", strBrID, strPrdID, strAcctID, strDemandHdrID)
            If dt.Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", New clsXMLMessage().FuncAppendMessage("", "V017", "VALIDATION", New StrManip().FNReadResource("V017", "", "MSG"))}
        End Function

        ' True when the charge is one that the product levies (LON_tPrdCharge).
        Public Function FnIsValidChargeId(ByVal strUnqID As String, ByVal strPrdID As String, ByVal strChargeID As String) As Boolean
            Return objDA.FnGetDataTable("SELECT ChargeId FROM LON_tPrdCharge WHERE PrdID = @p0 AND ChargeId = @p1", strPrdID, strChargeID).Rows.Count > 0
        End Function
    End Class

    ' Data class of the manual loan demand screen: the demand header checks, and the account's
    ' opening date.
    Public Class DAL_ManualLoanDemand
        Inherits DAL_DemandCharges

        ' Element 0 "-1" and, in element 1, one row whose first column is the account's opening
        ' date as LON_tInstEnt records it ("" where it records none); "0" when the account is
        ' not held.
        Public Function FnGetOpeDt(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT COALESCE(MAX(i.OpeningDt), '') AS OpeningDt FROM LON_tAcctMst a LEFT JOIN LON_tInstEnt i ON i.BrID = a.BrID AND i.PrdID = a.PrdID AND i.AcctID = a.AcctID " &
                "WHERE a.BrID = @p0 AND a.PrdID = @p1 AND a.AcctID = @p2 GROUP BY a.AcctID", strBrID, strPrdID, strAcctID)
            Return FnRows("LON_tInstEnt", dt)
        End Function
    End Class
End Namespace
