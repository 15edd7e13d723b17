Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data class of the in-principal account creation screen: its records are in BRS_tInstEnt
    ' (branch, product, account, other bank and other bank's branch).
    Public Class DAL_InPrincipal
        Inherits DAL_LoanBase

        Public Sub New()
            MyBase.New("BRS_tInstEnt")
        End Sub

        ' The screen's caption and schema, which the BL hands over before FnBRSAcctCreationChk.
        Public Property ScrXmlCaption As String
        Public Property ScrXmlSchema As String

        ' The screen's records, as XML.
        Public Function FuncInitComp() As String
            Return FnRows(StrTable, objDA.FnGetDataTable("SELECT * FROM " & StrTable & " ORDER BY BrID, PrdID, AcctID"))(1)
        End Function

        ' The record of one account, as XML (no row when the screen holds none).
        Public Function FuncBRS_sSelAcctCreation(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return FnRows(StrTable, FnRecord(strBrID, strPrdID, strAcctID))(1)
        End Function

        ' Element 0 "-1" when the screen holds a record of the account under the product, "0" otherwise.
        Public Function FnCheckAcctID(ByVal strUnqID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT AcctID FROM " & StrTable & " WHERE PrdID = @p0 AND AcctID = @p1", strPrdID, strAcctID)), ""}
        End Function

        ' Element 0 "-1" and the record as XML when the screen holds it, so that it may be modified;
        ' "0" otherwise.
        Public Function Fn_schkModBRSAcctCreation(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Return FnRows(StrTable, FnRecord(strBrID, strPrdID, strAcctID))
        End Function

        ' "-1" when the record may be deleted: no loan account has been opened for it yet.
        Public Function FnBRSAcctCreationChk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return If(FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID) = "-1", "0", "-1")
        End Function

        ' Element 0 "-1" when the other bank is in the other-bank master SAM_tOBnk, "0" otherwise.
        Public Function FuncIsValidOBnkID(ByVal strUnqID As String, ByVal strOBnkID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT OBnkID FROM SAM_tOBnk WHERE OBnkID = @p0", strOBnkID)), ""}
        End Function

        ' Element 0 "-1" when the branch is one of the other banks' branches (SAM_tOBBranches), "0" otherwise.
        Public Function FuncIsValidOBBranches(ByVal strUnqID As String, ByVal strOBrID As String) As String()
            Return New String() {FnFound(objDA.FnGetDataTable("SELECT OBrID FROM SAM_tOBBranches WHERE OBrID = @p0", strOBrID)), ""}
        End Function

        Private Function FnRecord(ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As DataTable
            Return objDA.FnGetDataTable("SELECT * FROM " & StrTable & " WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
        End Function
    End Class

    ' The risk assessment screen works on the same in-principal records.
    Public Class DAL_RiskAssessment
        Inherits DAL_InPrincipal
    End Class
End Namespace
