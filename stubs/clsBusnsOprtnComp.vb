' Stand-in for the bank's business operation component (clsBusnsOprtnComp); the OMs only construct it.
Namespace WELNONO
    Public Class clsBusnsOprtnComp
    End Class
End Namespace
