' Stand-in for the framework's denomination register (WELNONOFRW.FRW.TTDenomination.clsDenomination):
' the notes and coins of an instrument group (DenType "CSH", ID = InsGrpID) or of the branch vault
' (DenType "VLT", ID = the vault account) per branch and business date, in FRW_tDenomDetl. The
' denomination XML has one row per denomination: CyID, DenAmt, RecdCnt, RecdAmt, IssdCnt, IssdAmt,
' TxnAmount.
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONOFRW.FRW.TTDenomination
    Public Class clsDenomination
        Private objDA As New DAComCon
        Private Shared arrCols() As String = {"CyID", "DenAmt", "RecdCnt", "RecdAmt", "IssdCnt", "IssdAmt", "TxnAmount"}

        ''' <summary>Stores the group's denominations in place of those it had; (0) "-1".</summary>
        Public Function FnInsDenomDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal strID As String, ByVal strType As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                objDA.FuncExecuteNonQuery(strUniqueID, "DELETE FROM FRW_tDenomDetl WHERE DenType = @p0 AND ID = @p1 AND BrID = @p2 AND BusnsDt = @p3", strType, strID, strBrID, strBusnDt)
                Return FnInsVaultDenomDet(strUniqueID, strXml, strID, strType, strCrtdBy, strCrtdDt, strBrID, strBusnDt)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Adds the denominations the vault issued or received; (0) "-1".</summary>
        Public Function FnInsVaultDenomDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal strID As String, ByVal strType As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                Dim ds As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strXml)
                If ds.Tables.Count = 0 Then Return New String() {"-1", "", ""}
                For Each dr As DataRow In ds.Tables(0).Rows
                    Dim lstVal As New List(Of Object) From {strType, strID, strBrID, strBusnDt, strCrtdBy, strCrtdDt}
                    For Each strCol As String In arrCols
                        lstVal.Add(If(ds.Tables(0).Columns.Contains(strCol) AndAlso Not IsDBNull(dr(strCol)), dr(strCol), If(strCol = "CyID", "", "0")))
                    Next
                    objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO FRW_tDenomDetl (DenType, ID, BrID, BusnsDt, CrtdBy, CrtdDt, " & String.Join(", ", arrCols) & ") VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)", lstVal.ToArray())
                Next
                Return New String() {"-1", "", ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(1) the denominations as XML; (0) "0" where there are none.</summary>
        Public Function FnGetDenomXml(ByVal strUniqueID As String, ByVal strType As String, ByVal strID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT " & String.Join(", ", arrCols) & " FROM FRW_tDenomDetl WHERE DenType = @p0 AND ID = @p1 AND BrID = @p2 AND BusnsDt = @p3 ORDER BY CyID, DenAmt DESC", strType, strID, strBrID, strBusnDt)
                If ds.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
                Return New String() {"-1", ds.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
