Namespace WELNONO.DAL_Loans
    ' Data class of the loan document details screen.
    Public Class DAL_LonDocDetl
        ' The product's name, "" when the product is unknown.
        Public Function FnChkProductID(ByVal strUnqID As String, ByVal strPrdID As String) As String
            Return New clsDALBusnValidation().Fn_SAM_sSelProductName(strUnqID, strPrdID)
        End Function
    End Class
End Namespace
