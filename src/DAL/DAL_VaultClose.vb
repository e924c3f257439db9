Imports WELNONOFRW.FRW.TTXMLMessage

Namespace Global.WELNONO.CASHIERS.DAL
    Public Class DAL_VaultClose
        Inherits DAL_CSHDenom
        Public Property ScrXmlSchema As String

        ''' <summary>The instrument group of the vault's pseudo-cashier for the day, "0" where there is none.</summary>
        Public Function Fn_CSH_sSelVaultInsGrpID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strBusnDt As String) As String
            Return Fn_CSH_sSelCSHInsGrpID(strUniqueID, strBrID, strCshrID, strBusnDt, "")
        End Function

        ''' <summary>(0) "0" where the vault of the branch is not open that day (never opened, or closed), else "-1".</summary>
        Public Function FuncChkVaultstatus(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM CSH_tVaultDetls WHERE BrID = @p0 AND BusnsDt = @p1 AND Status = 'O'", strBrID, strBusnDt) = "0" Then Return New String() {"0", "", ""}
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Closes the open vault of the branch and day and keeps the change in the status history; (0) "-1", or "0" with P018 in (1).</summary>
        Public Function FuncVaultUpdate(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strXml As String, ByVal strLang As String, ByVal strMode As String, ByVal strMnuID As String) As String()
            Try
                If objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tVaultDetls SET Status = 'C', LstModBy = @p2, LstModDt = @p3 WHERE BrID = @p0 AND BusnsDt = @p1 AND Status = 'O'",
                        strBrID, strBusnDt, clsXMLMessage.GetTagValue(strXml, "evUsrId"), clsXMLMessage.GetTagValue(strXml, "evLogDt")) = 0 Then
                    Return New String() {"0", New clsXMLMessage().FuncAppendMessage("", "P018", "PROCESS", objTDll.FNReadResource("P018", strLang, "MSG")), ""}
                End If
                FnInsVaultHis(strUniqueID, strBrID, strBusnDt)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
