Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Namespace Global.WELNONO.Cashier_OM
    ''' <summary>
    ''' The cashier master's checks on the screen message. Each returns (0) "-1" with the message as
    ''' given, or "0" with the refusal as a message block.
    ''' </summary>
    Public Class BL_CashierEntity
        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String
        Private objDA As New DAComCon
        Private objxml As New clsXMLMessage
        Private objtll As New StrManip

        ''' <summary>A new cashier (NC, GC, N) must not exist yet (V601); one to modify (M, MC) must exist (P019).</summary>
        Public Function FnKeyvaldtn(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim Coln() As Collection = Nothing
                Dim dr As DataRow = FnRow(strXml, Coln)
                Dim strMode As String = New WELNONOGEN.clsWELNONOGEN().FnRtnEntColValue(Coln, "evOprtnTag")
                Dim blnExists As Boolean = objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM CSH_tCashierEntity WHERE BrID = @p0 AND CashierID = @p1 AND CyID = @p2", dr("BrID"), dr("CashierID"), dr("CyID")) <> "0"
                If blnExists And (strMode = "NC" Or strMode = "GC" Or strMode = "N") Then Return FnRefuse("V601", Coln)
                If Not blnExists And (strMode = "M" Or strMode = "MC") Then Return FnRefuse("P019", Coln)
                Return New String() {"-1", strXml, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The account must be an active account of the branch and product (V602).</summary>
        Public Function FnAccvald(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim Coln() As Collection = Nothing
                Dim dr As DataRow = FnRow(strXml, Coln)
                If objDA.FuncExecuteScalar(strUniqueID, "SELECT COUNT(*) FROM SAM_tAcct WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND Status = 'A'", dr("BrID"), dr("PrdID"), dr("AcctID")) = "0" Then Return FnRefuse("V602", Coln)
                Return New String() {"-1", strXml, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        Private Function FnRow(ByVal strXml As String, ByRef Coln() As Collection) As DataRow
            Dim ds As DataSet = Nothing
            objxml.FuncGetXMLString(strXml, Coln, ds, "", ScrXmlSchema)
            Return ds.Tables("CSH_tCashierEntity").Rows(0)
        End Function

        Private Function FnRefuse(ByVal strMsgID As String, ByVal Coln() As Collection) As String()
            Dim strLang As String = New WELNONOGEN.clsWELNONOGEN().FnRtnEntColValue(Coln, "evUsrBrwLang")
            Return New String() {"0", objxml.FuncAppendMessage("", strMsgID, "Validation", objtll.FNReadResource(strMsgID, strLang, "MSG")), ""}
        End Function
    End Class
End Namespace
