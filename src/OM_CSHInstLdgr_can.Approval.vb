' Posts, approves and rejects cash or vault instrument-ledger operations over one connection keyed
' by strUniqueID, sharing class fields such as dsCsh, StrErrMsg, strBsnsXML, strInsGrp, strMsgID
' and strMsgs. Each routine runs its data-layer calls inside a read-uncommitted transaction and
' commits only when the status in element 0 of the returned string array is "-1". Any other status
' rolls the transaction back. The multi-item business XML is split into one NewDataSet fragment
' per ITEMDET element, and the fragments are processed in order. Each routine returns a status in
' element 0 and dsCsh serialized with the gathered messages in element 1.
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Data
Imports WELNONO.CASHIERS.DAL


Imports TTDataAccess.FRW.TTDataAccess

Partial Public Class OM_CSHInstLdgr_can

#Region " Private FUNCTIONS "

    ''' <summary>
    ''' Posts every fragment in one transaction, running business validation before each posting and
    ''' recording an unauthorised entry after it. The first failure stops the loop and rolls
    ''' everything back. On success the last group key feeds the denomination insert before commit.
    ''' </summary>
    Private Function FnUpdateTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strArrApprv(2) As String
            Dim dsCshXml, dsValidation As DataSet
            Dim strArrKeys(4) As String
            Dim strArrVldtn(2) As String

            dsValidation = New DataSet
            dsCshXml = New DataSet
            dsHdrDet = New DataSet

            ' Loads the screen XML into dsCsh. The later steps read its TBLCONTROL and
            ' CSH_tInstLdgrHdr rows.
            Call objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            ' With no business XML there is nothing to post, so the Else branch reports E001
            ' without beginning a transaction.
            If strBsnsXML <> "" Then
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadUncommitted)
                ' The flag tells the Catch block that a transaction is open and must be rolled
                ' back before rethrowing.
                strTxnFlg = "Y"
                ' Line feeds are removed first so the slash, tab and ITEMDET pattern below matches
                ' where the elements sit on separate lines.
                strBsnsXML = Replace(strBsnsXML, Chr(10), "")
                ' Each tab-separated ITEMDET is closed into its own NewDataSet root and marked
                ' with a pipe. For example, "<ITEMDET a/>" tab "<ITEMDET b/>" becomes "<ITEMDET
                ' a/></NewDataSet>|<NewDataSet>" tab "<ITEMDET b/>". Splitting on the pipe then
                ' gives two fragments.
                strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>|<NewDataSet>" & vbTab & "<ITEMDET")
                strOprtnXML = strBsnsXML.Split(CType("|", Char))
                For intk = 0 To strOprtnXML.Length() - 1
                    ' Storing the current fragment in BOXML and copying its OprID into the header
                    ' makes the rebuilt screen XML describe this item only.
                    dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = strOprtnXML(intk)
                    dsCshXml = objTdll.FnXMLToDS(strOprtnXML(intk))
                    ' When a fragment yields no rows, the header keeps the OprID from the previous
                    ' item.
                    If Not dsCshXml.Tables.Count = 0 AndAlso Not dsCshXml.Tables(0).Rows.Count = 0 Then
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") = dsCshXml.Tables(0).Rows(0)("OprID")
                    End If
                    strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)

                    ' Validation returns "-1" when the item passes. Otherwise element 1 holds XML
                    ' rows with ERRORNO, CTRL and VALUE for each failure.
                    strArrApprv = objDALCom.Fn_SAM_sBusnsValdn(strUniqueID, strOprtnXML(intk), strMnuId, strOprBrID)
                    If strArrApprv(0) = "-1" Then
                        ' Create and Setup the Component
                        InstLdgr.ScrXmlCaption = _ScrXmlCaption
                        If strMnuId = "HM6" Or strMnuId = "HM7" Then 'VLT - Vault,CSH - Cash
                            ' The last argument is the fragment count plus the index, so three
                            ' fragments pass 3, 4 and 5.
                            strArrKeys = InstLdgr.FnUpdateInstLdgrEntry(strUniqueID, strXML, "VAULT", "", AllowOverride, strOprtnXML.Length + intk)
                        Else
                            strArrKeys = InstLdgr.FnUpdateInstLdgrEntry(strUniqueID, strXML, "CSH", "CSH", AllowOverride, strOprtnXML.Length + intk)
                        End If
                        ' The unauthorised entry is updated only after a successful posting.
                        If strArrKeys(0) = "-1" Then
                            ' The unauthorised-entry result replaces strArrApprv, so its status
                            ' decides whether the loop goes on.
                            strArrApprv = objDalTxn.FnUpdateUnauthTxn(strUniqueID, FnRtnXMLForApprvl(CStr(dsCshXml.Tables(0).Rows(0)("OprID"))))
                        Else
                            strArrApprv(0) = "0"
                        End If
                    Else
                        dsValidation = objTdll.FnXMLToDS(strArrApprv(1))
                        ' Each validation row becomes a localized message with its VALUE appended,
                        ' and the message is added to StrErrMsg.
                        For intj = 0 To dsValidation.Tables(0).Rows.Count - 1
                            strArrVldtn(1) = objXMLMsg.FnGetMsg(dsValidation.Tables(0).Rows(intj)("ERRORNO"), strLang, _
                             dsValidation.Tables(0).Rows(intj)("CTRL"), "CSH_tInstLdgrHdr", ScrXmlCaption)

                            strArrVldtn(1) = strArrVldtn(1) + " " + dsValidation.Tables(0).Rows(intj)("VALUE")
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsValidation.Tables(0).Rows(intj)("ERRORNO"), "VALIDATION", strArrVldtn(1))
                        Next intj
                        strArrApprv(0) = "0"
                        strArrApprv(1) = StrErrMsg
                    End If
                    ' Any status other than "-1" ends the loop and leaves later fragments
                    ' unposted. The rollback below undoes the earlier postings.
                    If strArrApprv(0) <> "-1" Then Exit For
                Next

                If strArrApprv(0) = "-1" Then
                    ' When the posting returns text in element 4, that text replaces the messages
                    ' gathered so far.
                    If Not strArrKeys(4) = Nothing Then
                        StrErrMsg = strArrKeys(4)
                    End If
                    ' Only the group key of the last posted item is kept, and it is the key the
                    ' denomination insert uses.
                    strInsGrp = strArrKeys(1)
                Else
                    strArrApprv(0) = "0"
                    ' Only a failed posting replaces the collected messages with its own.
                    If strArrKeys(0) = "0" Then StrErrMsg = strArrKeys(1)
                End If

                'Insert denomination Details
                If strArrApprv(0) = "-1" AndAlso dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") <> "" Then
                    ' The denomination result replaces strArrApprv, so a failure here rolls back
                    ' every posting.
                    strArrApprv = objDenom.FnInsDenomDet(strUniqueID, CStr(dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml")), _
                                           strInsGrp, "CSH", strUserID, strLogDt, strOprBrID, strBusnDt)
                End If

                If (strArrApprv(0) = "-1") Then
                    objTxn.FuncCommitTransaction(strUniqueID)
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P001", "Process", objTdll.FNReadResource("P001", strLang, "MSG"))
                Else
                    objTxn.FuncRollbackTransaction(strUniqueID)
                    ' After a rollback, a zero InsGrpID in the header is set to 1 before the
                    ' dataset is serialized.
                    If (dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = 0) Then
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = 1
                    End If
                    ' The generic E001 is added only when no more specific message was gathered.
                    If StrErrMsg = "" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "E001", "Process", objTdll.FNReadResource("E001", strLang, "MSG"))
                    End If
                End If
                strArrApprv(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Else
                strArrApprv(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "E001", "Process", objTdll.FNReadResource("E001", strLang, "MSG"))
                strArrApprv(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            End If
            Return strArrApprv
        Catch ex As Exception
            If (strTxnFlg = "Y") Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            ' The connection keyed by strUniqueID is closed on every path, including after a
            ' rethrow.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function


    ''' <summary>
    ''' Checks that the operation can be approved, then records the approval inside a transaction.
    ''' When FnApproveTXN returns "1", each fragment is approved, menu-specific cash or vault
    ''' details are updated, history is written and the unauthorised record is deleted. The returned
    ''' status comes from strArrValidation.
    ''' </summary>
    Private Function FnApproveTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strArrApprv(2), strArrValidation(2) As String
            Dim OprID As String
            Dim strArrKeys(4) As String

            ' The approvability check runs on this connection before any transaction is begun.
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            OprID = FnReturnOprID()
            strArrApprv = objApprval.FnChkApprvTXN(strUniqueID, FnRtnXMLForApprvl(OprID))
            If strArrApprv(0) = "-1" Then
                objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadUncommitted)
                strTxnFlg = "Y"
                strArrApprv = objApprval.FnApproveTXN(strUniqueID, FnRtnXMLForApprvl(OprID))
                ' "1" means the approval is recorded and the ledger entries still need posting.
                ' The other codes are handled by the ElseIf branches.
                If (strArrApprv(0) = "1") Then
                    strBsnsXML = Replace(strBsnsXML, Chr(10), "")
                    strBsnsXML = Replace(strBsnsXML, "/>" & vbTab & "<ITEMDET", "/></NewDataSet>|<NewDataSet>" & vbTab & "<ITEMDET")
                    strOprtnXML = strBsnsXML.Split(CType("|", Char))
                    For inti = 0 To strOprtnXML.Length() - 1
                        dsHdrDet = New DataSet
                        dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = strOprtnXML(inti)
                        Dim dsCshXml As DataSet
                        dsCshXml = objTdll.FnXMLToDS(strOprtnXML(inti))
                        If Not dsCshXml.Tables.Count = 0 AndAlso Not dsCshXml.Tables(0).Rows.Count = 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") = dsCshXml.Tables(0).Rows(0)("OprID")
                            ' OprID follows the last fragment processed, so that is the operation
                            ' whose unauthorised record is deleted later.
                            OprID = CStr(dsCshXml.Tables(0).Rows(0)("OprID"))
                        End If
                        strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                        ' Create and Setup the Component
                        InstLdgr.ScrXmlCaption = _ScrXmlCaption
                        If strMnuId = "HM6" Or strMnuId = "HM7" Then     'VLT - Vault,CSH - Cash
                            strArrKeys = InstLdgr.FnApproveInstLdgrEntry(strUniqueID, strXML, "VAULT", "", AllowOverride, strOprtnXML.Length + inti)
                        Else
                            strArrKeys = InstLdgr.FnApproveInstLdgrEntry(strUniqueID, strXML, "CSH", "CSH", AllowOverride, strOprtnXML.Length + inti)
                        End If
                        If (strArrKeys(0) = "-1") Then
                            strInsGrp = strArrKeys(1)
                            ' The new group ID is written into the header, and the screen XML is
                            ' rebuilt so it carries the group.
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = strArrKeys(1)
                            strXML = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                            strArrValidation(0) = "-1"
                        Else
                            ' The first item that fails stops the loop, so its failure is kept.
                            strArrValidation(0) = "0"
                            StrErrMsg = strArrKeys(1)
                            Exit For
                        End If
                    Next
                    ' HM7 updates the cash-detail status and HM6 inserts cash details, each only
                    ' when every entry was approved. Each result replaces strArrValidation, so a
                    ' failure skips the later steps.
                    If (strArrValidation(0) = "-1" And strMnuId = "HM7") Then
                        strArrValidation = objDalTxn.Fn_CSH_sUpdCshDetlStatus(strUniqueID, strBsnsXML)
                    End If

                    If (strMnuId = "HM6" And strArrValidation(0) = "-1") Then
                        strArrValidation = objDalTxn.Fn_CSH_sInsCshDetl(strUniqueID, strBsnsXML, strLogDt, strBusnDt)
                    End If

                    ' Vault denominations are inserted only when IsDenmReq is "Y", and a "0"
                    ' result selects message P030.
                    If ((strMnuId = "HM6" Or strMnuId = "HM7") And strArrValidation(0) = "-1" And dsCsh.Tables("TBLCONTROL").Rows(0)("IsDenmReq") = "Y") Then
                        strArrValidation = objDenom.FnInsVaultDenomDet(strUniqueID, FnBuildVaultDenomDetl(), CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID")), _
                                       "VLT", strUserID, strLogDt, strOprBrID, strBusnDt)
                        If strArrValidation(0) = "0" Then
                            strMsgID = "P030"  'Denomination Insertion Problem
                        End If
                    End If

                    ' History is written for strInsGrp first. The unauthorised record is deleted
                    ' only if that succeeds, and the delete's status in strArrApprv decides the
                    ' commit.
                    If (strArrValidation(0) = "-1") Then 'When Instrument Ledger Transaction is Successfull
                        strInsGrp = strArrKeys(1)
                        strArrApprv = objDalTxn.Fn_CSH_sInstLdgr_His(strUniqueID, strOprBrID, strInsGrp, strBusnDt)
                        If (strArrApprv(0) = "-1") Then
                            '' Delete Un Authorise Transaction.
                            strArrApprv = objApprval.FnDeleteUnAuthTXN(strUniqueID, FnRtnXMLForApprvl(OprID))
                        End If
                    End If

                    If strArrApprv(0) <> "0" And strArrValidation(0) = "-1" Then
                        strMsgs = ""
                        ' A nonzero element 2 is a number shown to the user. It gets an "ABB. No
                        ' :" prefix for the ABB menus and otherwise goes through the P042 resource
                        ' text.
                        If strArrKeys(2) <> "0" Then
                            'checking for ABB 
                            If strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                ' for ABB No will shown
                                strMsgs = "ABB. No :" + strArrKeys(2).ToString()
                            Else
                                strMsgs = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strArrKeys(2).ToString(), objTdll.FNReadResource("P042", strLang, "MSG"))
                            End If
                        End If
                        strMsgID = "P003"
                    End If
                ElseIf strArrApprv(0) = "2" Then
                    strMsgID = "P014"
                    strArrApprv(0) = "-1"
                ElseIf strArrApprv(0) = "3" Then
                    strMsgID = "P007"
                    strArrApprv(0) = "-1"
                ElseIf strArrApprv(0) = "4" Then
                    strMsgID = "P010"
                    strArrApprv(0) = "-1"
                ElseIf strArrApprv(0) = "5" Then
                    strMsgID = "P008"
                    strArrApprv(0) = "-1"
                End If

            End If

            ' The commit depends only on strArrApprv, and strArrValidation(0) is overwritten so
            ' the returned status matches it. An approval that stays at "1" after a failed item
            ' falls into the rollback branch.
            If (strArrApprv(0) = "-1") Then
                strArrValidation(0) = "-1"
                objTxn.FuncCommitTransaction(strUniqueID)
            Else
                strArrValidation(0) = "0"
                If (dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = 0) Then
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID") = 1
                End If
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If

            ' strMsgID and strMsgs are fields set above, and they are appended only when not
            ' empty.
            If (strMsgID <> "") Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"))
                If strMsgs <> "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P042", "Process", strMsgs)
                End If
            End If

            strArrValidation(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return strArrValidation
        Catch ex As Exception
            If (strTxnFlg = "Y") Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    ''' <summary>
    ''' Rejects the pending operation and then reverses the ledger group held in the strInsGrp
    ''' field, both in one transaction. P004 is reported on commit and Err006 on rollback.
    ''' </summary>
    Private Function FnRejectTransDet(ByVal strXML As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strArrApprv(2) As String
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadUncommitted)
            strTxnFlg = "Y"
            strArrApprv = objApprval.FnRejectTXN(strUniqueID, FnRtnXMLForApprvl(FnReturnOprID()))
            If strArrApprv(0) = "-1" Then
                ' The reversal runs only if the rejection returned "-1", and it uses whatever
                ' value strInsGrp holds at the time of the call.
                strArrApprv = objDalTxn.Fn_CSH_sInstLdgr_RJT(strUniqueID, strOprBrID, strInsGrp, strBusnDt, AllowOverride)
            End If
            If (strArrApprv(0) = "-1") Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P004", "Process", objTdll.FNReadResource("P004", strLang, "MSG"))
                objTxn.FuncCommitTransaction(strUniqueID)
            Else
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err006", "Error", objTdll.FNReadResource("Err006", strLang, "MSG"))
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            ' Element 1 carries dsCsh serialized together with the outcome message.
            strArrApprv(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return strArrApprv
        Catch ex As Exception
            If (strTxnFlg = "Y") Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

#End Region

End Class
