' Stand-in for the framework's denomination register (WELNONOFRW.FRW.TTDenomination.clsDenomination).
Namespace WELNONOFRW.FRW.TTDenomination
    Public Class clsDenomination
        Public Function FnInsDenomDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal strID As String, ByVal strType As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnInsVaultDenomDet(ByVal strUniqueID As String, ByVal strXml As String, ByVal strID As String, ByVal strType As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnGetDenomXml(ByVal strUniqueID As String, ByVal strType As String, ByVal strID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
