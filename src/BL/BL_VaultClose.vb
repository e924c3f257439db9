Namespace Global.WELNONO.CASHIERS.BL
    Public Class BL_VaultClose
        Public Function FuncSelectDetails(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBrName As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
