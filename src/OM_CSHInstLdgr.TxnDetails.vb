' Loads the saved ledger lines of one instrument group for editing, and saves the screen's data as
' a draft. FnGetTxnDetForEdit refreshes the header's operation details, asks the data layer for
' the group's operation IDs, and then handles each operation in turn: FnInitResultDS rebuilds
' dsResult, one row is filled per instrument serial number, and the result is turned into XML. The
' XML strings are returned one per operation and are also joined with "|" into the control row's
' BOXML column. The methods share class fields such as dsResult, dsHdrDet, stroprID, strIsHis,
' strApprove and strReject, so the order of calls matters. FnInsertDraft runs on its own
' connection and transaction.
Imports System.Globalization
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDraft
Partial Public Class OM_CSHInstLdgr

#Region "Business Functions"

    ''' <summary>
    ''' Returns either a status array whose first element is a code ("0" on a validation or
    ''' data-layer message, "2" or "3" when the operation lookup gives "0" in modify or view mode)
    ''' or, on success, one XML string per operation, so callers must tell the two shapes apart.
    ''' </summary>
    Private Function FnGetTxnDetForEdit() As String()
        Try
            Dim dsCshTxn As DataSet
            Dim intHdrUnqID As Integer = 1
            Dim intSlNoTbl As Integer = 1
            Dim intDetTbl As Integer = 0
            Dim intDRCnt As Integer
            Dim dblnetamt As Double
            Dim strRecStat() As String = New String(2) {}
            Dim i As Integer
            Dim dr As DataRow
            Dim dv As DataView
            dsDum = New DataSet
            dsHdrDet = New DataSet
            dsResult = New DataSet
            dsHdrUnqDet = New DataSet
            ' Only modify, update and view refresh the header's operation details. Other
            ' operations go straight to the fetch with whatever strInsGrp and strIsHis already
            ' hold.
            If strOperation = "M" Or strOperation = "U" Or strOperation = "V" Then
                With dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)
                    stroprID = .Item("OprID")
                    strInsGrp = .Item("InsGrpID")
                    strIsHis = "N"
                End With
                ' Inside this branch the operation is never "H", so strIsHis ends as "V" for view
                ' and "N" otherwise.
                If strOperation = "H" Then
                    strIsHis = "Y"
                ElseIf strOperation = "V" Then
                    strIsHis = "V"
                Else
                    strIsHis = "N"
                End If
                ' strIsIDH is passed to every data-layer call below, so it must be read before any
                ' of them.
                strIsIDH = dsCsh.Tables("TBLCONTROL").Rows(0).Item("ChkForIDH")
                ' The connection is opened only in this branch, but the Finally block closes it on
                ' every exit, including the early returns.
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                If Not (stroprID = "") Then
                    strResult = objDalTxn.Fn_SAM_sSelOprtnPrdID(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), strMnuId)
                    ' "-1" is the success code from the data layer here, matching the codes
                    ' FnInsertDraft sets.
                    If strResult(0) = "-1" Then
                        dsDum = objTdll.FnXMLToDS(strResult(1), "")
                        ' When the result has no tables, the fields are blanked so values from an
                        ' earlier operation are not left on the screen.
                        If dsDum.Tables.Count <> 0 Then
                            If dsDum.Tables(0).Rows.Count <> 0 Then
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsDum.Tables(0).Rows(0).Item("PrdID")
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                                If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DOprID") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                                End If
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = dsDum.Tables(0).Rows(0).Item("ShowApprop")
                            End If
                        Else
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = ""
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = ""
                            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DOprID") = ""
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DAcctID") = ""
                            End If
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = ""
                        End If
                        strResult(0) = "-1"
                    Else
                        ' On failure the OprID field is flagged and a V002 validation message is
                        ' appended. The returned array's first element is set to "0" on the line
                        ' below.
                        FnTaskGroup(dsCsh, "TXTOprID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTOprID", False)
                        strResult(0) = "0"
                        Dim strTmp As String = objXMLMsg.FnGetMsg("V002", strLang, "OprID", "CSH_tInstLdgrHdr", ScrXmlCaption)
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strTmp, "")
                        Return strResult
                    End If
                End If
            End If
            ' The placeholder dsResult built here is replaced by FnInitResultDS for each operation
            ' in the loop.
            FnInitBsnOprDS()
            strRecStat = objDalTxn.Fn_CSH_sCSelOprtnIDVInsGID(strUniqueID, strOprBrID, strInsGrp, strOperation, strIsIDH, strBusnDt)
            ' A "0" from the lookup ends the method at once in modify mode (code "2") and in view
            ' mode (code "3"), with approve set. Any other operation falls through and parses
            ' element 1.
            If strRecStat(0) = "0" And strOperation = "M" Then
                strRecStat(0) = "2"
                strApprove = "Y"
                strReject = "N"
                Return strRecStat
            ElseIf strRecStat(0) = "0" And strOperation = "V" Then
                strRecStat(0) = "3"
                strApprove = "Y"
                strReject = "N"
                Return strRecStat
            End If
            dsCshTxn = objTdll.FnXMLToDS(strRecStat(1), "")
            If dsCshTxn.Tables.Count <> 0 Then
                ' A MSG column means the data layer sent back a message instead of operation rows,
                ' so "0" is returned with approve and reject both cleared.
                If dsCshTxn.Tables(0).Columns.Contains("MSG") Then
                    strRecStat(0) = "0"
                    strApprove = "N"
                    strReject = "N"
                    Return strRecStat
                End If
                ' There is one XML slot per operation row, and its index matches the loop counter
                ' intl.
                Dim strBusnXml(dsCshTxn.Tables(0).Rows.Count - 1) As String
                ' strRecStat is reused here. These values feed only the entity variables, and the
                ' loop overwrites strRecStat again.
                strRecStat = objDalTxn.Fn_CSH_sFetchRecdStat(strUniqueID, strOprBrID, strInsGrp, strBusnDt, strIsIDH)
                If strRecStat(0) <> "0" Then
                    dsDum = objTdll.FnXMLToDS(strRecStat(1), "")

                    ' This reads the first row directly, so the status result is expected to hold
                    ' at least one row whenever its code is not "0".
                    objBnkSysGen.FnChngEntColValues(ColnEntVar, "evRecModifiedStatus", dsDum.Tables(0).Rows(0).Item("SendToEdit"))
                    objBnkSysGen.FnChngEntColValues(ColnEntVar, "evModifiedBy", dsDum.Tables(0).Rows(0).Item("LstModBy"))
                    objBnkSysGen.FnChngEntColValues(ColnEntVar, "evModifiedDate", dsDum.Tables(0).Rows(0).Item("LstModDt"))
                End If
                For intl = 0 To dsCshTxn.Tables(0).Rows.Count - 1
                    ' The operation ID comes from the first column, and it must be set before
                    ' FnInitResultDS because that method loads the GL head columns for stroprID.
                    stroprID = dsCshTxn.Tables(0).Rows(intl).Item(0)
                    FnInitResultDS()
                    ' In the parsed result, table 0 holds the detail lines and table 1 holds one
                    ' row per instrument serial number.
                    strRecStat = objDalTxn.Fn_CSH_sInstLdgr_SEL(strUniqueID, strMnuId, strOprBrID, stroprID, strBusnDt, strIsIDH, strInsGrp, strIsHis, "", "")
                    dsHdrDet = objTdll.FnXMLToDS(strRecStat(1), "")
                    If dsHdrDet.Tables.Count <> 0 Then
                        If Not dsHdrDet.Tables(0).Columns.Contains("Msg") Then
                            intDetTbl = 0
                            ' Each serial number produces exactly one dsResult row. Its detail
                            ' lines are folded into that row.
                            For i = 0 To dsHdrDet.Tables(intSlNoTbl).Rows.Count - 1
                                dv = New DataView(dsHdrDet.Tables(intDetTbl))
                                ' The filter is set on the table's DefaultView, and every read
                                ' below goes through dv.Table.DefaultView, so only the lines of
                                ' this serial number are seen. The value is compared as a quoted
                                ' string.
                                dv.Table.DefaultView.RowFilter = "InsGrpSlNo ='" & dsHdrDet.Tables(intSlNoTbl).Rows(i).Item("InsGrpSlNo") & "'"
                                dv.RowStateFilter = DataViewRowState.ModifiedCurrent
                                dr = dsResult.Tables(0).NewRow
                                dsResult.Tables(0).Rows.Add(dr)
                                ' intDRCnt is the index of the row just added. It restarts at 0
                                ' for each operation because dsResult is rebuilt.
                                With dsResult.Tables(0).Rows(intDRCnt)
                                    ' All single-value fields come from the first filtered line
                                    ' (index 0). Only the amounts use every line.
                                    .Item("HeadName") = dv.Table.DefaultView(0).Item("SetlmntName")
                                    .Item("OprID") = dv.Table.DefaultView(0).Item("OprID")
                                    ' The header row is overwritten on each pass, so afterwards it
                                    ' holds the last serial number's OprID, AcctID and DAcctID.
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = dv.Table.DefaultView(0).Item("OprID")
                                    If strMnuId = "HM4" Or strMnuId = "HM4_ABB" Then
                                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = dv.Table.DefaultView(0).Item("AcctID")
                                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DAcctID") = dv.Table.DefaultView(0).Item("AcctName")
                                    End If
                                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = "Y"
                                    ' For HM6 and HM7 the two account fields are swapped: AcctID
                                    ' takes TxnAcctNo and TxnACNo takes AcctID.
                                    If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                        .Item("AcctID") = dv.Table.DefaultView(0).Item("TxnAcctNo")
                                        .Item("TxnACNo") = dv.Table.DefaultView(0).Item("AcctID")
                                    Else
                                        .Item("AcctID") = dv.Table.DefaultView(0).Item("AcctID")
                                        .Item("TxnACNo") = dv.Table.DefaultView(0).Item("TxnAcctNo")
                                    End If
                                    .Item("AOprtnID") = dv.Table.DefaultView(0).Item("AOprtnID")
                                    .Item("TxnBranch") = dv.Table.DefaultView(0).Item("TxnBrID")
                                    .Item("TxnProduct") = dv.Table.DefaultView(0).Item("TxnPrdID")
                                    .Item("TxnJVNo") = dv.Table.DefaultView(0).Item("TxnJVNo")
                                    strJVNo = dv.Table.DefaultView(0).Item("TxnJVNo")
                                    .Item("TxnChqNo") = dv.Table.DefaultView(0).Item("InstrNo")
                                    ' Convert.ToString of DBNull gives an empty string, so a
                                    ' missing cheque date becomes "".
                                    If dv.Table.DefaultView(0).Item("InstrDt") Is DBNull.Value Then
                                        .Item("TxnChqDt") = Convert.ToString(dv.Table.DefaultView(0).Item("InstrDt"), cul)
                                    Else
                                        .Item("TxnChqDt") = dv.Table.DefaultView(0).Item("InstrDt")
                                    End If
                                    .Item("TxnDraweeBnk") = dv.Table.DefaultView(0).Item("DrawnBnk")
                                    .Item("TxnDraweeBrn") = dv.Table.DefaultView(0).Item("DrawnBr")
                                    .Item("TxnInFavour") = ""
                                    .Item("GLType") = dv.Table.DefaultView(0).Item("GLHeadIdCD")
                                    .Item("GLHead") = dv.Table.DefaultView(0).Item("GLHead")
                                    If dv.Table.DefaultView(0).Item("ValueDt") Is DBNull.Value Then
                                        .Item("ValueDt") = ""
                                    Else
                                        .Item("ValueDt") = dv.Table.DefaultView(0).Item("ValueDt")
                                    End If
                                    If dv.Table.DefaultView(0).Item("AvailDt") Is DBNull.Value Then
                                        .Item("AvailDt") = ""
                                    Else
                                        .Item("AvailDt") = dv.Table.DefaultView(0).Item("AvailDt")
                                    End If
                                    .Item("Narration") = dv.Table.DefaultView(0).Item("Narration")
                                    .Item("Option") = dv.Table.DefaultView(0).Item("SetGLHeadID")
                                    .Item("PKID") = dv.Table.DefaultView(0).Item("PK_ID")
                                    .Item("IDHID") = dv.Table.DefaultView(0).Item("IDHID")
                                    .Item("AutoCr") = dv.Table.DefaultView(0).Item("AutoCr")

                                    If dsHdrDet.Tables(intDetTbl).Columns.Contains("Purpose") Then
                                        .Item("Purpose") = dv.Table.DefaultView(0).Item("Purpose")
                                    End If
                                    .Item("GLHeadGrp") = dv.Table.DefaultView(0).Item("GLHeadGrp")
                                    .Item("VchType") = dv.Table.DefaultView(0).Item("VchType")
                                    ' HdrUnqID groups consecutive rows that share a TxnID. For
                                    ' example, TxnIDs A, A, B get 1, 1, 2. intHdrUnqID is not
                                    ' reset between operations, while intDRCnt is, so the first
                                    ' row of a later operation takes the current counter value
                                    ' without incrementing it.
                                    If intDRCnt = 0 Then
                                        .Item("HdrUnqID") = intHdrUnqID
                                    Else
                                        If dv.Table.DefaultView(0).Item("TxnID") = dsResult.Tables(0).Rows(intDRCnt - 1).Item("TxnID") Then
                                            .Item("HdrUnqID") = dsResult.Tables(0).Rows(intDRCnt - 1).Item("HdrUnqID")
                                        Else
                                            intHdrUnqID = intHdrUnqID + 1
                                            .Item("HdrUnqID") = intHdrUnqID
                                        End If
                                        ' A temporary-voucher line that follows a row whose
                                        ' Purpose is "Auto" joins that row's group even when its
                                        ' TxnID differs. The Purpose column always exists in
                                        ' dsResult, so this check is safe to read.
                                        If dsResult.Tables(0).Rows(intDRCnt - 1).Item("Purpose").ToString = "Auto" And dv.Table.DefaultView(0).Item("TmpVch") = "Y" Then
                                            .Item("HdrUnqID") = dsResult.Tables(0).Rows(intDRCnt - 1).Item("HdrUnqID")
                                        End If
                                    End If
                                    .Item("InsGrpSlNo") = dv.Table.DefaultView(0).Item("InsGrpSlNo")
                                    .Item("IsIDH") = dv.Table.DefaultView(0).Item("IsIDH")
                                    .Item("GrdRecStatus") = dv.Table.DefaultView(0).Item("GrdRecStatus")
                                    .Item("TokenNo") = dv.Table.DefaultView(0).Item("TokenNo")
                                    .Item("TmpVch") = dv.Table.DefaultView(0).Item("TmpVch")
                                    .Item("CyID") = dv.Table.DefaultView(0).Item("CyID")
                                    .Item("TxnID") = dv.Table.DefaultView(0).Item("TxnID")
                                    .Item("FASTxnID") = ""
                                    .Item("BrID") = dv.Table.DefaultView(0).Item("BrID")
                                    .Item("PrdID") = dv.Table.DefaultView(0).Item("PrdID")
                                    .Item("OprtnName") = dv.Table.DefaultView(0).Item("OprtnName")

                                    ' An empty cashier on the line falls back to the header's
                                    ' cashier. strCshrID ends with the value of the last serial
                                    ' number processed.
                                    If dv.Table.DefaultView(0).Item("CshrID") = "" Then
                                        .Item("CshrID") = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
                                        strCshrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
                                    Else
                                        .Item("CshrID") = dv.Table.DefaultView(0).Item("CshrID")
                                        strCshrID = dv.Table.DefaultView(0).Item("CshrID")
                                    End If
                                    .Item("InsGrpID") = dv.Table.DefaultView(0).Item("InsGrpID")
                                    ' Approve and reject are overwritten for every serial number,
                                    ' so the last one's flags are the ones that remain.
                                    strApprove = dv.Table.DefaultView(0).Item("Approve")
                                    strReject = dv.Table.DefaultView(0).Item("Reject")
                                    ' TxnAmount is rewritten on each pass, so it ends as the total
                                    ' of the filtered lines. For example, lines of 100 and 50
                                    ' leave 150. Each line's own amount goes into the column named
                                    ' by its GLHeadName, which FnInitResultDS must have created,
                                    ' or the assignment throws.
                                    For inti = 0 To dv.Table.DefaultView.Count - 1
                                        dblnetamt = dblnetamt + CDbl(dv.Table.DefaultView(inti).Item("TxnAmt"))
                                        .Item("TxnAmount") = dblnetamt
                                        .Item(dv.Table.DefaultView(inti).Item("GLHeadName")) = dv.Table.DefaultView(inti).Item("TxnAmt")
                                    Next

                                End With
                                ' The total is reset so the next serial number starts from zero.
                                dblnetamt = 0
                                intDRCnt = intDRCnt + 1
                                ' The view passed here still has its DefaultView filter set to the
                                ' current serial number.
                                FnFetchAppropDetEdit(dv)
                            Next
                        End If
                    End If
                    ' Reset because the next operation starts with a fresh dsResult from
                    ' FnInitResultDS.
                    intDRCnt = 0
                    ' strBsnsXML is not cleared in this method, so each operation's XML is
                    ' appended with "|" after whatever it already held.
                    If strBsnsXML <> "" Then
                        strBsnsXML = strBsnsXML & "|" & objTdll.FnXMLInAttrFrmt(dsResult)
                    Else
                        strBsnsXML = objTdll.FnXMLInAttrFrmt(dsResult)
                    End If
                    strBusnXml(intl) = objTdll.FnXMLInAttrFrmt(dsResult)
                Next
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strBsnsXML
                ' If the operation result had no tables, execution leaves this If and the function
                ' returns Nothing.
                Return strBusnXml
            End If
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
    ''' <summary>
    ''' Resets dsResult to a single ITEMDET table with a small fixed set of string columns, and
    ''' clears dsHdrDet. It returns no value.
    ''' </summary>
    Private Function FnInitBsnOprDS()
        Try
            Dim DCltn As DataColumnCollection
            dsResult = New DataSet()
            dsResult.Tables.Add("ITEMDET")
            DCltn = dsResult.Tables(0).Columns
            dsHdrDet = New DataSet()
            With DCltn
                .Add("AcctNo", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("Cy", Type.GetType("System.String"))
                .Add("XMLStr", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds dsResult as the ITEMDET table that FnGetTxnDetForEdit fills. It uses fixed columns
    ''' plus one string column per GL head configured for stroprID, so stroprID must be set first.
    ''' dsHdrDet temporarily holds the options result and is replaced by the caller's select.
    ''' </summary>
    Private Function FnInitResultDS()
        Try
            Dim strCntlData(2) As String
            Dim DCltn As DataColumnCollection
            Dim intC As Integer
            dsResult = New DataSet()
            dsResult.Tables.Add("ITEMDET")
            DCltn = dsResult.Tables(0).Columns
            dsHdrDet = New DataSet()
            strCntlData = objDalTxn.Fn_SAM_sSelOprsOptions(strUniqueID, stroprID, strMnuId, strOprBrID)
            dsHdrDet = objTdll.FnXMLToDS(strCntlData(1), "")
            With DCltn
                .Add("HeadName", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("TxnAmount", Type.GetType("System.String"))
                ' The GL head names become column names. A name that repeats, or that matches a
                ' fixed column such as OprID, makes Add throw a DuplicateNameException.
                For intC = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                    .Add(dsHdrDet.Tables(0).Rows(intC).Item("GLHeadName"), Type.GetType("System.String"))
                Next
                .Add("AOprtnID", Type.GetType("System.String"))
                .Add("TxnBranch", Type.GetType("System.String"))
                .Add("TxnProduct", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavour", Type.GetType("System.String"))
                .Add("GLType", Type.GetType("System.String"))
                .Add("GLHead", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))
                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("Option", Type.GetType("System.String"))
                .Add("PKID", Type.GetType("System.String"))
                .Add("IDHID", Type.GetType("System.String"))
                .Add("AutoCr", Type.GetType("System.String"))
                .Add("Purpose", Type.GetType("System.String"))
                .Add("GLHeadGrp", Type.GetType("System.String"))
                .Add("VchType", Type.GetType("System.String"))
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.String"))
                .Add("IsIDH", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                ' TokenNo is the only column that is not a string, so the value copied into it
                ' must convert to Int32.
                .Add("TokenNo", Type.GetType("System.Int32"))
                .Add("TmpVch", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("OprtnName", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                .Add("CshrID", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses the posted XML into dsCsh, then inserts or updates the draft inside a read-committed
    ''' transaction. It returns the result code and the response XML with the outcome message.
    ''' </summary>
    Private Function FnInsertDraft(ByVal strXML As String)
        Try
            Dim strArrOutput(2) As String
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            strConn = objBConfg.GetCnStr()
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.TrnLvlReadCommitted)
            ' The flag marks that a transaction is open, so the Catch block rolls back only in
            ' that case.
            strTxnFlg = "Y"
            With objDraft
                .FnInitComp()
                ' An empty HDU_PK_ID means no draft exists yet, so a new one is inserted.
                ' Otherwise the draft with that key is updated with the serialised dsCsh.
                If dsCsh.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = "" Then
                    strArrOutput = .FnInsertDraft(strUniqueID, strMnuId, strScrMnVal, strOprBrID, "", objTdll.FnDSToXML(dsCsh), strUserID, strLogDt)
                Else
                    strArrOutput = .FnUpdateDraft(strUniqueID, dsCsh.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID"), "", objTdll.FnDSToXML(dsCsh), strUserID, strLogDt)
                End If
            End With
            ' "0" from the draft call means failure: the transaction is rolled back and message
            ' P026 is added. Any other code commits, returns "-1" and adds message P005.
            If strArrOutput(0) = "0" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
                strArrOutput(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P026", "Process", objTdll.FNReadResource("P026", strLang, "MSG"), "")
                ' The response XML is rebuilt from dsCsh and the accumulated messages, so the
                ' caller gets the screen state back together with the outcome.
                strArrOutput(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Else
                objTxn.FuncCommitTransaction(strUniqueID)
                strArrOutput(0) = "-1"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P005", "Process", objTdll.FNReadResource("P005", strLang, "MSG"), "")
                strArrOutput(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            End If
            Return strArrOutput
        Catch
            ' The rollback runs only once the transaction has begun. The Finally block still
            ' closes the connection before the exception propagates.
            If strTxnFlg = "Y" Then objTxn.FuncRollbackTransaction(strUniqueID)
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try

    End Function
#End Region
End Class
