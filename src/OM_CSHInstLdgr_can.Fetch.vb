' Rebuilds the instrument ledger screen data for a record being reopened. FnFetchForHDU parses the
' incoming screen XML into dsCsh and then fills it by strOperation: from the unauthorised
' transaction for U, through FnFetchForEdit for H, or from a saved draft for G. FnFetchForEdit
' runs the group checks for M, H and V and loads the header count and transaction details. For
' menus HM4, HM5 and their _ABB forms the details become a grid built by FnGetXMLForGrd, which
' also totals cash per currency; for other menus they go into BOXML. All three methods share dsCsh
' and other class fields, and each fetch returns a status in element 0 ("-1" on success) and the
' re-serialised screen XML in element 1.
Imports System.Data.SqlClient
Imports TTDataAccess.FRW
Imports WELNONO.CASHIERS.DAL
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTDraft
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTCurrency
Imports WELNONO.WELNONOGEN

Partial Public Class OM_CSHInstLdgr_can

    'Doubt The Usage

#Region "Public Function"

    ''' <summary>
    ''' Fills dsCsh for one reopened record and returns it as XML, with "-1" in element 0 when the
    ''' chosen branch completed.
    ''' </summary>
    Private Function FnFetchForHDU(ByVal strXml As String) As String()
        Dim strBOXML As String
        Dim intTotHdrcnt As Integer

            Try
                Dim StrRetval As String()

                ' The connection is keyed by strUniqueID, so the data access calls below name it
                ' by that key and not by an object.
                strConn = objBConfg.GetCnStr

                objTxn.FuncCreateConnection(strUniqueID, strConn)

                ' Three slots (0 to 2). An operation other than U, H or G leaves element 0 empty,
                ' which the status check below treats as failure.
                ReDim StrRetval(2)

                dsApproval = New DataSet
                dsCsh = New DataSet

                ' Loads the screen XML into dsCsh. The code below writes straight to row 0 of
                ' CSH_tInstLdgrHdr, TBLCONTROL and TBLCONTROLDEF, so the incoming XML must supply
                ' those rows.
                objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)

                Select Case strOperation
                    Case "U"
                        ' First lookup: the unauthorised record supplies the group and operation
                        ' IDs that are copied into the header row.
                        StrRetval = objDalTxn.Fn_CSH_sCSelUNAuthorisedRec(strUniqueID, strPKID)
                        dsApproval = objTdll.FnXMLToDS(StrRetval(1), "")
                        With dsApproval
                            If .Tables(0).Rows.Count <> 0 Then
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = .Tables(0).Rows(0).Item("InsGrpID")
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = .Tables(0).Rows(0).Item("OprID")
                            End If
                        End With
                        With objApprval
                            ' Second lookup: the pending transaction supplies the operation ID and
                            ' group that drive the count and key-field queries below.
                            StrRetval = .FnGETUnAuthTXN(strUniqueID, strPKID)
                        End With
                        dsApproval = objTdll.FnXMLToDS(StrRetval(1), "")
                        With dsApproval
                            If .Tables(0).Rows.Count <> 0 Then
                                stroprID = .Tables(0).Rows(0).Item("OprtnID")
                                strInsGrp = .Tables(0).Rows(0).Item("InsGrpID")
                                ' The date is rewritten as dd-MM-yyyy before it is passed to the
                                ' count and key-field queries.
                                strBusnDt = Format(CDate(strBusnDt), "dd-MM-yyyy")

                                StrRetval = objDalTxn.Fn_CSH_sSelHdrCntForInsGrpID(strUniqueID, strInsGrp, strOprBrID, strBusnDt, strIsIDH)
                                ' An empty count result leaves intTotHdrcnt at 0, so HdrCnt is
                                ' written as 0.
                                If StrRetval(1) <> "" Then
                                    intTotHdrcnt = CInt(StrRetval(1))
                                End If

                                Dim dsTemp As DataSet = New DataSet

                                Dim strFrmBusnDt As String = dsApproval.Tables(0).Rows(0).Item("BusnDt")
                                ' Row 0 of this result supplies branch, product, account and
                                ' cashier for the header.
                                StrRetval = objDalTxn.Fn_CSH_sSelInstLdgrKeyFlds(strUniqueID, stroprID, strOprBrID, strInsGrp, strBusnDt)
                                dsTemp = objTdll.FnXMLToDS(StrRetval(1), "")

                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = dsTemp.Tables(0).Rows(0).Item("BrId")
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsTemp.Tables(0).Rows(0).Item("PrdID")

                                ' HM6 and HM7 take the account from TxnAcctID; every other menu
                                ' takes it from AcctID.
                                If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = dsTemp.Tables(0).Rows(0).Item("TxnAcctID")
                                Else
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = dsTemp.Tables(0).Rows(0).Item("AcctID")
                                End If

                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = dsTemp.Tables(0).Rows(0).Item("CshrID")

                                If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                    strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID")
                                    strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID")
                                    strAcctID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")

                                    ' For the HM4 and HM5 family the customer ID is looked up from
                                    ' the branch, product and account just written to the header.
                                    ' It is stored only when the call reports "-1".
                                    StrLclRet = objDalTxn.Fn_CSH_sSelImageCusID(strUniqueID, strBrID, strPrdID, strAcctID)
                                    If StrLclRet(0) = "-1" Then
                                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("CusID") = StrLclRet(1)
                                    End If
                                End If

                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = intTotHdrcnt
                                If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                    ' FnGetTxnDetForEdit is called again here and its result is
                                    ' turned into grid XML. That call also sets
                                    ' CSHDenmDetl_DenomDet and OprtnDet_GridRecCnt in TBLCONTROL.
                                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = FnGetXMLForGrd(FnGetTxnDetForEdit())
                                Else
                                    ' Other menus keep only element 0 of the transaction details
                                    ' as the raw BOXML string.
                                    strBOXML = FnGetTxnDetForEdit()(0)
                                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strBOXML
                                End If
                                If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                    ' strBOXML is assigned only in the BOXML branch above. HM6 and
                                    ' HM7 always take that branch, so it is set by the time it is
                                    ' passed here.
                                    FnReturnDenomString(strBOXML)
                                End If
                                StrRetval(0) = "-1"
                            End If
                        End With
                    Case "H"
                        ' The held operation reuses FnFetchForEdit, and that call's status and XML
                        ' become this method's result.
                        StrRetval = FnFetchForEdit()
                    Case "G"
                        ' Sets evTaskName to HideKeyFlds in the entity values before the draft is
                        ' read.
                        objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
                        ' Element 1 of the draft result is the saved screen XML, which may be
                        ' escaped once or twice.
                        StrRetval = objDraft.FnGetDraft(strUniqueID, strPKID)
                        ' The double-escaped forms do not contain "&lt;" or "&gt;", so the first
                        ' two replaces leave them alone and the last two unescape them. For
                        ' example, "&amp;lt;BOXML&amp;gt;" becomes "<BOXML>".
                        StrRetval(1) = StrRetval(1).Replace("&lt;", "<")
                        StrRetval(1) = StrRetval(1).Replace("&gt;", ">")
                        StrRetval(1) = StrRetval(1).Replace("&amp;gt;", ">")
                        StrRetval(1) = StrRetval(1).Replace("&amp;lt;", "<")

                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = GetTagValue(StrRetval(1), "BOXML")
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = GetTagValue(StrRetval(1), "HdrCnt")

                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = GetTagValue(StrRetval(1), "OprID")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = GetTagValue(StrRetval(1), "BrID")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = GetTagValue(StrRetval(1), "CshrID")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID") = GetTagValue(StrRetval(1), "CyID")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = GetTagValue(StrRetval(1), "PrdID")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = GetTagValue(StrRetval(1), "AcctID")
                        ' A draft always reloads with InsGrpID "1", whatever group it was saved
                        ' under.
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = "1"
                        ' The draft key is kept in TBLCONTROLDEF so the screen can refer back to
                        ' the draft.
                        dsCsh.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = strPKID
                        If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then

                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = GetTagValue(StrRetval(1), "OprtnDet_GrdXml")
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DAcctID") = GetTagValue(StrRetval(1), "DAcctID")
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DBrID") = GetTagValue(StrRetval(1), "DBrID")

                            Dim StrTxnDet As String()
                            ' BOXML holds several detail XML chunks joined by "|". Each chunk
                            ' becomes one entry for FnGetXMLForGrd.
                            StrTxnDet = dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML").split("|")

                            ' Replaces the grid XML read from the draft above with one rebuilt
                            ' from BOXML. This also refreshes the denomination totals and the grid
                            ' row count.
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = FnGetXMLForGrd(StrTxnDet)
                        End If
                End Select

                ' Only "-1" counts as success. Any other status, including an empty one, appends
                ' message 1005 to StrErrMsg.
                If StrRetval(0) = "-1" Then
                Else
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "1005", "ERROR", objTdll.FNReadResource("1005", "en-US", "MSG"), "")


                End If

                ' Element 1 is overwritten with the updated screen XML and the errors, so callers
                ' read status from element 0 and data from element 1.
                StrRetval(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                Return StrRetval
            Catch
                Throw
            Finally
                ' Runs on success and when the exception is rethrown, closing the connection
                ' opened under strUniqueID.
                objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    ''' <summary>
    ''' Checks that the instrument group can be edited for M, H or V and loads its header count and
    ''' details into dsCsh. It returns the same status/XML pair as FnFetchForHDU.
    ''' </summary>
    Private Function FnFetchForEdit() As String()
        Dim StrTxnDet As String()

            Try
                Dim StrRetval(2) As String
                strConn = objBConfg.GetCnStr
                ReDim StrRetval(2)
                Dim intHdrCnt As Integer
                Dim strBOXML As String
                Dim strHDU As String

                ' Any other operation skips all checks and returns an empty status with the
                ' unchanged screen XML.
                If strOperation = "M" Or strOperation = "H" Or strOperation = "V" Then

                    ' Element 0 of the detail array is either a status code ("2", "0" or "3") or
                    ' the first detail XML chunk.
                    StrTxnDet = FnGetTxnDetForEdit()

                    ' Each status code ends the fetch with status "0" and its own message: V038,
                    ' V002 (built with the InsGrpID caption) or P019.
                    If StrTxnDet(0) = "2" Then
                        StrRetval(0) = "0"
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V038", "Process", objTdll.FNReadResource("V038", strLang, "MSG"), "")
                    ElseIf StrTxnDet(0) = "0" Then
                        StrRetval(0) = "0"
                        Dim strErrDesc As String = clsXMLMessage.FnAssgnMsgParam(clsXMLMessage.FnReadCaption(ScrXmlCaption, "CSH_tInstLdgrHdr", "InsGrpID"), objTdll.FNReadResource("V002", strLang, "MSG"))
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strErrDesc, "")

                    ElseIf StrTxnDet(0) = "3" Then
                        StrRetval(0) = "0"

                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "Process", objTdll.FNReadResource("P019", strLang, "MSG"), "")
                    Else

                        ' The connection is opened only on this path, but the Finally below closes
                        ' it on every path.
                        objTxn.FuncCreateConnection(strUniqueID, strConn)

                        'SP Change
                        Select Case strOperation
                            Case "M"
                                ' strHDU maps M to "N", V to "V" and H to "Y" for the group check
                                ' query.
                                strHDU = "N"
                            Case "V"
                                strHDU = "V"
                            Case "H"
                                strHDU = "Y"
                        End Select

                        With objDalTxn
                            StrRetval = .Fn_CSH_sSelChkForInsGrpID(strUniqueID, strHDU, strBusnDt, strOprBrID, strInsGrp, strIsIDH)
                        End With

                        ' If the group check does not return "-1", its result is passed back as-is
                        ' with no message added.
                        If StrRetval(0) = "-1" Then
                            With objDalTxn
                                StrRetval = .Fn_CSH_sSelHdrCntForInsGrpID(strUniqueID, strInsGrp, strOprBrID, strBusnDt, strIsIDH)
                                ' An empty count leaves intHdrCnt at 0.
                                If StrRetval(1) <> "" Then
                                    intHdrCnt = CInt(StrRetval(1))
                                End If

                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = stroprID
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = intHdrCnt
                                ' The held operation "H" always takes the BOXML path.
                                If (strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB") And strOperation <> "H" Then
                                    ' StrTxnDet is the array from the first FnGetTxnDetForEdit
                                    ' call, now used in full as grid chunks.
                                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = FnGetXMLForGrd(StrTxnDet)
                                Else

                                    ' FnGetTxnDetForEdit is called a second time, and only element
                                    ' 0 is kept as BOXML.
                                    strBOXML = FnGetTxnDetForEdit()(0)
                                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strBOXML


                                End If

                                If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                    ' HM6 and HM7 always take the BOXML branch, so strBOXML is set
                                    ' before this call.
                                    FnReturnDenomString(strBOXML)
                                End If
                                StrRetval(0) = "-1"
                            End With

                        End If
                    End If

                End If

                ' Element 1 is overwritten with the re-serialised dsCsh and any messages.
                StrRetval(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                Return StrRetval
            Catch
                Throw
            Finally
                objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    ''' <summary>
    ''' Turns detail XML chunks into grid XML with one ITEMDET row per detail record, and writes
    ''' per-currency cash totals and the total record count into TBLCONTROL. The grid XML is the
    ''' return value.
    ''' </summary>
    Private Function FnGetXMLForGrd(ByVal strXML() As String) As String

        Try
            Dim dsTabl As DataSet = New DataSet
            ' blnStatus is a class field that the totals loop below reuses as a per-row match
            ' flag, so it starts cleared here.
            blnStatus = False
            Dim dsSolColls As New DataSet
            dsSolColls.Tables.Add("Table")
            Dim dsSolColl As DataColumnCollection = dsSolColls.Tables(0).Columns
            ' The grid table is named ITEMDET, which becomes the element name in the serialised
            ' grid XML.
            dsSolColls.Tables(0).TableName = "ITEMDET"

            Dim intGrdRow As Integer

            With dsSolColl
                .Add("OprtnName", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("Cy", Type.GetType("System.String"))
                .Add("XMLStr", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.String"))
            End With

            Dim drsol, drcoll As DataRow
            Dim strTxnType As String
            Dim XMLTot As Integer

            Dim dsRecs As DataSet
            Dim dsAllRecs As New DataSet
            ' Empty chunks are skipped. Each non-empty chunk is parsed, merged into dsAllRecs for
            ' the totals pass, and counted into XMLTot.
            For intk = 0 To strXML.Length - 1

                dsRecs = New DataSet

                If strXML(intk) <> "" Then
                    dsRecs = objTdll.FnXMLToDS(strXML(intk), "")
                    dsAllRecs.Merge(dsRecs)
                    XMLTot += dsRecs.Tables(0).Rows.Count
                    For inti = 0 To dsRecs.Tables(0).Rows.Count - 1
                        ' Each grid row gets its own copy of the chunk, trimmed to the rows that
                        ' share this record's InsGrpSlNo.
                        dsTabl = dsRecs.Copy

                        ' The For bound is read once, so TotRowCnt is tracked by hand and the Exit
                        ' For below stops the loop before it indexes past the shrunken table.
                        Dim TotRowCnt As Integer = dsTabl.Tables(0).Rows.Count - 1
                        For intm As Integer = 0 To TotRowCnt
                            If dsTabl.Tables(0).Rows(intm).Item("InsGrpSlNo") <> dsRecs.Tables(0).Rows(inti).Item("InsGrpSlNo") Then
                                ' A removal shifts the next row into index intm, so intm and
                                ' TotRowCnt step back. Example: serial numbers 1,2,1 with target 1
                                ' keep rows 0 and 2 and end with two rows.
                                dsTabl.Tables(0).Rows.Remove(dsTabl.Tables(0).Rows(intm))
                                If intm < TotRowCnt Then
                                    TotRowCnt = TotRowCnt - 1
                                    intm = intm - 1
                                End If
                            End If

                            ' If the last row is the one removed, intm is not stepped back and
                            ' equals the reduced TotRowCnt, so this exit also ends that case.
                            If intm = TotRowCnt Then
                                Exit For
                            End If
                        Next

                        drsol = dsSolColls.Tables(0).NewRow
                        dsSolColls.Tables(0).Rows.Add(drsol)
                        ' intGrdRow counts the rows added across all chunks, so it is always
                        ' the index of the row just added.
                        With dsSolColls.Tables(0).Rows(intGrdRow)
                            .Item("OprtnName") = dsRecs.Tables(0).Rows(inti).Item("OprtnName")
                            .Item("BrID") = dsRecs.Tables(0).Rows(inti).Item("BrID")
                            .Item("AcctID") = dsRecs.Tables(0).Rows(inti).Item("AcctID")
                            .Item("Amount") = dsRecs.Tables(0).Rows(inti).Item("TxnAmount")
                            .Item("Cy") = dsRecs.Tables(0).Rows(inti).Item("CyID")
                            ' XMLStr carries every row of this chunk with the same InsGrpSlNo, not
                            ' only this row.
                            .Item("XMLStr") = objTdll.FnXMLInAttrFrmt(dsTabl)
                            .Item("OprtnID") = dsRecs.Tables(0).Rows(inti).Item("OprID")
                            .Item("PrdID") = dsRecs.Tables(0).Rows(inti).Item("PrdID")
                            .Item("GrdRecStatus") = ""
                            .Item("InsGrpSlNo") = dsRecs.Tables(0).Rows(inti).Item("InsGrpSlNo")
                        End With

                        intGrdRow += 1

                        ' Keeps the option of the chunk's first row. The totals pass overwrites
                        ' strTxnType before it is ever stored.
                        strTxnType = dsRecs.Tables(0).Rows(0).Item("Option")
                    Next
                End If
            Next

            ' The count covers all detail rows across all chunks and matches the number of grid
            ' rows built.
            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GridRecCnt") = XMLTot
            dsRecs = dsAllRecs

            Dim dsDenomCollection As New DataSet
            dsDenomCollection.Tables.Add("Table")
            Dim dsCollection As DataColumnCollection = dsDenomCollection.Tables(0).Columns
            dsDenomCollection.Tables(0).TableName = "ITEMDET"
            ' intGrdRow is reset here but is not read again after the grid loop.
            intGrdRow = 0
            dsDenomCollection.DataSetName = "DenomDet"
            With dsCollection
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With
            If dsSolColls.Tables(0).Rows.Count <> 0 Then

                ' Each grid row is matched back to its cash record, and the amounts are summed per
                ' currency into dsDenomCollection.
                For inti = 0 To dsSolColls.Tables(0).Rows.Count - 1
                    ' Reset for each grid row. With the first-match exit, dblTxnAmount ends up as
                    ' at most one record's amount.
                    dblTxnAmount = 0
                    ' dsRecs here holds the rows of every chunk parsed in the loop above.
                    For intRec As Integer = 0 To dsRecs.Tables(0).Rows.Count - 1
                        ' Only cash records (option TCSH or BCSH) count toward a grid row. They
                        ' must match it on currency, amount, account and InsGrpSlNo. A grid row is
                        ' one record, so only its first match counts.
                        If dsRecs.Tables(0).Rows(intRec).Item("CyID") = dsSolColls.Tables(0).Rows(inti).Item("Cy") And dsRecs.Tables(0).Rows(intRec).Item("TxnAmount") = dsSolColls.Tables(0).Rows(inti).Item("Amount") And dsRecs.Tables(0).Rows(intRec).Item("AcctID") = dsSolColls.Tables(0).Rows(inti).Item("AcctID") And (dsRecs.Tables(0).Rows(intRec).Item("Option") = "TCSH" Or dsRecs.Tables(0).Rows(intRec).Item("Option") = "BCSH") And dsRecs.Tables(0).Rows(intRec).Item("InsGrpSlNo") = dsSolColls.Tables(0).Rows(inti).Item("InsGrpSlNo") Then
                            dblTxnAmount = dblTxnAmount + dsRecs.Tables(0).Rows(intRec).Item("TxnAmount")
                            strTxnType = dsRecs.Tables(0).Rows(intRec).Item("Option")

                            strCyID = dsSolColls.Tables(0).Rows(inti).Item("Cy")
                            blnStatus = True
                            Exit For
                        End If
                    Next

                    If blnStatus = True Then
                        ' The first cash match creates a currency row. Later matches add to the
                        ' row with the same CyID or create a new one. Example: USD 100 TCSH, USD
                        ' 50 BCSH and EUR 20 TCSH give USD 150 and EUR 20.
                        If dsDenomCollection.Tables(0).Rows.Count = 0 Then
                            drcoll = dsDenomCollection.Tables(0).NewRow
                            dsDenomCollection.Tables(0).Rows.Add(drcoll)
                            With dsDenomCollection.Tables(0).Rows(dsDenomCollection.Tables(0).Rows.Count - 1)
                                .Item("CyID") = strCyID
                                .Item("Amount") = dblTxnAmount
                                ' When strIsIDH is "Y", DenAmt follows the amount only for U and
                                ' V. Other operations get 0 so the denominations are entered
                                ' afresh.
                                If strIsIDH = "Y" Then
                                    If strOperation = "U" Or strOperation = "V" Then
                                        .Item("DenAmt") = dblTxnAmount
                                    Else
                                        .Item("DenAmt") = 0
                                    End If

                                Else
                                    .Item("DenAmt") = dblTxnAmount

                                End If

                                ' TxnType is set only when a currency row is created, so it keeps
                                ' the option of that currency's first cash record.
                                .Item("TxnType") = strTxnType
                            End With
                        Else
                            Dim blnCyFound As Boolean = False
                            For intj = 0 To dsDenomCollection.Tables(0).Rows.Count - 1
                                If dsDenomCollection.Tables(0).Rows(intj).Item("CyID") = strCyID Then
                                    With dsDenomCollection.Tables(0).Rows(intj)
                                        ' Amount and DenAmt are string columns. The stored text is
                                        ' converted back to a number for the addition and then
                                        ' stored as text again.
                                        .Item("Amount") = .Item("Amount") + dblTxnAmount
                                        If strIsIDH = "Y" Then
                                            If strOperation = "U" Or strOperation = "V" Then
                                                .Item("DenAmt") = .Item("DenAmt") + dblTxnAmount
                                            Else
                                                .Item("DenAmt") = 0
                                            End If
                                        Else
                                            .Item("DenAmt") = .Item("DenAmt") + dblTxnAmount

                                        End If
                                    End With
                                    blnCyFound = True
                                    Exit For
                                End If
                            Next
                            If Not blnCyFound Then
                                drcoll = dsDenomCollection.Tables(0).NewRow
                                dsDenomCollection.Tables(0).Rows.Add(drcoll)
                                With dsDenomCollection.Tables(0).Rows(dsDenomCollection.Tables(0).Rows.Count - 1)
                                    .Item("CyID") = strCyID
                                    .Item("Amount") = dblTxnAmount
                                    If strIsIDH = "Y" Then
                                        If strOperation = "U" Or strOperation = "V" Then
                                            .Item("DenAmt") = dblTxnAmount
                                        Else
                                            .Item("DenAmt") = 0
                                        End If
                                    Else
                                        .Item("DenAmt") = dblTxnAmount

                                    End If
                                    .Item("TxnType") = strTxnType
                                End With
                            End If
                        End If
                    End If
                    ' Cleared so the next grid row is judged only on its own match.
                    blnStatus = False
                Next
                ' Serialised as DenomDet/ITEMDET. With no grid rows the field is set to an empty
                ' string instead.
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = objTdll.FnXMLInAttrFrmt(dsDenomCollection)
            Else
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = ""
            End If

            ' InsGrpSlNo is needed only for matching, so it is dropped before the grid XML is
            ' produced.
            dsSolColls.Tables(0).Columns.Remove("InsGrpSlNo")
            FnGetXMLForGrd = objTdll.FnXMLInAttrFrmt(dsSolColls)
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
