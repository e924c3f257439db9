Namespace Global.WELNONO.CASHIERS.DAL
    Public Class clsInstLdgrPosting
        Public Property ScrXmlCaption As String
        Public Function FnInsertInstLdgrEntry(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal strSubModule As String, ByVal AllowOverride As Boolean, ByVal intCount As Integer) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnUpdateInstLdgrEntry(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal strSubModule As String, ByVal AllowOverride As Boolean, ByVal intCount As Integer) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnApproveInstLdgrEntry(ByVal strUniqueID As String, ByVal strXml As String, ByVal strModule As String, ByVal strSubModule As String, ByVal AllowOverride As Boolean, ByVal intCount As Integer) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnDeleteInstLdgrEntry(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strInsGrpID As String, ByVal strModule As String, ByVal strFlag As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
