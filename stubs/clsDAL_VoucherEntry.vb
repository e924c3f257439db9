' Stand-in for the accounting module's voucher entry (WELNONO.FAS.clsDAL_VoucherEntry); the OMs only construct it.
Namespace WELNONO.FAS
    Public Class clsDAL_VoucherEntry
    End Class
End Namespace
