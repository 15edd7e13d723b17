Namespace WELNONO.DAL_Loans
    ' Data class of the insurance master screen (LON_tInsHead: InsCode, InsCatg, TopLvl). A check
    ' answers "-1" when it passed and "1" when it did not.
    Public Class DAL_InsMst
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tInsHead")
        End Sub

        ' "-1" when an insurance head of that code exists, "1" when none does.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strInsCode As String) As String
            Return If(FnFound(objDA.FnGetDataTable("SELECT InsCode FROM LON_tInsHead WHERE InsCode = @p0", strInsCode)) = "-1", "-1", "1")
        End Function

        ' "1" when a new insurance head (operation NC or GC) takes a category name that another head
        ' already has; "-1" otherwise (other operations keep their own name).
        Public Function FnChkName(ByVal strUnqID As String, ByVal strInsCatg As String, ByVal strOprtnTag As String) As String
            If strOprtnTag <> "NC" And strOprtnTag <> "GC" Then Return "-1"
            Return If(FnFound(objDA.FnGetDataTable("SELECT InsCode FROM LON_tInsHead WHERE InsCatg = @p0", strInsCatg)) = "-1", "1", "-1")
        End Function

        ' Element 0 "-1" when the top level is an insurance head of the master, "1" when it is not.
        Public Function FnchkHghLvl(ByVal strUnqID As String, ByVal strTopLvl As String) As String()
            Return New String() {FnKeyfldExist(strUnqID, strTopLvl), ""}
        End Function
    End Class
End Namespace
