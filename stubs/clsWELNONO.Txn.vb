' Stand-in for the bank's common data module (WELNONO.DAL_WELNONO.clsWELNONO): the record status of
' an instrument-ledger group, for the approval XML (BrID, InsGrpID, BusnDt) and its Approve/Reject.
Namespace WELNONO.DAL_WELNONO
    Partial Public Class clsWELNONO
        ''' <summary>Sets EVRECSTATUS to "R" for a rejected group, "U" where it waits in the queue, else "A".</summary>
        Public Sub FnReturnRecStatusTxn(ByVal strUniqueID As String, ByVal strLang As String, ByVal strXml As String, ByVal Coln() As Collection, ByRef strApprove As String, ByRef strReject As String)
            Try
                Dim dr As DataRow = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strXml).Tables(0).Rows(0)
                Dim strCount As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM FRW_tUnAuthTxn WHERE BrID = @p0 AND InsGrpID = @p1 AND BusnDt = @p2 AND Status = 'U'", dr("BrID"), dr("InsGrpID"), dr("BusnDt"))
                objGen.FnChngEntColValues(Coln, "EVRECSTATUS", If(strReject = "Y", "R", If(strCount = "0", "A", "U")))
            Catch ex As Exception
                Throw
            End Try
        End Sub
    End Class
End Namespace
