Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data checks of the letter-of-credit screens. A letter of credit is saved in LON_tLCCreation
    ' against a loan account; its screen's group (DL, CCR, LOD, JL) comes from LON_tScrGroup.
    ' A check answers element 0 "-1" when it passed and "0" when it failed.
    Public Class DAL_LetterOfCredit
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tLCCreation")
        End Sub

        ' "-1" when the loan account is held under that branch and product.
        Public Function FnCheckAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return New String() {FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID), ""}
        End Function

        ' "-1" when the alternate account is a loan account held under the same branch and product.
        Public Function FnCheckAlterAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAlterAcctID As String) As String()
            Return New String() {FnAcctIDchk(strUnqID, strBrID, strPrdID, strAlterAcctID), ""}
        End Function

        ' "-1" when the application is registered under that branch and product.
        Public Function FnCheckAppRegNo(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAppRegNo As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT LANo FROM LON_tLnApplnReg WHERE BrID = @p0 AND PrdID = @p1 AND LANo = @p2", strBrID, strPrdID, strAppRegNo)), ""}
        End Function

        ' "-1" when the customer's branch is in the branch master.
        Public Function FnCheckCusBrID(ByVal strUnqID As String, ByVal strCusBrID As String) As String()
            Return New String() {FnBrIDchk(strUnqID, strCusBrID), ""}
        End Function

        ' "-1" when the customer is held under that branch.
        Public Function FnCheckCusID(ByVal strUnqID As String, ByVal strCusBrID As String, ByVal strCusID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT CusID FROM SAM_tCustomer WHERE BrID = @p0 AND CusID = @p1", strCusBrID, strCusID)), ""}
        End Function

        ' "-1" when the sector code is in the sector master.
        Public Function FnCheckSector(ByVal strUnqID As String, ByVal strSectorCode As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT SectorCode FROM LON_tSectorType WHERE SectorCode = @p0", strSectorCode)), ""}
        End Function

        ' Element 0 "-1" and the saved letter of credit's approval (IsApproved) as XML when one is
        ' saved for the account; "0" when none is.
        Public Function FnChkApproveStatus(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return FnRows(objDA.FnGetDataTable("SELECT IsApproved FROM LON_tLCCreation WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID))
        End Function

        ' Element 0 "-1" and the screen's group (first column GroupID) as XML; "0" for a screen
        ' without a group.
        Public Function FnFetchGroupID(ByVal strUnqID As String, ByVal strScrID As String) As String()
            Return FnRows(objDA.FnGetDataTable("SELECT GroupID FROM LON_tScrGroup WHERE ScrID = @p0", strScrID))
        End Function

        ' Element 0 "-1" and whether the product allows an interest deviation (IsIntDev "Y"/"N") as
        ' XML; a product without deviation limits allows none. "0" for an unknown product.
        Public Function FnIntDiv(ByVal strUnqID As String, ByVal strPrdID As String) As String()
            Return FnRows(objDA.FnGetDataTable("SELECT COALESCE(d.IsIntDev, 'N') AS IsIntDev FROM SAM_tProduct p LEFT JOIN LON_tPrdIntDev d ON d.PrdID = p.PrdID WHERE p.PrdID = @p0", strPrdID))
        End Function

        ' Element 0 "-1" and the product's interest spread limits (MinIntSpread, MaxIntSpread) as
        ' XML; "0" when the product has none.
        Public Function FnIntDivVal(ByVal strUnqID As String, ByVal strPrdID As String) As String()
            Return FnRows(objDA.FnGetDataTable("SELECT MinIntSpread, MaxIntSpread FROM LON_tPrdIntDev WHERE PrdID = @p0", strPrdID))
        End Function

        ' "-1" when the designation is in the designation master.
        Public Function FnchkDesignation(ByVal strUnqID As String, ByVal strDgnCd As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT DgnCd FROM SAM_tDesignation WHERE DgnCd = @p0", strDgnCd)), ""}
        End Function

        ' "-1" when the sanctioning employee works in the branch with that designation.
        Public Function FnchkEmpName(ByVal strUnqID As String, ByVal strBrID As String, ByVal strDgnCd As String, ByVal strEmpID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT EmpID FROM SAM_tEmployee WHERE BrID = @p0 AND DgnCd = @p1 AND EmpID = @p2", strBrID, strDgnCd, strEmpID)), ""}
        End Function

        ' Element 0 "-1" (rows found) or "0", element 1 the rows as XML.
        Private Function FnRows(ByVal dt As DataTable) As String()
            Dim ds As New DataSet("ROWS")
            dt.TableName = "ROW"
            ds.Tables.Add(dt)
            Return New String() {FnFound(dt), New StrManip().FnDSToXML(ds)}
        End Function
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
