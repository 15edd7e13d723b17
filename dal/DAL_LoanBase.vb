Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace WELNONO.DAL_Loans
    ' The checks that the loan screens' data classes share. A check answers "-1" when it passed.
    ' StrTable is the screen's own table, which FnchkFlds reads.
    Public MustInherit Class DAL_LoanBase
        Inherits DAL_SAMCommon
        Protected ReadOnly StrTable As String

        Protected Sub New(ByVal strTable As String)
            Me.StrTable = strTable
        End Sub

        ' "-1" when the product is in the product master.
        Public Function FnPrdIDchk(ByVal strUnqID As String, ByVal strPrdID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT PrdID FROM SAM_tProduct WHERE PrdID = @p0", strPrdID))
        End Function

        ' "-1" when the branch is in the branch master.
        Public Function FnBrIDchk(ByVal strUnqID As String, ByVal strBrID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT BrID FROM SAM_tBranch WHERE BrID = @p0", strBrID))
        End Function

        ' "-1" when the loan account is held under that branch and product.
        Public Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return FnFound(FnAcct(strBrID, strPrdID, strAcctID))
        End Function

        ' Element 0 "1" and a V017 message when the screen's table already holds a record for the
        ' account; "-1" otherwise.
        Public Function FnchkFlds(ByVal strUnqID As String, ByVal strBrID As String, ByVal strAcctID As String, ByVal strPrdID As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT AcctID FROM " & StrTable & " WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
            If dt.Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", New clsXMLMessage().FuncAppendMessage("", "V017", "VALIDATION", New StrManip().FNReadResource("V017", "", "MSG"))}
        End Function

        ' Element 0 "-1" and the account's record as XML when the account is held; "0" otherwise.
        Public Function FnLngetSecValiddata(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return FnRows("LON_tAcctMst", FnAcct(strBrID, strPrdID, strAcctID))
        End Function

        Private Function FnAcct(ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As DataTable
            Return objDA.FnGetDataTable("SELECT * FROM LON_tAcctMst WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
        End Function

        ' Element 0 "-1" when dt has rows, "0" when not; element 1 the rows as XML, named strName.
        Protected Function FnRows(ByVal strName As String, ByVal dt As DataTable) As String()
            Dim ds As New DataSet(strName)
            dt.TableName = strName
            ds.Tables.Add(dt)
            Return New String() {FnFound(dt), New StrManip().FnDSToXML(ds)}
        End Function
    End Class
End Namespace
