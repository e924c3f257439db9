' Runs setup and field-change events for the cash instrument ledger screen, working on the shared
' dataset dsCsh, whose CSH_tInstLdgrHdr and TBLCONTROL tables are read and written only at row 0.
' The methods call data-access routines that return string arrays where element 0 is "-1" on
' success and element 1 usually carries XML, turn that XML into a DataSet, and copy first-row
' values into dsCsh. Validation failures are appended to StrErrMsg instead of thrown, and the
' method then reports "0". Paths branch on strMnuId: HM4, HM5 and their _ABB forms share one path,
' while HM6 and HM7 take others.
#Region "Imports Directives"
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDenomination
Imports WELNONO.CASHIERS.DAL
Imports WELNONO.CASHIERS.BL
#End Region
Partial Public Class OM_CSHInstLdgr

#Region "Variable Declaration"

#End Region

#Region "Set Zero"
    ''' <summary>
    ''' Fills the header's operation ID and the vault account in two dependent lookups, the vault
    ''' lookup running only when the operation lookup succeeded; returns "-1" when both calls
    ''' succeed, else "0". strResult is not declared here, so the class-level array is reused and
    ''' overwritten.
    ''' </summary>
    Private Function FnInitCashOpen() As String
        Try
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            dsDum = New DataSet()
            ' The operation is looked up by menu and operating branch, so each menu maps to its
            ' own operation for the branch.
            strResult = objDalTxn.Fn_SAM_sSelOperation(strUniqueID, strMnuId, strOprBrID)
            If strResult(0) = "-1" Then
                dsDum = objTdll.FnXMLToDS(strResult(1), "")
                If (dsDum.Tables.Count <> 0) Then
                    If (dsDum.Tables(0).Rows.Count <> 0) Then
                        ' Only the first returned row is used; an empty result still counts as
                        ' success and leaves OprID unchanged.
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") = dsDum.Tables(0).Rows(0)("OprtnID")
                        'I80114115 - 20141230 - Operation id is displayed after selecting expense head
                        dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnName") = dsDum.Tables(0).Rows(0)("OprtnName")
                    End If
                End If
                strResult(0) = "-1"
            Else
                strResult(0) = "0"
                ' Only a failed operation lookup produces a message (V039); a failed vault lookup
                ' below just returns "0" silently.
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V039", "VALIDATION", objTdll.FNReadResource("V039", strLang, "MSG"), "")
            End If

            If strResult(0) = "-1" Then
                dsDum = New DataSet()
                ' "VLT" asks for the vault account, whose AcctID becomes the header's default
                ' account.
                strResult = objDalTxn.Fn_CSH_tSelVaultACID(strUniqueID, "VLT")
                If strResult(0) = "-1" Then
                    dsDum = objTdll.FnXMLToDS(strResult(1), "")
                    If (dsDum.Tables.Count <> 0) Then
                        If (dsDum.Tables(0).Rows.Count <> 0) Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") = dsDum.Tables(0).Rows(0)("AcctID")
                        End If
                    End If
                    strResult(0) = "-1"
                Else
                    strResult(0) = "0"
                End If
            End If

            ' Element 0 is "-1" or "0" here, because each branch above sets it explicitly.
            Return strResult(0)
        Catch ex As Exception
            Throw
        Finally
            ' Runs on success and on rethrown exceptions, so the connection opened above is always
            ' released.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
#End Region

#Region "Event Raising"

    ''' <summary>
    ''' Reacts to a change in the control named by CtlID and returns a local three-slot array whose
    ''' element 0 is "-1" for success or "0" after a validation message was added; CtlIDs not
    ''' matched below return "-1" untouched. EventName is not read.
    ''' </summary>
    Private Function FnOnEvntRaise(ByVal CtlID As String, ByVal EventName As String) As String()
        Try
            Dim strResult() As String = New String(2) {}
            Dim dsAcctDesc As New DataSet

            strResult(0) = "-1"
            ' VB's And evaluates both operands, so the OprID field is read whatever CtlID is
            ' passed.
            If CtlID = "TXTOprID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") <> "" Then
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                ' Resolves the product for the chosen operation; the result fills PrdID, the
                ' operation name and whether the appropriation section is shown.
                strResult = objDalTxn.Fn_SAM_sSelOprtnPrdID(strUniqueID, CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID")), strMnuId)
                If strResult(0) = "-1" Then
                    dsDum = objTdll.FnXMLToDS(strResult(1), "")
                    If dsDum.Tables.Count <> 0 Then
                        If dsDum.Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID") = dsDum.Tables(0).Rows(0)("PrdID")
                            dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnName") = dsDum.Tables(0).Rows(0)("OprtnName")
                            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                'I80114115 - 20141209 - when clicking the Cheque Receipts Entry of correspondent banking it give BO errors saying the account is invalid
                                If strOperation = "M" And strIsIDH = "N" Then
                                    ' In modify mode with strIsIDH "N" the previously chosen
                                    ' account is cleared, so the user must pick an account
                                    ' matching the new operation's product.
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") = ""
                                End If
                                'ref #17873 Modified R5 
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("DOprID") = dsDum.Tables(0).Rows(0)("OprtnName")
                            End If
                            'I80114115 - 20141226 - the account number is searched according to the product
                            dsCsh.Tables("TBLCONTROL").Rows(0)("AppropReq") = dsDum.Tables(0).Rows(0)("ShowApprop")
                        End If
                    Else
                        ' This reset runs only when no table comes back; a table with zero rows
                        ' leaves the earlier PrdID and names in place.
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID") = ""
                        dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnName") = ""
                        If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("DOprID") = ""
                        End If
                        dsCsh.Tables("TBLCONTROL").Rows(0)("AppropReq") = ""
                    End If
                    strResult(0) = "-1"
                Else
                    ' The "Y" flag is passed on every failure path in this method and "N" on
                    ' success paths, for both operation and account.
                    FnTaskGroup(dsCsh, "TXTOprID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTOprID", False)
                    strResult(0) = "0"
                    Dim StrLclErmsg As String = objXMLMsg.FnGetMsg("V002", strLang, "OprID", "CSH_tInstLdgrHdr", ScrXmlCaption)
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", StrLclErmsg, "")
                End If
                ' Runs whether or not the product lookup succeeded; it sets the cash-exchange flag
                ' the denomination section reads, e.g. "Y" from the data layer gives
                ' CSHDenmDetl_CshXChg = "Y", anything else "N".
                If objDalTxn.Fn_SAM_sGetCshExBOID(strUniqueID, CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"))) = "Y" Then
                    dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_CshXChg") = "Y"
                Else
                    dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_CshXChg") = "N"
                End If
                ' After an operation change, control moves on to the account field.
                FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, Nothing, "TXTAcctID", False)

            ElseIf CtlID = "TXTAcctID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") <> "" Then
                objTxn.FuncCreateConnection(strUniqueID, strConn)

                ' Resets the account field's flag to "N" before validating, so a previous error
                ' marking is cleared.
                FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "N"c, "TXTAcctID", False)
                '#Region "Modified R5 ref #17873"
                If strOperation <> "M" Or (strOperation = "M" And strIsIDH = "N") Then
                    ' Full status validation runs when not in modify mode, or in modify mode with
                    ' strIsIDH "N"; the other modify case skips it and only checks appropriation
                    ' further down.
                    strResult = objDalTxn.Fn_SAM_sValdAcctStat(strUniqueID, _
                        CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID")), _
                        CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID")), _
                        CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID")), _
                        CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID")), strMnuId, strOprBrID)

                    If strResult(0) = "-1" Then
                        ' Uses the class fields strBrID, strPrdID and strAcctID, not the dsCsh row
                        ' values passed to the validation above; the account ID is then written
                        ' back from strAcctID.
                        StrLclRet = objDalTxn.FnGetDescFld(strUniqueID, strBrID, strPrdID, strAcctID)
                        If StrLclRet(0) = "-1" Then
                            dsAcctDesc = objTdll.FnXMLToDS(StrLclRet(1), "")
                            If dsAcctDesc.Tables.Count > 0 Then
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") = strAcctID
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("DBrID") = dsAcctDesc.Tables(0).Rows(0)("BrName")
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("DAcctID") = dsAcctDesc.Tables(0).Rows(0)("AccountName")
                            End If
                        End If
                        If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                            StrLclRet = objDalTxn.Fn_CSH_sSelImageCusID(strUniqueID, strBrID, strPrdID, strAcctID)
                            If StrLclRet(0) = "-1" Then
                                dsCsh.Tables("TBLCONTROL").Rows(0)("CusID") = StrLclRet(1)
                            End If
                        End If
                        ' FnFetchAppropDet returns "-1" when fine; any other value is used as a
                        ' message resource code, e.g. a returned code is read from resources,
                        ' appended, and the result becomes "0".
                        strResult(0) = FnFetchAppropDet()
                        If strResult(0) <> "-1" Then
                            FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTAcctID", False)
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strResult(0), "VALIDATION", objTdll.FNReadResource(strResult(0), strLang, "MSG"), "")
                            strResult(0) = "0"
                        Else
                            '#Region "account status valid"
                            FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "N"c, "TXTAcctID", False)
                            ' For HM4 menus the amount field is enabled only when the data layer
                            ' answers "Y" for this operation; HM6 and HM7 enable their opening or
                            ' closing amount field unconditionally.
                            If (strMnuId = "HM4" Or strMnuId = "HM4_ABB") And strIsIDH = "N" Then
                                StrLclRet = objDalTxn.Fn_CSH_sSelEntryAllowed(strUniqueID, _
                                    stroprID, strMnuId)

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


                            '#End Region

                        End If
                    Else
                        Dim dsErrorCode As New DataSet
                        FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTAcctID", False)
                        strResult(0) = "0"
                        ' On a failed status check element 1 holds an XML error list; each row's
                        ' ERRORNO, CTRL and VALUE become one message, with VALUE appended after
                        ' the caption text.
                        dsErrorCode = objTdll.FnXMLToDS(strResult(1), "")
                        'When strResult(0) <> "-1", the account is invalid for the operation because the account belongs to another operation. So wrong account is selected
                        For inti = 0 To dsErrorCode.Tables(0).Rows.Count - 1
                            Dim StrLclErmsg As String = objXMLMsg.FnGetMsg(dsErrorCode.Tables(0).Rows(inti).Item("ERRORNO"), strLang, dsErrorCode.Tables(0).Rows(inti).Item("CTRL"), "CSH_tInstLdgrHdr", ScrXmlCaption)
                            StrLclErmsg = StrLclErmsg + " " + dsErrorCode.Tables(0).Rows(inti).Item("VALUE")
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, dsErrorCode.Tables(0).Rows(inti).Item("ERRORNO"), "VALIDATION", StrLclErmsg, "")
                        Next
                        'EndR5
                    End If
                End If

                ' When the mode is "M" and strIsIDH is "N", the block above has already run
                ' this check.
                If strOperation = "M" And strIsIDH <> "N" Then
                    ' Same appropriation and amount-field handling as in the validated branch, so
                    ' both modify cases end in the same field state.
                    strResult(0) = FnFetchAppropDet()
                    If strResult(0) <> "-1" Then
                        FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTAcctID", False)
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strResult(0), "VALIDATION", objTdll.FNReadResource(strResult(0), strLang, "MSG"), "")
                        strResult(0) = "0"
                    Else
                        '#Region "account status valid"
                        FnTaskGroup(dsCsh, "TXTAcctID", Nothing, Nothing, Nothing, Nothing, "N"c, "TXTAcctID", False)
                        ' strIsIDH is not "N" inside this block, so this HM4 branch never runs
                        ' here; only HM6 and HM7 change a field.
                        If (strMnuId = "HM4" Or strMnuId = "HM4_ABB") And strIsIDH = "N" Then
                            StrLclRet = objDalTxn.Fn_CSH_sSelEntryAllowed(strUniqueID, _
                                stroprID, strMnuId)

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


                        '#End Region

                    End If
                End If
            ElseIf CtlID = "CBOCyID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CyID") <> "" Then
                '#Region "Modified R5 ref #17904"
                If strMnuId = "HM6" Or strMnuId = "HM7" Then
                    ' A currency change matters only on the opening (HM6) and closing (HM7) menus,
                    ' where the opening data is reloaded.
                    FnOnCshOpngNew(False)
                End If

            ElseIf CtlID = "CBOCVType" Then
                ' For the HM4/HM5 menus a non-empty CV type moves on to the instrument group
                ' field; other menus fall through with "-1".
                If (strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB") And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CVType") <> "" Then
                    FnTaskGroup(dsCsh, "TTNInsGrpID", Nothing, Nothing, Nothing, Nothing, Nothing, "TTNInsGrpID", False)
                    strResult(0) = "-1"
                End If
            End If


            Return strResult
        Catch ex As Exception
            Throw
        Finally
            ' Runs for every branch, including those that opened no connection: it opens the
            ' connection keyed by strUniqueID and closes it only when that call returns True.
            If objTxn.FuncCreateConnection(strUniqueID, strConn) Then
                objTxn.FuncCloseConnection(strUniqueID)
            End If
        End Try
    End Function
#End Region

#Region "Get Denomination Details & Complete Cash Denom "
    ''' <summary>
    ''' Loads the denomination XML for the current instrument group into TBLCONTROL and serializes
    ''' dsCsh into strResult(1); every path that does not throw returns "-1".
    ''' </summary>
    Private Function FnGetDenomDet() As String
        Try
            Dim strResult() As String = New String(2) {}
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            If strMnuId = "HM7" Then
                ' On HM7 element 0 of this call is the instrument group ID itself, not a status;
                ' "0" means none found and keeps the existing strInsGrp.
                strResult(0) = objDalTxn.Fn_CSH_sSelCSHInsGrpID(strUniqueID, strOprBrID, _
                    strCshrID, strBusnDt, "TCSH")
                If strResult(0) <> "0" Then
                    strInsGrp = strResult(0)
                End If
            End If
            ' strInsGrp "0" means no group, so no denominations are fetched and DenomXml is
            ' cleared.
            If strInsGrp <> "0" Then
                strResult = objDenom.FnGetDenomXml(strUniqueID, "CSH", strInsGrp, strOprBrID, strBusnDt)
                If strResult(0) = "-1" Then
                    dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = strResult(1)
                    ' Serializes dsCsh after DenomXml is set, so the XML includes the new
                    ' denominations; this string is not returned, only element 0 is.
                    strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                Else
                    ' A failed denomination lookup is not reported: it clears DenomXml and still
                    ' returns "-1".
                    strResult(0) = "-1"
                    dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""
                End If
            Else
                strResult(0) = "-1"
                dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""
            End If
            Return strResult(0)
        Catch ex As Exception
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
#End Region

#Region "Cash Business Activity"
    ''' <summary>
    ''' Checks the cashier's cash account before business-activity entry and, when allowed, moves
    ''' input to the operation field; returns "-1" or "0".
    ''' </summary>
    Private Function FnOnCashBusnActNew()
        Try
            Dim strResult() As String = New String(2) {}
            Dim strLclResult() As String = New String(2) {}
            strConn = objBConfg.GetCnStr

            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                ' Only the HM4/HM5 menus check the account, keyed by user, operating branch from
                ' TBLCONTROL, currency and business date; element 0 of the result doubles as the
                ' message code.
                strLclResult(0) = objDalTxn.Fn_CSH_sChkCshAcctForBO(strUniqueID, strUserID,
                    CStr(dsCsh.Tables("TBLCONTROL").Rows(0)("OprBrID")), _
                    CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CyID")), strBusnDt)
            Else
                ' Other menus skip the check and are treated as allowed.
                strLclResult(0) = "-1"
            End If

            If strLclResult(0) = "-1" Then
                FnTaskGroup(dsCsh, "TXTOprID", Nothing, Nothing, Nothing, Nothing, Nothing, "TXTOprID", False)
                strResult(0) = "-1"
            Else
                strResult(0) = "0"
                ' The failing code is looked up in the resource file, e.g. a returned code yields
                ' its message text, and the method returns "0".
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strLclResult(0), "VALIDATION", objTdll.FNReadResource(strLclResult(0), strLang, "MSG"), "")
            End If

            Return strResult(0)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region

End Class
