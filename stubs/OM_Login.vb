' Stand-in for the sign-in screen of the security module (WELNONO.SAM.OM.OM_Login): a plain check of
' the user and password against the stand-in users (SAM_tUser).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO.SAM.OM
    Public Class OM_Login
        ''' <summary>{"-1", user name} for a right pair; {"0", the message list with ILD007} otherwise.</summary>
        Public Function fnLoginUser(ByVal strUniqueID As String, ByVal strUserID As String, ByVal strPassword As String) As String()
            Dim strName As String = New DAComCon().FuncExecuteScalar(strUniqueID, "SELECT UsrName FROM SAM_tUser WHERE UsrID = @p0 AND Password = @p1", strUserID, strPassword)
            If strName IsNot Nothing Then Return New String() {"-1", strName, ""}
            Return New String() {"0", New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage().FuncAppendMessage("", "ILD007", "VALIDATION",
                New WELNONOFRW.FRW.TTDeveloper.StrManip().FNReadResource("ILD007", "en-US", "MSG")), ""}
        End Function
    End Class
End Namespace
