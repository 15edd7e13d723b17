Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper

Namespace WELNONO.DAL_Loans
    ' Data class of the jewel loan market rate screen, which reads the rates of LON_tJwlMktRt.
    Public Class DAL_LONJlMktRt
        Private objDA As New DataAccess

        ' The screen's data: every market rate held, as XML.
        Public Function FuncInitComp() As String
            Return FnRatesXML(objDA.FnGetDataTable("SELECT PrdID, JwlType, EffDt, MktRt FROM LON_tJwlMktRt ORDER BY PrdID, EffDt, JwlType"))
        End Function

        ' The product's market rates in force on the business date strBDate, as XML: for each jewel
        ' type the rate of its latest effective date on or before it.
        Public Function FuncLON_sSelJwlMktRtVal(ByVal strUnqID As String, ByVal strBDate As String, ByVal strPrdID As String) As String
            Return FnRatesXML(objDA.FnGetDataTable("SELECT PrdID, JwlType, EffDt, MktRt FROM LON_tJwlMktRt m WHERE PrdID = @p0 AND EffDt = " &
                "(SELECT MAX(EffDt) FROM LON_tJwlMktRt r WHERE r.PrdID = m.PrdID AND r.JwlType = m.JwlType AND r.EffDt <= @p1) ORDER BY JwlType", strPrdID, strBDate))
        End Function

        Private Function FnRatesXML(ByVal dt As DataTable) As String
            Dim ds As New DataSet("LON_tJwlMktRt")
            dt.TableName = "LON_tJwlMktRt"
            ds.Tables.Add(dt)
            Return New StrManip().FnDSToXML(ds)
        End Function
    End Class

    ' Data classes of the cheque print, host-to-host cheque, bulk upload and SQFA screens; their
    ' BL classes create them and call none of their members.
    Public Class DAL_LoanChqPrint
    End Class

    Public Class DAL_LoanChqH2H
    End Class

    Public Class DAL_LON_SQFA
    End Class

    Public Class DAL_LonBulkUpload
    End Class

    ' Data classes of the screens whose record is a SAM_tERT row (ERT, insurance, provision and
    ' TDS on securities): the shared checks, FnchkFlds on SAM_tERT.
    Public Class DAL_LON_ERT
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("SAM_tERT")
        End Sub
    End Class

    Public Class DAL_LON_Insurance
        Inherits DAL_LON_ERT
    End Class

    Public Class DAL_LON_Provision
        Inherits DAL_LON_ERT
    End Class

    Public Class DAL_LON_SecTDS
        Inherits DAL_LON_ERT
    End Class

    ' Data class of the product change screen: the shared checks, FnchkFlds on Lon_tprdchange.
    Public Class DAL_LON_Prdchange
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("Lon_tprdchange")
        End Sub
    End Class
End Namespace
