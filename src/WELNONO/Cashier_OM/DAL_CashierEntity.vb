Namespace Global.WELNONO.Cashier_OM
    Public Class DAL_CashierEntity
        Public Property ScrXmlSchema As String
        Public Function FuncsCSHInsCashMasDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal strApprove As String, ByVal AllowOverride As Boolean) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FuncsCSHUpdCashMasDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal AllowOverride As Boolean, ByVal strMode As String, ByVal strFlag As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FuncCSHSelCashMasDet(ByVal strUniqueID As String, ByVal colParam As Collection, ByVal strLang As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FuncCSHSelGetCashMasDet(ByVal strUniqueID As String, ByVal colParam As Collection) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FuncsCSHDelCashMasDet(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCashierID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_tChkCshAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strAcctID As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelRecStatEnt(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCashierID As String, ByVal strCyID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sBaln_INS(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String, ByVal strCrtdBy As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
