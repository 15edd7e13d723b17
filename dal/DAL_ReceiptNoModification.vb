Namespace WELNONO
    ' Data class of the receipt number modification screen, whose records are DEP_tDupCertDetl
    ' rows (branch, product, account). Each check is True when it finds what it looks for.
    Public Class DAL_ReceiptNoModification
        Inherits DAL_Loans.DAL_LoanBase
        Public Sub New()
            MyBase.New("DEP_tDupCertDetl")
        End Sub

        ' True when the screen's table already holds a record for the account. The operation
        ' strOPRTN only changes the message that the BL gives.
        Public Function IsARCAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strOPRTN As String) As Boolean
            Return FnchkFlds(strUnqID, strBrID, strAcctID, strPrdID)(0) = "1"
        End Function

        ' True when the code strID is in its master: intIDCode 1 or 11 a branch, 2 or 22 a product,
        ' 3 or 33 an account of branch strBrID and product strPrdID. Any other code finds nothing.
        Public Function IsBrPrdAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strID As String, ByVal intIDCode As Integer) As Boolean
            Select Case intIDCode
                Case 1, 11 : Return FnBrIDchk(strUnqID, strID) = "-1"
                Case 2, 22 : Return FnPrdIDchk(strUnqID, strID) = "-1"
                Case 3, 33 : Return FnAcctIDchk(strUnqID, strBrID, strPrdID, strID) = "-1"
            End Select
            Return False
        End Function

        ' True when the screen's table holds a record to view with that code: intIDCode 1 or 11 of
        ' branch strID, 2 or 22 of product strID in branch strBrID, 3 or 33 of account strID under
        ' branch strBrID and product strPrdID. Any other code finds nothing.
        Public Function IsBrPrdAcctID_View(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strID As String, ByVal intIDCode As Integer) As Boolean
            Select Case intIDCode
                Case 1, 11 : Return FnFound(objDA.FnGetDataTable("SELECT BrID FROM " & StrTable & " WHERE BrID = @p0", strID)) = "-1"
                Case 2, 22 : Return FnFound(objDA.FnGetDataTable("SELECT PrdID FROM " & StrTable & " WHERE BrID = @p0 AND PrdID = @p1", strBrID, strID)) = "-1"
                Case 3, 33 : Return FnchkFlds(strUnqID, strBrID, strID, strPrdID)(0) = "1"
            End Select
            Return False
        End Function
    End Class

    ' The same checks for the BRS form of the screen.
    Public Class DAL_ReceiptNoModification_BRS
        Inherits DAL_ReceiptNoModification
    End Class
End Namespace
