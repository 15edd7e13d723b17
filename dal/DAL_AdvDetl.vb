Namespace WELNONO.DAL_Loans
    ' Data class of the advocate details screen (SAM_tAdvDetl: the bank's advocates by branch).
    Public Class DAL_AdvDetl
        Inherits DAL_SAMCommon

        ' "-1" when an advocate of that id is recorded, "0" when none is.
        Public Function FnAdvIdchk(ByVal strUnqID As String, ByVal strAdvID As String) As String
            Return If(objDA.FnGetDataTable("SELECT AdvID FROM SAM_tAdvDetl WHERE AdvID = @p0", strAdvID).Rows.Count > 0, "-1", "0")
        End Function

        ' Element 0 "0" when the branch already has an advocate of that id, "-1" otherwise.
        Public Function FnchkFlds(ByVal strUnqID As String, ByVal strBrID As String, ByVal strAdvID As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT AdvID FROM SAM_tAdvDetl WHERE BrID = @p0 AND AdvID = @p1", strBrID, strAdvID)
            Return New String() {If(dt.Rows.Count > 0, "0", "-1"), ""}
        End Function
    End Class
End Namespace
