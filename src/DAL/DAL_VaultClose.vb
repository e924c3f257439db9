Namespace Global.WELNONO.CASHIERS.DAL
    Public Class DAL_VaultClose
        Inherits DAL_CSHDenom
        Public Property ScrXmlSchema As String
        Public Function Fn_CSH_sSelVaultInsGrpID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function FuncChkVaultstatus(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FuncVaultUpdate(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strXml As String, ByVal strLang As String, ByVal strMode As String, ByVal strMnuID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
