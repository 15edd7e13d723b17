Namespace WELNONO.DAL_Loans
    ' The mortgage, SARFAESI and suit screens submit a LON_tInstEnt record; their BL calls only
    ' the shared FnLngetSecValiddata.
    Public Class DAL_LoanMort
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tInstEnt")
        End Sub
    End Class

    Public Class DAL_LoanSarfaesi
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tInstEnt")
        End Sub
    End Class

    Public Class DAL_LoanSuit
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("LON_tInstEnt")
        End Sub
    End Class

    ' The limit-cancellation screen; its records are in SAM_tERT, which FnchkFlds reads.
    Public Class DAL_LON_CancelLmt
        Inherits DAL_LoanBase
        Public Sub New()
            MyBase.New("SAM_tERT")
        End Sub
    End Class
End Namespace
