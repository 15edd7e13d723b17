Namespace WELNONO.DAL_Loans
    ' A master of codes with a description (StrTable: key column StrKeyCol, description StrDescCol).
    Public MustInherit Class DAL_CodeMaster
        Inherits DAL_SAMCommon
        Protected ReadOnly StrTable, StrKeyCol, StrDescCol As String

        Protected Sub New(ByVal strTable As String, ByVal strKey As String, ByVal strDesc As String)
            Me.StrTable = strTable
            StrKeyCol = strKey
            StrDescCol = strDesc
        End Sub

        ' "1" when the master holds the code, "-1" when it does not.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strCode As String) As String
            Return If(FnCount(StrKeyCol, strCode) > 0, "1", "-1")
        End Function

        ' "1" when another record holds the description: any record for a new one, a second one
        ' on a modification (M, MC), where the record keeps its own; "-1" otherwise.
        Public Function FnChkDesc(ByVal strUnqID As String, ByVal strDesc As String, ByVal strOprtnTag As String) As String
            Dim intOwn As Integer = If(strOprtnTag = "M" Or strOprtnTag = "MC", 1, 0)
            Return If(FnCount(StrDescCol, strDesc) > intOwn, "1", "-1")
        End Function

        Private Function FnCount(ByVal strColumn As String, ByVal strValue As String) As Integer
            Return objDA.FnGetDataTable("SELECT " & strColumn & " FROM " & StrTable & " WHERE " & strColumn & " = @p0", strValue).Rows.Count
        End Function
    End Class

    ' The charges master (SAM_tChargeEntity).
    Public Class Dal_ChrgsEntity
        Inherits DAL_CodeMaster
        Public Sub New()
            MyBase.New("SAM_tChargeEntity", "ChargeId", "ChargeName")
        End Sub
    End Class

    ' The special rates master (SAM_tSplRateMst); a rate may sit under a higher-level one.
    Public Class DAL_SplRateEnt
        Inherits DAL_CodeMaster
        Public Sub New()
            MyBase.New("SAM_tSplRateMst", "SplRateID", "SplRateName")
        End Sub

        ' Element 0 "-1" when the higher level is a special rate of the master, "1" when it is not.
        Public Function FnchkHghLvl(ByVal strUnqID As String, ByVal strHighLevel As String) As String()
            Return New String() {If(FnKeyfldExist(strUnqID, strHighLevel) = "1", "-1", "1"), ""}
        End Function
    End Class

    ' The interest master (SAM_tInterestMaster): a code, its description and its place in the
    ' sequence order. Its checks answer "-1" when the value is found.
    Public Class DAL_InterestMaster
        Inherits DAL_SAMCommon

        ' "-1" when the master holds the code, "0" when it does not.
        Public Function FnKeyfldExist(ByVal strUnqID As String, ByVal strScrID As String, ByVal strCode As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT CODE FROM SAM_tInterestMaster WHERE CODE = @p0", strCode))
        End Function

        ' "-1" when a record of the master holds the description, "0" when none does.
        Public Function FnDescrExist(ByVal strUnqID As String, ByVal strScrID As String, ByVal strDescr As String) As String
            Return FnFound(objDA.FnGetDataTable("SELECT CODE FROM SAM_tInterestMaster WHERE DESCR = @p0", strDescr))
        End Function

        ' Element 0 "1" and, in element 1, the code that holds the sequence order when a code
        ' other than strCode holds it; "-1" when it is free.
        Public Function FnSeqOrderExist(ByVal strUnqID As String, ByVal strScrID As String, ByVal strSeqOrder As String, ByVal strOprtnTag As String, ByVal strCode As String) As String()
            Dim dt As DataTable = objDA.FnGetDataTable("SELECT CODE FROM SAM_tInterestMaster WHERE SEQORDER = @p0 AND CODE <> @p1", strSeqOrder, strCode)
            If dt.Rows.Count = 0 Then Return New String() {"-1", ""}
            Return New String() {"1", CStr(dt.Rows(0)(0))}
        End Function
    End Class
End Namespace
