' Loads the transactions of one ledger group back into editable grid form, and saves the whole
' screen as a draft. FnGetTxnDetForEdit works out the header's operation and asks for the group's
' operation IDs. For each ID it calls FnInitResultDS, which reshapes the shared dsResult with one
' column per GL head, then fills one row per slot and serialises the table to XML. FnInitBsnOprDS
' only gives dsResult a first shape before that list is read. FnInsertDraft writes dsCsh inside a
' transaction. Both public paths open a connection keyed by strUniqueID and close it in their
' Finally blocks.
Imports TTDataAccess.FRW
Imports WELNONO.CASHIERS
Imports System.Globalization
Imports WELNONOFRW.FRW

Partial Public Class OM_CSHInstLdgr_can


    ''' <summary>
    ''' Returns one attribute-format XML string per operation of the group, and joins the same
    ''' strings with "|" into TBLCONTROL.BOXML. On early exits it returns a status array instead,
    ''' whose first cell is a code such as "0", "2" or "3".
    ''' </summary>
    Private Function FnGetTxnDetForEdit() As String()
        Dim TotAmt As Double
        Dim i As Integer
        Try
            Dim intHdrTbl As Integer
            Dim intHdrunqID As Integer = 1
            Dim intHdrDetRow As Integer = 0
            Dim strResult(2) As String
            dsDum = New DataSet
            dsHdrDet = New DataSet
            dsResult = New DataSet
            dsHdrUnqDet = New DataSet

            ' Only operations M, U and V refresh the operation and group IDs from the header row
            ' and check the operation against the menu. Other operations go straight to the
            ' listing with whatever those fields already hold.
            If strOperation = "M" Or strOperation = "U" Or strOperation = "V" Then
                With dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)
                    stroprID = .Item("OprID")
                    strInsGrp = .Item("InsGrpID")
                    strIsHis = "N"
                End With
                ' Inside this block strIsHis ends as "V" for operation V and "N" for M and U.
                If strOperation = "H" Then
                    strIsHis = "Y"
                ElseIf strOperation = "V" Then
                    strIsHis = "V"
                Else
                    strIsHis = "N"
                End If
                strIsIDH = dsCsh.Tables("TBLCONTROL").Rows(0).Item("ChkForIDH")
                ' The Finally at the end closes this connection on every exit, including the early
                ' Return statements.
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                If stroprID <> "" Then
                    Me.strResult = objDalTxn.Fn_SAM_sSelOprtnPrdID(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"), strMnuId)
                    ' "-1" is taken as success. With a data row, product, operation name and
                    ' appropriation flag are copied into the screen; with no tables they are
                    ' cleared; a table with no rows leaves them unchanged.
                    If Me.strResult(0) = "-1" Then
                        dsDum = objTdll.FnXMLToDS(Me.strResult(1), "")
                        If dsDum.Tables.Count <> 0 Then
                            If dsDum.Tables(0).Rows.Count <> 0 Then
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsDum.Tables(0).Rows(0).Item("PrdID")
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnName") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                                ' The DOprID display field carries the operation name only for the
                                ' HM4 and HM5 menus and their _ABB forms.
                                If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DOprID") = dsDum.Tables(0).Rows(0).Item("OprtnName")
                                End If

                                'isAppropReq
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
                        Me.strResult(0) = "-1"
                    Else
                        ' On failure the OprID field is flagged, a V002 validation message is
                        ' added, and the field array is returned with "0".
                        FnTaskGroup(dsCsh, "TXTOprID", Nothing, Nothing, Nothing, Nothing, "Y"c, "TXTOprID", False)
                        Me.strResult(0) = "0"
                        Dim Msg As String = objXMLMsg.FnGetMsg("V002", strLang, "OprID", "CSH_tInstLdgrHdr", Me.ScrXmlCaption)
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", Msg, "")

                        Return Me.strResult
                    End If
                End If
            End If

            ' Gives dsResult and dsHdrDet a fresh starting shape; inside the loop each operation
            ' replaces them again through FnInitResultDS.
            FnInitBsnOprDS()

            Dim objResult As New DataSet
            strResult = objDalTxn.Fn_CSH_sCSelOprtnIDVInsGID(strUniqueID, strOprBrID, strInsGrp, strOperation, strIsIDH, strBusnDt)
            ' When the lookup returns "0", operation M returns "2" and V returns "3", both with
            ' approve Y. U with "0" falls through and parses the result.
            If strResult(0) = "0" And strOperation = "M" Then
                strResult(0) = "2"
                strApprove = "Y"
                strReject = "N"
                Return strResult
            ElseIf strResult(0) = "0" And strOperation = "V" Then
                strResult(0) = "3"
                strApprove = "Y"
                strReject = "N"
                Return strResult
            Else
                ' If the parsed result has no tables, none of the Return statements below is
                ' reached, so by the language rules the function returns Nothing.
                objResult = objTdll.FnXMLToDS(strResult(1), "")
                If objResult.Tables.Count <> 0 Then
                    ' A MSG column means the call sent back a message rather than operation rows,
                    ' so the method returns "0" with approve and reject both N.
                    If objResult.Tables(0).Columns.Contains("MSG") Then
                        strResult(0) = "0"
                        strApprove = "N"
                        strReject = "N"
                        Return strResult
                    End If
                    ' Sized to the operation count, so slot intl holds the XML of the operation
                    ' read at row intl.
                    Dim strBsnsXMLAll(objResult.Tables(0).Rows.Count - 1) As String

                    ' Record status is copied into the entity values only when this call does not
                    ' return "0", and only from its first row.
                    strResult = objDalTxn.Fn_CSH_sFetchRecdStat(strUniqueID, strOprBrID, strInsGrp, strBusnDt, strIsIDH)
                    If strResult(0) <> "0" Then
                        dsDum = objTdll.FnXMLToDS(strResult(1), "")
                        objBnkSysGen.FnChngEntColValues(ColnEntVar, "evRecModifiedStatus", dsDum.Tables(0).Rows(0).Item("SendToEdit"))
                        objBnkSysGen.FnChngEntColValues(ColnEntVar, "evModifiedBy", dsDum.Tables(0).Rows(0).Item("LstModBy"))
                        objBnkSysGen.FnChngEntColValues(ColnEntVar, "evModifiedDate", dsDum.Tables(0).Rows(0).Item("LstModDt"))
                    End If
                    '
                    For intl = 0 To objResult.Tables(0).Rows.Count - 1
                        stroprID = objResult.Tables(0).Rows(intl).Item(0)
                        ' Needs stroprID set just above, because FnInitResultDS builds the GL head
                        ' columns for that operation.
                        FnInitResultDS()
                        ' This replaces the dsHdrDet loaded by FnInitResultDS. Table 0 holds the
                        ' detail rows and table 1 one row per slot (InsGrpSlNo).
                        strResult = objDalTxn.Fn_CSH_sInstLdgr_SEL(strUniqueID, strMnuId, strOprBrID, stroprID, strBusnDt, strIsIDH, strInsGrp, strIsHis, "", "")
                        dsHdrDet = objTdll.FnXMLToDS(strResult(1), "")
                        If dsHdrDet.Tables.Count <> 0 Then
                            If Not dsHdrDet.Tables(0).Columns.Contains("Msg") Then
                                intHdrTbl = 0
                                ' One grid row is built per slot, so every slot in table 1 needs
                                ' at least one matching detail row in table 0.
                                For i = 0 To dsHdrDet.Tables(1).Rows.Count - 1
                                    Dim dv As New DataView(dsHdrDet.Tables(intHdrTbl))
                                    ' The filter is set on the table's DefaultView, and every read
                                    ' below goes through that view. dv itself, with its row-state
                                    ' filter, is only passed to FnFetchAppropDetEdit.
                                    dv.Table.DefaultView.RowFilter = "InsGrpSlNo ='" & dsHdrDet.Tables(1).Rows(i).Item("InsGrpSlNo") & "'"
                                    dv.RowStateFilter = DataViewRowState.ModifiedCurrent
                                    Dim drRow As DataRow = dsResult.Tables(0).NewRow
                                    Me.dsResult.Tables(0).Rows.Add(drRow)
                                    ' intHdrDetRow must always point at the row just added,
                                    ' so it has to move in step with Rows.Add and restart at 0 for
                                    ' each operation's fresh dsResult.
                                    With dsResult.Tables(0).Rows(intHdrDetRow)
                                        .Item("HeadName") = dv.Table.DefaultView(0).Item("SetlmntName")
                                        .Item("OprID") = dv.Table.DefaultView(0).Item("OprID")
                                        ' The header OprID and, for HM4, the account fields are
                                        ' overwritten on each slot, so the last slot processed
                                        ' decides them.
                                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = dv.Table.DefaultView(0).Item("OprID")
                                        If strMnuId = "HM4" Or strMnuId = "HM4_ABB" Then
                                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = dv.Table.DefaultView(0).Item("AcctID")
                                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DAcctID") = dv.Table.DefaultView(0).Item("AcctName")
                                        End If
                                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("AppropReq") = "Y"
                                        ' The HM6 and HM7 menus swap the two account numbers
                                        ' between the AcctID and TxnACNo grid columns.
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
                                        If dv.Table.DefaultView(0).Item("InstrDt") Is DBNull.Value Then
                                            ' Converting DBNull gives an empty string, so a
                                            ' missing instrument date becomes "" in the same way
                                            ' as ValueDt and AvailDt below.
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
                                        If dsHdrDet.Tables(intHdrTbl).Columns.Contains("Purpose") Then
                                            .Item("Purpose") = dv.Table.DefaultView(0).Item("Purpose")
                                        End If

                                        .Item("GLHeadGrp") = dv.Table.DefaultView(0).Item("GLHeadGrp")
                                        .Item("VchType") = dv.Table.DefaultView(0).Item("VchType")

                                        ' Rows in a row with the same TxnID share a header ID, and
                                        ' a new TxnID increments it. Example: TxnIDs A, A, B give
                                        ' 1, 1, 2. The counter is not reset per operation, so the
                                        ' next operation's first row takes 2 without incrementing.
                                        If intHdrDetRow = 0 Then
                                            .Item("HdrUnqID") = intHdrunqID
                                        Else
                                            If dv.Table.DefaultView(0).Item("TxnID") = dsResult.Tables(0).Rows(intHdrDetRow - 1).Item("TxnID") Then
                                                .Item("HdrUnqID") = dsResult.Tables(0).Rows(intHdrDetRow - 1).Item("HdrUnqID")
                                            Else
                                                intHdrunqID = intHdrunqID + 1
                                                .Item("HdrUnqID") = intHdrunqID
                                            End If
                                            'to avoid same id for two different rows in Auto Direct Tran screen
                                            'eg. On clicking add for Non Auto row then for temporary transaction in Auto pay row
                                            If dsResult.Tables(0).Rows(intHdrDetRow - 1).Item("Purpose").ToString = "Auto" And dv.Table.DefaultView(0).Item("TmpVch") = "Y" Then
                                                .Item("HdrUnqID") = dsResult.Tables(0).Rows(intHdrDetRow - 1).Item("HdrUnqID")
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
                                        ' A blank cashier on the detail row falls back to the
                                        ' header cashier, and strCshrID keeps whichever was used.
                                        If dv.Table.DefaultView(0).Item("CshrID") = "" Then
                                            .Item("CshrID") = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
                                            strCshrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
                                        Else
                                            .Item("CshrID") = dv.Table.DefaultView(0).Item("CshrID")
                                            strCshrID = dv.Table.DefaultView(0).Item("CshrID")
                                        End If
                                        .Item("InsGrpID") = dv.Table.DefaultView(0).Item("InsGrpID")
                                        ' These are reassigned on each slot, so the last slot of
                                        ' the last operation decides strApprove and strReject.
                                        strApprove = dv.Table.DefaultView(0).Item("Approve")
                                        strReject = dv.Table.DefaultView(0).Item("Reject")
                                        ' Each filtered row's amount goes into the column named by
                                        ' its GL head, and TxnAmount ends as the sum. Example:
                                        ' heads X=100 and Y=50 give X 100, Y 50 and TxnAmount 150.
                                        ' Every GLHeadName must be a column added by
                                        ' FnInitResultDS.
                                        For inti = 0 To dv.Table.DefaultView.Count - 1
                                            TotAmt += CDbl(dv.Table.DefaultView(inti).Item("TxnAmt"))
                                            .Item("TxnAmount") = TotAmt
                                            .Item(dv.Table.DefaultView(inti).Item("GLHeadName")) = dv.Table.DefaultView(inti).Item("TxnAmt")
                                        Next
                                        ' Reset so the next slot's total does not carry this
                                        ' slot's amounts.
                                        TotAmt = 0
                                        intHdrDetRow = intHdrDetRow + 1
                                        FnFetchAppropDetEdit(dv)
                                    End With
                                Next
                            End If
                        End If
                        ' Restarts the row pointer because the next operation gets a new, empty
                        ' dsResult.
                        intHdrDetRow = 0
                        ' strBsnsXML is a field and is not cleared in this method, so each
                        ' operation's XML is appended with a "|" separator after whatever it
                        ' already held.
                        If strBsnsXML <> "" Then
                            strBsnsXML = strBsnsXML & "|" & objTdll.FnXMLInAttrFrmt(dsResult)
                        Else
                            strBsnsXML = objTdll.FnXMLInAttrFrmt(dsResult)
                        End If
                        strBsnsXMLAll(intl) = objTdll.FnXMLInAttrFrmt(dsResult)
                    Next
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strBsnsXML
                    Return strBsnsXMLAll
                End If
            End If
        Catch

            ' A bare Throw rethrows with the original stack; the Finally still closes the
            ' connection.
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)

        End Try
    End Function
    ''' <summary>
    ''' The function has no declared return type and no Return, so it returns Nothing as Object.
    ''' Callers use it only for its effect on dsResult and dsHdrDet.
    ''' </summary>
    Private Function FnInitBsnOprDS()
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("ITEMDET")
            With dsResult.Tables(0).Columns
                'Set the Query results .aspx part dataset which is ItemsDataSet
                dsHdrDet = New DataSet
                'Set the hdr result grid header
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
    ''' Rebuilds dsResult for the operation in stroprID. The columns must exist before
    ''' FnGetTxnDetForEdit writes into them by name. Like FnInitBsnOprDS, it returns Nothing.
    ''' </summary>
    Private Function FnInitResultDS()
        Try
            Dim k As Integer
            Dim strResult(2) As String
            dsResult = New DataSet
            dsResult.Tables.Add("ITEMDET")
            dsHdrDet = New DataSet
            ' Options for the current operation, one row per GL head. Table 0 must exist in the
            ' parsed result, because its rows are read below.
            strResult = objDalTxn.Fn_SAM_sSelOprsOptions(strUniqueID, stroprID, strMnuId, strOprBrID)
            dsHdrDet = objTdll.FnXMLToDS(strResult(1), "")
            With dsResult.Tables(0).Columns
                'Set the Query results .aspx part dataset which is ItemsDataSet
                'Set the hdr result grid header
                .Add("HeadName", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("TxnAmount", Type.GetType("System.String"))
                ' GL head columns go between TxnAmount and AOprtnID. A duplicate name, or one
                ' equal to a fixed column added after, makes Columns.Add throw
                ' DuplicateNameException.
                For k = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                    .Add(dsHdrDet.Tables(0).Rows(k).Item("GLHeadName"), Type.GetType("System.String"))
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
                ' TokenNo is the only non-string column, so source values written into it must
                ' convert to Int32.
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
    ''' Saves the screen posted as strXML as a draft and returns a two-cell array: "-1" with a P005
    ''' message on success, or "0" with P026 after a rollback. Cell 1 holds the screen XML with
    ''' those messages. As a Function with no declared type, it hands back that array as Object.
    ''' </summary>
    Private Function FnInsertDraft(ByVal strXML As String)
        Try
            Dim strResult(2) As String
            ' Loads the posted screen XML into dsCsh, so the draft stores the values just
            ' submitted.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadCommitted)
            ' Marks the transaction as open, so the Catch rolls back only after
            ' FuncBeginTransaction has run.
            strTxnFlg = "Y"

            With objDraft
                .FnInitComp()
                ' A blank HDU_PK_ID means no draft exists yet, so a new one is inserted. Otherwise
                ' the draft with that key is updated with the full dsCsh as XML.
                If dsCsh.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = "" Then
                    strResult = .FnInsertDraft(strUniqueID, strMnuId, strScrMnVal, strOprBrID, "", objTdll.FnDSToXML(Me.dsCsh), strUserID, strLogDt)
                Else
                    strResult = .FnUpdateDraft(strUniqueID, dsCsh.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID"), "", objTdll.FnDSToXML(Me.dsCsh), strUserID, strLogDt)
                End If
            End With

            '
            If strResult(0) = "0" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
                strResult(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P026", "Process", objTdll.FNReadResource("P026", strLang, "MSG"), "")
                strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Me.dsCsh, StrErrMsg)
                Return strResult
            Else
                objTxn.FuncCommitTransaction(strUniqueID)
                strResult(0) = "-1"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P005", "Process", objTdll.FNReadResource("P005", strLang, "MSG"), "")
                strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, Me.dsCsh, StrErrMsg)
                Return strResult
            End If

        Catch
            ' Rollback happens only when the flag was set. The Finally then closes the connection
            ' whether or not the exception was rethrown.
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)

        End Try
    End Function

End Class
