' Stand-in for the bank's common data module (WELNONO.DAL_WELNONO.clsWELNONO): the settlement
' charges of an account.
Namespace WELNONO.DAL_WELNONO
    Partial Public Class clsWELNONO
        Public Function Fn_SAM_sGetChrgs(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strSetlmntID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
