' Serves the host-side requests of a cashier instrument-ledger screen: loading or initialising
' screen data, saving (confirm or draft), deleting, and returning list items. Request XML is
' parsed into the shared DataSet dsCsh and the entity collection ColnEntVar, changed in place,
' then serialised back to XML together with the messages gathered in StrErrMsg. The menu id
' strMnuId (the HM4 to HM7 variants) and the operation code strOperation choose each path, and
' "-1" means success while "0" means failure. Database connections are opened per request under
' strUniqueID and closed in Finally blocks.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Xml
Imports TTDataAccess.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONO.SAM.OM.OM_Login
Imports WELNONO.BL_CASHIERS.BL.BL.Controls.clsBLCBSControls
Imports WELNONO.BL_CASHIERS.BL.BL.Common.clsBLCom
Imports WELNONO.DAL_CASHIERS.DAL.DAL.CSH
Imports WELNONO.WELNONOGEN
Imports WELNONO.CASHIERS.DAL
Partial Public Class OM_CSHInstLdgr

#Region "Compiler Services Variable Declaration"

    '*******************XML VARIABLES***************************

#End Region

    ''' <summary>
    ''' Validates cashier opening (HM6) or closing (HM7), then loads the cashier account into dsCsh
    ''' and returns "-1" or "0". AllowOverride lets a failed validation code still proceed to the
    ''' account lookup. The function also writes the evOMSplValue entity flag, but the early returns
    ''' at the login and V097 checks leave that flag untouched.
    ''' </summary>
    Private Function FnOnCshOpngNew(ByVal AllowOverride As Boolean) As Object

        Try
            Dim strRtn(2) As String             ''Define A String Array to hold return string from fuction call
            Dim strRtnCshAcct(2) As String
            Dim strValidationStCd As String

            ' The connection opened here is closed in Finally, so every early Return still
            ' releases it.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            If strMnuId = "HM6" Or strMnuId = "HM7" Then

                ' The Login column must hold two parts separated by a semicolon, which are passed
                ' to fnLoginUser; an empty value fails with V093.
                If dsCsh.Tables("TBLCONTROL").Rows(0).Item("Login") = "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V093", "VALIDATION", objTdll.FNReadResource("V093", strLang, "MSG"), "")
                    Return "0"
                End If

                Dim objLgn As WELNONO.SAM.OM.OM_Login = New WELNONO.SAM.OM.OM_Login
                Dim strRtnLoginName(2) As String
                Dim strLgn(2) As String

                strLgn = Split(dsCsh.Tables("TBLCONTROL").Rows(0).Item("Login"), ";")

                ' A value with no semicolon splits into one element, for example "abc" gives
                ' length 1, and fails with the same V093 message.
                If strLgn.Length > 1 Then
                    strRtnLoginName = objLgn.fnLoginUser(strUniqueID, strLgn(0), strLgn(1))
                    strRtnCshAcct(0) = strRtnLoginName(0)

                    ' A "0" from the login call replaces StrErrMsg with the login's own message
                    ' instead of appending to it.
                    If strRtnCshAcct(0) = "0" Then
                        StrErrMsg = strRtnLoginName(1)
                        Return strRtnCshAcct(0)
                    End If

                Else
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V093", "VALIDATION", objTdll.FNReadResource("V093", strLang, "MSG"), "")
                    Return "0"
                End If


            End If
            ' strValidationStCd is the message category used when validation fails and no override
            ' is given.
            If strMnuId = "HM7" Then
                strRtn(0) = objDalTxn.Fn_CSH_sChkCshAcctCls(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"),
                                                              dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"), strOprBrID,
                                                              dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)
                strValidationStCd = "VALIDATION"
            ElseIf strMnuId = "HM6" Then
                ' The three HM6 checks run as a chain, each only if the one before returned "-1".
                ' The category becomes BRExceptions only when the account-opening check is
                ' reached.
                strRtn(0) = objDalTxn.Fn_CSH_sSelVaultStatus(strUniqueID, strOprBrID, strBusnDt)
                strValidationStCd = "VALIDATION"
                If strRtn(0) = "-1" Then
                    strRtn(0) = objDalTxn.Fn_CSH_sValdnOnCSHOpen(strUniqueID, strOprBrID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"))
                    If strRtn(0) = "-1" Then
                        strRtn(0) = objDalTxn.Fn_CSH_sChkCshAcctOpng(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"),
                                                              dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"), strOprBrID,
                                                              dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)
                        strValidationStCd = "BRExceptions"
                    End If
                End If

            Else
                ' Other menus skip validation and count as passed.
                strRtn(0) = "-1"
            End If

            ' This reduces to "validation passed or override allowed". For example, a code "V050"
            ' with AllowOverride False goes to the Else branch, where "V050" is used as the
            ' message id.
            If (strRtn(0) = "-1") Or (strRtn(0) <> "-1" And AllowOverride = True) Then


                strRtnCshAcct = objDalTxn.Fn_CSH_sSelCshAcctID(strUniqueID, strOprBrID,
                                                             dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"),
                                                             strMnuId,
                                                             dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"),
                                                             dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)

                ' On success, strRtnCshAcct(1) is an XML result. Table 0 carries product and
                ' operation values, and table 1 carries the cashier account.
                If strRtnCshAcct(0) = "-1" Then
                    ' The XML result is parsed into the scratch DataSet dsDum; an empty result
                    ' leaves the status at "-1" and copies nothing.
                    dsDum = objTdll.FnXMLToDS(strRtnCshAcct(1), "")
                    If dsDum.Tables.Count <> 0 Then
                        If dsDum.Tables(0).Rows.Count <> 0 Then
                            ' PrdID must be copied before the account check below, which reads it
                            ' back from the header row.
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsDum.Tables(0).Rows(0).Item("PrdID")
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = dsDum.Tables(0).Rows(0).Item("ShowApprop")
                        End If

                        ' A missing second table stops the method with V097 and "0", before
                        ' evOMSplValue is set.
                        If dsDum.Tables.Count > 1 Then
                            If dsDum.Tables(1).Rows.Count <> 0 Then
                                ' The returned account id goes into TBLCONTROL's CshrID column,
                                ' not into the header row's CshrID.
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CshrID") = dsDum.Tables(1).Rows(0).Item("AcctID")
                                ' The header AcctID is checked only when filled in. A non-"0"
                                ' reply loads appropriation details, and "0" raises V002 against
                                ' the AcctID field.
                                If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") <> "" Then
                                    If objBLCom.Fn_SAM_sSelChkACNo(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")) <> "0" Then
                                        Call FnFetchAppropDet()
                                        strRtnCshAcct(0) = "-1"
                                    Else
                                        strRtnCshAcct(0) = "0"
                                        Dim strMsg As String = objXMLMsg.FnGetMsg("V002", strLang, "AcctID", "CSH_tInstLdgrHdr", ScrXmlCaption)
                                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strMsg, "")

                                    End If
                                End If
                            End If

                        Else
                            Dim strMsg As String = objXMLMsg.FnGetMsg("V097", strLang, "", "", ScrXmlCaption)
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V097", "VALIDATION", strMsg, "")

                            strRtnCshAcct(0) = "0"
                            Return strRtnCshAcct(0)
                        End If
                    End If

                End If

            Else

                strRtnCshAcct(0) = "0"
                ' The failing validation code doubles as the message resource id.
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strRtn(0), strValidationStCd, objTdll.FNReadResource(strRtn(0), strLang, "MSG"), "")

            End If
            ' Only an exact "0" clears the flag; any other status, including an unexpected one
            ' from the account lookup, sets it to "-1".
            If strRtnCshAcct(0) = "0" Then
                Call objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOMSplValue", "0")
            Else
                Call objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOMSplValue", "-1")      ''setting spl invoke value
            End If
            Return strRtnCshAcct(0)
        Catch Ex As Exception
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function


    ''' <summary>
    ''' Parses the denomination XML held in TBLCONTROL and swaps received and issued columns row by
    ''' row, then returns the changed XML. For HM6 a row with RecdCnt 5 and RecdAmt 500 becomes
    ''' IssdCnt 5 and IssdAmt 500, with the received columns set to 0. HM7 moves issued values into
    ''' received the same way. Rows whose count is zero, and all rows for other menus, are left as
    ''' they are.
    ''' </summary>
    Private Function FnBuildVaultDenomDetl() As String
        Try
            Dim dsTxn As DataSet
            dsTxn = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml"), "")
            ' The parsed XML must yield at least one table, because Tables(0) is read without a
            ' count check.
            If dsTxn.Tables(0).Rows.Count <> 0 Then
                For inti = 0 To dsTxn.Tables(0).Rows.Count - 1
                    Dim dtCshIssue As DataRow
                    dtCshIssue = dsTxn.Tables(0).Rows(inti)
                    If dtCshIssue("RecdCnt") <> 0 And (strMnuId = "HM6") Then
                        dtCshIssue("IssdCnt") = dtCshIssue("RecdCnt")
                        dtCshIssue("IssdAmt") = dtCshIssue("RecdAmt")
                        dtCshIssue("RecdCnt") = "0"
                        dtCshIssue("RecdAmt") = "0"
                    ElseIf dtCshIssue("IssdCnt") <> 0 And (strMnuId = "HM7") Then
                        dtCshIssue("RecdCnt") = dtCshIssue("IssdCnt")
                        dtCshIssue("RecdAmt") = dtCshIssue("IssdAmt")
                        dtCshIssue("IssdCnt") = "0"
                        dtCshIssue("IssdAmt") = "0"
                    End If
                    dtCshIssue = Nothing
                Next
            End If
            Return objTdll.FnDSToXML(dsTxn)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one row of TBLOMTASK describing how the screen should treat control CtlID: enable,
    ''' visible, read-only, row hide, clear, and which control gets focus. Any flag left at its
    ''' default is written as an empty string. Without IsNewDataRow the last existing row is
    ''' overwritten, so the table must already have a row; otherwise the index is -1.
    ''' </summary>
    Public Function FnTaskGroup(ByRef dsTask As DataSet, ByVal CtlID As String, Optional ByVal yRnEnable As Char = Nothing, _
                              Optional ByVal yRnVisible As Char = Nothing, Optional ByVal yRnReadOnly As Char = Nothing, _
                              Optional ByVal yRnRowHide As Char = Nothing, Optional ByVal yRnClearCtl As Char = Nothing, _
                              Optional ByVal FocusToCtlID As String = Nothing, Optional ByVal IsNewDataRow As Boolean = False) As Object
        Try
            Dim RowCount As Integer = dsTask.Tables("TBLOMTASK").Rows.Count - 1
            ' RowCount becomes equal to Rows.Count, so the check below always holds and a row is
            ' appended. For example, 2 rows gives index 1, then 2, and the new third row is
            ' filled.
            If IsNewDataRow = True Then
                RowCount = RowCount + 1
                If dsTask.Tables("TBLOMTASK").Rows.Count <= RowCount Then
                    Dim dtNewRw As DataRow = dsTask.Tables("TBLOMTASK").NewRow
                    dsTask.Tables("TBLOMTASK").Rows.Add(dtNewRw)
                End If
            End If
            dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("CTLID") = CtlID

            ' A Char parameter's default is Chr(0), so only an explicitly passed character is
            ' stored.
            If yRnEnable <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("ENABLE") = ""
            End If

            If yRnVisible <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("VISIBLE") = ""
            End If

            If yRnReadOnly <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("READONLY") = yRnReadOnly
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("READONLY") = ""
            End If

            If yRnRowHide <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("ROWHIDE") = yRnRowHide
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("ROWHIDE") = ""
            End If

            If yRnClearCtl <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("CLEARCTL") = yRnClearCtl
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("CLEARCTL") = ""
            End If

            ' In Visual Basic a string compared with Nothing treats Nothing as "", so both Nothing
            ' and "" write an empty focus target.
            If FocusToCtlID <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("FOCUSTOCTRL") = FocusToCtlID
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowCount).Item("FOCUSTOCTRL") = ""
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Returns a two-part result: element 0 is the status and element 1 is the response XML built
    ''' from dsCsh. A fresh dsCsh is created on each call, so nothing from an earlier request
    ''' survives.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            Dim strRtn(2) As String

            dsCsh = New DataSet
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            Call FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)

            ' For an IDH request in new mode, the operation is switched to "M" so the Select below
            ' takes the load path. The current user becomes the cashier, business activity is
            ' checked, and then the instrument group id is validated. CInt throws if InsGrpID is
            ' not numeric.
            If strIsIDH = "Y" And strOperation = "N" Then
                strConn = objBConfg.GetCnStr
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                strOperation = "M"
                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = strUserID
                strRtn(0) = FnOnCashBusnActNew()
                Call objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
                If strRtn(0) = "-1" Then
                    ' The whole array is replaced here, so on failure element 1 supplies the
                    ' message id used in the Else branch below.
                    strRtn = objDalTxn.Fn_CSH_svaldnInsGrpID(strUniqueID, strOprBrID, strBusnDt, CInt(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID")))
                End If
                objTxn.FuncCloseConnection(strUniqueID)

            Else
                strRtn(0) = "-1"
            End If

            If strRtn(0) <> "0" Then

                ' OprTag mirrors the operation only for these four menu ids.
                If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprTag") = strOperation
                End If


                Select Case strOperation

                    Case "N"

                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BusnDt") = strBusnDt
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = strOprBrID
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID") = strCyID
                        ' A new entry always starts at instrument group 1, stamped with the
                        ' current business date, branch and currency.
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = "1"

                        ' HM5_ABB is absent from this list, although it is handled at OprTag
                        ' above.
                        If (strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB") Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = strUserID
                            strConn = objBConfg.GetCnStr
                            objTxn.FuncCreateConnection(strUniqueID, strConn)
                            strRtn(0) = FnOnCashBusnActNew()
                            objTxn.FuncCloseConnection(strUniqueID)
                            Call objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
                        End If

                        ' Opening and closing screens hide the IDH checkbox, append a task row for
                        ' it and run FnOnCshOpngNew. They then point focus at the amount field
                        ' through a call that rewrites the last task row.
                        If strMnuId = "HM6" Or strMnuId = "HM7" Then
                            objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds|HideIDHCHK")
                            FnTaskGroup(dsCsh, "LCHKChkForIDH", "n"c, "n"c, "n"c, "y"c, "n"c, Nothing, True)
                            ' The opening or closing status is returned as is; it does not stop
                            ' the focus task that follows.
                            strRtn(0) = FnOnCshOpngNew(AllowOverride)
                            If strMnuId = "HM6" Then
                                FnTaskGroup(dsCsh, "TTBCSHOpening_TXTTxnAmount", , , , , , "TTBCSHOpening_TXTTxnAmount")
                            ElseIf strMnuId = "HM7" Then
                                FnTaskGroup(dsCsh, "TTBCSHClosure_TXTTxnAmount", , , , , , "TTBCSHClosure_TXTTxnAmount")
                            End If
                        End If

                        Call objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")

                    Case "V", "U", "M", "H", "G"

                        ' FnSelect loads the record, and denomination details are read only if
                        ' that load succeeds.
                        strRtn = FnSelect(strXml)
                        If strRtn(0) = "-1" Then
                            strRtn(0) = FnGetDenomDet()
                            ' For "G" a failure from FnGetDenomDet is ignored and the status is
                            ' forced back to "-1".
                            If strOperation = "G" Then
                                strRtn(0) = "-1"
                            End If
                        End If

                End Select
            Else
                strRtn(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strRtn(1), "Validation", objTdll.FNReadResource(strRtn(1), strLang, "MSG"), "")
            End If

            ' For any IDH request the operation tag is reset to "N". On HM4 and HM5 the amount
            ' field is made visible but disabled, not read-only, and not hidden.
            If strIsIDH = "Y" Then
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOprtnTag", "N")
                If strMnuId = "HM4" Or strMnuId = "HM5" Then
                    FnTaskGroup(dsCsh, "TTBCSHBusnsAct_TXTTxnAmount", "N"c, "Y"c, "N"c, "N"c)
                End If
            End If
            strRtn(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return strRtn
        Catch Ex As Exception
            Throw
        Finally
            ' Closes the connection again here, which also covers an exception raised while the
            ' IDH branch had it open.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches a save by operation code: the confirm codes go to FnConfirm, and "NF" and "GF"
    ''' save a draft. Any other code returns an array whose elements are all Nothing.
    ''' </summary>
    Public Function FnSetToDB(ByVal strXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strRtn(2) As String
            ' StrHdrFlds must be set before either save path runs.
            StrHdrFlds = "BrID,PrdID,AcctID"
            Call FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)

            Select Case strOperation
                Case "NC", "MC", "GC", "VA", "A", "R"
                    strRtn = FnConfirm(strXml, AllowOverride)
                Case "NF", "GF"
                    ' The screen DataSet is snapshotted as XML into strScrChangXML before the
                    ' draft is inserted.
                    strScrChangXML = objTdll.FnDSToXML(dsCsh)
                    strRtn = FnInsertDraft(strXml)
            End Select
            Return strRtn
        Catch Ex As Exception
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Deletes the ledger entries of instrument group strInsGrp and then its denomination detail,
    ''' both in one ReadCommitted transaction. Both succeed together or both roll back.
    ''' </summary>
    Public Function FnDeleteFrmDB(ByVal strXml As String) As String()
        Try
            Dim strRtn(2) As String

            Dim strDelRet(2) As String
            Call FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadCommitted)
            ' strTxnFlg marks the open transaction so the Catch block rolls back; a CInt failure
            ' on strInsGrp lands there too.
            strTxnFlg = "Y"

            strRtn = InstLdgr.FnDeleteInstLdgrEntry(strUniqueID, strOprBrID, _
                                               strBusnDt, CInt(strInsGrp), "CSH", "Y")

            If strRtn(0) = "-1" Then
                ' Denomination detail is deleted only after the ledger delete succeeded; a "0"
                ' here reports P031.
                strRtn = objDalTxn.Fn_CSH_sDenomDetail_DEL(strUniqueID, strInsGrp, strBusnDt, strOprBrID)
                If strRtn(0) = "0" Then
                    strMsgID = "P031"
                End If
            Else
                ' A failed ledger delete supplies its own message id in element 1.
                strMsgID = strRtn(1)
            End If

            ' Commit reports P002; any non-"-1" status rolls back and reports strMsgID.
            If strRtn(0) = "-1" Then
                objTxn.FuncCommitTransaction(strUniqueID)
                strDelRet(0) = "-1"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P002", "Process", objTdll.FNReadResource("P002", strLang, "MSG"), "")
            Else
                objTxn.FuncRollbackTransaction(strUniqueID)
                strDelRet(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
            End If

            strDelRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return strDelRet
        Catch Ex As Exception
            If strTxnFlg = "Y" Then objTxn.FuncRollbackTransaction(strUniqueID)
            Throw
        Finally
            ' The connection is closed after commit, rollback or an exception.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try

    End Function
    ''' <summary>
    ''' Builds parallel lists of parameter values and parameter names for a list lookup chosen by
    ''' strPurpose, then returns the lookup result as XML. "BSOPR" sends the menu and branch, and
    ''' "CSHID" sends only the branch. Any other purpose sends empty lists.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strXml As String) As String
        Try

            dsCsh = New DataSet
            Dim tmpArrList As Collection = New Collection()
            Dim tmpArrListParam As Collection = New Collection()

            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            strXml = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)

            With objBnkSysGen
                strUserID = .FnRtnEntColValue(ColnEntVar, "evUsrId")
                strMnuId = .FnRtnEntColValue(ColnEntVar, "evMnuId")
                strDateTime = .FnRtnEntColValue(ColnEntVar, "evDateTime")
            End With
            ' The unique id is the user id, menu id and date-time joined with no separator; it
            ' keys the lookup call.
            strUniqueID = strUserID & strMnuId & strDateTime

            If strPurpose = "BSOPR" Then

                With tmpArrList


                    ' Items are added without keys, so values and names pair up by position; their
                    ' order must match the name list.
                    .Add(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "EVMNUID"), Nothing, Nothing, Nothing)
                    .Add(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "EVBRID"), Nothing, Nothing, Nothing)
                End With
                With tmpArrListParam
                    .Add("@p_MnuID", Nothing, Nothing, Nothing)
                    .Add("@p_BrID", Nothing, Nothing, Nothing)
                End With
            ElseIf strPurpose = "CSHID" Then

                tmpArrList.Add(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "EVBRID"), Nothing, Nothing, Nothing)
                tmpArrListParam.Add("@p_OprBrID", Nothing, Nothing, Nothing)
            End If
            ' The component is initialised before the lookup, and the returned DataSet replaces
            ' dsCsh before it is serialised.
            objBnkSys.FuncInitComp()
            dsCsh = objBnkSys.FnRtnListItem(strUniqueID, strPurpose, tmpArrList, tmpArrListParam)
            Return objTdll.FnDSToXML(dsCsh)

        Catch Ex As Exception
            Throw

        End Try


    End Function

End Class
