Namespace Global.WELNONO.Cashier_OM
    Public Class BL_CashierEntity
        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String
        Public Function FnKeyvaldtn(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnAccvald(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
