Namespace Global.WELNONO.CSH_BL
    Public Class BL_VaultOpening
        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String
        Public Function FnchkStat(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
