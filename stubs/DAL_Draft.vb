' Stand-in for the framework's drafts (WELNONOFRW.FRW.TTDraft.DAL_Draft): a screen saved unfinished,
' by menu, key and branch, in the table FRW_tDraft, on the caller's connection and transaction.
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONOFRW.FRW.TTDraft
    Public Class DAL_Draft
        Private objDA As New DAComCon

        ''' <summary>Nothing to prepare: every call runs on the key's open connection.</summary>
        Public Sub FnInitComp()
        End Sub

        ''' <summary>(0) "-1" and (1) the new draft's id.</summary>
        Public Function FnInsertDraft(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strRemarks As String, ByVal strXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
            Try
                Dim strPKID As String = objDA.FuncExecuteScalar(strUniqueID, "INSERT INTO FRW_tDraft (MnuID, KeyVal, BrID, Remarks, ScrXml, CrtdBy, CrtdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) RETURNING PKID",
                    strMnuID, strKeyVal, strBrID, strRemarks, strXml, strCrtdBy, strCrtdDt)
                Return New String() {"-1", strPKID, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" where the draft was there to update, else "0".</summary>
        Public Function FnUpdateDraft(ByVal strUniqueID As String, ByVal strPKID As String, ByVal strKeyVal As String, ByVal strXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
            Try
                Dim intRows As Integer = objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE FRW_tDraft SET KeyVal = @p1, ScrXml = @p2, CrtdBy = @p3, CrtdDt = @p4 WHERE PKID = @p0",
                    strPKID, strKeyVal, strXml, strCrtdBy, strCrtdDt)
                Return New String() {If(intRows > 0, "-1", "0"), strPKID, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" where found, else "0"; (1) a DataSet whose first cell is the screen XML.</summary>
        Public Function FnGetDraft(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Try
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT ScrXml, MnuID, KeyVal, BrID FROM FRW_tDraft WHERE PKID = @p0", strPKID)
                Return New String() {If(ds.Tables(0).Rows.Count > 0, "-1", "0"), ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "-1" where the draft was deleted, else "0".</summary>
        Public Function FnDeleteDraft(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Try
                Dim intRows As Integer = objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM FRW_tDraft WHERE PKID = @p0", strPKID)
                Return New String() {If(intRows > 0, "-1", "0"), "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
