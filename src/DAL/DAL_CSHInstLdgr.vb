Namespace Global.WELNONO.CASHIERS.DAL
    Partial Public Class DAL_CSHInstLdgr
        Inherits DAL_CSHDenom

        ''' <summary>{"-1", XML of the query's rows} where there are rows, else {"0", ""}.</summary>
        Private Function FnRtnRows(ByVal strUniqueID As String, ByVal strSql As String, ByVal ParamArray arrParams() As Object) As String()
            ' Only table 0 decides the status, though GetXml writes every table of the set; the
            ' third slot is always empty.
            Dim dsRtn As DataSet = objDA.FuncExecuteDataSet(strUniqueID, strSql, arrParams)
            ' An empty result gives status "0" with no XML; Fn_SAM_sValdAcctStat reverses this
            ' meaning for its fault rows.
            If dsRtn.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
            Return New String() {"-1", dsRtn.GetXml(), ""}
        End Function

        ''' <summary>The penalty (option 8) on the unpaid instalments of a recurring deposit past their due date.</summary>
        Public Function FnDEP_sGetPenalAmt(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String()
            Try
                ' Each overdue instalment adds its unpaid part times PenalPct percent. For
                ' example, 500 due with 200 paid and 300 due with none paid, both at 2%, give
                ' 300*0.02 + 300*0.02 = 12.00, shown in all four current and overdue columns, with
                ' the previous amounts fixed at 0. An instalment due on the business date itself
                ' is not counted; where none is late, no row comes back and the status is "0".
                Return FnRtnRows(strUniqueID, "SELECT '8' AS OptnTypeID, BrID, PrdID, AcctID, ROUND(SUM((InstAmt - PaidAmt) * PenalPct / 100), 2) AS OverDueAmt, " &
                    "ROUND(SUM((InstAmt - PaidAmt) * PenalPct / 100), 2) AS PendAmt, ROUND(SUM((InstAmt - PaidAmt) * PenalPct / 100), 2) AS CurrDueAmt, " &
                    "ROUND(SUM((InstAmt - PaidAmt) * PenalPct / 100), 2) AS CurrPendingAmt, 0 AS PrevDueAmt, 0 AS PrevPendingAmt FROM DEP_tRDInst " &
                    "WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND DueDt < @p3 AND PaidAmt < InstAmt GROUP BY BrID, PrdID, AcctID", strBrID, strPrdID, strAcctID, strBusnDt)
            Catch ex As Exception
                ' Rethrows the exception with its stack trace intact; every method here passes
                ' database faults to its caller in the same way.
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the branch name and account name of one account; because of the inner join, an
        ''' account whose branch has no GEN_tBranch row returns status "0", the same as a missing
        ''' account.
        ''' </summary>
        Public Function FnGetDescFld(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Try
                Return FnRtnRows(strUniqueID, "SELECT b.BrName, a.AcctName AS AccountName FROM SAM_tAcct a JOIN GEN_tBranch b ON b.BrID = a.BrID " &
                    "WHERE a.BrID = @p0 AND a.PrdID = @p1 AND a.AcctID = @p2", strBrID, strPrdID, strAcctID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"-1" where the cashier has cash open for the date and currency (to be closed), else ILD004.</summary>
        Public Function Fn_CSH_sChkCshAcctCls(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strCshrID As String, ByVal strBrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String
            Try
                ' Only an open cash detail for this date and currency counts, so one left open on
                ' another date still gives ILD004; strOprID plays no part.
                If FnCshOpen(strUniqueID, strBrID, strCshrID, strCyID, strBusnDt) Then Return "-1"
                Return "ILD004"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"-1" where the cashier has an approved till for the branch and currency and has opened cash that date; V097 or ILD004 otherwise.</summary>
        Public Function Fn_CSH_sChkCshAcctForBO(ByVal strUniqueID As String, ByVal strCshrID As String, ByVal strBrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String
            Try
                ' The till check comes first, so a cashier with no approved till for the currency
                ' gets V097 without the open-cash check being run.
                If FnTillAcct(strUniqueID, strBrID, strCshrID, strCyID) Is Nothing Then Return "V097"
                If Not FnCshOpen(strUniqueID, strBrID, strCshrID, strCyID, strBusnDt) Then Return "ILD004"
                Return "-1"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The opening rule: the till must be empty before the vault issues cash to it (ILD006).</summary>
        Public Function Fn_CSH_sChkCshAcctOpng(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strCshrID As String, ByVal strBrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String
            Try
                ' The balance is read through the cashier's approved till account for this
                ' currency and joined to its account row.
                Dim strBal As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT a.Balance FROM CSH_tCashierEntity c JOIN SAM_tAcct a ON a.BrID = c.BrID AND a.PrdID = c.PrdID AND a.AcctID = c.AcctID " &
                    "WHERE c.BrID = @p0 AND c.CashierID = @p1 AND c.CyID = @p2 AND c.Approve = 'Y'", strBrID, strCshrID, strCyID)
                ' A cashier with no approved till (Nothing) passes, as does a zero balance; for
                ' example, "0.00" gives "-1" and "150" gives ILD006. CDbl needs the balance text
                ' to be numeric.
                If strBal IsNot Nothing AndAlso CDbl(strBal) <> 0 Then Return "ILD006"
                Return "-1"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Table 0: the operation's product, name and appropriation flag; table 1: the cashier's till account, where there is one.</summary>
        Public Function Fn_CSH_sSelCshAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String()
            Try
                ' Table 0 is empty for an unknown operation, yet the status below is still "-1",
                ' so callers must look at the rows rather than the status.
                Dim dsRtn As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT PrdID, OprName AS OprtnName, IsApprop AS ShowApprop FROM SAM_tOprtn WHERE OprID = @p0", strOprID)
                Dim dsAcct As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT AcctID FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1 AND CyID = @p2 AND Approve = 'Y'", strBrID, strCshrID, strCyID)
                ' Merge matches tables by name, so naming this table Table1 keeps the till rows in
                ' a table of their own, apart from the operation row.
                dsAcct.Tables(0).TableName = "Table1"
                dsRtn.Merge(dsAcct)
                Return New String() {"-1", dsRtn.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the operation's EntryAllowed value as stored, with status "0" where the
        ''' operation has no row; strMnuID plays no part.
        ''' </summary>
        Public Function Fn_CSH_sSelEntryAllowed(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strMnuID As String) As String()
            Try
                Dim strVal As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT EntryAllowed FROM SAM_tOprtn WHERE OprID = @p0", strOprID)
                If strVal Is Nothing Then Return New String() {"0", "", ""}
                Return New String() {"-1", strVal, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The customer of the account, for the signature and photo.</summary>
        Public Function Fn_CSH_sSelImageCusID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Try
                Dim strVal As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT CusID FROM SAM_tAcct WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID)
                ' A missing account gives status "0", so the caller has no customer to look up.
                If strVal Is Nothing Then Return New String() {"0", "", ""}
                Return New String() {"-1", strVal, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"-1" where the branch's vault is open for the date, else ILD002.</summary>
        Public Function Fn_CSH_sSelVaultStatus(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String
            Try
                ' Only a row with Status 'O' counts, so a closed vault and a missing vault row
                ' both give ILD002.
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT Status FROM CSH_tVaultDetls WHERE BrID = @p0 AND BusnsDt = @p1 AND Status = 'O'", strBrID, strBusnDt) Is Nothing Then Return "ILD002"
                Return "-1"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"-1" where the cashier has no cash open at the branch, else ILD005.</summary>
        Public Function Fn_CSH_sValdnOnCSHOpen(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String) As String
            Try
                ' Unlike FnCshOpen, this check ignores the business date, so cash left open from
                ' any earlier day still blocks a new opening with ILD005.
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT Status FROM CSH_tCashierDetls WHERE BrID = @p0 AND CshrID = @p1 AND Status = 'O'", strBrID, strCshrID) Is Nothing Then Return "-1"
                Return "ILD005"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The general account of that type (VLT: the vault).</summary>
        Public Function Fn_CSH_tSelVaultACID(ByVal strUniqueID As String, ByVal strAcType As String) As String()
            Try
                ' Unlike Fn_CSH_sSelGenVaultAC, a missing account gives status "0" with empty XML
                ' rather than the text "0".
                Return FnRtnRows(strUniqueID, "SELECT AcctID FROM SAM_tGenAcct WHERE AcType = @p0", strAcType)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"Y" where the operation's product is a recurring deposit.</summary>
        Public Function Fn_DEP_sChkRDOprtn(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Try
                ' Any other product type, and an operation or product with no row, gives "N".
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT p.PrdType FROM SAM_tOprtn o JOIN SAM_tProduct p ON p.PrdID = o.PrdID WHERE o.OprID = @p0", strOprID) = "RD" Then Return "Y"
                Return "N"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the operation's IsCshEx flag: "Y" only where the stored value is exactly "Y";
        ''' any other value, or no such operation, gives "N".
        ''' </summary>
        Public Function Fn_SAM_sGetCshExBOID(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT IsCshEx FROM SAM_tOprtn WHERE OprID = @p0", strOprID) = "Y" Then Return "Y"
                Return "N"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>{"-1", the operation's settlement ID} where it has one.</summary>
        Public Function Fn_SAM_sGetSetlmnt(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strOprID As String) As String()
            Try
                Dim strVal As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT SetlmntID FROM SAM_tOprtn WHERE OprID = @p0", strOprID)
                ' IsNullOrEmpty also treats a stored empty settlement ID as none.
                If String.IsNullOrEmpty(strVal) Then Return New String() {"0", "", ""}
                Return New String() {"-1", strVal, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The operation of a menu (cash opening, cash closing).</summary>
        Public Function Fn_SAM_sSelOperation(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strBrID As String) As String()
            Try
                ' Where a menu has several operations, ORDER BY OprID with LIMIT 1 picks the
                ' lowest OprID; strBrID plays no part.
                Return FnRtnRows(strUniqueID, "SELECT OprID AS OprtnID, OprName AS OprtnName FROM SAM_tOprtn WHERE MnuID = @p0 ORDER BY OprID LIMIT 1", strMnuID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The product, name and appropriation flag of an operation of the menu.</summary>
        Public Function Fn_SAM_sSelOprtnPrdID(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strMnuID As String) As String()
            Try
                ' Both the operation and the menu must match, so an operation that belongs to
                ' another menu gives status "0".
                Return FnRtnRows(strUniqueID, "SELECT PrdID, OprName AS OprtnName, IsApprop AS ShowApprop FROM SAM_tOprtn WHERE OprID = @p0 AND MnuID = @p1", strOprID, strMnuID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the operation's OprtnType, or "" where the operation is unknown, so callers
        ''' cannot tell an unknown operation from an empty type.
        ''' </summary>
        Public Function Fn_SAM_sSelOprtnType(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Try
                Return If(objDA.FuncExecuteScalar(strUniqueID, "SELECT OprtnType FROM SAM_tOprtn WHERE OprID = @p0", strOprID), "")
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' "-1" where the account may take the operation; else one ERRORNO/CTRL/VALUE row per fault:
        ''' no such account or not of the operation's product (V002), closed (ILD001).
        ''' </summary>
        Public Function Fn_SAM_sValdAcctStat(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strMnuID As String, ByVal strOprBrID As String) As String()
            Try
                ' Each UNION branch adds one fault row. The first fires when the account is
                ' missing, the second when the product is not the operation's, and the third when
                ' the account exists but is closed. For example, a closed account of the right
                ' product yields one ILD001 row, and a missing account of the right product yields
                ' only the V002 row on AcctID. strMnuID and strOprBrID play no part.
                Dim strRtn() As String = FnRtnRows(strUniqueID, "SELECT 'V002' AS ERRORNO, 'AcctID' AS CTRL, @p3 AS VALUE WHERE NOT EXISTS (SELECT 1 FROM SAM_tAcct WHERE BrID = @p1 AND PrdID = @p2 AND AcctID = @p3) " &
                    "UNION ALL SELECT 'V002', 'PrdID', @p2 WHERE NOT EXISTS (SELECT 1 FROM SAM_tOprtn WHERE OprID = @p0 AND PrdID = @p2) " &
                    "UNION ALL SELECT 'ILD001', 'AcctID', AcctID FROM SAM_tAcct WHERE BrID = @p1 AND PrdID = @p2 AND AcctID = @p3 AND Status = 'C'",
                    strOprID, strBrID, strPrdID, strAcctID)
                ' Here the rows are faults, so FnRtnRows' status is reversed: no fault rows gives
                ' "-1", and any fault gives "0" with the rows left in slot 1.
                strRtn(0) = If(strRtn(0) = "0", "-1", "0")
                Return strRtn
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The GL head names (options) of an operation.</summary>
        Public Function Func_sSelOprsOptions(ByVal strUniqueID As String, ByVal strOprID As String) As String()
            Try
                ' The rows are ordered by SlNo; Fn_SAM_sSelOprsOptions returns this result
                ' unchanged.
                Return FnRtnRows(strUniqueID, "SELECT GLHeadName, GLHead, MainHead FROM SAM_tOprtnOptn WHERE OprID = @p0 ORDER BY SlNo", strOprID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns the cashier's approved till account for the branch and currency, or Nothing
        ''' where there is none; Fn_CSH_sChkCshAcctForBO treats Nothing as the V097 case.
        ''' </summary>
        Private Function FnTillAcct(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strCyID As String) As String
            Return objDA.FuncExecuteScalar(strUniqueID, "SELECT AcctID FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1 AND CyID = @p2 AND Approve = 'Y'", strBrID, strCshrID, strCyID)
        End Function

        ''' <summary>
        ''' Returns True only where an open cash detail exists for this exact branch, date, cashier
        ''' and currency; both Fn_CSH_sChkCshAcctCls and Fn_CSH_sChkCshAcctForBO depend on it.
        ''' </summary>
        Private Function FnCshOpen(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As Boolean
            Return objDA.FuncExecuteScalar(strUniqueID, "SELECT Status FROM CSH_tCashierDetls WHERE BrID = @p0 AND BusnsDt = @p1 AND CshrID = @p2 AND CyID = @p3 AND Status = 'O'", strBrID, strBusnDt, strCshrID, strCyID) IsNot Nothing
        End Function
    End Class
End Namespace
