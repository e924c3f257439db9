' Approves or rejects pending cashier instrument-ledger entries, and rebuilds the appropriation
' dues shown when such an entry is edited. Approval first splits the stored business XML into one
' document per ITEMDET item. It posts each item through the instrument ledger, then runs the cash
' and vault-denomination steps for the menu, writes history and removes the unauthorised record.
' All of this runs in one serializable transaction, which commits only when the approval status
' ends as "-1". FnReturnOprID rewrites the shared strBsnsXML and strOprtnXML fields, and
' FnApproveTransDet relies on it to collect the OprIDs before approval is checked.
Imports System.Math
Imports System.Xml
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDenomination
Imports WELNONO.CASHIERS.DAL
Imports WELNONO.DALAppropriation


Partial Public Class OM_CSHInstLdgr



    '********************************************************************************
    'Function Name    :  FnApproveTransDet
    'Purpose : To approve the transaction from the unauthorised list.
    '********************************************************************************

    Private Function FnApproveTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strRetArr() As String
            Dim strApprArr() As String
            ReDim strRetArr(2)
            ReDim strApprArr(2)
            Dim arrayForInstrLdgr(4) As String
            ' The connection is keyed by strUniqueID, and every later data call passes the same
            ' key; the Finally block closes it on every exit path, including rethrown errors.
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            Dim strOprID As String = FnReturnOprID()
            ' The approval record is checked before any transaction is opened. Only a "-1" status
            ' goes on to approve; any other value falls through to the rollback branch further
            ' down.
            strApprArr = objApprval.FnChkApprvTXN(strUniqueID, FnRtnXMLForApprvl(strOprID))

            If strApprArr(0) = "-1" Then
                ' strTxnFlg records that a transaction is open, so the Catch block rolls back only
                ' after this point.
                objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.TRANSACTION_SERIALIZABLE)
                strTxnFlg = "Y"
                ' A status of "1" leads to posting. The codes 2 to 5 only choose a message and are
                ' then turned into "-1", so the transaction still commits and the user sees why
                ' nothing was posted.
                strApprArr = objApprval.FnApproveTXN(strUniqueID, FnRtnXMLForApprvl(strOprID))

                If strApprArr(0) = "1" Then
                    ' Only line feeds are removed, so items must be separated by "/>" followed by
                    ' exactly one tab. "…<ITEMDET a/>" + tab + "<ITEMDET b/>…" becomes two
                    ' documents joined by "|". This rewrite was already done in FnReturnOprID and
                    ' repeats harmlessly, because the tab now follows "<NewDataSet>" instead of
                    ' "/>".
                    strBsnsXML = Replace(strBsnsXML, vbLf, "")
                    strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>" & "|" & "<NewDataSet>" & vbTab & "<ITEMDET")

                    strOprtnXML = strBsnsXML.Split("|")
                    For inti = 0 To strOprtnXML.Length - 1
                        dsHdrDet = New DataSet
                        ' Each piece is placed in BOXML so that the XML serialised below carries
                        ' only the current item.
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strOprtnXML(inti)
                        Dim objds As New DataSet
                        objds = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                        If objds.Tables.Count <> 0 Then
                            If objds.Tables(0).Rows.Count <> 0 Then
                                ' The header OprID is replaced by the item's own OprID. strOprID
                                ' is overwritten here too, so after the loop it holds the last
                                ' item's OprID rather than the "|"-joined list used for the
                                ' approval check.
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") = objds.Tables(0).Rows(0).Item("OprID")
                                strOprID = objds.Tables(0).Rows(0).Item("OprID")
                            End If
                        End If
                        ' The dataset is serialised again for every item, so the ledger call sees
                        ' this item's BOXML and OprID together with the group id carried over from
                        ' the previous item.
                        strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                        InstLdgr.ScrXmlCaption = _ScrXmlCaption
                        '************Check for Approve Instrument ledger***********
                        If strMnuId = "HM6" Or strMnuId = "HM7" Then
                            ' The last argument grows with the item index. With three items it is
                            ' 3, 4 and 5 on the three passes.
                            arrayForInstrLdgr = InstLdgr.FnApproveInstLdgrEntry(strUniqueID, strXML, "VAULT", "", AllowOverride, strOprtnXML.Length + inti)
                        Else
                            arrayForInstrLdgr = InstLdgr.FnApproveInstLdgrEntry(strUniqueID, strXML, "CSH", "CSH", AllowOverride, strOprtnXML.Length + inti)
                        End If

                        ' "-1" from the ledger means the item posted. Its group id goes back into
                        ' the header, and the XML is rebuilt, so the next item joins the same
                        ' instrument group.
                        If arrayForInstrLdgr(0) = "-1" Then
                            strInsGrp = arrayForInstrLdgr(1)
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = arrayForInstrLdgr(1)
                            strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                            ' strRetArr(0) is overwritten on every pass; the first item that
                            ' fails stops the loop, so the checks after it see that failure.
                            strRetArr(0) = "-1"
                        Else
                            strRetArr(0) = "0"
                            StrErrMsg = arrayForInstrLdgr(1)
                            Exit For
                        End If
                    Next
                    ' This runs only when every item posted. HM7 updates the status of the cash
                    ' detail rows from the whole business XML, and the result replaces strRetArr,
                    ' which later steps test.
                    If strRetArr(0) = "-1" And strMnuId = "HM7" Then
                        strRetArr = objDalTxn.Fn_CSH_sUpdCshDetlStatus(strUniqueID, strBsnsXML)
                    End If
                    'Added condition for Cash Teller Issue for the Menu ID HM6
                    If strMnuId = "HM6" And strRetArr(0) = "-1" Then
                        ' For HM6 the cash detail rows are inserted from the whole business XML,
                        ' using the log and business dates.
                        strRetArr = objDalTxn.Fn_CSH_sInsCshDetl(strUniqueID, strBsnsXML, strLogDt, strBusnDt)
                    End If

                    'inserting details into vault denomination details
                    If (strMnuId = "HM6" Or strMnuId = "HM7") And strRetArr(0) = "-1" And _
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("IsDenmReq") = "Y" Then
                        ' Vault denomination details are written only when the control row asks
                        ' for them. A "0" result selects message P030 and also blocks the history
                        ' step and the commit below.
                        strRetArr = objDenom.FnInsVaultDenomDet(strUniqueID, FnBuildVaultDenomDetl(), _
                                                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"), "VLT", _
                                                                strUserID, strLogDt, strOprBrID, strBusnDt)
                        If strRetArr(0) = "0" Then
                            strMsgID = "P030"
                        End If
                    End If

                    If strRetArr(0) = "-1" Then
                        ' The group id is taken from the last posted item; all items share it,
                        ' because each pass fed it back into the header.
                        strInsGrp = arrayForInstrLdgr(1)
                        ' History is written for the group, and only on success is the
                        ' unauthorised record deleted. If either step fails, strApprArr(0) is no
                        ' longer "-1", so the whole approval rolls back.
                        strApprArr = objDalTxn.Fn_CSH_sInstLdgr_His(strUniqueID, strOprBrID, strInsGrp, strBusnDt)
                        If strApprArr(0) = "-1" Then
                            strApprArr = objApprval.FnDeleteUnAuthTXN(strUniqueID, FnRtnXMLForApprvl(strOprID))
                        End If
                    End If

                    ' The success message is set only when posting succeeded and history or delete
                    ' did not return "0". If posting failed, strApprArr(0) still holds "1" from
                    ' FnApproveTXN, which is neither "-1" nor "0".
                    If strApprArr(0) <> "0" And strRetArr(0) = "-1" Then
                        strMsgs = ""
                        ' The third element of the ledger result carries a number to report. For
                        ' HM4_ABB and HM5_ABB it is shown with a fixed prefix; for other menus it
                        ' is inserted into resource text P042.
                        If arrayForInstrLdgr(2) <> "0" Then ' Appropriation returns messages
                            If strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                strMsgs = "ABB. No :" & arrayForInstrLdgr(2).ToString
                            Else
                                strMsgs = clsXMLMessage.FnAssgnMsgParam(arrayForInstrLdgr(2).ToString, objTdll.FNReadResource("P042", strLang, "MSG"))
                            End If
                        End If
                        strMsgID = "P003"
                    End If

                ElseIf strApprArr(0) = "2" Then ' 2 = Authorised
                    strMsgID = "P014" : strApprArr(0) = "-1"
                ElseIf strApprArr(0) = "3" Then ' 3 = Deleted
                    strMsgID = "P007" : strApprArr(0) = "-1"
                ElseIf strApprArr(0) = "4" Then ' 4 = Modified
                    strMsgID = "P010" : strApprArr(0) = "-1"
                ElseIf strApprArr(0) = "5" Then ' 5 = Rejected
                    strMsgID = "P008" : strApprArr(0) = "-1"
                End If
            End If

            ' Commit depends only on strApprArr, and strRetArr(0) is reset to match. A successful
            ' posting therefore still rolls back if the history or delete step left a value other
            ' than "-1".
            If strApprArr(0) = "-1" Then
                strRetArr(0) = "-1"
                objTxn.FuncCommitTransaction(strUniqueID)
            Else
                strRetArr(0) = "0"
                ' On failure, a zero group id is replaced with 1 in the header that is returned to
                ' the caller.
                If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = 0 Then
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = 1
                End If
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            ' strMsgs is a shared field, and it is added as a second message only when non-empty.
            If strMsgID <> "" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
                If strMsgs <> "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P042", "Process", strMsgs, "")
                End If
            End If
            ' Element 0 holds "-1" or "0", and element 1 holds the dataset serialised together
            ' with the collected messages.
            strRetArr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            FnApproveTransDet = strRetArr
        Catch objException As Exception
            ' The rollback happens only if a transaction was begun, and the original exception is
            ' rethrown unchanged.
            If strTxnFlg = "Y" Then objTxn.FuncRollbackTransaction(strUniqueID)
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    '********************************************************************************
    'Function Name    :	FnRejectTransDet
    'Purpose : Reject Entry from the unauthorized list.
    '********************************************************************************

    Private Function FnRejectTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()

        Try
            Dim strRetArr(2) As String

            ' Unlike approval, the transaction is opened before the status is checked, so the
            ' reject call and the ledger reversal commit or roll back together.
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.TRANSACTION_SERIALIZABLE)
            strTxnFlg = "Y"

            ' The reject call receives the "|"-joined OprIDs of all items, and calling
            ' FnReturnOprID here also rewrites strBsnsXML and strOprtnXML.
            strRetArr = objApprval.FnRejectTXN(strUniqueID, FnRtnXMLForApprvl(FnReturnOprID()))

            If strRetArr(0) = "-1" Then
                ' The ledger rejection runs only if the approval record was rejected, and it uses
                ' the strInsGrp field as it stands from earlier calls on this object.
                strRetArr = objDalTxn.Fn_CSH_sInstLdgr_RJT(strUniqueID, strOprBrID, strInsGrp, strBusnDt, AllowOverride)
            End If

            ' "-1" commits with message P004; any other value rolls back with Err006. In both
            ' cases the messages travel back in element 1.
            If strRetArr(0) = "-1" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P004", "Process", objTdll.FNReadResource("P004", strLang, "MSG"), "")
                objTxn.FuncCommitTransaction(strUniqueID)
            Else
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err006", "Error", objTdll.FNReadResource("Err006", strLang, "MSG"), "")
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If

            ' The array returned by the data layer is reused, so it must have at least two
            ' elements for this assignment.
            strRetArr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            FnRejectTransDet = strRetArr

        Catch objException As Exception
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    '********************************************************************************
    'Procedure Name : FnFetchAppropDetEdit
    'Purpose : Fetch Overdue Amount  
    '********************************************************************************

    Private Function FnFetchAppropDetEdit(ByVal DView As DataView) As String
        Try
            Dim dsPnd As New DataSet : Dim dsAct As New DataSet
            Dim iCntr1 As Integer
            Dim AmtTemp As Double
            Dim dvAct As DataView
            ' The operation type for the current OprID decides below whether recurring-deposit
            ' penalties are added.
            strOprtnType = objDalTxn.Fn_SAM_sSelOprtnType(strUniqueID, stroprID)
            strPendingApp = dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp")
            strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")

            ' With no pending data, a single empty ApprRec element is stored, so the PendingApp
            ' field always holds a parseable Apprptn document.
            If strPendingApp = "" Then
                strPendingApp = "<Apprptn><ApprRec GLHeadName="""" OverDueAmt="""" PendAmt="""" /></Apprptn>"
            End If

            ' ActualApp already holds dues for some accounts. Fresh dues are fetched only when the
            ' account, product and branch of the first view row are not yet in it, and are then
            ' appended.
            If strActualApp <> "" Then
                dsAct = objTdll.FnXMLToDS(strActualApp, "")
                dvAct = New DataView(dsAct.Tables(0))
                ' The filter is built from the first row of DView only, so every row of the view
                ' is taken to share its account, product and branch.
                dvAct.Table.DefaultView.RowFilter = "AcctID='" & DView.Table.DefaultView.Item(0)("AcctID") & "' and PrdID='" & DView.Table.DefaultView.Item(0)("PrdID") & "' and BrID='" & DView.Table.DefaultView.Item(0)("BrID") & "'"

                If dvAct.Table.DefaultView.Count = 0 Then
                    ' Dues are fetched for the first view row, with the business date passed as
                    ' both date arguments.
                    dsPnd = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, DView.Table.DefaultView.Item(0)("AcctID"), DView.Table.DefaultView.Item(0)("PrdID"), DView.Table.DefaultView.Item(0)("BrID"), DView.Table.DefaultView.Item(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                    If dsPnd.Tables.Count = 0 Then dsPnd.Tables.Add("ApprRec") ' an account with no dues gives no ApprRec table
                    For iCntr1 = 0 To dsPnd.Tables("ApprRec").Rows.Count - 1
                        ' A negative overdue amount zeroes all six amount columns of that row, so
                        ' a credit balance is never shown as a due or used in the allocation
                        ' below.
                        If dsPnd.Tables(0).Rows(iCntr1).Item("OverDueAmt") < 0 Then
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("OverDueAmt") = 0
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PendAmt") = 0
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevDueAmt") = 0
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") = 0
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrDueAmt") = 0
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") = 0
                        End If
                    Next
                    If UCase(strOprtnType) = "RECEIPTS" Then
                        ' A penalty is added only for RECEIPTS operations that the data layer
                        ' marks as "Y", and only when the penalty lookup returns "-1"; its second
                        ' element is the amount passed on.
                        If objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y" Then

                            strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, DView.Table.DefaultView.Item(0)("BrID"), _
                                                                                  DView.Table.DefaultView.Item(0)("PrdID"), _
                                                                                  DView.Table.DefaultView.Item(0)("AcctID"), _
                                                                                strBusnDt)
                            If strPenAmt(0) = "-1" Then
                                Fn_DEP_sCalcPenalty_Fetch(strUniqueID, strPenAmt(1), dsPnd)
                            End If
                        End If
                    End If

                    ' Charges for the rows in DView are framed into the same dues dataset before
                    ' the allocation.
                    Fn_SAM_sFrameChrgs_Fetch(strUniqueID, DView, dsPnd)

                    For iCntr1 = 0 To dsPnd.Tables("ApprRec").Rows.Count - 1
                        For ViewCntr As Integer = 0 To DView.Table.DefaultView.Count - 1
                            ' A view row pays a dues row only when branch, product, account and GL
                            ' head name all match. Several matching view rows each overwrite
                            ' OptnAmt and reduce the pending values again.
                            If dsPnd.Tables("ApprRec").Rows(iCntr1).Item("BrID") = DView.Table.DefaultView.Item(ViewCntr).Item("BrID") And _
                               dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrdID") = DView.Table.DefaultView.Item(ViewCntr).Item("PrdID") And _
                               dsPnd.Tables("ApprRec").Rows(iCntr1).Item("AcctID") = DView.Table.DefaultView.Item(ViewCntr).Item("AcctID") And _
                               dsPnd.Tables("ApprRec").Rows(iCntr1).Item("GLHeadName") = DView.Table.DefaultView.Item(ViewCntr).Item("GLHeadName") Then

                                ' The amount pays off PrevPendingAmt before CurrPendingAmt. With
                                ' PrevPendingAmt 100, CurrPendingAmt 50 and TxnAmt 80, the values
                                ' become 20 and 50, so PendAmt is 70. An amount larger than a
                                ' pending value sets that value to zero and pays the rest onward.
                                AmtTemp = Round(CDbl(DView.Table.DefaultView.Item(ViewCntr).Item("TxnAmt")), 2)
                                dsPnd.Tables("ApprRec").Rows(iCntr1).Item("OptnAmt") = Round(CDbl(DView.Table.DefaultView.Item(ViewCntr).Item("TxnAmt")), 2)
                                If AmtTemp <= dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") Then
                                    dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") = Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt")), 2) - AmtTemp
                                    AmtTemp = 0
                                Else
                                    AmtTemp = AmtTemp - Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt")), 2)
                                    dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") = 0
                                End If

                                If AmtTemp <= dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") Then
                                    dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") = Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt")), 2) - AmtTemp
                                    AmtTemp = 0
                                Else
                                    dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") = 0
                                End If
                            End If
                        Next
                        ' PendAmt is recomputed for every dues row, matched or not, as the sum of
                        ' what remains of the two pending parts.
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PendAmt") = Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt")), 2) + Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt")), 2)
                    Next

                    If strActualApp = "" Then
                        strActualApp = strActualApp + objTdll.FnXMLInAttrFrmt(dsPnd)
                    Else
                        ' The new XML loses its opening Apprptn tag and takes the place of the old
                        ' closing tag. If both are wrapped in Apprptn, "<Apprptn><ApprRec
                        ' A/></Apprptn>" plus "<Apprptn><ApprRec B/></Apprptn>" gives
                        ' "<Apprptn><ApprRec A/><ApprRec B/></Apprptn>".
                        Dim strAct As String = objTdll.FnXMLInAttrFrmt(dsPnd).Replace("<Apprptn>", "")
                        strActualApp = strActualApp.Replace("</Apprptn>", strAct)
                    End If
                End If
            Else
                ' With no ActualApp yet, the fetch, the zeroing of negative dues and the penalty
                ' step above are repeated, and the result replaces ActualApp instead of being
                ' appended.
                dsPnd = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, DView.Table.DefaultView.Item(0)("AcctID"), DView.Table.DefaultView.Item(0)("PrdID"), DView.Table.DefaultView.Item(0)("BrID"), DView.Table.DefaultView.Item(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                If dsPnd.Tables.Count = 0 Then dsPnd.Tables.Add("ApprRec") ' an account with no dues gives no ApprRec table
                For iCntr1 = 0 To dsPnd.Tables("ApprRec").Rows.Count - 1
                    If dsPnd.Tables(0).Rows(iCntr1).Item("OverDueAmt") < 0 Then
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("OverDueAmt") = 0
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PendAmt") = 0
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevDueAmt") = 0
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") = 0
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrDueAmt") = 0
                        dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") = 0
                    End If
                Next

                If UCase(strOprtnType) = "RECEIPTS" Then
                    If objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y" Then
                        strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, DView.Table.DefaultView.Item(0)("BrID"), _
                                                                              DView.Table.DefaultView.Item(0)("PrdID"), _
                                                                              DView.Table.DefaultView.Item(0)("AcctID"), _
                                                                            strBusnDt)
                        If strPenAmt(0) = "-1" Then
                            Fn_DEP_sCalcPenalty_Fetch(strUniqueID, strPenAmt(1), dsPnd)
                        End If
                    End If
                End If

                ' The allocation is the same as in the append path: previous pending first, then
                ' current pending, rounded to two places.
                For iCntr1 = 0 To dsPnd.Tables("ApprRec").Rows.Count - 1
                    For ViewCntr As Integer = 0 To DView.Table.DefaultView.Count - 1
                        If dsPnd.Tables("ApprRec").Rows(iCntr1).Item("BrID") = DView.Table.DefaultView.Item(ViewCntr).Item("BrID") And _
                           dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrdID") = DView.Table.DefaultView.Item(ViewCntr).Item("PrdID") And _
                           dsPnd.Tables("ApprRec").Rows(iCntr1).Item("AcctID") = DView.Table.DefaultView.Item(ViewCntr).Item("AcctID") And _
                           dsPnd.Tables("ApprRec").Rows(iCntr1).Item("GLHeadName") = DView.Table.DefaultView.Item(ViewCntr).Item("GLHeadName") Then

                            AmtTemp = Round(CDbl(DView.Table.DefaultView.Item(ViewCntr).Item("TxnAmt")), 2)
                            dsPnd.Tables("ApprRec").Rows(iCntr1).Item("OptnAmt") = Round(CDbl(DView.Table.DefaultView.Item(ViewCntr).Item("TxnAmt")), 2)
                            If AmtTemp <= dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") Then
                                dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") = Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt")), 2) - AmtTemp
                                AmtTemp = 0
                            Else
                                AmtTemp = AmtTemp - Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt")), 2)
                                dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt") = 0
                            End If

                            If AmtTemp <= dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") Then
                                dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") = Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt")), 2) - AmtTemp
                                AmtTemp = 0
                            Else
                                dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt") = 0
                            End If
                        End If
                    Next
                    dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PendAmt") = Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("CurrPendingAmt")), 2) + Round(CDbl(dsPnd.Tables("ApprRec").Rows(iCntr1).Item("PrevPendingAmt")), 2)
                Next
                ' ActualApp is set only when the dues dataset has rows. An account with no dues
                ' leaves it empty, and the next call takes this same path again.
                If dsPnd.Tables.Count <> 0 Then
                    If dsPnd.Tables(0).Rows.Count <> 0 Then
                        strActualApp = objTdll.FnXMLInAttrFrmt(dsPnd)
                    End If
                End If
            End If

            ' The results go back to the control row, which is where the caller and the serialised
            ' XML pick them up. The function itself assigns no return value.
            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp

        Catch objException As Exception
            Throw
        Finally

        End Try
    End Function

    '********************************************************************************
    'Function Name    :  FnReturnOprID
    'Purpose : To return the OprIDs of the business XML, separated by "|".
    '********************************************************************************
    Private Function FnReturnOprID() As String
        Try
            ' The business XML is split into one NewDataSet document per ITEMDET item, and
            ' strBsnsXML and strOprtnXML are overwritten in place for the callers that read them
            ' afterwards.
            strBsnsXML = Replace(strBsnsXML, vbLf, "")
            strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>" & "|" & "<NewDataSet>" & vbTab & "<ITEMDET")

            strOprtnXML = strBsnsXML.Split("|")
            For inti = 0 To strOprtnXML.Length - 1
                dsHdrDet = New DataSet
                Dim objds As New DataSet
                objds = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                If objds.Tables.Count <> 0 Then
                    If objds.Tables(0).Rows.Count <> 0 Then
                        ' The function name is the accumulator and starts as Nothing, which
                        ' compares equal to "", so the first OprID takes the Else branch. OprIDs
                        ' 11 and 12 give "11|12", and items with no rows are skipped.
                        If FnReturnOprID <> "" Then
                            FnReturnOprID = FnReturnOprID + "|" + objds.Tables(0).Rows(0)("OprID")
                        Else
                            FnReturnOprID = CStr(objds.Tables(0).Rows(0)("OprID"))
                        End If
                    End If
                End If
            Next

        Catch objException As Exception
            Throw
        End Try
    End Function
End Class
