' Stand-in for the bank's business validation class (clsBLBusnValidation): account checks.
Namespace WELNONO
    Partial Public Class clsBLBusnValidation
        Public Function Fn_SAM_sSelChkACNo(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
