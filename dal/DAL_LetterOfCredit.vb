Namespace WELNONO.DAL_Loans
    ' Data checks of the letter-of-credit screens. A letter of credit is saved in LON_tLCCreation
    ' against a loan account; its screen's group (DL, CCR, LOD, JL) comes from LON_tScrGroup.
    ' A check answers element 0 "-1" when it passed and "0" when it failed.
    Public Class DAL_LetterOfCredit
        Inherits DAL_LoanEntry
        Public Sub New()
            MyBase.New("LON_tLCCreation")
        End Sub
    End Class

    ' The letter-of-credit entry screen (LON_tLCCreation).
    Public Class DAL_Letterofcreditentry
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tLCCreation")
        End Sub

        ' "-1" when the account fits the operation: a new letter of credit (tag "A" or "N") needs
        ' a loan account held under the branch and product; any other operation works on a letter
        ' of credit already saved for the account.
        Public Overloads Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strOprtnTag As String) As String
            If strOprtnTag = "A" OrElse strOprtnTag = "N" Then Return FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID)
            Return FnFound(objDA.FnGetDataTable("SELECT AcctID FROM LON_tLCCreation WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID))
        End Function
    End Class
End Namespace
