Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data checks of the repayment schedule screen; the screen's table LON_tAcctSchDetl holds one
    ' record per schedule revision (RevID) of an account. An account's dates (expiry, overdue
    ' since, closed on) are in its account record LON_tInstEnt; dates are ISO (yyyy-MM-dd).
    Public Class DAL_AcctSchDetl
        Inherits DAL_AcctIntDev

        Public Sub New()
            MyBase.New("LON_tAcctSchDetl")
        End Sub

        ' "-1" when the account has a schedule revision with that RevID.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strRevID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT RevID FROM LON_tAcctSchDetl WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND RevID = @p3", strBrID, strPrdID, strAcctID, strRevID))
        End Function

        ' "-1" unless the account expired before the business date.
        Public Function FnExpAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnsDt As String) As String
            Return FnNone("date(ExpiryDt) < date(@p3)", strBrID, strPrdID, strAcctID, strBusnsDt)
        End Function

        ' "-1" when the account is regular on the business date: it is not overdue since that
        ' date or earlier.
        Public Function FnRegAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnsDt As String) As String
            Return FnNone("date(OverdueDt) <= date(@p3)", strBrID, strPrdID, strAcctID, strBusnsDt)
        End Function

        ' "-1" when the account is not closed (foreclosed); given a business date, not closed on
        ' or before that date.
        Public Function FnForeAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, Optional ByVal strBusnsDt As String = "") As String
            If strBusnsDt = "" Then Return FnNone("ClosedDt IS NOT NULL", strBrID, strPrdID, strAcctID)
            Return FnNone("date(ClosedDt) <= date(@p3)", strBrID, strPrdID, strAcctID, strBusnsDt)
        End Function

        ' For a delete: "-1" when the schedule revision exists and is not yet approved.
        Public Function FnAcctSchAppChk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strRevID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT RevID FROM LON_tAcctSchDetl WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND RevID = @p3 AND IsApproved = 'N'", strBrID, strPrdID, strAcctID, strRevID))
        End Function

        ' "-1" when the account record matches no row for the condition strWhere (@p3 onwards the
        ' further values), "0" when it does.
        Private Function FnNone(ByVal strWhere As String, ByVal ParamArray values() As Object) As String
            Return If(FnFound(objDA.FnGetDataTable("SELECT AcctID FROM LON_tInstEnt WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND " & strWhere, values)) = "-1", "0", "-1")
        End Function
    End Class

    ' Data checks of the special settlement screen; its table is LON_tAcctSplSett.
    Public Class DAL_AcctSplSet
        Inherits DAL_LoanBase

        Public Sub New()
            MyBase.New("LON_tAcctSplSett")
        End Sub

        ' Element 0 "-1" when the product and the loan account are held; otherwise "0" and, as XML,
        ' one row per fault: ERRORNO (message code), CTRL (the column) and VALUE (the value entered).
        Public Shadows Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Dim dt As New DataTable("ERROR")
            dt.Columns.Add("ERRORNO")
            dt.Columns.Add("CTRL")
            dt.Columns.Add("VALUE")
            If FnPrdIDchk(strUnqID, strPrdID) <> "-1" Then
                dt.Rows.Add("V002", "PrdID", strPrdID)
            ElseIf MyBase.FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID) <> "-1" Then
                dt.Rows.Add("V002", "AcctID", strAcctID)
            End If
            Dim ds As New DataSet("ERRORS")
            ds.Tables.Add(dt)
            Return New String() {If(dt.Rows.Count = 0, "-1", "0"), New StrManip().FnDSToXML(ds)}
        End Function

        ' For a delete: "-1" when the account's special settlement exists and is not yet approved.
        Public Function FnAcctSplAppChk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT AcctID FROM LON_tAcctSplSett WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND IsApproved = 'N'", strBrID, strPrdID, strAcctID))
        End Function
    End Class
End Namespace
