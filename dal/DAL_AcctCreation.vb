Namespace WELNONO.DAL_Loans
    ' The loan account screens that check a rate against the product's interest deviation
    ' (LON_tPrdIntDev): account creation and the repayment schedule.
    Public MustInherit Class DAL_AcctIntDev
        Inherits DAL_LoanBase

        Protected Sub New(ByVal strTable As String)
            MyBase.New(strTable)
        End Sub

        ' Element 0 "-1" and whether the product allows an interest deviation (column IsIntDev "Y"
        ' or "N") as XML; a product without deviation limits allows none.
        Public Function FnIntDiv(ByVal strUnqID As String, ByVal strPrdID As String) As String()
            Return FnRows("PRDINTDEV", objDA.FnGetDataTable("SELECT COALESCE((SELECT IsIntDev FROM LON_tPrdIntDev WHERE PrdID = @p0), 'N') AS IsIntDev", strPrdID))
        End Function

        ' Element 0 "-1" and the product's allowed spreads (MinIntSpread, MaxIntSpread) as XML when
        ' the product has a deviation setting; "0" otherwise.
        Public Function FnIntDivVal(ByVal strUnqID As String, ByVal strPrdID As String) As String()
            Return FnRows("PRDINTDEV", objDA.FnGetDataTable("SELECT MinIntSpread, MaxIntSpread FROM LON_tPrdIntDev WHERE PrdID = @p0", strPrdID))
        End Function
    End Class

    ' The checks that the loan account creation and letter-of-credit screens share. The screen's
    ' table (StrTable) holds one record per account with its approval state (IsApproved).
    Public MustInherit Class DAL_LoanEntry
        Inherits DAL_AcctIntDev

        Protected Sub New(ByVal strTable As String)
            MyBase.New(strTable)
        End Sub

        ' "-1" in element 0 when the loan account is held under that branch and product.
        Public Function FnCheckAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return New String() {FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID), ""}
        End Function

        ' Element 0 "-1" and the account record's approval state (IsApproved "Y" or "N") as XML
        ' when the account has a record in the screen's table; "0" otherwise.
        Public Function FnChkApproveStatus(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return FnRows("APPROVE", objDA.FnGetDataTable("SELECT IsApproved FROM " & StrTable & " WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID))
        End Function

        ' Element 0 "-1" and the product group of the screen (DL, CCR, LOD, JL) as XML, first
        ' column GroupID; "0" when the screen has none.
        Public Function FnFetchGroupID(ByVal strUnqID As String, ByVal strScrID As String) As String()
            Return FnRows("GROUPID", objDA.FnGetDataTable("SELECT GroupID FROM LON_tScrGroup WHERE ScrID = @p0", strScrID))
        End Function

        ' "-1" in element 0 when the designation is in the designation master.
        Public Function FnchkDesignation(ByVal strUnqID As String, ByVal strDgnCd As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT DgnCd FROM SAM_tDesignation WHERE DgnCd = @p0", strDgnCd)), ""}
        End Function

        ' "-1" in element 0 when the sanctioning employee works in the branch with that designation.
        Public Function FnchkEmpName(ByVal strUnqID As String, ByVal strBrID As String, ByVal strDgnCd As String, ByVal strEmpID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT EmpID FROM SAM_tEmployee WHERE BrID = @p0 AND DgnCd = @p1 AND EmpID = @p2", strBrID, strDgnCd, strEmpID)), ""}
        End Function

        ' "-1" in element 0 when the sector is in the sector master.
        Public Function FnCheckSector(ByVal strUnqID As String, ByVal strSectorCode As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT SectorCode FROM LON_tSectorType WHERE SectorCode = @p0", strSectorCode)), ""}
        End Function

        ' "-1" in element 0 when the customer's branch is in the branch master.
        Public Function FnCheckCusBrID(ByVal strUnqID As String, ByVal strCusBrID As String) As String()
            Return New String() {FnBrIDchk(strUnqID, strCusBrID), ""}
        End Function

        ' "-1" in element 0 when the customer is held under that branch.
        Public Function FnCheckCusID(ByVal strUnqID As String, ByVal strCusBrID As String, ByVal strCusID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT CusID FROM SAM_tCustomer WHERE BrID = @p0 AND CusID = @p1", strCusBrID, strCusID)), ""}
        End Function

        ' "-1" in element 0 when the loan application is registered under that branch and product.
        Public Function FnCheckAppRegNo(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAppRegNo As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT LANo FROM LON_tLnApplnReg WHERE BrID = @p0 AND PrdID = @p1 AND LANo = @p2", strBrID, strPrdID, strAppRegNo)), ""}
        End Function

        ' "-1" in element 0 when the alternate account is a loan account held under that branch and
        ' product.
        Public Function FnCheckAlterAcctID(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAlterAcctID As String) As String()
            Return New String() {FnAcctIDchk(strUnqID, strBrID, strPrdID, strAlterAcctID), ""}
        End Function
    End Class

    ' Data checks of the loan account creation screens; the screen's table is LON_tInstEnt, one
    ' record per account with its approval state.
    Public Class DAL_AcctCreation
        Inherits DAL_LoanEntry

        Public Sub New()
            MyBase.New("LON_tInstEnt")
        End Sub

        ' Renewal: "-1" in element 0 when the loan account is held and its account record has been
        ' approved.
        Public Function FnCheckAcctIDRen(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT i.AcctID FROM LON_tInstEnt i JOIN LON_tAcctMst a ON a.BrID = i.BrID AND a.PrdID = i.PrdID AND a.AcctID = i.AcctID " &
                "WHERE i.BrID = @p0 AND i.PrdID = @p1 AND i.AcctID = @p2 AND i.IsApproved = 'Y'", strBrID, strPrdID, strAcctID)), ""}
        End Function
    End Class
End Namespace
