' Stand-in for the bank's charge calculation module (clsDmdChrgCalc).
Namespace WELNONO
    Public Class clsDmdChrgCalc
        Public Function FnChrgRoutine(ByVal strUniqueID As String, ByVal strPrdID As String, ByVal strPrdChrgID As String, ByVal strAmt As String, ByVal strYrs As String, ByVal strMnths As String, ByVal strDays As String, ByVal strCalcDays As String) As DataSet
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
