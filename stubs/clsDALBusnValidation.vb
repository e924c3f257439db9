' Stand-in for the bank's business validation data class (clsDALBusnValidation): the lines of one
' operation (ITEMDET rows) must name an account that exists and carry an amount above zero (zero
' only on a cash closing, HM7, of an empty till).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO
    Public Class clsDALBusnValidation
        Private objDA As New DAComCon

        ''' <summary>(0) "-1" where every line passes, else "0" and (1) one ERRORNO/CTRL/VALUE row per fault.</summary>
        Public Function Fn_SAM_sBusnsValdn(ByVal strUniqueID As String, ByVal strXml As String, ByVal strMnuID As String, ByVal strBrID As String) As String()
            Try
                Dim ds As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strXml)
                Dim dsErr As New DataSet
                Dim dtErr As DataTable = dsErr.Tables.Add("ERR")
                For Each strCol As String In {"ERRORNO", "CTRL", "VALUE"}
                    dtErr.Columns.Add(strCol)
                Next
                If ds.Tables.Count > 0 Then
                    For Each dr As DataRow In ds.Tables(0).Rows
                        Dim strAmt As String = If(ds.Tables(0).Columns.Contains("TxnAmount"), dr("TxnAmount").ToString(), "")
                        If Not IsNumeric(strAmt) OrElse Val(strAmt) < 0 OrElse (Val(strAmt) = 0 AndAlso strMnuID <> "HM7") Then dtErr.Rows.Add("V002", "TxnAmount", strAmt)
                        If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM SAM_tAcct WHERE AcctID = @p0", dr("AcctID").ToString()) = "0" Then dtErr.Rows.Add("V002", "AcctID", dr("AcctID").ToString())
                    Next
                End If
                Return New String() {If(dtErr.Rows.Count = 0, "-1", "0"), dsErr.GetXml(), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
