' Stand-in for the bank's business validation data class (clsDALBusnValidation).
Namespace WELNONO
    Public Class clsDALBusnValidation
        Public Function Fn_SAM_sBusnsValdn(ByVal strUniqueID As String, ByVal strXml As String, ByVal strMnuID As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
