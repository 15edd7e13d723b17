Namespace WELNONO.DAL_Loans
    ' Data class of the sector type master, LON_tSectorType. Each check answers "-1" when the
    ' master holds the value, "0" otherwise.
    Public Class DAL_SectType
        Inherits DAL_SAMCommon

        ' The high level (parent sector) is a sector code in the master.
        Public Function FnHighLvlChk(ByVal strUnqID As String, ByVal strHighLevel As String) As String
            Return FnKeyfldExist(strUnqID, strHighLevel)
        End Function

        ' The sector code is in the master.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strSectorCode As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT SectorCode FROM LON_tSectorType WHERE SectorCode = @p0", strSectorCode))
        End Function

        ' A sector of that name is in the master.
        Public Function FnSecNameChk(ByVal strUnqID As String, ByVal strSectorName As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT SectorCode FROM LON_tSectorType WHERE SectorName = @p0", strSectorName))
        End Function
    End Class
End Namespace
