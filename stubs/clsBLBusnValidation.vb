' Stand-in for the bank's business validation class (clsBLBusnValidation): branch names.
Namespace WELNONO
    Partial Public Class clsBLBusnValidation
        Public Function Fn_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
