' Saves a cash instrument-ledger operation inside one database transaction and returns a string
' array whose element 0 is "-1" on success or "0" on failure and whose element 1 is the screen XML
' rebuilt from dsCsh with messages appended. FnConfirm picks the handler from strOperation, and
' FnInsertTransDet handles the NC, GC and ZC saves. That method splits the business XML into one
' chunk per item and runs business validation, an approval check, branch validation and a ledger
' posting for each chunk, stopping at the first failure. After the loop it records the
' unauthorised transaction, vault history, denominations and cash details as the menu and approval
' state require, then commits or rolls back. The work is carried by class fields such as dsCsh,
' strMnuId, StrErrMsg, strInsGrp and strUniqueID, so these must be loaded before the call.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.EventArgs
Imports System.Object
Imports System.Collections.CollectionBase
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDraft


Partial Public Class OM_CSHInstLdgr_can

#Region "Variable Declaration"
    'Operation DataSet for Approve And Reject'

#End Region
#Region "Insert Function"
    '''' Insert Function
    Private Function FnConfirm(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strResult() As String
            Dim strApprov() As String
            ReDim strResult(2)
            ReDim strApprov(2)
            ' The connection string is read before dispatch because each handler opens its
            ' transaction connection from strConn.
            strConn = objBConfg.GetCnStr
            strApprov(0) = "-1"
            If strApprov(0) <> "0" Then
                ' Dispatch is by strOperation alone: NC, GC and ZC insert, MC updates, A approves
                ' and R rejects. Any other code leaves strResult as three empty elements.
                If strOperation = "NC" Or strOperation = "GC" Or strOperation = "ZC" Then
                    strResult = FnInsertTransDet(XMLStr, AllowOverride)
                ElseIf strOperation = "MC" Then
                    strResult = FnUpdateTransDet(XMLStr, AllowOverride)
                ElseIf strOperation = "A" Then
                    strResult = FnApproveTransDet(XMLStr, AllowOverride)
                ElseIf strOperation = "R" Then
                    strResult = FnRejectTransDet(XMLStr, AllowOverride)
                End If
            Else
                strResult(0) = "0"
                strResult(1) = XMLStr
            End If
            Return strResult
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the same two-part result as FnConfirm. It takes one of two paths: with no business
    ''' XML it only records denominations, and otherwise it posts every item chunk in a single
    ''' transaction.
    ''' </summary>
    Private Function FnInsertTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()

        '***********************************STRING DECLARATION AND OBJECT INITIALISATION******************************************************

        Try

            Dim strResult() As String
            Dim strApprov() As String
            Dim strChkComVaultAmt As String
            strChkComVaultAmt = "N"
            ReDim strResult(2)
            ReDim strApprov(2)
            Dim dsValidation As DataSet
            Dim dsTemp As New DataSet
            strInsGrp = ""
            Dim strInsGroup() As String
            ReDim strInsGroup(4)
            '*****************************************************TRANSACTION BEGIN******************************************************

            If strBsnsXML = "" Then
                ' When there is no business XML, the transaction only covers the denomination
                ' insert below.
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadUnCommitted)
                strTxnFlg = "Y"

                'For inserting the denomination details'

                If dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") <> "" Then
                    strResult = objDenom.FnInsDenomDet(strUniqueID, dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml"), strInsGrp, "CSH", strUserID, strLogDt, strOprBrID, strBusnDt)
                    ' On "-1" the denominations are committed and the result carries P020. On any
                    ' other result the method falls through to the final Return with the
                    ' denomination call's result.
                    If strResult(0) = "-1" Then  '-- 5
                        objTxn.FuncCommitTransaction(strUniqueID)
                        If strChkComVaultAmt = "N" Then
                            strLang = "en-US"
                            ' The language is fixed to en-US on this path before the P020 text is
                            ' read.
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P020", "Process", objTdll.FNReadResource("P020", strLang, "MSG"), "")

                            strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                            Return strResult

                        Else
                            StrErrMsg = "<ERRMSG></ERRMSG>"
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                        End If
                    End If
                End If


            End If

            'To fetch the Pending transaction details and the Do the Instrument Ledger'

            If strBsnsXML <> "" Then
                If strBsnsXML <> "" Then

                    ' '**************************************************************TRANSACTION BEGIN*****************************************************

                    objTxn.FuncCreateConnection(strUniqueID, strConn)
                    objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadUnCommitted)
                    strTxnFlg = "Y"


                    ' '**************************************************************LOOP CONTROL*****************************************************
                    strBsnsXML = Replace(strBsnsXML, vbLf, "")
                    ' Line feeds are removed first so that consecutive items are separated by
                    ' exactly "/>" followed by a tab. Each such boundary closes one NewDataSet and
                    ' opens another. For example, "<NewDataSet><ITEMDET a/>\t<ITEMDET
                    ' b/></NewDataSet>" becomes two chunks after the split on "|", each a complete
                    ' document.
                    strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>" & "|" & "<NewDataSet>" & vbTab & "<ITEMDET")
                    strOprtnXML = strBsnsXML.Split("|")
                    Dim ds, dsMulti, dsb As DataSet
                    Dim strOperationID As String
                    For inti = 0 To strOprtnXML.Length - 1
                        '******************************************************************'''Validation parameter'''

                        dsHdrDet = New DataSet
                        ' Every row of the chunk is stamped with the cashier ID from the header
                        ' before being written back in attribute format.
                        dsMulti = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                        If dsMulti.Tables.Count > 0 Then
                            If dsMulti.Tables(0).Rows.Count > 0 Then
                                For intl = 0 To dsMulti.Tables(0).Rows.Count - 1
                                    dsMulti.Tables(0).Rows(intl).Item("CshrID") = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
                                Next
                            End If
                        End If
                        strOprtnXML(inti) = objTdll.FnXMLInAttrFrmt(dsMulti)

                        ' BOXML carries the current chunk so that the header XML built later in
                        ' this pass includes it.
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strOprtnXML(inti)
                        ds = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                        If ds.Tables.Count <> 0 Then
                            If ds.Tables(0).Rows.Count <> 0 Then
                                ' The header takes the OprID of the chunk's first row.
                                ' strOperationID keeps the value from the last chunk processed,
                                ' and the unauthorised-transaction insert after the loop uses it.
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = ds.Tables(0).Rows(0).Item("OprID")
                                strOperationID = ds.Tables(0).Rows(0).Item("OprID")
                            End If
                        End If
                        ''*************************************CHEQUE DEPOSIT WITH PARTIAL ENTRIES'AFTER THE PASSING TRANSACTION	
                        If strMnuId = "HM7" Then

                            ' For HM7, strChkComVaultAmt becomes "Y" when the TxnAmount in TotalXML
                            ' equals the amount returned by this check.
                            strResult = objDalTxn.Fn_CSH_sChkCshAcctAmt(strUniqueID, strBrID, strPrdID, strCshrID)
                            ' The amounts are compared only when the check returns "0". So "Y"
                            ' means the TxnAmount in TotalXML is also zero: for example, "0.00"
                            ' gives CDbl 0 = 0, which sets "Y".
                            If strResult(1) = "0" Then
                                Dim strTotAmt, strCshTotAmt As String
                                strCshTotAmt = dsCsh.Tables("TBLCONTROL").Rows(0).Item("TotalXML")
                                ' TotalXML holds bare row elements, so it is wrapped in a
                                ' NewDataSet root before parsing, and only the first row's
                                ' TxnAmount is read.
                                strCshTotAmt = "<NewDataSet>" & strCshTotAmt & "</NewDataSet>"
                                dsb = objTdll.FnXMLToDS(strCshTotAmt, "")
                                strTotAmt = dsb.Tables(0).Rows(0).Item("TxnAmount")
                                strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID")
                                strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID")
                                strCshrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
                                If CDbl(strTotAmt) = CDbl(strResult(1)) Then
                                    strChkComVaultAmt = "Y"
                                End If
                            End If
                        End If

                        ''************************************AFTER THIS WILL PROCEED TO IL ENTRIES AND Unauth Entries'******************************************

                        '******************************************************************'''Approval validation parameter'''
                        strApprov = objApprval.FnChkApprvTXN(strUniqueID, FnRtnXMLForApprvl(ds.Tables(0).Rows(0).Item("OprID")))
                        ' strAppTag is reset for every chunk, so the steps after the loop use the
                        ' value from the last chunk that reached this check.
                        If strApprov(0) = "0" Then
                            strAppTag = "Y"
                        Else
                            strAppTag = "N"
                        End If

                        ' Once a chunk has posted, strInsGrp holds its instruction group, and
                        ' later chunks keep that ID in the header instead of being reset to 0.
                        If strIsIDH <> "Y" And strInsGrp = "" Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 0
                        End If
                        strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                        ' Business validation runs on the single chunk, not on the whole business
                        ' XML. Throughout this method "-1" marks success and "0" marks failure.
                        strResult = objDALCom.Fn_SAM_sBusnsValdn(strUniqueID, strOprtnXML(inti), strMnuId, strOprBrID)
                        If strResult(0) = "-1" Then
                            If (strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB") Then
                                ' For these menus the grid, operation and pending fields are
                                ' blanked in a copy, so dsCsh keeps them. The reduced strXML is
                                ' what branch validation and the ledger posting receive.
                                dsTemp = dsCsh.Copy()
                                dsTemp.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = ""
                                dsTemp.Tables("TBLCONTROL").Rows(0).Item("OprtnDetl") = ""
                                dsTemp.Tables("TBLCONTROL").Rows(0).Item("PendingApp") = ""
                                strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsTemp, StrErrMsg)
                            End If


                            ' Embedded XML arrives escaped inside the field values and is
                            ' unescaped before branch validation. The double-escaped forms are
                            ' handled as well, so "&amp;lt;" also becomes "<". Other "&amp;"
                            ' sequences stay escaped.
                            strBrXML = "<BrDataSet>" + strXML + "</BrDataSet>"
                            strBrXML = strBrXML.Replace("&lt;", "<")
                            strBrXML = strBrXML.Replace("&gt;", ">")
                            strBrXML = strBrXML.Replace("&amp;gt;", ">")
                            strBrXML = strBrXML.Replace("&amp;lt;", "<")
                            strResult = objBrVald.FnBrValidation(strMnuId, strBrXML, strOperation, strUniqueID, strLang, AllowOverride, ScrXmlCaption, "", "", "", "")
                            ' StrErrMsg takes the branch validation messages whether or not
                            ' validation passed.
                            StrErrMsg = strResult(1)
                            '****************************************************************
                            If strResult(0) = "-1" Then
                                InstLdgr.ScrXmlCaption = _ScrXmlCaption
                                ' And binds tighter than Or, so this reads HM6 Or (HM7 And
                                ' strChkComVaultAmt = "N"). HM6 always posts to the vault ledger, while
                                ' HM7 posts only when the vault amount check above did not set
                                ' strChkComVaultAmt to "Y".
                                If strMnuId = "HM6" Or strMnuId = "HM7" And strChkComVaultAmt = "N" Then
                                    ' The last argument grows with the chunk index. With three
                                    ' chunks it is 3, 4 and 5.
                                    strInsGroup = InstLdgr.FnInsertInstLdgrEntry(strUniqueID, strXML, "VAULT", "", AllowOverride, strOprtnXML.Length + inti)
                                ElseIf strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                    strInsGroup = InstLdgr.FnInsertInstLdgrEntry(strUniqueID, strXML, "CSH", "CSH", AllowOverride, strOprtnXML.Length + inti)
                                End If
                                ' If the menu matches neither posting branch, which includes HM7
                                ' with strChkComVaultAmt "Y", strInsGroup keeps its empty
                                ' elements. The chunk then counts as failed and the loop stops.
                                If strInsGroup(0) = "-1" Then
                                    StrErrMsg = strInsGroup(4)

                                    'Instruction group for configured Accounts
                                    strInsGrp = strInsGroup(1)
                                    ' On success element 1 is the instruction group ID and element
                                    ' 4 is the message XML. On failure element 1 carries the
                                    ' message instead.
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = strInsGroup(1)
                                    strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                                    strResult(0) = "-1"

                                Else
                                    strResult(0) = "0"
                                    StrErrMsg = strInsGroup(1)

                                End If
                                ' A GC save deletes its draft only after a successful posting. A
                                ' failed delete turns the result to "0" and selects P027.
                                If strOperation = "GC" And strResult(0) = "-1" Then
                                    objDraft.FnInitComp()
                                    strResult = objDraft.FnDeleteDraft(strUniqueID, strPKID)
                                    If strResult(0) = "0" Then
                                        strMsgID = "P027"
                                    End If
                                End If
                            End If

                        Else
                            ' A failed business validation returns rows with ERRORNO, CTRL and
                            ' VALUE. Each row becomes one VALIDATION message.
                            dsValidation = objTdll.FnXMLToDS(strResult(1), "")
                            Dim strErrDesc As String
                            For intj = 0 To dsValidation.Tables(0).Rows.Count - 1
                                strErrDesc = objXMLMsg.FnGetMsg(dsValidation.Tables(0).Rows(intj).Item("ERRORNO"), strLang, dsValidation.Tables(0).Rows(intj).Item("CTRL"), "CSH_tInstLdgrHdr", ScrXmlCaption)
                                strErrDesc = strErrDesc + " " + dsValidation.Tables(0).Rows(intj).Item("VALUE")
                                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsValidation.Tables(0).Rows(intj).Item("ERRORNO"), "VALIDATION", strErrDesc, "")
                            Next
                            strResult(0) = "0"
                            strResult(1) = StrErrMsg
                        End If
                        ' The first chunk that fails stops the loop, so its failure is kept.
                        If strResult(0) <> "-1" Then Exit For
                    Next
                    'To check the Cheque deposit with and without partial entries'
                    If strChkComVaultAmt = "Y" And strMnuId = "HM7" Then
                        ' This overrides the failure set when HM7 skipped the ledger posting, and
                        ' it marks the transaction as needing no unauthorised entry.
                        strResult(0) = "-1"
                        strAppTag = "Y"
                    End If
                    If strAppTag = "N" And strResult(0) = "-1" Then
                        ' The transaction goes to the unauthorised queue only when approval is
                        ' needed and every chunk succeeded. The last chunk's OprID identifies it.
                        strResult = objApprval.FnInsertUnauthTxn(strUniqueID, FnRtnXMLForApprvl(strOperationID))
                    End If
                    '************************************************STATUS FLAG CHANGES FOR CHEQUE DEPOSIT WITH PARTIAL ENTRIES***********************

                    If strResult(0) = "-1" And strMnuId = "HM7" And strAppTag = "Y" Then
                        ' The status update receives strBsnsXML in the rewritten form from the
                        ' split step, with "|" between the chunks.
                        strResult = objDalTxn.Fn_CSH_sUpdCshDetlStatus(strUniqueID, strBsnsXML)
                    End If

                    '************************************************VAULT PROCESS*********************************************************************'

                    ' '************************VAULT PROCESS (authorisation independent Dr/Cr Process)*****************************
                    If strAppTag = "Y" And strResult(0) = "-1" And strChkComVaultAmt = "N" Then
                        strResult(0) = "-1"
                        strResult = objDalTxn.Fn_CSH_sInstLdgr_His(strUniqueID, strOprBrID, strInsGrp, strBusnDt)
                        If strResult(0) = "0" Then
                            strMsgID = "P028"
                        End If

                    End If
                    '                '************************************************EXTERNAL DENOMINATION DETAILS***************************************************
                    If strResult(0) = "-1" Then  '-- 10
                        '************************************************EXTERNAL DENOMINATION DETAILS***************************************************
                        If dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") <> "" Then
                            ' Denominations are stored against the instruction group collected
                            ' during the loop. Any earlier failure forces the result to "0" and
                            ' skips this step.
                            strResult = objDenom.FnInsDenomDet(strUniqueID, dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml"), strInsGrp, "CSH", strUserID, strLogDt, strOprBrID, strBusnDt)
                            If strResult(0) = "0" Then
                                strMsgID = "P030"
                            End If
                        End If
                    Else
                        strResult(0) = "0"
                    End If
                    '                '***********************************************END OF THE DENOMINATION DETAILS*************************************************
                    '                '* Cash Status update for authorized Yes case and more denomination amount than requested amount'
                    If strAppTag = "Y" And strResult(0) = "-1" And dsCsh.Tables("TBLCONTROL").Rows(0).Item("IsDenmReq") = "Y" And (strMnuId = "HM6" Or strMnuId = "HM7") Then
                        ' Vault denominations are added only for HM6 and HM7 saves that are
                        ' authorised and flagged IsDenmReq "Y". A failure selects P030.
                        strResult = objDenom.FnInsVaultDenomDet(strUniqueID, FnBuildVaultDenomDetl, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID"), "VLT", strUserID, strLogDt, strOprBrID, strBusnDt)
                        If strResult(0) = "0" Then
                            strMsgID = "P030"
                        End If
                    End If

                    If (strMnuId = "HM6") And strResult(0) = "-1" And strAppTag = "Y" Then
                        ' Cash details are inserted only for HM6, from the same rewritten business
                        ' XML.
                        strResult = objDalTxn.Fn_CSH_sInsCshDetl(strUniqueID, strBsnsXML, strLogDt, strBusnDt)
                    End If
                    If strAppTag = "Y" And strResult(0) = "-1" Then
                        strMsgs = ""
                        ' Element 2 comes from the last posting. Comparing it with Nothing also
                        ' treats an empty string as absent, so no number message is added.
                        If strInsGroup(2) <> "0" And strInsGroup(2) <> Nothing Then
                            If strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                strMsgs = "ABB. No :" + strInsGroup(2).ToString()
                            Else
                                strMsgs = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strInsGroup(2).ToString(), objTdll.FNReadResource("P042", strLang, "MSG"))
                            End If
                        End If
                        ' P020 reports an authorised save, and P006 reports a save left pending
                        ' approval.
                        strMsgID = "P020"
                    ElseIf strResult(0) = "-1" Then
                        strMsgID = "P006"
                    End If

                End If

                If strResult(0) = "-1" Then
                    objTxn.FuncCommitTransaction(strUniqueID)
                    If strChkComVaultAmt = "N" Then
                        ' The committed instruction group is written back so that the returned
                        ' screen XML shows it, followed by the P023 message carrying the group ID.
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = strInsGrp

                        Dim strInsGrpMsg As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strInsGrp, objTdll.FNReadResource("P023", strLang, "MSG"))

                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P023", "Process", strInsGrpMsg, "")

                        If strMsgs <> "" Then
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P042", "Process", strMsgs, "")
                        End If
                    Else
                        ' For a closing of an empty till, earlier messages are discarded and
                        ' only strMsgID is shown.
                        StrErrMsg = "<ERRMSG></ERRMSG>"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                    End If
                Else
                    objTxn.FuncRollbackTransaction(strUniqueID)
                    ' On rollback an InsGrpID of 0 is replaced with 1 in the returned header.
                    If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 0 Then
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 1
                    End If
                    ' If no step supplied a message, the generic E001 is used. If only strMsgID
                    ' was set, its text is added along with any number message. Messages already
                    ' present in StrErrMsg are left unchanged.
                    If strMsgID = "" And StrErrMsg = "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "E001", "Process", objTdll.FNReadResource("E001", strLang, "MSG"), "")
                    ElseIf strMsgID <> "" And StrErrMsg = "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                        If strMsgs <> "" Then
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P042", "Process", strMsgs, "")
                        End If

                    End If
                End If

                ' The returned XML is rebuilt from dsCsh, so it reflects every header change made
                ' above.
                strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                Return strResult

            End If
            ' Reached only when there was no business XML, and it returns the result of the
            ' denomination step.
            Return strResult

        Catch
            ' The rollback runs only if a transaction was begun, as recorded in strTxnFlg. The
            ' exception is then rethrown unchanged.
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            ' The connection is closed on every exit, including the early Return statements above.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
#End Region
End Class
