Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper

Namespace Global.WELNONO.CASHIERS.DAL
    ''' <summary>
    ''' The module's own posting of instrument-ledger groups (CSH_tInstLdgrHdr). Each call gets the
    ''' whole screen XML with BOXML holding the lines of one operation. "CSH" lines move the
    ''' customer's account and the cashier's till alike (the operation's DrCr: "C" cash in, "D" cash
    ''' out); "VAULT" lines move the till and the branch vault against each other (HM6 into the
    ''' till, HM7 back to the vault). Balances (SAM_tAcct.Balance) move only when a line is final:
    ''' at once where the menu needs no checker, otherwise when the group is approved.
    ''' </summary>
    Public Class clsInstLdgrPosting
        Public Property ScrXmlCaption As String
        Private objDA As New DAComCon
        Private objXMLMsg As New clsXMLMessage
        Private objTdll As New StrManip
        Private objGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Private objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
        Private lstModGrp As New List(Of String)
        Private Const strGrpWhere As String = " WHERE BrID = @p0 AND BusnDt = @p1 AND InsGrpID = @p2"

        ''' <summary>(0) "-1", (1) the group number (a new one where the header has none), (2) the ABB number or "0", (4) the messages.</summary>
        Public Function FnInsertInstLdgrEntry(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal strSubModule As String, ByVal AllowOverride As Boolean, ByVal intCount As Integer) As String()
            Try
                Return FnPost(strUniqueID, strXml, strModule, False)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>As insert, for a waiting group: the first line of this screen's request replaces the group's waiting lines.</summary>
        Public Function FnUpdateInstLdgrEntry(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal strSubModule As String, ByVal AllowOverride As Boolean, ByVal intCount As Integer) As String()
            Try
                Return FnPost(strUniqueID, strXml, strModule, True)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Makes the waiting lines of the header's group final and moves the balances; (0) "0" with a message where there is no such group.</summary>
        Public Function FnApproveInstLdgrEntry(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal strSubModule As String, ByVal AllowOverride As Boolean, ByVal intCount As Integer) As String()
            Try
                Dim Coln() As Collection = Nothing, ds As DataSet = Nothing, strErrMsg As String = Nothing
                objXMLMsg.FuncGetXMLString(strXml, Coln, ds, strErrMsg)
                Dim strBrID As String = objGen.FnRtnEntColValue(Coln, "EVBRID"), strBusnDt As String = objGen.FnRtnEntColValue(Coln, "EVBUSNSDT")
                Dim strGrp As String = CStr(ds.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID"))
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM CSH_tInstLdgrHdr" & strGrpWhere & " AND Reject = 'N'", strBrID, strBusnDt, strGrp) = "0" Then
                    Return New String() {"0", objXMLMsg.FuncAppendMessage(strErrMsg, "ILP002", "VALIDATION", objTdll.FNReadResource("ILP002", objGen.FnRtnEntColValue(Coln, "evUsrBrwLang"), "MSG")), "0", "", ""}
                End If
                FnMakeFinal(strUniqueID, strBrID, strBusnDt, strGrp, objGen.FnRtnEntColValue(Coln, "evUsrId"), objGen.FnRtnEntColValue(Coln, "evLogDt"))
                Return New String() {"-1", strGrp, FnABBNo(strUniqueID, FnMnuID(Coln, ds), strBrID, strBusnDt, strGrp), "", strErrMsg}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Deletes a waiting group; with strFlag "Y" its queue entry is marked deleted. (1) a message id where the group is final or missing.</summary>
        Public Function FnDeleteInstLdgrEntry(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strInsGrpID As String, ByVal strModule As String, ByVal strFlag As String) As String()
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM CSH_tInstLdgrHdr" & strGrpWhere & " AND Approve = 'Y'", strBrID, strBusnDt, strInsGrpID) <> "0" Then Return New String() {"0", "ILP001", ""}
                If objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM CSH_tInstLdgrHdr" & strGrpWhere & " AND Reject = 'N'", strBrID, strBusnDt, strInsGrpID) = 0 Then Return New String() {"0", "ILP002", ""}
                If strFlag = "Y" Then objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE FRW_tUnAuthTxn SET Status = 'D' WHERE BrID = @p0 AND BusnDt = @p1 AND InsGrpID = @p2 AND Status = 'U'", strBrID, strBusnDt, strInsGrpID)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Function FnPost(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal blnUpdate As Boolean) As String()
            Dim Coln() As Collection = Nothing, ds As DataSet = Nothing, strErrMsg As String = Nothing
            objXMLMsg.FuncGetXMLString(strXml, Coln, ds, strErrMsg)
            Dim drHdr As DataRow = ds.Tables("CSH_tInstLdgrHdr").Rows(0)
            Dim strBrID As String = objGen.FnRtnEntColValue(Coln, "EVBRID"), strBusnDt As String = objGen.FnRtnEntColValue(Coln, "EVBUSNSDT")
            Dim strUsrID As String = objGen.FnRtnEntColValue(Coln, "evUsrId"), strLogDt As String = objGen.FnRtnEntColValue(Coln, "evLogDt")
            Dim strMnuID As String = FnMnuID(Coln, ds)
            Dim strGrp As String = CStr(drHdr("InsGrpID"))
            If strGrp = "" OrElse strGrp = "0" Then
                strGrp = objDA.FuncExecuteScalar(strUniqueID, "SELECT COALESCE(MAX(InsGrpID), 0) + 1 FROM CSH_tInstLdgrHdr WHERE BrID = @p0 AND BusnDt = @p1", strBrID, strBusnDt)
            ElseIf blnUpdate AndAlso Not lstModGrp.Contains(strGrp) Then
                lstModGrp.Add(strGrp)
                objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM CSH_tInstLdgrHdr" & strGrpWhere & " AND Approve = 'N' AND Reject = 'N'", strBrID, strBusnDt, strGrp)
            End If
            Dim dsBO As DataSet = objTdll.FnXMLToDS(CStr(ds.Tables("TBLCONTROL").Rows(0)("BOXML")))
            For Each dr As DataRow In dsBO.Tables(0).Rows
                Dim dsTill As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT BrID, PrdID, AcctID FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1 AND CyID = @p2 AND Approve = 'Y'", strBrID, CStr(drHdr("CshrID")), FnCol(dr, "CyID"))
                If dsTill.Tables(0).Rows.Count = 0 Then
                    Return New String() {"0", objXMLMsg.FuncAppendMessage(strErrMsg, "V097", "VALIDATION", objTdll.FNReadResource("V097", objGen.FnRtnEntColValue(Coln, "evUsrBrwLang"), "MSG")), "0", "", ""}
                End If
                Dim arrAcct() As Object = {FnCol(dr, "BrID"), FnCol(dr, "PrdID"), FnCol(dr, "AcctID")}
                Dim arrCntr() As Object = dsTill.Tables(0).Rows(0).ItemArray
                Dim strDrCr As String
                If strModule = "VAULT" Then
                    strDrCr = If(strMnuID = "HM7", "D", "C")
                    arrAcct = arrCntr
                    Dim dsVlt As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT BrID, PrdID, AcctID FROM SAM_tGenAcct WHERE AcType = 'VLT' AND BrID = @p0", strBrID)
                    arrCntr = If(dsVlt.Tables(0).Rows.Count > 0, dsVlt.Tables(0).Rows(0).ItemArray, New Object() {Nothing, Nothing, Nothing})
                Else
                    strDrCr = objDA.FuncExecuteScalar(strUniqueID, "SELECT DrCr FROM SAM_tOprtn WHERE OprID = @p0", FnCol(dr, "OprID"))
                End If
                ' One line per GL head of the operation that the row gives an amount; the main head takes TxnAmount where it gives none.
                Dim dsHead As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT GLHeadName FROM SAM_tOprtnOptn WHERE OprID = @p0 ORDER BY MainHead DESC, SlNo", FnCol(dr, "OprID"))
                Dim lstLine As New List(Of String())
                For Each drHead As DataRow In dsHead.Tables(0).Rows
                    If Val(FnCol(dr, CStr(drHead(0)))) <> 0 Then lstLine.Add(New String() {CStr(drHead(0)), FnCol(dr, CStr(drHead(0)))})
                Next
                If lstLine.Count = 0 Then lstLine.Add(New String() {If(dsHead.Tables(0).Rows.Count > 0, CStr(dsHead.Tables(0).Rows(0)(0)), ""), FnCol(dr, "TxnAmount")})
                For Each arrLine As String() In lstLine
                    objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tInstLdgrHdr (BrID, BusnDt, InsGrpID, SlNo, MnuID, OprID, AcctBrID, PrdID, AcctID, TxnBrID, TxnPrdID, TxnAcctNo, CyID, TxnAmount, DrCr, GLHeadName, SetGLHeadID, Narration, CshrID, InsType, Approve, CrtdBy, CrtdDt) " &
                        "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, 'N', @p20, @p21)",
                        strBrID, strBusnDt, strGrp, If(FnCol(dr, "InsGrpSlNo") = "", "1", FnCol(dr, "InsGrpSlNo")), strMnuID, FnCol(dr, "OprID"), arrAcct(0), arrAcct(1), arrAcct(2), arrCntr(0), arrCntr(1), arrCntr(2),
                        FnCol(dr, "CyID"), Val(arrLine(1)), strDrCr, arrLine(0), FnCol(dr, "Option"), FnCol(dr, "Narration"), CStr(drHdr("CshrID")), strModule, strUsrID, strLogDt)
                Next
            Next
            Dim strABB As String = "0"
            If Not blnUpdate AndAlso objApprval.FnChkApprv(strUniqueID, strMnuID)(0) = "0" Then
                FnMakeFinal(strUniqueID, strBrID, strBusnDt, strGrp, strUsrID, strLogDt)
                strABB = FnABBNo(strUniqueID, strMnuID, strBrID, strBusnDt, strGrp)
            End If
            Return New String() {"-1", strGrp, strABB, "", strErrMsg}
        End Function

        ''' <summary>Moves the balances of the group's waiting lines and marks them final.</summary>
        Private Sub FnMakeFinal(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strGrp As String, ByVal strUsrID As String, ByVal strLogDt As String)
            Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT PKID, InsType, DrCr, TxnAmount, AcctBrID, PrdID, AcctID, TxnBrID, TxnPrdID, TxnAcctNo FROM CSH_tInstLdgrHdr" & strGrpWhere & " AND Approve = 'N' AND Reject = 'N'", strBrID, strBusnDt, strGrp)
            Const strBalUpd As String = "UPDATE SAM_tAcct SET Balance = Balance + @p3 WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2"
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim dblAmt As Double = CDbl(dr("TxnAmount")) * If(CStr(dr("DrCr")) = "D", -1, 1)
                objDA.FuncExecuteNonQuery(strUniqueID, strBalUpd, dr("AcctBrID"), dr("PrdID"), dr("AcctID"), dblAmt)
                objDA.FuncExecuteNonQuery(strUniqueID, strBalUpd, dr("TxnBrID"), dr("TxnPrdID"), dr("TxnAcctNo"), If(CStr(dr("InsType")) = "VAULT", -dblAmt, dblAmt))
                objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tInstLdgrHdr SET Approve = 'Y', LstApprvdBy = @p1, LstApprvdDt = @p2 WHERE PKID = @p0", dr("PKID"), strUsrID, strLogDt)
            Next
        End Sub

        ''' <summary>On the ABB menus the reference of an other-branch posting: the group's first line, else "0".</summary>
        Private Function FnABBNo(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strGrp As String) As String
            If Not strMnuID.EndsWith("_ABB") Then Return "0"
            Return objDA.FuncExecuteScalar(strUniqueID, "SELECT MIN(PKID) FROM CSH_tInstLdgrHdr" & strGrpWhere, strBrID, strBusnDt, strGrp)
        End Function

        ''' <summary>The menu as the screen runs it: HM4 takes the menu of its voucher type (CVType "menu,screen").</summary>
        Private Function FnMnuID(ByVal Coln() As Collection, ByVal ds As DataSet) As String
            Dim strMnuID As String = objGen.FnRtnEntColValue(Coln, "evMnuId")
            Dim arrCV() As String = CStr(ds.Tables("CSH_tInstLdgrHdr").Rows(0)("CVType")).Split(","c)
            If strMnuID = "HM4" AndAlso arrCV.Length > 1 Then strMnuID = arrCV(0)
            Return strMnuID
        End Function

        Private Shared Function FnCol(ByVal dr As DataRow, ByVal strCol As String) As String
            If Not dr.Table.Columns.Contains(strCol) OrElse IsDBNull(dr(strCol)) Then Return ""
            Return CStr(dr(strCol))
        End Function
    End Class
End Namespace
