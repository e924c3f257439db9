' Stand-in for the bank's common data module (WELNONO.DAL_WELNONO.clsWELNONO): the record status of
' an instrument-ledger group.
Namespace WELNONO.DAL_WELNONO
    Partial Public Class clsWELNONO
        Public Sub FnReturnRecStatusTxn(ByVal strUniqueID As String, ByVal strLang As String, ByVal strXml As String, ByVal Coln() As Collection, ByRef strApprove As String, ByRef strReject As String)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
