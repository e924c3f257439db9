Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONO.CASHIERS.DAL
    ''' <summary>
    ''' The members that the vault, denomination and instrument-ledger DALs share: the
    ''' denomination-required flag, the general vault account and the denomination register.
    ''' </summary>
    Public Class DAL_CSHDenom
        Protected objDA As New DAComCon
        Protected objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

        ''' <summary>"Y" where the operation needs denominations, else "N".</summary>
        Public Function Fn_CSH_sISDenmReq(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT IsDenmReq FROM SAM_tOprtn WHERE OprID = @p0", strOprID) = "Y" Then Return "Y"
                Return "N"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The general account of that type ("VLT": the branch vault), "0" where there is none.</summary>
        Public Function Fn_CSH_sSelGenVaultAC(ByVal strUniqueID As String, ByVal strAcType As String) As String
            Try
                Dim strAcctID As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT AcctID FROM SAM_tGenAcct WHERE AcType = @p0", strAcType)
                If strAcctID Is Nothing Then Return "0"
                Return strAcctID
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The cashier's instrument group of the day: the group of the cash opening (HM6), "0" where there is none.</summary>
        Public Function Fn_CSH_sSelCSHInsGrpID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strBusnDt As String, ByVal strType As String) As String
            Try
                Dim strGrpID As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT MAX(InsGrpID) FROM CSH_tInstLdgrHdr WHERE BrID = @p0 AND CshrID = @p1 AND BusnDt = @p2 AND MnuID = 'HM6'", strBrID, strCshrID, strBusnDt)
                If strGrpID Is Nothing Then Return "0"
                Return strGrpID
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" and (1) the XML of the denomination rows of that kind and ID (or comma list of IDs) for the day; (0) "0" where there are none.</summary>
        Public Function Fn_CSH_sSelVaultDenmDetls(ByVal strUniqueID As String, ByVal strType As String, ByVal strIDs As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                Dim dsDenom As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT CyID, DenAmt, SUM(RecdCnt) AS RecdCnt, SUM(RecdAmt) AS RecdAmt, SUM(IssdCnt) AS IssdCnt, SUM(IssdAmt) AS IssdAmt, SUM(TxnAmount) AS TxnAmount FROM FRW_tDenomDetl WHERE DenType = @p0 AND instr(',' || @p1 || ',', ',' || ID || ',') > 0 AND BrID = @p2 AND BusnsDt = @p3 GROUP BY CyID, DenAmt ORDER BY CyID, DenAmt DESC", strType, strIDs, strBrID, strBusnDt)
                If dsDenom.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
                Return New String() {"-1", objTDll.FnDSToXML(dsDenom), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" and (1) the XML of the rows CyID, Total (received less issued) per currency, for one ID or a comma list of IDs; no rows where nothing is held.</summary>
        Public Function Fn_CSH_sSelVaultDenomSum(ByVal strUniqueID As String, ByVal strType As String, ByVal strIDs As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                Return New String() {"-1", objTDll.FnDSToXML(objDA.FuncExecuteDataSet(strUniqueID, "SELECT CyID, SUM(RecdAmt) - SUM(IssdAmt) AS Total FROM FRW_tDenomDetl WHERE DenType = @p0 AND instr(',' || @p1 || ',', ',' || ID || ',') > 0 AND BrID = @p2 AND BusnsDt = @p3 GROUP BY CyID ORDER BY CyID", strType, strIDs, strBrID, strBusnDt)), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Copies the vault row of the branch and day, as it now stands, into the status history.</summary>
        Protected Sub FnInsVaultHis(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String)
            objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tVaultStatHis (VaultPKID, BrID, BusnsDt, Status, Approve, Reject, SendToEdit, CrtdBy, CrtdDt, LstModBy, LstModDt, LstApprvdBy, LstApprvdDt) " &
                "SELECT PKID, BrID, BusnsDt, Status, Approve, Reject, SendToEdit, CrtdBy, CrtdDt, LstModBy, LstModDt, LstApprvdBy, LstApprvdDt FROM CSH_tVaultDetls WHERE BrID = @p0 AND BusnsDt = @p1", strBrID, strBusnDt)
        End Sub
    End Class
End Namespace
