Namespace Global.WELNONO.CASHIERS.DAL
    Public Class DAL_CSHDenmView
        Inherits DAL_CSHDenom
        ''' <summary>The till account of the cashier in the branch, "0" where there is none.</summary>
        Public Function Fn_CSH_sSelVaultAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String) As String
            Try
                Dim strAcctID As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT AcctID FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1", strBrID, strCshrID)
                If strAcctID Is Nothing Then Return "0"
                Return strAcctID
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The denomination rows of the cashier's instrument group, as for the vault.</summary>
        Public Function Fn_CSH_sSelCSHDenmDetls(ByVal strUniqueID As String, ByVal strType As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Return Fn_CSH_sSelVaultDenmDetls(strUniqueID, strType, strInsGrpID, strBrID, strBusnDt)
        End Function

        ''' <summary>The per-currency totals of the cashier's instrument group, as for the vault.</summary>
        Public Function Fn_CSH_sSelCSHDenomSum(ByVal strUniqueID As String, ByVal strType As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Return Fn_CSH_sSelVaultDenomSum(strUniqueID, strType, strInsGrpID, strBrID, strBusnDt)
        End Function
    End Class
End Namespace
