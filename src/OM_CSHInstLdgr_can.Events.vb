' Partial class code that reacts to control events on a form and validates cash opening, closing
' and business-activity entry, filling the shared dataset dsCsh (header table CSH_tInstLdgrHdr and
' control table TBLCONTROL, always read at row 0) from data-access lookups. The methods share one
' status convention: "-1" means success, and "0" means a validation failure whose text has been
' appended to the shared StrErrMsg, usually alongside a FnTaskGroup call naming the affected
' control. FnOnEvntRaise dispatches on the control ID and the menu code strMnuId, and sends
' currency changes on HM6/HM7 to FnOnCshOpngNew. FnGetDenomDet and FnOnCshOpngNew close their
' connection in Finally, and FnOnCashBusnActNew opens none.
#Region "IMPORTS"
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess

Imports WELNONO.CASHIERS.DAL
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDenomination
#End Region
Partial Public Class OM_CSHInstLdgr_can

#Region " Object Declaration "
    'Object for the Business component to be used

#End Region
#Region " Global Declaration "
#End Region
    ''' <summary>
    ''' Returns a string array whose element 0 is "-1" (success) or "0" (validation failure);
    ''' element 1 may carry XML or an error payload from the last DAL call. EventName is not read. A
    ''' control ID that matches no branch, or a matching control whose field is empty, returns "-1"
    ''' with no changes.
    ''' </summary>
    Private Function FnOnEvntRaise(ByVal CtlID As String, ByVal EventName As String) As String()
        Try
            ' VB sizes this array by upper bound, so it has three elements (0 to 2); only element
            ' 0 is preset.
            Dim StrLclRetVal(2) As String
            Dim dsLcl As New DataSet
            StrLclRetVal(0) = "-1"
            If CtlID = "TXTOprID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") <> "" Then
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                ' The DAL result replaces the whole array, so element 1 now holds the XML of the
                ' operation's product data when element 0 is "-1".
                StrLclRetVal = objDalTxn.Fn_SAM_sSelOprtnPrdID(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), strMnuId)
                If StrLclRetVal(0) = "-1" Then
                    ' A parsed result with no tables blanks the derived fields below. A table with
                    ' zero rows leaves the previous values in place.
                    dsDum = objTdll.FnXMLToDS(StrLclRetVal(1), "")
                    If dsDum.Tables.Count <> 0 Then
                        If dsDum.Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsDum.Tables(0).Rows(0).Item("PrdID")
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                'SMOD-UAT-011-44
                                If strOperation = "M" And strIsIDH = "N" Then
                                    ' In modify mode with strIsIDH "N", a changed operation clears
                                    ' any account already entered, so the account must be entered
                                    ' again under the new product.
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = ""
                                End If
                                'End SMOD-UAT-011-44
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DOprID") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                            End If
                            ' AppropReq copies the ShowApprop column of the lookup row.
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = dsDum.Tables(0).Rows(0).Item("ShowApprop")
                        End If
                    Else
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = ""
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = ""
                        If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DOprID") = ""
                        End If
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = ""
                    End If
                    StrLclRetVal(0) = "-1"
                Else
                    ' Any non-"-1" lookup result marks TXTOprID with flag "Y", turns the return
                    ' into "0" and appends message V002 for the OprID field.
                    FnTaskGroup(dsCsh, "TXTOprID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTOprID", False)
                    StrLclRetVal(0) = "0"
                    Dim strErrDesc As String = objXMLMsg.FnGetMsg("V002", strLang, "OprID", "CSH_tInstLdgrHdr", ScrXmlCaption)
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strErrDesc, "")
                End If
                ' This check runs whether or not the lookup above succeeded, so the CshXChg flag
                ' is always refreshed from the current OprID.
                If objDalTxn.Fn_SAM_sGetCshExBOID(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID")) = "Y" Then
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_CshXChg") = "Y"
                Else
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_CshXChg") = "N"
                End If
                ' Moves on to TXTAcctID after the operation has been handled.
                FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, Nothing, "TXTAcctID", False)
            ElseIf CtlID = "TXTAcctID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") <> "" Then
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                ' Clears the "Y" flag on TXTAcctID before validation; the branches below set it
                ' back to "Y" on failure.
                FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "N"c, "TXTAcctID", False)
                ' Parsed as (strOperation = "M") = False, so the status check runs for every
                ' operation other than "M", and for "M" only when strIsIDH is "N".
                If strOperation = "M" = False _
                    Or (strOperation = "M" And strIsIDH = "N") Then
                    StrLclRetVal = objDalTxn.Fn_SAM_sValdAcctStat(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID"), strMnuId, strOprBrID)
                    If StrLclRetVal(0) = "-1" Then
                        ' The description lookup is keyed by the class fields strBrID, strPrdID
                        ' and strAcctID, not by the header row. The account ID written back into
                        ' the row is strAcctID.
                        StrLclRet = objDalTxn.FnGetDescFld(strUniqueID, strBrID, strPrdID, strAcctID)
                        If StrLclRet(0) = "-1" Then
                            dsLcl = objTdll.FnXMLToDS(StrLclRet(1), "")
                            If dsLcl.Tables.Count > 0 Then
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = strAcctID
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DBrID") = dsLcl.Tables(0).Rows(0).Item("BrName")
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DAcctID") = dsLcl.Tables(0).Rows(0).Item("AccountName")
                            End If
                        End If
                        If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                            ' On these menus, the customer ID returned for the account goes into
                            ' TBLCONTROL.CusID. A failed lookup leaves CusID unchanged.
                            StrLclRet = objDalTxn.Fn_CSH_sSelImageCusID(strUniqueID, strBrID, strPrdID, strAcctID)
                            If StrLclRet(0) = "-1" Then
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CusID") = StrLclRet(1)
                            End If
                        End If
                        ' FnFetchAppropDet returns "-1" or a message code. A code is looked up
                        ' with FNReadResource, appended as a validation message, and the event
                        ' result becomes "0".
                        StrLclRetVal(0) = FnFetchAppropDet()
                        If StrLclRetVal(0) <> "-1" Then
                            FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTAcctID", False)
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrLclRetVal(0), "VALIDATION", objTdll.FNReadResource(StrLclRetVal(0), strLang, "MSG"), "")
                            StrLclRetVal(0) = "0"
                        Else
                            FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "N"c, "TXTAcctID", False)
                            ' After a successful appropriation fetch, the amount control used next
                            ' depends on the menu. HM4 moves to the business-activity amount only
                            ' when Fn_CSH_sSelEntryAllowed returns "Y" in element 1. HM6 moves to
                            ' the opening amount and HM7 to the closing amount.
                            If (strMnuId = "HM4" Or strMnuId = "HM4_ABB") And strIsIDH = "N" Then
                                StrLclRet = objDalTxn.Fn_CSH_sSelEntryAllowed(strUniqueID, stroprID, strMnuId)
                                If StrLclRet(0) = "-1" Then
                                    If StrLclRet(1) = "Y" Then
                                        FnTaskGroup(dsCsh, "TTBCSHBusnsAct_TXTTxnAmount", Nothing, Nothing, Nothing, Nothing, Nothing, "TTBCSHBusnsAct_TXTTxnAmount", False)
                                    End If
                                End If
                            ElseIf strMnuId = "HM6" Then
                                FnTaskGroup(dsCsh, "TTBCSHOpening_TXTTxnAmount", Nothing, Nothing, Nothing, Nothing, Nothing, "TTBCSHOpening_TXTTxnAmount", False)
                            ElseIf strMnuId = "HM7" Then
                                FnTaskGroup(dsCsh, "TTBCSHClosure_TXTTxnAmount", Nothing, Nothing, Nothing, Nothing, Nothing, "TTBCSHClosure_TXTTxnAmount", False)
                            End If
                        End If
                    Else
                        Dim dsActChk As New DataSet
                        FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTAcctID", False)
                        StrLclRetVal(0) = "0"
                        ' When the status check fails, element 1 holds XML with one row per
                        ' problem, each with ERRORNO, CTRL and VALUE columns.
                        dsActChk = objTdll.FnXMLToDS(StrLclRetVal(1), "")
                        For inti = 0 To dsActChk.Tables(0).Rows.Count - 1
                            Dim strErrDesc As String = objXMLMsg.FnGetMsg(dsActChk.Tables(0).Rows(inti).Item("ERRORNO"), strLang, dsActChk.Tables(0).Rows(inti).Item("CTRL"), "CSH_tInstLdgrHdr", ScrXmlCaption)
                            ' Each message is the text for that error number and control, followed
                            ' by a space and the row's VALUE. For example, a row with ERRORNO
                            ' "E1", CTRL "AcctID" and VALUE "X" produces "<text for E1 on AcctID>
                            ' X".
                            strErrDesc = strErrDesc + " " + dsActChk.Tables(0).Rows(inti).Item("VALUE")
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsActChk.Tables(0).Rows(inti).Item("ERRORNO"), "VALIDATION", strErrDesc, "")
                        Next
                    End If
                End If
                ' In modify mode with strIsIDH "N" the block above has already run.
                If strOperation = "M" And strIsIDH <> "N" Then
                    ' Modify mode with any other strIsIDH skips the status and description lookups
                    ' and goes straight to the appropriation fetch. The account's other details
                    ' stay as loaded.
                    StrLclRetVal(0) = FnFetchAppropDet()
                    If StrLclRetVal(0) <> "-1" Then
                        FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTAcctID", False)
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrLclRetVal(0), "VALIDATION", objTdll.FNReadResource(StrLclRetVal(0), strLang, "MSG"), "")
                        StrLclRetVal(0) = "0"
                    Else
                        FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "N"c, "TXTAcctID", False)
                        If (strMnuId = "HM4" Or strMnuId = "HM4_ABB") And strIsIDH = "N" Then
                            StrLclRet = objDalTxn.Fn_CSH_sSelEntryAllowed(strUniqueID, stroprID, strMnuId)
                            If StrLclRet(0) = "-1" Then
                                If StrLclRet(1) = "Y" Then
                                    FnTaskGroup(dsCsh, "TTBCSHBusnsAct_TXTTxnAmount", Nothing, Nothing, Nothing, Nothing, Nothing, "TTBCSHBusnsAct_TXTTxnAmount", False)
                                End If
                            End If
                        ElseIf strMnuId = "HM6" Then
                            FnTaskGroup(dsCsh, "TTBCSHOpening_TXTTxnAmount", Nothing, Nothing, Nothing, Nothing, Nothing, "TTBCSHOpening_TXTTxnAmount", False)
                        ElseIf strMnuId = "HM7" Then
                            FnTaskGroup(dsCsh, "TTBCSHClosure_TXTTxnAmount", Nothing, Nothing, Nothing, Nothing, Nothing, "TTBCSHClosure_TXTTxnAmount", False)
                        End If
                    End If
                End If
            ElseIf CtlID = "CBOCyID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID") <> "" Then
                ' On HM6/HM7, a currency change runs the cash opening and closing validation. Its
                ' return value is discarded, so the outcome reaches the caller only through
                ' StrErrMsg and the evOMSplValue entry set there; this branch itself always
                ' returns "-1".
                If strMnuId = "HM6" Or strMnuId = "HM7" Then
                    FnOnCshOpngNew()
                End If
            ElseIf CtlID = "CBOCVType" AndAlso ((strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB") _
                    And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CVType") <> "") Then
                ' Sets element 0 to "-1" again, matching the preset value.
                FnTaskGroup(dsCsh, "TTNInsGrpID", Nothing, Nothing, Nothing, Nothing, Nothing, "TTNInsGrpID", False)
                StrLclRetVal(0) = "-1"
            End If
            Return StrLclRetVal
        Catch ex As Exception
            Throw
        Finally
            ' The close happens only when FuncCreateConnection returns True for strUniqueID, so
            ' the CBOCyID and CBOCVType branches, which open nothing before this point, go through
            ' the same call.
            If objTxn.FuncCreateConnection(strUniqueID, strConn) = True Then
                objTxn.FuncCloseConnection(strUniqueID)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Loads the denomination XML for the current instrument group into
    ''' TBLCONTROL.CSHDenmDetl_DenomXml. Every path that does not throw returns "-1", so missing
    ''' data only blanks that column and never reports a failure.
    ''' </summary>
    Private Function FnGetDenomDet() As String
        Try
            Dim StrLclRetVal(2) As String
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            ' On HM7, the instrument group found for the cashier, branch and business date
            ' replaces strInsGrp. A "0" answer keeps whatever strInsGrp already held.
            If strMnuId = "HM7" Then
                StrLclRetVal(0) = objDalTxn.Fn_CSH_sSelCSHInsGrpID(strUniqueID, strOprBrID, strCshrID, strBusnDt, "TCSH")
                If StrLclRetVal(0) <> "0" Then
                    strInsGrp = StrLclRetVal(0)
                End If
            End If
            ' A group of "0" means there is none, so the denomination column is cleared instead of
            ' being fetched.
            If strInsGrp <> "0" Then
                StrLclRetVal = objDenom.FnGetDenomXml(strUniqueID, "CSH", strInsGrp, strOprBrID, strBusnDt)
                If StrLclRetVal(0) = "-1" Then
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = StrLclRetVal(1)
                    ' The XML built from ColnEntVar and dsCsh goes into element 1, but only
                    ' element 0 is returned.
                    StrLclRetVal(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                Else
                    StrLclRetVal(0) = "-1"
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = ""
                End If
            Else
                StrLclRetVal(0) = "-1"
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = ""
            End If
            Return StrLclRetVal(0)
        Catch ex As Exception
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
    ''' <summary>
    ''' Has no declared return type, so it returns an Object holding "-1" or "0". The return is "-1"
    ''' when the cashier-account check passes or does not apply to the menu. Otherwise it is "0",
    ''' with the check's code turned into a validation message.
    ''' </summary>
    Private Function FnOnCashBusnActNew()
        Try
            Dim StrLclRetVal(2), strLclRetVal1(2) As String
            strConn = objBConfg.GetCnStr

            'Override to allow validate cashier account for ballance online in custom changes for cash
            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                ' Only HM4/HM5 and their _ABB variants check the user's cash account for the
                ' operating branch, currency and business date. Other menus pass straight through
                ' as "-1".
                strLclRetVal1(0) = objDalTxn.Fn_CSH_sChkCshAcctForBO(strUniqueID, strUserID, dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprBrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)
            Else
                strLclRetVal1(0) = "-1"
            End If
            If strLclRetVal1(0) = "-1" Then
                FnTaskGroup(dsCsh, "TXTOprID", Nothing, Nothing, Nothing, Nothing, Nothing, "TXTOprID", False)
                StrLclRetVal(0) = "-1"
            Else
                ' strLclRetVal1(0) holds a message code here, and FNReadResource resolves it to
                ' the appended text.
                StrLclRetVal(0) = "0"  'Validation Error
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strLclRetVal1(0), "VALIDATION", objTdll.FNReadResource(strLclRetVal1(0), strLang, "MSG"), "")
            End If
            Return StrLclRetVal(0)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Validates cash opening (HM6) or closing (HM7) and, when this passes or AllowOverride is
    ''' True, loads the product and cashier account into dsCsh. The final status is mirrored into
    ''' the ColnEntVar entry evOMSplValue. The early returns, however, exit before that entry is
    ''' set.
    ''' </summary>
    Private Function FnOnCshOpngNew(Optional ByVal AllowOverride As Boolean = False)
        Try
            Dim strLclRetVal1(2), strLclRetVal2(2) As String
            Dim strErrDesc, VldType As String
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            If strMnuId = "HM6" Or strMnuId = "HM7" Then
                ' TBLCONTROL.Login must hold a user and a second value separated by ";". An empty
                ' value, or one without ";", fails with message V093.
                If dsCsh.Tables("TBLCONTROL").Rows(0).Item("Login") = "" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V093", "VALIDATION", objTdll.FNReadResource("V093", strLang, "MSG"), "")
                    Return "0"
                Else
                    Dim objOML As New WELNONO.SAM.OM.OM_Login
                    Dim strLoginRetVal(2) As String
                    Dim arrLogin(2) As String
                    arrLogin = Split(dsCsh.Tables("TBLCONTROL").Rows(0).Item("Login"), ";")
                    If arrLogin.Length > 1 Then
                        strLoginRetVal = objOML.fnLoginUser(strUniqueID, arrLogin(0), arrLogin(1))
                        strLclRetVal2(0) = strLoginRetVal(0)
                        If strLclRetVal2(0) = "0" Then
                            ' A failed login replaces StrErrMsg with the login's message instead
                            ' of appending to it, so earlier messages are lost.
                            StrErrMsg = strLoginRetVal(1)
                            Return strLclRetVal2(0)
                        End If
                    Else
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V093", "VALIDATION", objTdll.FNReadResource("V093", strLang, "MSG"), "")
                        Return "0"
                    End If
                End If
            End If
            If strMnuId = "HM7" Then
                ' HM7 runs a single closing check. Its failure is reported with message type
                ' VALIDATION.
                strLclRetVal1(0) = objDalTxn.Fn_CSH_sChkCshAcctCls(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"), strOprBrID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)
                VldType = "VALIDATION"
            ElseIf strMnuId = "HM6" Then
                ' HM6 runs three checks in order, each only if the previous one returned "-1". The
                ' message type becomes BRExceptions only for the last check, so, for example, a
                ' vault-status failure is reported as VALIDATION.
                strLclRetVal1(0) = objDalTxn.Fn_CSH_sSelVaultStatus(strUniqueID, strOprBrID, strBusnDt)
                VldType = "VALIDATION"
                If strLclRetVal1(0) = "-1" Then
                    strLclRetVal1(0) = objDalTxn.Fn_CSH_sValdnOnCSHOpen(strUniqueID, strOprBrID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"))
                    If strLclRetVal1(0) = "-1" Then
                        strLclRetVal1(0) = objDalTxn.Fn_CSH_sChkCshAcctOpng(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"), strOprBrID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)
                        VldType = "BRExceptions"
                    End If
                End If
            Else
                strLclRetVal1(0) = "-1"   'No Validation
            End If
            ' With AllowOverride set, any failing check is ignored and the account lookup runs
            ' anyway. For example, an HM6 opening check that returns a code with AllowOverride
            ' False goes to the Else branch, is reported as BRExceptions, and sets evOMSplValue to
            ' "0".
            If strLclRetVal1(0) = "-1" Or (strLclRetVal1(0) <> "-1" And AllowOverride) Then
                strLclRetVal2 = objDalTxn.Fn_CSH_sSelCshAcctID(strUniqueID, strOprBrID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID"), strMnuId, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID"), strBusnDt)
                If strLclRetVal2(0) = "-1" Then
                    ' The lookup returns up to two tables: the first holds the product, operation
                    ' name and ShowApprop, and the second holds the cashier account ID.
                    dsDum = objTdll.FnXMLToDS(strLclRetVal2(1), "")
                    If dsDum.Tables.Count <> 0 Then
                        If dsDum.Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsDum.Tables(0).Rows(0).Item("PrdID")
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = dsDum.Tables(0).Rows(0).Item("ShowApprop")
                        End If
                        ' A result with only the first table fails with V097 and returns early. A
                        ' result with no tables at all leaves the status at "-1".
                        If dsDum.Tables.Count > 1 Then
                            If dsDum.Tables(1).Rows.Count <> 0 Then
                                ' The account ID from the second table is stored as
                                ' TBLCONTROL.CshrID, while the header's CshrID is not touched.
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CshrID") = dsDum.Tables(1).Rows(0).Item("AcctID")
                                If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") <> "" Then
                                    Dim StrRetVal As String
                                    ' When an account is already entered, it is checked again
                                    ' against the header's branch and the product just loaded. A
                                    ' "0" answer fails with V002 on AcctID.
                                    StrRetVal = objBLCom.Fn_SAM_sSelChkACNo(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID"))
                                    If StrRetVal <> "0" Then
                                        ' The result of FnFetchAppropDet is not checked here; the
                                        ' status is set to "-1" regardless.
                                        FnFetchAppropDet()
                                        strLclRetVal2(0) = "-1"
                                    Else
                                        strLclRetVal2(0) = "0"
                                        strErrDesc = objXMLMsg.FnGetMsg("V002", strLang, "AcctID", "CSH_tInstLdgrHdr", ScrXmlCaption)
                                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strErrDesc, "")

                                    End If
                                End If
                            End If
                        Else
                            strErrDesc = objXMLMsg.FnGetMsg("V097", strLang, "", "", ScrXmlCaption)
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V097", "VALIDATION", strErrDesc, "")
                            strLclRetVal2(0) = "0"
                            Return strLclRetVal2(0)
                        End If
                    End If
                End If
            Else
                ' The failing check's code is turned into a message under the message type chosen
                ' above.
                strLclRetVal2(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strLclRetVal1(0), VldType, objTdll.FNReadResource(strLclRetVal1(0), strLang, "MSG"), "")
            End If
            ' Only an exact "0" maps to "0". Any other status, including an unchanged non-"-1"
            ' code from the account lookup, maps to "-1".
            If strLclRetVal2(0) = "0" Then
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOMSplValue", "0")
            Else
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOMSplValue", "-1")
            End If
            Return strLclRetVal2(0)
        Catch ex As Exception
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function


End Class
