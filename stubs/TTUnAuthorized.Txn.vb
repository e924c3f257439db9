' Stand-in for the framework's maker-checker queue (WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized):
' the instrument-ledger groups that wait for a checker.
Namespace WELNONOFRW.FRW.TTUnAuthorized
    Partial Public Class TTUnAuthorized
        Public Function FnChkApprvTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnInsertUnauthTxn(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnApproveTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnDeleteUnAuthTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnRejectTXN(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnGETUnAuthTXN(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
