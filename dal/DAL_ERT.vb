Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data classes of the screens whose record is a SAM_tERT row (branch, product, account); they
    ' read the account through the shared FnLngetSecValiddata.
    Public Class DAL_LON_SecValue
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("SAM_tERT")
        End Sub
    End Class

    Public Class DAL_Effectivedate_UPD
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("SAM_tERT")
        End Sub
    End Class

    ' The maintenance screen keys its record by branch and account only.
    Public Class DAL_FAM_AMC
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("SAM_tERT")
        End Sub

        ' Element 0 "-1" and the account's record as XML when the branch holds the account, under
        ' any product; "0" otherwise.
        Public Overloads Function FnLngetSecValiddata(ByVal strUnqID As String, ByVal strBrID As String, ByVal strAcctID As String) As String()
            Return FnRows("LON_tAcctMst", objDA.FnGetDataTable("SELECT * FROM LON_tAcctMst WHERE BrID = @p0 AND AcctID = @p1", strBrID, strAcctID))
        End Function
    End Class
End Namespace
