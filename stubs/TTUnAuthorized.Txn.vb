' Stand-in for the framework's maker-checker queue (WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized):
' the instrument-ledger groups that wait for a checker, in FRW_tUnAuthTxn. Each call but
' FnGETUnAuthTXN (an entry's id) gets the approval XML (NewDataSet/HeaderDetail: ScrID = menu,
' OprtnID, a "|"-joined list on approve and reject, BrID, InsGrpID, BusnDt, TxnSrc, CrtdDt, CrtdBy);
' an entry is the group of a branch and day.
Namespace WELNONOFRW.FRW.TTUnAuthorized
    Partial Public Class TTUnAuthorized
        Private Const strTxnWhere As String = " WHERE BrID = @p0 AND InsGrpID = @p1 AND BusnDt = @p2"

        ''' <summary>(0) "-1" where the menu needs a checker, else "0".</summary>
        Public Function FnChkApprvTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                If FnChkApprv(strUniqueID, CStr(FnHdr(strXml)("ScrID")))(0) = "1" Then Return New String() {"-1", "", ""}
                Return New String() {"0", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Queues the group; (0) "-1" and (1) the entry's id.</summary>
        Public Function FnInsertUnauthTxn(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim dr As DataRow = FnHdr(strXml)
                Return New String() {"-1", objDA.FuncExecuteScalar(strUniqueID, "INSERT INTO FRW_tUnAuthTxn (ScrID, OprtnID, BrID, InsGrpID, BusnDt, TxnSrc, CrtdBy, CrtdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7) RETURNING PKID",
                    dr("ScrID"), dr("OprtnID"), dr("BrID"), dr("InsGrpID"), dr("BusnDt"), dr("TxnSrc"), dr("CrtdBy"), dr("CrtdDt")), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "1" where the group waits (the checker is recorded), "2" approved, "3" deleted, "4" modified, "5" rejected, "0" none.</summary>
        Public Function FnApproveTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim dr As DataRow = FnHdr(strXml)
                Dim strStatus As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT Status FROM FRW_tUnAuthTxn" & strTxnWhere & " ORDER BY PKID DESC LIMIT 1", dr("BrID"), dr("InsGrpID"), dr("BusnDt"))
                If strStatus = "U" Then objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE FRW_tUnAuthTxn SET ApprvdBy = @p3, ApprvdDt = @p4" & strTxnWhere & " AND Status = 'U'", dr("BrID"), dr("InsGrpID"), dr("BusnDt"), dr("CrtdBy"), dr("CrtdDt"))
                Return New String() {Choose(InStr("UADMR", If(strStatus, "?")) + 1, "0", "1", "2", "3", "4", "5"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Takes the approved group off the waiting list; (0) "-1", or "0" where nothing waited.</summary>
        Public Function FnDeleteUnAuthTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Return New String() {FnSetTxnStatus(strUniqueID, strXml, "A"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Marks the waiting group rejected; (0) "-1", or "0" where nothing waited.</summary>
        Public Function FnRejectTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Return New String() {FnSetTxnStatus(strUniqueID, strXml, "R"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) the entry (OprtnID, InsGrpID, BusnDt) as XML; (0) "0" where there is none.</summary>
        Public Function FnGETUnAuthTXN(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Try
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT OprtnID, InsGrpID, BusnDt, ScrID, BrID, Status FROM FRW_tUnAuthTxn WHERE PKID = @p0", strPKID)
                Return New String() {If(ds.Tables(0).Rows.Count > 0, "-1", "0"), ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Function FnSetTxnStatus(ByVal strUniqueID As String, ByVal strXml As String, ByVal strStatus As String) As String
            Dim dr As DataRow = FnHdr(strXml)
            If objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE FRW_tUnAuthTxn SET Status = @p3" & strTxnWhere & " AND Status = 'U'", dr("BrID"), dr("InsGrpID"), dr("BusnDt"), strStatus) > 0 Then Return "-1"
            Return "0"
        End Function

        Private Shared Function FnHdr(ByVal strXml As String) As DataRow
            Return New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strXml).Tables("HeaderDetail").Rows(0)
        End Function
    End Class
End Namespace
