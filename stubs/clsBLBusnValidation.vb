' Stand-in for the bank's business validation class (clsBLBusnValidation): branch names (GEN_tBranch).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO
    Partial Public Class clsBLBusnValidation
        ''' <summary>"" where the branch is unknown, else DataSet XML with its BrName.</summary>
        Public Function Fn_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
            Try
                Dim ds As DataSet = New DAComCon().FuncExecuteDataSet(strUniqueID, "SELECT BrName FROM GEN_tBranch WHERE BrID = @p0", strBrID)
                If ds.Tables(0).Rows.Count = 0 Then Return ""
                Return ds.GetXml()
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
