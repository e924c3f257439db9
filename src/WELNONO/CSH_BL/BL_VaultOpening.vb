Imports WELNONOFRW.FRW.TTXMLMessage

Namespace Global.WELNONO.CSH_BL
    Public Class BL_VaultOpening
        Public Property ScrXmlSchema As String
        Public Property ScrXmlCaption As String
        Private objDAL As New WELNONO.CSH_DAL.DAL_VaultOpening
        Private objXMLMsg As New clsXMLMessage

        ''' <summary>
        ''' Whether the vault of the message's branch and business date may be opened (tag "E") or
        ''' viewed (other tags): (0) "1" where it may, else "0" with the reason in (1) (E: already
        ''' opened that day; others: not opened that day).
        ''' </summary>
        Public Function FnchkStat(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Try
                Dim blnOpened As Boolean = objDAL.FnCsh_sSelStatView(strUniqueID, clsXMLMessage.GetTagValue(strXml, "evBrId"), clsXMLMessage.GetTagValue(strXml, "evBusnsDt"))(0) = "1"
                Dim strMsgID As String = ""
                If clsXMLMessage.GetTagValue(strXml, "evOprtnTag") = "E" Then
                    If blnOpened Then strMsgID = "VLT003"
                ElseIf Not blnOpened Then
                    strMsgID = "VLT004"
                End If
                If strMsgID = "" Then Return New String() {"1", "", ""}
                Return New String() {"0", objXMLMsg.FuncAppendMessage("", strMsgID, "VALIDATION", New WELNONOFRW.FRW.TTDeveloper.StrManip().FNReadResource(strMsgID, clsXMLMessage.GetTagValue(strXml, "evUsrBrwLang"), "MSG")), ""}
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
