Namespace Global.WELNONO.CASHIERS.DAL
    Public Class DAL_CSHDenmView
        Inherits DAL_CSHDenom
        Public Function Fn_CSH_sSelVaultAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelCSHDenmDetls(ByVal strUniqueID As String, ByVal strType As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelCSHDenomSum(ByVal strUniqueID As String, ByVal strType As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
