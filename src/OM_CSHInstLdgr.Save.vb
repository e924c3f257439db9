' Saves cashier and vault ledger transactions for this partial class, either as new entries or as
' modifications, inside one database transaction keyed by strUniqueID. FnConfirm picks the path
' from strOperation. The insert and update paths split the business XML into one fragment per
' ITEMDET operation, validate each fragment and post it, and stop at the first failure. Then come
' denomination, approval and history steps. Everything commits or everything rolls back.
' Throughout, a status of "-1" in element 0 of a result array is what lets the next step run and
' leads to a commit, and any other value leads to a rollback. dsCsh, StrErrMsg, strInsGrp,
' strAppTag and strMsgID are class-level state that these steps read and overwrite in order.
Imports System.Xml
Imports WELNONO.CASHIERS.BL
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDraft
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTDenomination
Imports WELNONO.CASHIERS.DAL

Partial Public Class OM_CSHInstLdgr

    ''' <summary>
    ''' Sends the call to the save routine chosen by strOperation and returns that routine's result
    ''' array: element 0 is the status and element 1 is the serialized dataset with its messages.
    ''' </summary>
    Private Function FnConfirm(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ErrDesc(2) As String
            Dim strServerValue(2) As String
            ' strConn is loaded here, before dispatch, because the insert and update routines open
            ' their connection with it.
            strConn = objBConfg.GetCnStr
            strServerValue(0) = "-1"
            If strServerValue(0) <> "0" Then
                ' NC and GC insert, MC modifies, A approves and R rejects. Any other code returns
                ' ErrDesc as a fresh three-element array with no values set.
                If strOperation = "NC" Or strOperation = "GC" Then
                    ErrDesc = FnInsertTransDet(XMLStr, AllowOverride)
                ElseIf strOperation = "MC" Then
                    ErrDesc = FnUpdateTransDet(XMLStr, AllowOverride)
                ElseIf strOperation = "A" Then
                    ErrDesc = FnApproveTransDet(XMLStr, AllowOverride)
                ElseIf strOperation = "R" Then
                    ErrDesc = FnRejectTransDet(XMLStr, AllowOverride)
                End If
            Else
                ErrDesc(0) = "0"
                ErrDesc(1) = XMLStr
            End If
            Return ErrDesc
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Inserts every operation in strBsnsXML. Then it adds pending-approval, history, denomination
    ''' and cash-detail records as strMnuId and strAppTag decide, and commits or rolls back as one
    ''' unit. strInsGrp is cleared first, so the instrument group comes only from this call's
    ''' postings.
    ''' </summary>
    Private Function FnInsertTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()
        Dim strOprID As String
        Try
            Dim strCollValue(2) As String
            Dim strBrValue(2) As String
            Dim strCashPostValue(4) As String
            Dim strChkComVaultAmt As String = "N"
            Dim dsValdnErr As New DataSet
            Dim dsBrValDataSet As New DataSet
            strInsGrp = ""

            If strBsnsXML <> "" Then

                ' The connection and the ReadCommitted transaction are registered under
                ' strUniqueID, and every later data call passes that same key. strTxnFlg tells the
                ' Catch block that a rollback is needed.
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadCommitted)
                strTxnFlg = "Y"
                Dim dsTmp As DataSet

                strBsnsXML = Replace(strBsnsXML, vbLf, "")
                ' Each boundary between ITEMDET elements becomes a document boundary. For example,
                ' "<NewDataSet>\t<ITEMDET a/>\t<ITEMDET b/></NewDataSet>" becomes
                ' "<NewDataSet>\t<ITEMDET a/></NewDataSet>|<NewDataSet>\t<ITEMDET
                ' b/></NewDataSet>", and the split gives two well-formed fragments. Line feeds are
                ' removed first so that the tab pattern matches.
                strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>" & "|" & "<NewDataSet>" & vbTab & "<ITEMDET")
                strOprtnXML = strBsnsXML.Split(CType("|", Char))

                ' strBrValue is reassigned on every pass. The loop stops at the first operation
                ' that fails, so a failure reaches the checks after the loop.
                For inti = 0 To strOprtnXML.Length - 1         'For the Number of Operations selected 

                    dsHdrDet = New DataSet()

                    '**** For Binding SessionId to XML
                    dsTmp = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                    If dsTmp.Tables.Count > 0 Then
                        If dsTmp.Tables(0).Rows.Count > 0 Then
                            For intl = 0 To dsTmp.Tables(0).Rows.Count - 1
                                dsTmp.Tables(0).Rows(intl)("CshrID") = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CshrID")
                            Next intl
                        End If
                    End If
                    strOprtnXML(inti) = objTdll.FnXMLInAttrFrmt(dsTmp)

                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strOprtnXML(inti)

                    Dim dsOprIDDet As DataSet
                    ' When the fragment has rows, its first OprID is copied into the header and
                    ' kept in strOprID. After the loop, strOprID therefore holds the last
                    ' operation's ID, and that ID is what the pending-approval insert uses.
                    dsOprIDDet = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                    If dsOprIDDet.Tables.Count <> 0 Then
                        If dsOprIDDet.Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = dsOprIDDet.Tables(0).Rows(0).Item("OprID")
                            strOprID = dsOprIDDet.Tables(0).Rows(0).Item("OprID")
                        End If
                    End If
                    'Change for Cash Vault
                    If strMnuId = "HM7" Then
                        Dim dsChkAmtDt As DataSet
                        strBrValue = objDalTxn.Fn_CSH_sChkCshAcctAmt(strUniqueID, strBrID, strPrdID, strCshrID)
                        ' The account-amount check returns an amount in element 1. This branch is
                        ' entered only when that amount is "0", so the comparison below succeeds
                        ' only when the TxnAmount in TotalXML is also zero, for example "0.00".
                        If strBrValue(1) = "0" Then
                            Dim strXMLStr As String
                            Dim strTotAmt As String
                            ' TotalXML is stored without a root, so it is wrapped in NewDataSet to
                            ' make it parseable. Only the first row's TxnAmount is read.
                            strXMLStr = dsCsh.Tables("TBLCONTROL").Rows(0).Item("TotalXML")
                            strXMLStr = "<NewDataSet>" & strXMLStr & "</NewDataSet>"
                            dsChkAmtDt = objTdll.FnXMLToDS(strXMLStr, "")
                            strTotAmt = dsChkAmtDt.Tables(0).Rows(0)("TxnAmount")
                            strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID")
                            strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID")
                            strCshrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CshrID")
                            If CDbl(strTotAmt) = CDbl(strBrValue(1)) Then
                                strChkComVaultAmt = "Y"
                            End If
                        End If
                    End If

                    ' A result of "0" from the approval check sets strAppTag to "Y", which lets
                    ' the transaction post directly. "N" routes it to the pending-approval insert
                    ' after the loop. Each pass overwrites the tag, so the last operation decides.
                    strCollValue = objApprval.FnChkApprvTXN(strUniqueID, FnRtnXMLForApprvl(dsOprIDDet.Tables(0).Rows(0).Item("OprID")))
                    If strCollValue(0) = "0" Then
                        strAppTag = "Y"
                    Else
                        strAppTag = "N"
                    End If

                    ' The group ID is reset to 0 only until a posting has set strInsGrp. After
                    ' that, later passes keep the group of the first posting.
                    If strIsIDH <> "Y" And strInsGrp = "" Then
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 0
                    End If

                    strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                    ' Runs the data-layer business validation on this single fragment. "-1" passes
                    ' it on to the rule validation, and any other status carries error rows
                    ' (ERRORNO, CTRL, VALUE) in element 1.
                    strBrValue = objDALCom.Fn_SAM_sBusnsValdn(strUniqueID, strOprtnXML(inti), strMnuId, strOprBrID)

                    If strBrValue(0) = "-1" Then
                        ' For the cash menus, validation uses a copy of dsCsh with the grid,
                        ' detail and pending fields blanked, and dsCsh itself is left unchanged.
                        ' That reduced strXML is also what FnInsertInstLdgrEntry posts below.
                        If strMnuId = "HM4" Or strMnuId = "HM5" _
                        Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                            dsBrValDataSet = dsCsh.Copy()
                            dsBrValDataSet.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = ""
                            dsBrValDataSet.Tables("TBLCONTROL").Rows(0).Item("OprtnDetl") = ""
                            dsBrValDataSet.Tables("TBLCONTROL").Rows(0).Item("PendingApp") = ""
                            strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsBrValDataSet, StrErrMsg)
                        End If
                        ' Entities are unescaped so that XML nested in fields becomes real
                        ' markup for rule validation. Double-escaped "&amp;gt;" and "&amp;lt;"
                        ' are handled too.
                        strBrXML = "<BrDataSet>" & strXML & "</BrDataSet>"
                        strBrXML = strBrXML.Replace("&lt;", "<")
                        strBrXML = strBrXML.Replace("&gt;", ">")
                        strBrXML = strBrXML.Replace("&amp;gt;", ">")
                        strBrXML = strBrXML.Replace("&amp;lt;", "<")

                        strBrValue = objBrVald.FnBrValidation(strMnuId, strBrXML, strOperation, strUniqueID, strLang, AllowOverride, ScrXmlCaption, "", "", "", "")
                        ' StrErrMsg is replaced by the rule validation's message, which drops any
                        ' message from an earlier pass.
                        StrErrMsg = strBrValue(1)
                        If strBrValue(0) = "-1" Then
                            InstLdgr.ScrXmlCaption = _ScrXmlCaption
                            ' HM6, and HM7 when the vault amount did not match, post as VAULT. The
                            ' cash menus post as CSH. Any other menu, or HM7 with a match, posts
                            ' nothing and leaves strCashPostValue from the previous pass or unset.
                            ' The else branch then fails the pass, and only the override below can
                            ' restore success. The last argument grows with the pass; with three
                            ' operations the passes send 3, 4 and 5.
                            If strMnuId = "HM6" Or (strMnuId = "HM7" And strChkComVaultAmt = "N") Then
                                strCashPostValue = InstLdgr.FnInsertInstLdgrEntry(strUniqueID, strXML, "VAULT", "", AllowOverride, strOprtnXML.Length + inti)
                            ElseIf strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                strCashPostValue = InstLdgr.FnInsertInstLdgrEntry(strUniqueID, strXML, "CSH", "CSH", AllowOverride, strOprtnXML.Length + inti)
                            End If
                            ' A successful posting returns the instrument group in element 1, a
                            ' message in element 4 and an optional number in element 2. The group
                            ' is written into dsCsh and strXML is rebuilt, so later passes post
                            ' into the same group.
                            If strCashPostValue(0) = "-1" Then
                                StrErrMsg = strCashPostValue(4)
                                strInsGrp = strCashPostValue(1)
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = strCashPostValue(1)
                                strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                                strBrValue(0) = "-1"
                            Else
                                strBrValue(0) = "0"
                                StrErrMsg = strCashPostValue(1)
                            End If

                            ' A GC save starts from a draft, so the draft keyed by strPKID is
                            ' deleted inside the same transaction. A failed delete sets P027 and
                            ' rolls everything back.
                            If strOperation = "GC" And strBrValue(0) = "-1" Then
                                objDraft.FnInitComp()
                                strBrValue = objDraft.FnDeleteDraft(strUniqueID, strPKID)
                                If strBrValue(0) = "0" Then
                                    strMsgID = "P027"
                                End If
                            End If
                        End If
                    Else
                        Dim strMsg As String
                        ' Each validation error row becomes a localized message with its VALUE
                        ' appended. The pass is then marked failed, with the combined messages in
                        ' element 1.
                        dsValdnErr = objTdll.FnXMLToDS(strBrValue(1), "")
                        For intj = 0 To dsValdnErr.Tables(0).Rows.Count - 1
                            strMsg = objXMLMsg.FnGetMsg(dsValdnErr.Tables(0).Rows(intj)("ERRORNO"), strLang, dsValdnErr.Tables(0).Rows(intj)("CTRL"), "CSH_tInstLdgrHdr", ScrXmlCaption)
                            strMsg = strMsg + " " + dsValdnErr.Tables(0).Rows(intj)("VALUE")
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsValdnErr.Tables(0).Rows(intj)("ERRORNO"), "VALIDATION", strMsg, "")
                        Next
                        strBrValue(0) = "0"
                        strBrValue(1) = StrErrMsg
                    End If
                    If strBrValue(0) <> "-1" Then Exit For
                Next

                ' A matched vault amount forces success and direct posting even when the loop
                ' ended with a failure status. That failure is exactly the result of the HM7 pass
                ' that posted nothing.
                If strChkComVaultAmt = "Y" And strMnuId = "HM7" Then
                    strBrValue(0) = "-1"
                    strAppTag = "Y"
                End If

                ' Without approval rights, the successful batch is recorded as a pending
                ' transaction under the last OprID, and its status replaces strBrValue.
                If strAppTag = "N" And strBrValue(0) = "-1" Then
                    strBrValue = objApprval.FnInsertUnauthTxn(strUniqueID, FnRtnXMLForApprvl(strOprID))
                End If

                If strBrValue(0) = "-1" And strMnuId = "HM7" And strAppTag = "Y" Then
                    strBrValue = objDalTxn.Fn_CSH_sUpdCshDetlStatus(strUniqueID, strBsnsXML)
                End If

                ' History is written only for real postings, with the group built in the loop. A
                ' "0" result sets P028 and leads to a rollback.
                If strAppTag = "Y" And strBrValue(0) = "-1" And strChkComVaultAmt = "N" Then
                    strBrValue(0) = "-1"
                    strBrValue = objDalTxn.Fn_CSH_sInstLdgr_His(strUniqueID, strOprBrID, strInsGrp, strBusnDt)
                    If strBrValue(0) = "0" Then
                        strMsgID = "P028"

                    End If
                End If

                ' Denominations are stored against strInsGrp only when denomination XML is
                ' present. A "0" result sets P030.
                If strBrValue(0) = "-1" Then
                    If dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") <> "" Then
                        strBrValue = objDenom.FnInsDenomDet(strUniqueID, dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml"), strInsGrp, "CSH", strUserID, strLogDt, strOprBrID, strBusnDt)
                        If strBrValue(0) = "0" Then
                            strMsgID = "P030"
                        End If
                    End If
                Else
                    strBrValue(0) = "0"
                End If

                ' Vault denominations are recorded only for directly approved HM6 or HM7 saves
                ' that require denominations, against the header's AcctID.
                If strAppTag = "Y" And strBrValue(0) = "-1" And dsCsh.Tables("TBLCONTROL").Rows(0).Item("IsDenmReq") = "Y" _
                AndAlso (strMnuId = "HM6" Or strMnuId = "HM7") Then
                    strBrValue = objDenom.FnInsVaultDenomDet(strUniqueID, FnBuildVaultDenomDetl(), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID"), "VLT", strUserID, strLogDt, strOprBrID, strBusnDt)
                    If strBrValue(0) = "0" Then
                        strMsgID = "P030"
                    End If
                End If

                If strMnuId = "HM6" And strBrValue(0) = "-1" And strAppTag = "Y" Then
                    'Cashier Float Monitoring & Supervisor Cashier Integration
                    strBrValue = objDalTxn.Fn_CSH_sInsCshDetl(strUniqueID, strBsnsXML, strLogDt, strBusnDt)
                End If

                ' Chooses the success message: P020 for a direct posting and P006 for one awaiting
                ' approval. When the posting returned a number other than "0" in element 2,
                ' strMsgs also carries it, as plain "ABB. No :" text for the ABB menus or through
                ' the P042 resource template for the others.
                If strAppTag = "Y" And strBrValue(0) = "-1" Then
                    strMsgs = ""
                    If strCashPostValue(2) <> "0" And strCashPostValue(2) <> Nothing Then
                        If strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                            strMsgs = "ABB. No :" + strCashPostValue(2).ToString
                        Else
                            strMsgs = clsXMLMessage.FnAssgnMsgParam(strCashPostValue(2).ToString(), objTdll.FNReadResource("P042", strLang, "MSG"))
                        End If
                    End If
                    strMsgID = "P020"
                ElseIf strBrValue(0) = "-1" Then
                    strMsgID = "P006"

                End If

            End If

            ' When strBsnsXML is empty, element 0 was never set and is not "-1", so the rollback
            ' branch runs.
            If strBrValue(0) = "-1" Then
                objTxn.FuncCommitTransaction(strUniqueID)
                ' Normal saves report the chosen message plus P023 with the group ID substituted,
                ' and P042 when set. A matched vault amount replaces all messages with an empty
                ' ERRMSG and the chosen message only.
                If strChkComVaultAmt = "N" Then
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = strInsGrp
                    Dim strInsGrpMsg As String
                    strInsGrpMsg = clsXMLMessage.FnAssgnMsgParam(strInsGrp, objTdll.FNReadResource("P023", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P023", "Process", strInsGrpMsg, "")
                    If strMsgs <> "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P042", "Process", strMsgs, "")
                    End If
                Else
                    StrErrMsg = "<ERRMSG></ERRMSG>"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                End If
            Else
                objTxn.FuncRollbackTransaction(strUniqueID)
                ' On rollback, a group ID of 0 is changed to 1 before dsCsh is serialized back.
                If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 0 Then
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 1
                End If
                ' Messages already gathered, such as validation errors, are kept as they are. With
                ' none, the step's message ID is reported, and with no ID either, the generic
                ' E001.
                If strMsgID = "" And StrErrMsg = "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "E001", "Process", objTdll.FNReadResource("E001", strLang, "MSG"), "")
                ElseIf strMsgID <> "" And StrErrMsg = "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                    If strMsgs <> "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P042", "Process", strMsgs, "")
                    End If
                End If
            End If
            ' The result array always leaves with the serialized dsCsh and its messages in element
            ' 1, whatever the outcome.
            strBrValue(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)

            Return strBrValue

        Catch
            ' Any exception rolls back an open transaction and is rethrown. The Finally block
            ' always closes the connection registered under strUniqueID.
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try

    End Function

    ''' <summary>
    ''' Applies modifications to existing ledger entries, one operation fragment at a time. Unlike
    ''' the insert path it does no approval check or CshrID binding, so every menu posts, and it
    ''' finishes by updating each operation's pending-approval record.
    ''' </summary>
    Private Function FnUpdateTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strColValue(2) As String
            Dim strCashPostValue(4) As String
            Dim strBrValue(2) As String
            Dim dsHdrDet2 As DataSet
            Dim dsBrValDataSet As New DataSet

            dsHdrUnqDet = New DataSet
            dsHdrDet = New DataSet

            ' The incoming XML is given to FuncGetXMLString with dsCsh and XMLSchema before
            ' anything else runs. Every later step reads dsCsh.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            If strBsnsXML <> "" Then
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadCommitted)
                strTxnFlg = "Y"

                ' Uses the same fragment split as the insert path, so each ITEMDET element is
                ' validated and posted on its own.
                strBsnsXML = Replace(strBsnsXML, vbLf, "")
                strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>" & "|" & "<NewDataSet>" & vbTab & "<ITEMDET")
                strOprtnXML = strBsnsXML.Split(CType("|", Char))
                Dim strMsg As String

                For intk = 0 To strOprtnXML.Length - 1         'For the Number of Operations selected 
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strOprtnXML(intk)
                    dsHdrDet2 = objTdll.FnXMLToDS(strOprtnXML(intk), "")
                    If dsHdrDet2.Tables.Count <> 0 Then
                        If dsHdrDet2.Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = dsHdrDet2.Tables(0).Rows(0).Item("OprID")
                        End If
                    End If
                    strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                    strColValue = objDALCom.Fn_SAM_sBusnsValdn(strUniqueID, strOprtnXML(intk), strMnuId, strOprBrID)
                    If strColValue(0) = "-1" Then
                        InstLdgr.ScrXmlCaption = _ScrXmlCaption
                        ' Both vault menus post as VAULT here, and every other menu posts as CSH.
                        If strMnuId = "HM6" Or strMnuId = "HM7" Then
                            strCashPostValue = InstLdgr.FnUpdateInstLdgrEntry(strUniqueID, strXML, "VAULT", "", AllowOverride, strOprtnXML.Length + intk)
                        Else
                            strCashPostValue = InstLdgr.FnUpdateInstLdgrEntry(strUniqueID, strXML, "CSH", "CSH", AllowOverride, strOprtnXML.Length + intk)
                        End If
                        ' The pending-approval record is updated only after a successful
                        ' posting. Its result becomes the status.
                        If strCashPostValue(0) = "-1" Then
                            strColValue = objDalTxn.FnUpdateUnauthTxn(strUniqueID, FnRtnXMLForApprvl(dsHdrDet2.Tables(0).Rows(0).Item("OprID")))
                        Else
                            strColValue(0) = "0"
                        End If


                    Else
                        ' dsHdrDet is reused here to hold the validation error rows, which become
                        ' localized messages.
                        dsHdrDet = objTdll.FnXMLToDS(strColValue(1), "")
                        For intj = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                            strMsg = objXMLMsg.FnGetMsg(dsHdrDet.Tables(0).Rows(intj)("ERRORNO"), strLang, dsHdrDet.Tables(0).Rows(intj)("CTRL"), "CSH_tInstLdgrHdr", ScrXmlCaption)
                            strMsg = strMsg + " " + dsHdrDet.Tables(0).Rows(intj)("VALUE")
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsHdrDet.Tables(0).Rows(intj)("ERRORNO"), "VALIDATION", strMsg, "")
                        Next
                        strColValue(0) = "0"
                        strColValue(1) = StrErrMsg
                    End If
                    If strColValue(0) <> "-1" Then Exit For
                Next
                ' Only the last posting's group ID and message are kept. An unset element 4 leaves
                ' StrErrMsg as it is.
                If strColValue(0) = "-1" Then
                    If strCashPostValue(4) <> Nothing Then
                        StrErrMsg = strCashPostValue(4)
                    End If
                    strInsGrp = strCashPostValue(1)
                Else
                    strColValue(0) = "0"
                    ' A failed posting gives its message. Otherwise the messages gathered in the
                    ' loop stay, and with none E001 is reported below.
                    If strCashPostValue(0) = "0" Then StrErrMsg = strCashPostValue(1)
                End If

                ' Denominations are stored only after every operation and approval update has
                ' succeeded, against the group taken from the final posting.
                If strColValue(0) = "-1" Then
                    If dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") <> "" Then
                        strColValue = objDenom.FnInsDenomDet(strUniqueID, dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml"), strInsGrp, "CSH", strUserID, strLogDt, strOprBrID, strBusnDt)
                    End If
                End If

                ' Success commits and appends P001. Failure rolls back, changes a 0 group ID to 1,
                ' and reports E001 only when no other message was gathered.
                If strColValue(0) = "-1" Then
                    objTxn.FuncCommitTransaction(strUniqueID)
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P001", "Process", objTdll.FNReadResource("P001", strLang, "MSG"), "")
                Else
                    objTxn.FuncRollbackTransaction(strUniqueID)
                    If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 0 Then
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = 1
                    End If
                    If StrErrMsg = "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "E001", "Process", objTdll.FNReadResource("E001", strLang, "MSG"), "")
                    End If
                End If
                strColValue(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Else
                ' When there is no business XML, no transaction is opened and E001 is returned
                ' with the serialized dataset.
                strColValue(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "E001", "Process", objTdll.FNReadResource("E001", strLang, "MSG"), "")
                strColValue(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            End If
            Return strColValue
        Catch
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

End Class
