Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace Global.WELNONO.Cashier_OM
    ''' <summary>
    ''' The cashier master (CSH_tCashierEntity), its history (CSH_tCashierEntityHis: every version as
    ''' written) and the cashiers' till balances (CSH_tCashierBaln), on the caller's connection.
    ''' </summary>
    Public Class DAL_CashierEntity
        Public Property ScrXmlSchema As String
        Private objDA As New DAComCon
        Private objtll As New StrManip
        Private Const strKeyWhr As String = " WHERE BrID = @p0 AND CashierID = @p1 AND CyID = @p2"

        ''' <summary>Inserts the screen's cashier (the full message or the bare DataSet XML); (0) "-1".</summary>
        Public Function FuncsCSHInsCashMasDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal strApprove As String, ByVal AllowOverride As String) As String()
            Try
                Dim dr As DataRow = FnRow(strXml)
                objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tCashierEntity (BrID, CashierID, CyID, PrdID, AcctID, Approve, SendToEdit, CrtdBy, CrtdDt, LstApprvdBy, LstApprvdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)",
                    dr("BrID"), dr("CashierID"), dr("CyID"), dr("PrdID"), dr("AcctID"), strApprove, FnCol(dr, "SendToEdit"), FnCol(dr, "CrtdBy"), FnCol(dr, "CrtdDt"), FnCol(dr, "LstApprvdBy"), FnCol(dr, "LstApprvdDt"))
                FnInsHis(strUniqueID, dr)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' strMode "N" modifies the approved record; "Y" marks it sent to edit (the change waits in the
        ''' queue); "A" applies the change and marks it approved; "R" rejects the waiting change (an
        ''' unapproved new record goes, a modified one is no longer sent to edit); "D" deletes it.
        ''' (0) "-1" where a record changed, else "0".
        ''' </summary>
        Public Function FuncsCSHUpdCashMasDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal AllowOverride As String, ByVal strMode As String, ByVal strFlag As String) As String()
            Try
                Dim dr As DataRow = FnRow(strXml)
                Dim arrVal() As Object = {dr("BrID"), dr("CashierID"), dr("CyID"), FnCol(dr, "PrdID"), FnCol(dr, "AcctID"), FnCol(dr, "LstModBy"), FnCol(dr, "LstModDt"), FnCol(dr, "LstApprvdBy"), FnCol(dr, "LstApprvdDt")}
                Dim intRows As Integer
                Select Case strMode
                    Case "N"
                        intRows = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tCashierEntity SET PrdID = @p3, AcctID = @p4, LstModBy = @p5, LstModDt = @p6" & strKeyWhr, arrVal)
                    Case "Y"
                        intRows = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tCashierEntity SET SendToEdit = 'Y', LstModBy = COALESCE(@p5, LstModBy), LstModDt = COALESCE(@p6, LstModDt)" & strKeyWhr, arrVal)
                    Case "A"
                        intRows = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tCashierEntity SET PrdID = @p3, AcctID = @p4, Approve = 'Y', SendToEdit = 'N', LstApprvdBy = @p7, LstApprvdDt = @p8" & strKeyWhr, arrVal)
                    Case "R"
                        intRows = objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM CSH_tCashierEntity" & strKeyWhr & " AND Approve = 'N'", arrVal) +
                            objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tCashierEntity SET SendToEdit = 'N'" & strKeyWhr & " AND Approve = 'Y'", arrVal)
                    Case "D"
                        intRows = objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM CSH_tCashierEntity" & strKeyWhr, arrVal)
                End Select
                If intRows = 0 Then Return New String() {"0", "", ""}
                If strMode <> "R" And strMode <> "D" Then FnInsHis(strUniqueID, dr)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1"; (1) the approved cashier of branch and cashier id (colParam), no row where there is none.</summary>
        Public Function FuncCSHSelCashMasDet(ByVal strUniqueID As String, ByVal colParam As Collection, ByVal strLang As String) As String()
            Try
                Return FnSel(strUniqueID, "SELECT BrID, CashierID, PrdID, AcctID FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1 AND Approve = 'Y'", colParam(1), colParam(2))
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1"; (1) the history row whose PKID is colParam(1).</summary>
        Public Function FuncCSHSelGetCashMasDet(ByVal strUniqueID As String, ByVal colParam As Collection) As String()
            Try
                Return FnSel(strUniqueID, "SELECT BrID, CashierID, CyID, PrdID, AcctID, Approve, SendToEdit, CrtdBy, CrtdDt, LstModBy, LstModDt, LstApprvdBy, LstApprvdDt FROM CSH_tCashierEntityHis WHERE PKID = @p0", colParam(1))
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Deletes the cashier of the branch; (0) "-1" where there was one, else "0".</summary>
        Public Function FuncsCSHDelCashMasDet(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCashierID As String) As String()
            Try
                Dim intRows As Integer = objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1", strBrID, strCashierID)
                Return New String() {If(intRows > 0, "-1", "0"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"-1" where a cashier of the branch (approved or waiting) already has the account, else "0".</summary>
        Public Function Fn_CSH_tChkCshAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strAcctID As String) As String
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM CSH_tCashierEntity WHERE BrID = @p0 AND AcctID = @p1", strBrID, strAcctID) <> "0" Then Return "-1"
                Return "0"
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"0" where there is no such cashier; else "-1" and SendToEdit, LstModBy, LstModDt ("" where not set).</summary>
        Public Function Fn_CSH_sSelRecStatEnt(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCashierID As String, ByVal strCyID As String) As String()
            Try
                Dim StrRet() As String = FnSel(strUniqueID, "SELECT COALESCE(SendToEdit, '') AS SendToEdit, COALESCE(LstModBy, '') AS LstModBy, COALESCE(LstModDt, '') AS LstModDt FROM CSH_tCashierEntity" & strKeyWhr, strBrID, strCashierID, strCyID)
                If objtll.FnXMLToDS(StrRet(1)).Tables.Count = 0 Then StrRet(0) = "0"
                Return StrRet
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Makes the till account's balance row (zero) for the business date, once; (0) "-1".</summary>
        Public Function Fn_CSH_sBaln_INS(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String, ByVal strCrtdBy As String) As String()
            Try
                objDA.FuncExecuteNonQuery(strUniqueID, "INSERT OR IGNORE INTO CSH_tCashierBaln (BrID, PrdID, AcctID, BusnDt, Baln, CrtdBy) VALUES (@p0, @p1, @p2, @p3, 0, @p4)", strBrID, strPrdID, strAcctID, strBusnDt, strCrtdBy)
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The query's rows as the screen's table CSH_tCashierEntity, in DataSet XML.</summary>
        Private Function FnSel(ByVal strUniqueID As String, ByVal strSql As String, ByVal ParamArray arrVal() As Object) As String()
            Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, strSql, arrVal)
            ds.DataSetName = "OM_CashierEntity"
            ds.Tables(0).TableName = "CSH_tCashierEntity"
            Return New String() {"-1", objtll.FnDSToXML(ds), ""}
        End Function

        ''' <summary>Row 0 of CSH_tCashierEntity of a full message or of bare DataSet XML.</summary>
        Private Function FnRow(ByVal strXml As String) As DataRow
            Dim ds As DataSet = Nothing
            If strXml.StartsWith("<SCREEN") Then
                Call New clsXMLMessage().FuncGetXMLString(strXml, New Collection() {}, ds, "", ScrXmlSchema)
            Else
                ds = objtll.FnXMLToDS(strXml)
            End If
            Return ds.Tables("CSH_tCashierEntity").Rows(0)
        End Function

        Private Shared Function FnCol(ByVal dr As DataRow, ByVal strCol As String) As Object
            If dr.Table.Columns.Contains(strCol) Then Return dr(strCol)
            Return Nothing
        End Function

        Private Sub FnInsHis(ByVal strUniqueID As String, ByVal dr As DataRow)
            objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tCashierEntityHis (BrID, CashierID, CyID, PrdID, AcctID, Approve, SendToEdit, CrtdBy, CrtdDt, LstModBy, LstModDt, LstApprvdBy, LstApprvdDt) SELECT BrID, CashierID, CyID, PrdID, AcctID, Approve, SendToEdit, CrtdBy, CrtdDt, LstModBy, LstModDt, LstApprvdBy, LstApprvdDt FROM CSH_tCashierEntity" & strKeyWhr,
                dr("BrID"), dr("CashierID"), dr("CyID"))
        End Sub
    End Class
End Namespace
