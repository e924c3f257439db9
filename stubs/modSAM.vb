' Stand-in for the security and account module's (SAM) shared functions that the instrument-ledger
' OMs call unqualified.
Namespace WELNONO
    Public Module modSAM
        Public Function Fn_SAM_sGetXsIntRev(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strOptnTypeID As String, ByVal strPrdID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Module
End Namespace
