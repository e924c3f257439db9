Namespace Global.WELNONO.CASHIERS.DAL
    ''' <summary>
    ''' The instrument ledger's saved groups (CSH_tInstLdgrHdr, its history CSH_tInstLdgrHis), the
    ''' cashiers' cash detail (CSH_tCashierDetls) and the queue entries of the groups (FRW_tUnAuthTxn).
    ''' A group is the lines of a branch (BrID), business date and InsGrpID; rejected lines are kept
    ''' but no longer part of it.
    ''' </summary>
    Partial Public Class DAL_CSHInstLdgr
        Private Const strGrpCond As String = " BrID = @p0 AND BusnDt = @p1 AND InsGrpID = @p2 AND Reject = 'N'"

        ''' <summary>Each line of the XML (documents joined by "|") as a row.</summary>
        Private Function FnBOLines(ByVal strXml As String) As List(Of DataRow)
            Dim lstRow As New List(Of DataRow)
            For Each strDoc As String In strXml.Split("|"c)
                Dim ds As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strDoc)
                If ds.Tables.Count > 0 Then lstRow.AddRange(ds.Tables(0).Select())
            Next
            Return lstRow
        End Function

        ''' <summary>Updates the waiting queue entry of the group to the modified operation; (0) "-1", or "0" where none waits.</summary>
        Public Function FnUpdateUnauthTxn(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim dr As DataRow = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strXml).Tables(0).Rows(0)
                Dim intRows As Integer = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE FRW_tUnAuthTxn SET OprtnID = @p3, CrtdBy = @p4, CrtdDt = @p5 WHERE BrID = @p0 AND InsGrpID = @p1 AND BusnDt = @p2 AND Status = 'U'",
                    dr("BrID"), dr("InsGrpID"), dr("BusnDt"), dr("OprtnID"), dr("CrtdBy"), dr("CrtdDt"))
                Return New String() {If(intRows > 0, "-1", "0"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The cashier(s) of a group (of one operation where strOprID is given), as XML rows CshrID.</summary>
        Public Function Fn_CSH_sCSelCSHRID(ByVal strUniqueID As String, ByVal strBusnDt As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strOprID As String) As String()
            Try
                Return FnRtnRows(strUniqueID, "SELECT DISTINCT CshrID FROM CSH_tInstLdgrHdr WHERE" & strGrpCond & " AND (@p3 = '' OR OprID = @p3)", strBrID, strBusnDt, strInsGrpID, If(strOprID, ""))
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The operations of a group in the order entered (column 0 OprID); (0) "0" where there is no such group.</summary>
        Public Function Fn_CSH_sCSelOprtnIDVInsGID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strOperation As String, ByVal strIsIDH As String, ByVal strBusnDt As String) As String()
            Try
                Return FnRtnRows(strUniqueID, "SELECT OprID FROM CSH_tInstLdgrHdr WHERE" & strGrpCond & " GROUP BY OprID ORDER BY MIN(PKID)", strBrID, strBusnDt, strInsGrpID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The queue entry's group: (1) XML with InsGrpID and OprID.</summary>
        Public Function Fn_CSH_sCSelUNAuthorisedRec(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Try
                Return FnRtnRows(strUniqueID, "SELECT InsGrpID, OprtnID AS OprID FROM FRW_tUnAuthTxn WHERE PKID = @p0", strPKID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) the balance of the cashier's till at the branch, "" where the cashier has none.</summary>
        Public Function Fn_CSH_sChkCshAcctAmt(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strCshrID As String) As String()
            Try
                Dim strBal As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT a.Balance FROM CSH_tCashierEntity c JOIN SAM_tAcct a ON a.BrID = c.BrID AND a.PrdID = c.PrdID AND a.AcctID = c.AcctID WHERE c.BrID = @p0 AND c.CashierID = @p1 AND c.Approve = 'Y'", strBrID, strCshrID)
                Return New String() {If(strBal Is Nothing, "0", "-1"), If(strBal, ""), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Removes the group's till denominations; (0) "-1".</summary>
        Public Function Fn_CSH_sDenomDetail_DEL(ByVal strUniqueID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String, ByVal strBrID As String) As String()
            Try
                objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM FRW_tDenomDetl WHERE DenType = 'CSH' AND ID = @p0 AND BusnsDt = @p1 AND BrID = @p2", strInsGrpID, strBusnDt, strBrID)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) SendToEdit ("Y" while the group waits), LstModBy, LstModDt of the group.</summary>
        Public Function Fn_CSH_sFetchRecdStat(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String, ByVal strIsIDH As String) As String()
            Try
                Return FnRtnRows(strUniqueID, "SELECT CASE MIN(Approve) WHEN 'N' THEN 'Y' ELSE 'N' END AS SendToEdit, COALESCE(MAX(LstModBy), MAX(CrtdBy), '') AS LstModBy, COALESCE(MAX(LstModDt), MAX(CrtdDt), '') AS LstModDt " &
                    "FROM CSH_tInstLdgrHdr WHERE" & strGrpCond & " HAVING COUNT(*) > 0", strBrID, strBusnDt, strInsGrpID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Opens each cashier's cash detail for the day from the HM6 lines (BrID, CshrID, CyID, TxnAmount); (0) "-1".</summary>
        Public Function Fn_CSH_sInsCshDetl(ByVal strUniqueID As String, ByVal strXml As String, ByVal strLogDt As String, ByVal strBusnDt As String) As String()
            Try
                For Each dr As DataRow In FnBOLines(strXml)
                    objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tCashierDetls (BrID, BusnsDt, CshrID, CyID, AcctID, Amount, Status, CrtdBy, CrtdDt) " &
                        "SELECT @p0, @p1, @p2, @p3, (SELECT AcctID FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p2 AND CyID = @p3), @p4, 'O', @p2, @p5",
                        dr("BrID"), strBusnDt, dr("CshrID"), dr("CyID"), Val(dr("TxnAmount").ToString()), strLogDt)
                Next
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Copies the group's final lines to the history; (0) "-1".</summary>
        Public Function Fn_CSH_sInstLdgr_His(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String) As String()
            Try
                objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tInstLdgrHis SELECT * FROM CSH_tInstLdgrHdr WHERE" & strGrpCond & " AND Approve = 'Y'", strBrID, strBusnDt, strInsGrpID)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Rejects the group's waiting lines; (0) "-1", or "0" where none waited.</summary>
        Public Function Fn_CSH_sInstLdgr_RJT(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String, ByVal AllowOverride As Boolean) As String()
            Try
                Dim intRows As Integer = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tInstLdgrHdr SET Reject = 'Y' WHERE" & strGrpCond & " AND Approve = 'N'", strBrID, strBusnDt, strInsGrpID)
                Return New String() {If(intRows > 0, "-1", "0"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' The lines of one operation of a group (the history where strIsHis is "Y"): (1) XML with
        ''' table 0 the lines, one per GL head, and table 1 the group's serial numbers (InsGrpSlNo).
        ''' </summary>
        Public Function Fn_CSH_sInstLdgr_SEL(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strBrID As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strIsIDH As String, ByVal strInsGrpID As String, ByVal strIsHis As String, ByVal strParam1 As String, ByVal strParam2 As String) As String()
            Try
                Dim strFrom As String = " FROM " & If(strIsHis = "Y", "CSH_tInstLdgrHis", "CSH_tInstLdgrHdr") & " l WHERE l.BrID = @p0 AND l.BusnDt = @p1 AND l.InsGrpID = @p2 AND l.Reject = 'N' AND l.OprID = @p3"
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT l.SlNo AS InsGrpSlNo, COALESCE(o.SetlmntID, '') AS SetlmntName, l.OprID, l.AcctID, COALESCE(a.AcctName, '') AS AcctName, COALESCE(l.TxnAcctNo, '') AS TxnAcctNo, " &
                    "'' AS AOprtnID, COALESCE(l.TxnBrID, '') AS TxnBrID, COALESCE(l.TxnPrdID, '') AS TxnPrdID, '' AS TxnJVNo, '' AS InstrNo, '' AS InstrDt, '' AS DrawnBnk, '' AS DrawnBr, '' AS GLHeadIdCD, " &
                    "COALESCE(p.GLHead, '') AS GLHead, '' AS ValueDt, '' AS AvailDt, COALESCE(l.Narration, '') AS Narration, COALESCE(l.SetGLHeadID, '') AS SetGLHeadID, l.PKID AS PK_ID, '' AS IDHID, '' AS AutoCr, '' AS Purpose, " &
                    "'' AS GLHeadGrp, '' AS VchType, l.InsGrpID || '-' || l.SlNo AS TxnID, 'N' AS TmpVch, 'N' AS IsIDH, '' AS GrdRecStatus, 0 AS TokenNo, l.CyID, l.AcctBrID AS BrID, l.PrdID, " &
                    "COALESCE(o.OprName, '') AS OprtnName, l.CshrID, l.InsGrpID, l.Approve, l.Reject, l.TxnAmount AS TxnAmt, l.GLHeadName" & strFrom.Replace(" l WHERE", " l LEFT JOIN SAM_tOprtn o ON o.OprID = l.OprID " &
                    "LEFT JOIN SAM_tAcct a ON a.BrID = l.AcctBrID AND a.PrdID = l.PrdID AND a.AcctID = l.AcctID LEFT JOIN SAM_tOprtnOptn p ON p.OprID = l.OprID AND p.GLHeadName = l.GLHeadName WHERE") & " ORDER BY l.PKID",
                    strBrID, strBusnDt, strInsGrpID, strOprID)
                Dim dtSlNo As DataTable = objDA.FuncExecuteDataSet(strUniqueID, "SELECT DISTINCT l.SlNo AS InsGrpSlNo" & strFrom & " ORDER BY l.SlNo", strBrID, strBusnDt, strInsGrpID, strOprID).Tables(0).Copy()
                dtSlNo.TableName = "Table1"
                ds.Tables.Add(dtSlNo)
                Return New String() {If(ds.Tables(0).Rows.Count > 0, "-1", "0"), ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" where the group is there to open (for strEditOrAuth "Y", from a history entry), else "0".</summary>
        Public Function Fn_CSH_sSelChkForInsGrpID(ByVal strUniqueID As String, ByVal strEditOrAuth As String, ByVal strBusnDt As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strIsIDH As String) As String()
            Try
                Dim strCount As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM " & If(strEditOrAuth = "Y", "CSH_tInstLdgrHis", "CSH_tInstLdgrHdr") & " WHERE" & strGrpCond, strBrID, strBusnDt, strInsGrpID)
                Return New String() {If(strCount = "0", "0", "-1"), strCount, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) the number of operations in the group.</summary>
        Public Function Fn_CSH_sSelHdrCntForInsGrpID(ByVal strUniqueID As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strIsIDH As String) As String()
            Try
                Return New String() {"-1", objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(DISTINCT OprID) FROM CSH_tInstLdgrHdr WHERE" & strGrpCond, strBrID, strBusnDt, strInsGrpID), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) BrId, PrdID, AcctID, TxnAcctID (the counter account) and CshrID of the operation's first line in the group.</summary>
        Public Function Fn_CSH_sSelInstLdgrKeyFlds(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String) As String()
            Try
                Return FnRtnRows(strUniqueID, "SELECT AcctBrID AS BrId, PrdID, AcctID, COALESCE(TxnAcctNo, '') AS TxnAcctID, CshrID FROM CSH_tInstLdgrHdr WHERE" & strGrpCond & " AND OprID = @p3 ORDER BY PKID LIMIT 1",
                    strBrID, strBusnDt, strInsGrpID, strOprID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Closes the open cash detail of each cashier of the HM7 lines; (0) "-1", or "0" where none was open.</summary>
        Public Function Fn_CSH_sUpdCshDetlStatus(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim intRows As Integer = 0
                For Each dr As DataRow In FnBOLines(strXml)
                    intRows += objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tCashierDetls SET Status = 'C' WHERE BrID = @p0 AND CshrID = @p1 AND CyID = @p2 AND Status = 'O'", dr("BrID"), dr("CshrID"), dr("CyID"))
                Next
                Return New String() {If(intRows > 0, "-1", "0"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" where the group waits to be completed (waiting lines, none final), else "0" and (1) the message id.</summary>
        Public Function Fn_CSH_svaldnInsGrpID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strInsGrpID As String) As String()
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM CSH_tInstLdgrHdr WHERE" & strGrpCond & " HAVING MAX(Approve) = 'N'", strBrID, strBusnDt, strInsGrpID) Is Nothing Then Return New String() {"0", "ILP005", ""}
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) the GL heads of the operation (GLHeadName: one ITEMDET column each), as Func_sSelOprsOptions gives them.</summary>
        Public Function Fn_SAM_sSelOprsOptions(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strMnuID As String, ByVal strBrID As String) As String()
            Try
                Return Func_sSelOprsOptions(strUniqueID, strOprID)
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
