' Stand-in for the maker's TTErrorHandler framework class. The BL creates it and calls none of
' its members, so it holds none.
Namespace WELNONOFRW.FRW.TTErrorHandler
    Public Class ErrorHandler
    End Class
End Namespace
