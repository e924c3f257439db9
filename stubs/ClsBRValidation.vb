' Stand-in for the bank's business-rule validation module (WELNONO.BRValidation.ClsBRValidation): on
' the customer cash menus (HM4, HM5 and their ABB forms) an operation may not touch a closed account,
' and a cash-out operation (DrCr "D") may not take more than the account's balance. It reads the
' screen XML wrapped in BrDataSet, with BOXML as markup.
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO.BRValidation
    Public Class ClsBRValidation
        Private objDA As New DAComCon

        ''' <summary>(0) "-1" where the rules pass, else "0"; (1) always the screen's message list, with one message per broken rule.</summary>
        Public Function FnBrValidation(ByVal strMnuID As String, ByVal strXml As String, ByVal strOperation As String, ByVal strUniqueID As String, ByVal strLang As String, ByVal AllowOverride As Boolean, ByVal strCaption As String, ByVal strParam1 As String, ByVal strParam2 As String, ByVal strParam3 As String, ByVal strParam4 As String) As String()
            Try
                Dim objDoc As New XmlDocument
                objDoc.LoadXml(strXml)
                Dim objErr As XmlNode = objDoc.SelectSingleNode("//SCREEN/ERRMSG")
                Dim strErrMsg As String = If(objErr Is Nothing OrElse Not objErr.HasChildNodes, "", objErr.OuterXml)
                Dim strStatus As String = "-1"
                Dim objMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage, objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
                If {"HM4", "HM5", "HM4_ABB", "HM5_ABB"}.Contains(strMnuID) Then
                    For Each objRow As XmlElement In objDoc.SelectNodes("//BOXML//ITEMDET")
                        Dim ds As DataSet = objDA.FuncExecuteDataSet(strUniqueID, "SELECT a.Status, a.Balance, o.DrCr FROM SAM_tAcct a LEFT JOIN SAM_tOprtn o ON o.OprID = @p3 WHERE a.BrID = @p0 AND a.PrdID = @p1 AND a.AcctID = @p2",
                            objRow.GetAttribute("BrID"), objRow.GetAttribute("PrdID"), objRow.GetAttribute("AcctID"), objRow.GetAttribute("OprID"))
                        If ds.Tables(0).Rows.Count = 0 Then Continue For
                        Dim dr As DataRow = ds.Tables(0).Rows(0)
                        For Each arrRule As String() In {New String() {"ILP003", CStr(CStr(dr("Status")) = "C")}, New String() {"ILP004", CStr(dr("DrCr").ToString() = "D" AndAlso Val(objRow.GetAttribute("TxnAmount")) > Val(dr("Balance").ToString()))}}
                            If arrRule(1) <> "True" Then Continue For
                            strStatus = "0"
                            strErrMsg = objMsg.FuncAppendMessage(strErrMsg, arrRule(0), "BRExceptions", WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(objRow.GetAttribute("AcctID"), objTdll.FNReadResource(arrRule(0), strLang, "MSG")))
                        Next
                    Next
                End If
                Return New String() {strStatus, strErrMsg, ""}
            Catch ex As Exception
                Throw
            End Try
        End Function
    End Class
End Namespace
