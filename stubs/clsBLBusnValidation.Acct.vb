' Stand-in for the bank's business validation class (clsBLBusnValidation): account checks.
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO
    Partial Public Class clsBLBusnValidation
        ''' <summary>"0" where there is no such account, else "-1".</summary>
        Public Function Fn_SAM_sSelChkACNo(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String
            If New DAComCon().FuncExecuteScalar(strUniqueID, "SELECT AcctID FROM SAM_tAcct WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2", strBrID, strPrdID, strAcctID) Is Nothing Then Return "0"
            Return "-1"
        End Function
    End Class
End Namespace
