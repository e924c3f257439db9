' Stand-in for the sign-in screen of the security module (WELNONO.SAM.OM.OM_Login).
Namespace WELNONO.SAM.OM
    Public Class OM_Login
        Public Function fnLoginUser(ByVal strUniqueID As String, ByVal strUserID As String, ByVal strPassword As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
