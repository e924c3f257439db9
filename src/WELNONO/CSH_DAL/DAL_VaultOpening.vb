Namespace Global.WELNONO.CSH_DAL
    Public Class DAL_VaultOpening
        Inherits WELNONO.CASHIERS.DAL.DAL_CSHDenom
        Public Function FnCsh_sSelStatView(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnCsh_sSelStatHis(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FNCSH_sStatus_INS(ByVal strUniqueID As String, ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_tVaultDetls_UPD(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strXml As String, Optional ByVal AllowOverride As Boolean = True) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
