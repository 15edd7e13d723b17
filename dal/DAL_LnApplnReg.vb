Namespace WELNONO.DAL_Loans
    ' Data class of the loan application register, LON_tLnApplnReg.
    Public Class DAL_LnApplnReg
        Inherits DAL_LoanBase

        Public Sub New()
            MyBase.New("LON_tLnApplnReg")
        End Sub

        ' The screen's caption and schema, which the BL hands over before FnLnApplnRegChk and Fnsanctchk.
        Public Property ScrXmlCaption As String
        Public Property ScrXmlSchema As String

        ' "-1" when the customer is in the customer master.
        Public Function FnCustIdchk(ByVal strUnqID As String, ByVal strCusID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT CusID FROM SAM_tCustomer WHERE CusID = @p0", strCusID))
        End Function

        ' "-1" when the application number is registered.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strLANo As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT LANo FROM " & StrTable & " WHERE LANo = @p0", strLANo))
        End Function

        ' "-1" when the application may be deleted: it is registered under the branch and product and
        ' has not been sanctioned yet.
        Public Function FnLnApplnRegChk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strLANo As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT LANo FROM " & StrTable & " WHERE BrID = @p0 AND PrdID = @p1 AND LANo = @p2 AND IFNULL(SanctionBy, '') = ''", strBrID, strPrdID, strLANo))
        End Function

        ' "-1" when the officer is one of the sanctioning authorities.
        Public Function Fnsanctchk(ByVal strUnqID As String, ByVal strSanctionBy As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT EmpID FROM LON_tSanctAuth WHERE EmpID = @p0", strSanctionBy))
        End Function
    End Class
End Namespace
