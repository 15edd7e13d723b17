Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace WELNONO.DAL_Loans
    ' The account status screens, whose checks also receive the operation tag and the user's job
    ' role; neither changes the account and record checks, which are the shared ones.
    Public MustInherit Class DAL_AccStatus
        Inherits DAL_LoanBase
        Protected Sub New(ByVal strTable As String)
            MyBase.New(strTable)
        End Sub

        ' "-1" when the loan account is held under that branch and product.
        Public Overloads Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strOprtnTag As String, ByVal strUsrRole As String) As String
            Return FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID)
        End Function

        ' Element 0 "1" and a V017 message when the screen's table already holds the account.
        Public Overloads Function FnchkFlds(ByVal strUnqID As String, ByVal strBrID As String, ByVal strAcctID As String, ByVal strPrdID As String, ByVal strOprtnTag As String, ByVal strUsrRole As String) As String()
            Return FnchkFlds(strUnqID, strBrID, strAcctID, strPrdID)
        End Function
    End Class

    ' Change of an account's status; the screen's record is LON_tInstEnt.
    Public Class DAL_ChgAccStatus
        Inherits DAL_AccStatus
        Public Sub New()
            MyBase.New("LON_tInstEnt")
        End Sub
    End Class

    ' Regularisation of a non-performing account; the screen's record is Lon_tNachmandate.
    Public Class DAL_Nparegular
        Inherits DAL_AccStatus
        Public Sub New()
            MyBase.New("Lon_tNachmandate")
        End Sub
    End Class

    ' Status of a NACH mandate (Lon_tNachmandate), named by its unique id. A mandate is
    ' registered for an account of a branch in LON_tNachMandateReg; the product plays no part.
    Public Class DAL_NachAccStatus
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("Lon_tNachmandate")
        End Sub

        ' "-1" when a mandate of that unique id is registered under the branch.
        Public Overloads Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strUniqueID As String, ByVal strOprtnTag As String, ByVal strUsrRole As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT Uniqueid FROM LON_tNachMandateReg WHERE BrID = @p0 AND Uniqueid = @p1", strBrID, strUniqueID))
        End Function

        ' Element 0 "1" and a V017 message when Lon_tNachmandate already holds the mandate under
        ' the branch; "-1" otherwise.
        Public Overloads Function FnchkFlds(ByVal strUnqID As String, ByVal strBrID As String, ByVal strUniqueID As String, ByVal strPrdID As String, ByVal strOprtnTag As String, ByVal strUsrRole As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT Uniqueid FROM Lon_tNachmandate WHERE BrID = @p0 AND Uniqueid = @p1", strBrID, strUniqueID)
            If dt.Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", New clsXMLMessage().FuncAppendMessage("", "V017", "VALIDATION", New StrManip().FNReadResource("V017", "", "MSG"))}
        End Function
    End Class

    ' Data class of the multiple deposit approval screen; the BL creates it and calls none of its
    ' members.
    Public Class DAL_Mult_DEP_Approval
    End Class
End Namespace
