Namespace WELNONO.DAL_Loans
    ' Data checks of the account payouts screen; its table SAM_tAcctPayOuts holds the payouts
    ' (PayOutID) of a loan account, LON_tAcctPayOutType the payout types each loan account allows
    ' and SAM_tAcctMst the bank's own accounts that a payout may credit.
    Public Class DAL_AcctPayOuts
        Inherits DAL_LoanBase

        ' The screen's captions and schema, handed over by the caller.
        Public Property ScrXmlCaption As String
        Public Property ScrXmlSchema As String

        Public Sub New()
            MyBase.New("SAM_tAcctPayOuts")
        End Sub

        ' "-1" when the loan's product is in the product master.
        Public Function FnPayoutPrdIDchk(ByVal strUnqID As String, ByVal strPrdID As String) As String
            Return FnPrdIDchk(strUnqID, strPrdID)
        End Function

        ' "0" when the loan account is not held; "2" when it is held but has no payouts yet; "-1"
        ' when it has payouts.
        Public Function FnPayoutAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            If FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID) <> "-1" Then Return "0"
            If FnFound(FnPayouts(strBrID, strPrdID, strAcctID)) <> "-1" Then Return "2"
            Return "-1"
        End Function

        ' Element 0 "-1" and the branch's name when the branch is in the branch master; "0" and ""
        ' otherwise.
        Public Shadows Function FnBrIDchk(ByVal strUnqID As String, ByVal strBrID As String) As String()
            Dim strName As String = New clsDALBusnValidation().Fn_SAM_sSelBrName(strUnqID, strBrID)
            Return New String() {If(strName <> "", "-1", "0"), strName}
        End Function

        ' An own-bank payout's account: element 0 "-1" and the account's name when the account is
        ' one of the bank's accounts and is not the loan account (strLnPrdID, strLnAcctID) itself;
        ' "0" and "" otherwise.
        Public Overloads Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strLnPrdID As String, ByVal strLnAcctID As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT AcctName FROM SAM_tAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND NOT (PrdID = @p3 AND AcctID = @p4)", strBrID, strPrdID, strAcctID, strLnPrdID, strLnAcctID)
            If dt.Rows.Count = 0 Then Return New String() {"0", ""}
            Return New String() {"-1", Convert.ToString(dt.Rows(0)("AcctName"))}
        End Function

        ' "-1" when the loan account allows the payout type.
        Public Function FnPayoutTypeExist(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strPayOutType As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT PayOutType FROM LON_tAcctPayOutType WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND PayOutType = @p3", strBrID, strPrdID, strAcctID, strPayOutType))
        End Function

        ' "-1" when a payout with that id exists.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strPayOutID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT PayOutID FROM SAM_tAcctPayOuts WHERE PayOutID = @p0", strPayOutID))
        End Function

        ' For a delete: "-1" when the loan account has payouts and none of them is approved yet.
        Public Function FnPayoutAppChk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Dim dt As DataTable = FnPayouts(strBrID, strPrdID, strAcctID)
            If dt.Rows.Count = 0 OrElse dt.Select("IsApproved <> 'N'").Length > 0 Then Return "0"
            Return "-1"
        End Function

        Private Function FnPayouts(ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As DataTable
            Return objDA.FnGetDataTable("SELECT PayOutID, IsApproved FROM SAM_tAcctPayOuts WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
        End Function
    End Class
End Namespace
