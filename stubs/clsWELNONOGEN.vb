' Stand-in for the bank's general module (WELNONO.WELNONOGEN.clsWELNONOGEN): reads and changes the
' entity variables that clsXMLMessage.FuncGetXMLString fills, whatever the case of their names.
Namespace WELNONO.WELNONOGEN
    Public Class clsWELNONOGEN

        Public Function FnRtnEntColValue(ByVal Coln() As Collection, ByVal strName As String) As String
            If Coln Is Nothing OrElse Not Coln(0).Contains(strName) Then Return ""
            Return Coln(0)(strName)(1)
        End Function

        Public Function FnChngEntColValues(ByVal Coln() As Collection, ByVal strName As String, ByVal strValue As String) As String
            If Coln(0).Contains(strName) Then
                Coln(0)(strName)(1) = strValue
            Else
                Coln(0).Add(New String() {strName, strValue}, strName)
            End If
            Return "-1"
        End Function
    End Class
End Namespace
