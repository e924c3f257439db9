Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONO.CASHIERS.DAL
    ''' <summary>
    ''' The members that the vault, denomination and instrument-ledger DALs share: the
    ''' denomination-required flag, the general vault account and the denomination register.
    ''' </summary>
    Public Class DAL_CSHDenom
        Protected objDA As New DAComCon

        ''' <summary>"Y" where the operation needs denominations, else "N".</summary>
        Public Function Fn_CSH_sISDenmReq(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT IsDenmReq FROM SAM_tOprtn WHERE OprID = @p0", strOprID) = "Y" Then Return "Y"
                Return "N"
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function Fn_CSH_sSelGenVaultAC(ByVal strUniqueID As String, ByVal strAcType As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelCSHInsGrpID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strBusnDt As String, ByVal strType As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelVaultDenmDetls(ByVal strUniqueID As String, ByVal strType As String, ByVal strAcctID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelVaultDenomSum(ByVal strUniqueID As String, ByVal strType As String, ByVal strAcctID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
