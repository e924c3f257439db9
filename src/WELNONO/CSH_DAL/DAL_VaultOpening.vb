Imports WELNONOFRW.FRW.TTXMLMessage

Namespace Global.WELNONO.CSH_DAL
    Public Class DAL_VaultOpening
        Inherits WELNONO.CASHIERS.DAL.DAL_CSHDenom
        Private objXMLMsg As New clsXMLMessage

        ''' <summary>(0) "1" and (1) the XML of the vault row of the branch and day; (0) "0" where there is none.</summary>
        Public Function FnCsh_sSelStatView(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String()
            Try
                Dim dsStat As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT * FROM CSH_tVaultDetls WHERE BrID = @p0 AND BusnsDt = @p1", strBrID, strBusnDt)
                If dsStat.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
                Return New String() {"1", objTDll.FnDSToXML(dsStat), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>(0) "1" and (1) the XML of one status history row by its key; (0) "-1" where there is none.</summary>
        Public Function FnCsh_sSelStatHis(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Try
                Dim dsStat As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT PKID, BrID AS BrId, BusnsDt, Status, Approve, Reject, SendToEdit, CrtdBy, CrtdDt, LstModBy, LstModDt, LstApprvdBy, LstApprvdDt FROM CSH_tVaultStatHis WHERE PKID = @p0", strPKID)
                If dsStat.Tables(0).Rows.Count = 0 Then Return New String() {"-1", "", ""}
                Return New String() {"1", objTDll.FnDSToXML(dsStat), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Writes the vault row of the day from the screen message (its entity variables and CSH_tVaultDetls) and its history row.</summary>
        Public Function FNCSH_sStatus_INS(ByVal strUniqueID As String, ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
            Try
                Dim strBrID As String = FnTag(strXml, "evBrId")
                Dim strBusnDt As String = FnTag(strXml, "evBusnsDt")
                Dim strMsgID As String = If(FnTag(strXml, "APPROVE") = "Y", "VLT001", "VLT002")
                objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO CSH_tVaultDetls (BrID, BusnsDt, Status, Approve, Reject, SendToEdit, CrtdBy, CrtdDt, LstApprvdBy, LstApprvdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                    strBrID, strBusnDt, FnTag(strXml, "Status"), FnTag(strXml, "APPROVE"), FnTag(strXml, "REJECT"), FnTag(strXml, "SENDTOEDIT"), FnTag(strXml, "CRTDBY"), FnTag(strXml, "CRTDDT"), FnTag(strXml, "LSTAPPRVDBY"), FnTag(strXml, "LSTAPPRVDDT"))
                FnInsVaultHis(strUniqueID, strBrID, strBusnDt)
                ' An opening that waits for a checker goes into the framework's unauthorised queue under the screen's key.
                If strMsgID = "VLT002" Then objDA.FuncExecuteNonQuery(strUniqueID, "INSERT INTO FRW_tUnAuth (MnuID, KeyVal, BrID, ScrXml, CrtdBy, CrtdDt) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                    FnTag(strXml, "evMnuId"), strBrID & "|" & strBusnDt, strBrID, strXml, FnTag(strXml, "CRTDBY"), FnTag(strXml, "CRTDDT"))
                Return New String() {"-1", objXMLMsg.FuncAppendMessage("", strMsgID, "PROCESS", objTDll.FNReadResource(strMsgID, FnTag(strXml, "evUsrBrwLang"), "MSG")), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>Updates the vault row of the screen's branch and day from the screen DataSet's XML and keeps the change in the history; V017 where there is no row.</summary>
        Public Function Fn_CSH_tVaultDetls_UPD(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strXml As String, Optional ByVal AllowOverride As Boolean = True) As String()
            Try
                Dim strBrID As String = FnTag(strXml, "BrId")
                Dim strBusnDt As String = FnTag(strXml, "BusnsDt")
                If objDA.FuncExecuteNonQuery(strUniqueID, "UPDATE CSH_tVaultDetls SET Status = @p2, Approve = @p3, Reject = @p4, SendToEdit = @p5, LstModBy = @p6, LstModDt = @p7, LstApprvdBy = @p8, LstApprvdDt = @p9 WHERE BrID = @p0 AND BusnsDt = @p1",
                        strBrID, strBusnDt, FnTag(strXml, "Status"), FnTag(strXml, "APPROVE"), FnTag(strXml, "REJECT"), FnTag(strXml, "SENDTOEDIT"), FnTag(strXml, "LSTMODBY"), FnTag(strXml, "LSTMODDT"), FnTag(strXml, "LSTAPPRVDBY"), FnTag(strXml, "LSTAPPRVDDT")) = 0 Then
                    Return New String() {"0", objXMLMsg.FuncAppendMessage("", "V017", "VALIDATION", objTDll.FNReadResource("V017", "en-US", "MSG")), ""}
                End If
                FnInsVaultHis(strUniqueID, strBrID, strBusnDt)
                Return New String() {"-1", objXMLMsg.FuncAppendMessage("", "VLT005", "PROCESS", objTDll.FNReadResource("VLT005", "en-US", "MSG")), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>The text of the first element of that name in the XML; Nothing where it is missing or empty.</summary>
        Private Function FnTag(ByVal strXml As String, ByVal strTag As String) As String
            Dim strValue As String = clsXMLMessage.GetTagValue(strXml, strTag)
            If strValue = "" Then Return Nothing
            Return strValue
        End Function
    End Class
End Namespace
