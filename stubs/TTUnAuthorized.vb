' Stand-in for the framework's maker-checker queue (WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized):
' FRW_tApprvMnu says which menus need a checker; entries of a screen's record wait in FRW_tUnAuth
' until they are approved or rejected.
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

        Public Function FnFetchFrmUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnInsertUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strRemarks As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnUpdateUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strRemarks As String, ByVal strXml As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnApprove(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String, ByVal strApprvdBy As String, ByVal strApprvdDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnReject(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnDeleteUnAuth(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnGETUnAuth(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
