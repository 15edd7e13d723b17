Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data class of the collateral screen: the collateral records of an account (LON_tCollatDetl) and
    ' the masters that the codes of its collateral grid come from. A check answers "-1" when it passed.
    Public Class DAL_CollatDet
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tCollatDetl")
        End Sub

        ' "-1" when the asset type is a class of the asset class master.
        Public Function FnAssTypechk(ByVal strUnqID As String, ByVal strAssetType As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT AssetCode FROM LON_tAssetClass WHERE AssetCode = @p0", strAssetType))
        End Function

        ' "-1" when the auditor is an advocate of the advocate master, of any branch.
        Public Function FnAdvIDChk(ByVal strUnqID As String, ByVal strAdvID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT AdvID FROM SAM_tAdvDetl WHERE AdvID = @p0", strAdvID))
        End Function

        ' "-1" when the vehicle type is in the vehicle type master.
        Public Function FnVehDescrChk(ByVal strUnqID As String, ByVal strVehicleType As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT VehicleType FROM LON_tVehType WHERE VehicleType = @p0", strVehicleType))
        End Function

        ' "-1" when the article code is in the article master.
        Public Function FnarticleCodeChk(ByVal strUnqID As String, ByVal strArticleCode As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT ArticleCode FROM LON_tArticle WHERE ArticleCode = @p0", strArticleCode))
        End Function

        ' "-1" when the customer is in the customer master.
        Public Function FnCustIdchk(ByVal strUnqID As String, ByVal strCusID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT CusID FROM SAM_tCustomer WHERE CusID = @p0", strCusID))
        End Function

        ' The account check with the screen's operation tag: every operation needs the account held
        ' under the branch and product.
        Public Overloads Function FnAcctIDchk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strOprtnTag As String) As String
            Return FnAcctIDchk(strUnqID, strBrID, strPrdID, strAcctID)
        End Function

        ' Element 0 "-1" and the security's record of the security master as XML when the security
        ' code is there; "0" otherwise.
        Public Function FnSecTypeChk(ByVal strUnqID As String, ByVal strSecCode As String) As String()
            Return FnRows("LON_tSecMaster", objDA.FnGetDataTable("SELECT SecCode, SecName, TopLevel FROM LON_tSecMaster WHERE SecCode = @p0", strSecCode))
        End Function

        ' "-1" when a collateral record of that collateral ID exists.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strCollID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT Coll_ID FROM LON_tCollatDetl WHERE Coll_ID = @p0", strCollID))
        End Function

        ' "-1" when collateral is applied to the account: LON_tCollatDetl holds a record for it.
        Public Function FncollatAppChk(ByVal strUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT Coll_ID FROM LON_tCollatDetl WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID))
        End Function
    End Class
End Namespace
