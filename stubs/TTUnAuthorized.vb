' Stand-in for the framework's maker-checker queue (WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized):
' FRW_tApprvMnu says which menus need a checker; entries of a screen's record wait in FRW_tUnAuth
' until they are approved (Status 'A') or rejected ('R'); 'U' while they wait.
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONOFRW.FRW.TTUnAuthorized
    Partial Public Class TTUnAuthorized
        Private objDA As New DAComCon

        ''' <summary>(0) "0" where the menu needs no checker, else "1".</summary>
        Public Function FnChkApprv(ByVal strUniqueID As String, ByVal strMnuID As String) As String()
            Try
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT ChkrReq FROM FRW_tApprvMnu WHERE MnuID = @p0", strMnuID) = "Y" Then Return New String() {"1", "", ""}
                Return New String() {"0", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>"0" where no entry of the record waits; else "-1" and (1) the entry (first cell: the screen XML).</summary>
        Public Function FnFetchFrmUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String) As String()
            Try
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT ScrXml, PKID FROM FRW_tUnAuth WHERE MnuID = @p0 AND KeyVal = @p1 AND BrID = @p2 AND Status = 'U'", strMnuID, strKeyVal, strBrID)
                Return New String() {If(ds.Tables(0).Rows.Count > 0, "-1", "0"), ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Files an entry to wait for a checker; (0) "-1", (1) its id.</summary>
        Public Function FnInsertUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strRemarks As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strXml As String) As String()
            Try
                Dim strPKID As String = objDA.FuncExecuteScalar(strUniqueID, "INSERT INTO FRW_tUnAuth (MnuID, KeyVal, BrID, Remarks, ScrXml, CrtdBy, CrtdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) RETURNING PKID",
                    strMnuID, strKeyVal, strBrID, strRemarks, strXml, strCrtdBy, strCrtdDt)
                Return New String() {"-1", strPKID, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Replaces the screen XML of the waiting entry; (0) "-1" where one waits, else "0".</summary>
        Public Function FnUpdateUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strRemarks As String, ByVal strXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
            Try
                Return FnUpdateWaiting(strUniqueID, "Remarks = @p3, ScrXml = @p4, CrtdBy = @p5, CrtdDt = @p6", strMnuID, strKeyVal, strBrID, strRemarks, strXml, strCrtdBy, strCrtdDt)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' By the record's latest entry: "1" where it waits, with (1) a row of the screen XML and the
        ''' checker's LstApprvdBy and LstApprvdDt; "2" already approved, "3" no entry (deleted), "5"
        ''' rejected.
        ''' </summary>
        Public Function FnApprove(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strApprvdBy As String, ByVal strApprvdDt As String) As String()
            Try
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT ScrXml, @p3 AS LstApprvdBy, @p4 AS LstApprvdDt, Status FROM FRW_tUnAuth WHERE MnuID = @p0 AND KeyVal = @p1 AND BrID = @p2 ORDER BY PKID DESC LIMIT 1",
                    strMnuID, strKeyVal, strBrID, strApprvdBy, strApprvdDt)
                If ds.Tables(0).Rows.Count = 0 Then Return New String() {"3", "", ""}
                Dim strStatus As String = ds.Tables(0).Rows(0)("Status")
                ds.Tables(0).Columns.Remove("Status")
                Return New String() {If(strStatus = "U", "1", If(strStatus = "A", "2", "5")), ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Marks the waiting entry rejected; (0) "-1" where one waited, else "0".</summary>
        Public Function FnReject(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String) As String()
            Try
                Return FnUpdateWaiting(strUniqueID, "Status = 'R'", strMnuID, strKeyVal, strBrID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Takes the approved entry out of the queue (kept as Status 'A'); (0) "-1" where one waited.</summary>
        Public Function FnDeleteUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String) As String()
            Try
                Return FnUpdateWaiting(strUniqueID, "Status = 'A'", strMnuID, strKeyVal, strBrID)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" where the entry is there, else "0"; (1) the entry (first cell: the screen XML).</summary>
        Public Function FnGETUnAuth(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Try
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT ScrXml, MnuID, KeyVal, BrID, Status FROM FRW_tUnAuth WHERE PKID = @p0", strPKID)
                Return New String() {If(ds.Tables(0).Rows.Count > 0, "-1", "0"), ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Function FnUpdateWaiting(ByVal strUniqueID As String, ByVal strSet As String, ByVal ParamArray arrVal() As Object) As String()
            Dim intRows As Integer = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE FRW_tUnAuth SET " & strSet & " WHERE MnuID = @p0 AND KeyVal = @p1 AND BrID = @p2 AND Status = 'U'", arrVal)
            Return New String() {If(intRows > 0, "-1", "0"), "", ""}
        End Function
    End Class
End Namespace
