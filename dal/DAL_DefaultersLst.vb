Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace WELNONO.DAL_Loans
    ' Data class of the defaulters list: LON_tDefaultersList holds a customer's defaulted loan accounts.
    Public Class DAL_DefaultersLst
        Inherits DAL_LoanBase

        Public Sub New()
            MyBase.New("LON_tDefaultersList")
        End Sub

        ' Element 0 "-1" when the customer is in the customer master, "0" otherwise.
        Public Function FnChkCusID(ByVal strUnqID As String, ByVal strCusID As String) As String()
            Return New String() {New DAL_LnApplnReg().FnCustIdchk(strUnqID, strCusID), ""}
        End Function

        ' Element 0 "1" and a V017 message when the customer is already in the defaulters list;
        ' "-1" otherwise.
        Public Function FnChkCusIDLst(ByVal strUnqID As String, ByVal strCusID As String) As String()
            If FnFound(objDA.FnGetDataTable("SELECT CusID FROM " & StrTable & " WHERE CusID = @p0", strCusID)) <> "-1" Then Return New String() {"-1", ""}
            Return New String() {"1", New clsXMLMessage().FuncAppendMessage("", "V017", "VALIDATION", New StrManip().FNReadResource("V017", "", "MSG"))}
        End Function

        ' strXml holds the accounts to list, <NewDataSet><ITEMDET BrID=".." PrdID=".." AcctID=".."/>...
        ' Element 0 "1" and, in element 1, one row ERRORNO, CTRL, VALUE per account that fails: V002
        ' when the loan account is not held, V017 when the customer's list holds it already; "-1"
        ' when every account passes.
        Public Function FnChkActid(ByVal strUnqID As String, ByVal strXml As String, ByVal strCusID As String) As String()
            Dim dsErr As New DataSet("ERRORS")
            Dim dtErr As DataTable = dsErr.Tables.Add("ERROR")
            dtErr.Columns.Add("ERRORNO")
            dtErr.Columns.Add("CTRL")
            dtErr.Columns.Add("VALUE")
            Dim ds As DataSet = New StrManip().FnXMLToDS(strXml)
            If ds.Tables.Contains("ITEMDET") Then
                For Each row As DataRow In ds.Tables("ITEMDET").Rows
                    If FnAcctIDchk(strUnqID, row("BrID"), row("PrdID"), row("AcctID")) <> "-1" Then
                        dtErr.Rows.Add("V002", "AcctID", row("AcctID"))
                    ElseIf FnFound(objDA.FnGetDataTable("SELECT AcctID FROM " & StrTable & " WHERE CusID = @p0 AND BrID = @p1 AND PrdID = @p2 AND AcctID = @p3", strCusID, row("BrID"), row("PrdID"), row("AcctID"))) = "-1" Then
                        dtErr.Rows.Add("V017", "AcctID", row("AcctID"))
                    End If
                Next
            End If
            If dtErr.Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", New StrManip().FnDSToXML(dsErr)}
        End Function
    End Class
End Namespace
