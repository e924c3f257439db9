' Stand-in for the bank's business-rule validation module (WELNONO.BRValidation.ClsBRValidation).
Namespace WELNONO.BRValidation
    Public Class ClsBRValidation
        Public Function FnBrValidation(ByVal strMnuID As String, ByVal strXml As String, ByVal strOperation As String, ByVal strUniqueID As String, ByVal strLang As String, ByVal AllowOverride As Boolean, ByVal strCaption As String, ByVal strParam1 As String, ByVal strParam2 As String, ByVal strParam3 As String, ByVal strParam4 As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
