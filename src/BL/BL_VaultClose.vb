Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONO.CASHIERS.BL
    Public Class BL_VaultClose
        Private objDA As New DAComCon
        Private objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

        ''' <summary>
        ''' Whether the branch may close its vault for the day: the XML of a table "Table" whose first
        ''' cell is "0" while a cashier's cash of that branch and day is still open, else "-1".
        ''' </summary>
        Public Function FuncSelectDetails(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBrName As String, ByVal strBusnDt As String) As String
            Try
                Return objTDll.FnDSToXML(objDA.FuncExecuteDataSet(strUniqueID, "SELECT CASE WHEN EXISTS (SELECT 1 FROM CSH_tCashierDetls WHERE BrID = @p0 AND BusnsDt = @p1 AND Status = 'O') THEN '0' ELSE '-1' END AS Code", strBrID, strBusnDt))
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
