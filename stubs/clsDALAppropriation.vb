' Stand-in for the bank's appropriation module (WELNONO.DALAppropriation.clsDALAppropriation).
Namespace WELNONO.DALAppropriation
    Public Class clsDALAppropriation
        Public Function FnGetODAmt(ByVal strUniqueID As String, ByVal strAcctID As String, ByVal strPrdID As String, ByVal strBrID As String, ByVal strOprID As String, ByVal strFrmDt As String, ByVal strToDt As String, ByVal strOprtnType As String) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
