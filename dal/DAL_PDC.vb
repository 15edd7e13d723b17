Namespace WELNONO.DAL_Loans
    ' Data classes of the post-dated cheque screens; each reads the PDC table SAM_tPDC.
    Public Class DAL_PDC
        Inherits DAL_LoanBase
        Public Sub New()
            ' The inherited FnchkFlds then answers "1" with V017 when SAM_tPDC already holds the
            ' branch, product and account.
            MyBase.New("SAM_tPDC")
        End Sub
    End Class

    ''' <summary>
    ''' Declaring no constructor, each subclass below gets one that calls DAL_PDC's New, so it keeps
    ''' that table.
    ''' </summary>
    Public Class DAL_PDC_CCC
        Inherits DAL_PDC
    End Class

    Public Class DAL_PDCCancel
        Inherits DAL_PDC
    End Class

    Public Class DAL_PDCCancel_CCC
        Inherits DAL_PDC
    End Class

    Public Class DAL_PDCScreen
        Inherits DAL_PDC
    End Class

    Public Class DAL_PDCScreen_CCC
        Inherits DAL_PDC
    End Class

    Public Class DAL_PDCScreen_EMP
        Inherits DAL_PDC
    End Class

    Public Class DAL_PDCScreen_NEW
        Inherits DAL_PDC
    End Class
End Namespace
