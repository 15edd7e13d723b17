Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO
    ' Business operation components: what a screen's business operation XML (BOXML) holds.
    Public Class clsBusnsOprtnComp
        ' The header of a business operation as XML <HDR><HDRDET …/></HDR>: one HDRDET row for
        ' each row of the operation's tables that hold any of the comma-separated header columns
        ' strHdrDet (e.g. "BrID,PrdID,AcctID"), with those columns. A row that names no branch
        ' takes the operating branch strOprBrID.
        Public Function FnGenHdrDetails(ByVal strUnqID As String, ByVal strBsnsXML As String, ByVal strHdrDet As String, ByVal strOprBrID As String) As String
            Dim objStr As New StrManip
            Dim strCols() As String = strHdrDet.Split(","c)
            Dim dsHdr As New DataSet("HDR")
            Dim dtHdr As DataTable = dsHdr.Tables.Add("HDRDET")
            For Each strCol As String In strCols
                dtHdr.Columns.Add(strCol, GetType(String))
            Next
            For Each dt As DataTable In objStr.FnXMLToDS(strBsnsXML).Tables
                If Not strCols.Any(Function(c) dt.Columns.Contains(c)) Then Continue For
                For Each row As DataRow In dt.Rows
                    Dim rowHdr As DataRow = dtHdr.NewRow()
                    For Each strCol As String In strCols
                        rowHdr(strCol) = If(dt.Columns.Contains(strCol), row(strCol), "")
                    Next
                    If dtHdr.Columns.Contains("BrID") AndAlso CStr(rowHdr("BrID")) = "" Then rowHdr("BrID") = strOprBrID
                    dtHdr.Rows.Add(rowHdr)
                Next
            Next
            Return objStr.FnDSToXML(dsHdr)
        End Function
    End Class

    ' Instalment ledger posting; the BL creates it and calls none of its members.
    Public Class clsInstLdgrPosting
    End Class
End Namespace
