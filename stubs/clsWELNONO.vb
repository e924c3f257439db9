' Stand-in for the bank's common data module (WELNONO.DAL_WELNONO.clsWELNONO): the record status of
' a screen's record and the lists that a screen asks for by purpose (the SQL of each purpose is a row
' of FRW_tListItem, its values bound as @p0, @p1 … in the order given).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO.DAL_WELNONO
    Partial Public Class clsWELNONO
        Private objDA As New DAComCon
        Private objGen As New WELNONOGEN.clsWELNONOGEN

        ''' <summary>
        ''' Sets EVRECSTATUS to "U" where an entry of the menu and key waits in the unauthorised
        ''' queue, else to "A".
        ''' </summary>
        Public Sub FnReturnRecStatusEnt(ByVal strUniqueID As String, ByVal strLang As String, ByVal strMnuID As String, ByVal strKeyVal As String, ByVal Coln() As Collection, ByVal strMode As String, ByVal strBrID As String, ByVal strFlag1 As String, ByVal strFlag2 As String)
            Try
                Dim strCount As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM FRW_tUnAuth WHERE MnuID = @p0 AND KeyVal = @p1 AND Status = 'U'", strMnuID, strKeyVal)
                objGen.FnChngEntColValues(Coln, "EVRECSTATUS", If(strCount = "0", "A", "U"))
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>Nothing to prepare: every call runs on the key's open connection.</summary>
        Public Sub FuncInitComp()
        End Sub

        ''' <summary>The rows of the list that the purpose names, in a table "Table".</summary>
        Public Function FnRtnListItem(ByVal strUniqueID As String, ByVal strPurpose As String, ByVal colValues As Collection, ByVal colParams As Collection) As DataSet
            Try
                Dim strSql As String = objDA.FuncExecuteScalar(strUniqueID, "SELECT SqlText FROM FRW_tListItem WHERE Purpose = @p0", strPurpose)
                Dim lstValues As New List(Of Object)
                If colValues IsNot Nothing Then
                    For Each objValue As Object In colValues
                        lstValues.Add(objValue)
                    Next
                End If
                If strSql Is Nothing Then Return New DataSet
                Return objDA.FuncExecuteDataSet(strUniqueID, strSql, lstValues.ToArray())
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
