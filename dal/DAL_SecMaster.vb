Namespace WELNONO.DAL_Loans
    ' Data class of the security master screen (LON_tSecMaster: SecCode, SecName, TopLevel). A
    ' check answers "-1" when it found what it looks for, "0" otherwise.
    Public Class Cls_DAL_SecMaster
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tSecMaster")
        End Sub

        ' "-1" when the top level is a security of the master.
        Public Function FnTopLvlChk(ByVal strUnqID As String, ByVal strTopLevel As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT SecCode FROM LON_tSecMaster WHERE SecCode = @p0", strTopLevel))
        End Function

        ' "-1" when a security of that code exists.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strSecCode As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT SecCode FROM LON_tSecMaster WHERE SecCode = @p0", strSecCode))
        End Function

        ' "-1" when a security of that name exists.
        Public Function FnSecNameChk(ByVal strUnqID As String, ByVal strSecName As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT SecCode FROM LON_tSecMaster WHERE SecName = @p0", strSecName))
        End Function
    End Class

    ' Data class of the security valuation screen (LON_tSecValuation, one valuation of an account's
    ' security a record); branch, product and account are the shared checks.
    Public Class DAL_SecurityValuation
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tSecValuation")
        End Sub

        ' "-1" when a valuation of that ID exists.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strValuationID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT ValuationID FROM LON_tSecValuation WHERE ValuationID = @p0", strValuationID))
        End Function
    End Class
End Namespace
