' Loads an instrument-ledger record into the screen dataset dsCsh for editing, draft handling or
' approval viewing, and turns its transaction details into grid and denomination XML.
' FnFetchForHDU parses the incoming XML into dsCsh and then chooses a source by strOperation: the
' pending approval record ("U"), a delegation to FnFetchForEdit ("H"), or a saved draft ("G").
' FnFetchForEdit reads the status code from FnGetTxnDetForEdit and verifies the instrument group.
' It then fills the header count and either grid XML or BOXML. FnGetXMLForGrd builds one grid row
' per source row and per-currency cash totals, and writes both into TBLCONTROL. All three methods
' share class fields such as dsCsh, strOperation, strMnuId, strInsGrp and the connection keyed by
' strUniqueID.
Imports System.Xml
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Partial Public Class OM_CSHInstLdgr

#Region "IPTR Declaration"

#End Region

#Region "Variable Declaration"
#End Region

#Region "Fetching data to edit for HDU "
    ''' <summary>
    ''' Returns a three-element array. Element 0 is "-1" on success, and element 1 is dsCsh
    ''' serialised back to XML together with any messages in StrErrMsg. Every branch writes into row
    ''' 0 of CSH_tInstLdgrHdr, TBLCONTROL or TBLCONTROLDEF, so those rows must exist after strXml is
    ''' parsed.
    ''' </summary>
    Private Function FnFetchForHDU(ByVal strXml As String) As String()
        Try
            Dim strRes(2) As String
            Dim intHdrCnt As Integer
            Dim strBOXML As String
            Dim strOprGrid() As String

            ' The connection opened under strUniqueID serves the DAL calls below and is closed in
            ' the Finally block.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            dsApproval = New DataSet
            dsCsh = New DataSet
            Call objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)

            ' Any operation other than "U", "H" or "G" leaves strRes(0) empty, so message 1005 is
            ' appended below.
            Select Case strOperation
                Case "U"
                    ' This first approval lookup only copies InsGrpID and OprID into the header;
                    ' with no rows those fields keep their parsed values.
                    strRes = objDalTxn.Fn_CSH_sCSelUNAuthorisedRec(strUniqueID, strPKID)
                    dsApproval = objTdll.FnXMLToDS(strRes(1), "")
                    With dsApproval
                        If .Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = .Tables(0).Rows(0).Item("InsGrpID")
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = .Tables(0).Rows(0).Item("OprID")

                        End If
                    End With
                    With objApprval
                        ' The second approval read supplies the operation and group IDs that drive
                        ' all later lookups. strRes(0) is forced to "-1" only when this read
                        ' returns a row; otherwise the result code is the one this call returned.
                        strRes = .FnGETUnAuthTXN(strUniqueID, strPKID)
                    End With
                    dsApproval = objTdll.FnXMLToDS(strRes(1), "")
                    With dsApproval
                        If .Tables(0).Rows.Count <> 0 Then
                            stroprID = .Tables(0).Rows(0).Item("OprtnID")
                            strInsGrp = .Tables(0).Rows(0).Item("InsGrpID")
                            ' The shared strBusnDt field is rewritten in two-digit day-month-year
                            ' form before the count and key-field queries, and it keeps that form
                            ' afterwards.
                            strBusnDt = Format(CDate(strBusnDt), "dd-MM-yyyy")
                            strRes = objDalTxn.Fn_CSH_sSelHdrCntForInsGrpID(strUniqueID, strInsGrp, strOprBrID, strBusnDt, strIsIDH)

                            ' An empty count result leaves intHdrCnt at 0, which is what HdrCnt
                            ' receives.
                            If strRes(1) <> "" Then intHdrCnt = CInt(strRes(1))

                            'To Get InstLdgrDetl from CSH_tInstLdgrHdr

                            Dim dsdetl As New DataSet

                            Dim strApprBusnDt As String = dsApproval.Tables(0).Rows(0).Item("BusnDt")

                            ' The lines below read dsdetl's first row directly, so this query must
                            ' return at least one row.
                            strRes = objDalTxn.Fn_CSH_sSelInstLdgrKeyFlds(strUniqueID, stroprID, strOprBrID, strInsGrp, strBusnDt)
                            dsdetl = objTdll.FnXMLToDS(strRes(1), "")

                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = dsdetl.Tables(0).Rows(0).Item("BrId")
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = dsdetl.Tables(0).Rows(0).Item("PrdID")
                            ' Menus HM6 and HM7 take the account from TxnAcctID; every other menu
                            ' uses AcctID.
                            If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                ' TBLCONTROL DATA- AcctNo:
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = dsdetl.Tables(0).Rows(0).Item("TxnAcctID")

                            Else
                                ' TBLCONTROL DATA- AcctNo
                                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = dsdetl.Tables(0).Rows(0).Item("AcctID")
                            End If
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = dsdetl.Tables(0).Rows(0).Item("CshrID")
                            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                'To display image at edit
                                strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID")
                                strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID")
                                strAcctID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")
                                ' The branch, product and account just copied are used to find the
                                ' customer ID for the image; CusID is set only when the call
                                ' returns "-1".
                                StrLclRet = objDalTxn.Fn_CSH_sSelImageCusID(strUniqueID, strBrID, strPrdID, strAcctID)
                                If StrLclRet(0) = "-1" Then
                                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("CusID") = StrLclRet(1)
                                End If
                                'End To display image at edit
                            End If
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = intHdrCnt
                            ' HM4/HM5 menus get grid XML built from the full detail array. Other
                            ' menus get only the first element of a separate call as BOXML, which
                            ' HM6/HM7 then pass to FnReturnDenomString.
                            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = FnGetXMLForGrd(FnGetTxnDetForEdit)
                            Else
                                strBOXML = FnGetTxnDetForEdit()(0)
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strBOXML
                            End If
                            If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                Call FnReturnDenomString(strBOXML)
                            End If
                            ' Success is set here whatever the lookups above returned in element
                            ' 0.
                            strRes(0) = "-1"
                        End If
                    End With
                ' FnFetchForEdit closes the strUniqueID connection in its own Finally, so nothing
                ' after this branch may use it. Its element 1 is overwritten below by a fresh
                ' serialisation of dsCsh.
                Case "H"
                    'to fetch when a particular entry is clicked in Draft mode showing in the HTML grid
                    strRes = FnFetchForEdit()
                Case "G"
                    '' TBLCONTROLDEF VARIABLES
                    Call objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
                    ' The draft for strPKID arrives as escaped XML text in element 1; its element
                    ' 0 decides whether error 1005 is appended below.
                    strRes = objDraft.FnGetDraft(strUniqueID, strPKID)
                    ' The single-escaped brackets are replaced first and the double-escaped ones
                    ' after, so both forms end as < and >. Any other &amp; sequence stays as it
                    ' is.
                    strRes(1) = strRes(1).Replace("&lt;", "<")
                    strRes(1) = strRes(1).Replace("&gt;", ">")
                    strRes(1) = strRes(1).Replace("&amp;gt;", ">")
                    strRes(1) = strRes(1).Replace("&amp;lt;", "<")
                    ' GetTagValue pulls each field out of the unescaped text by tag name, so BOXML
                    ' and HdrCnt come straight from the draft rather than from a database query.
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = GetTagValue(strRes(1), "BOXML")
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = GetTagValue(strRes(1), "HdrCnt")

                    'TABLE CSH_TINSTLDGRHDR
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = GetTagValue(strRes(1), "OprID")
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = GetTagValue(strRes(1), "BrID")
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = GetTagValue(strRes(1), "CshrID")
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID") = GetTagValue(strRes(1), "CyID")
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") = GetTagValue(strRes(1), "PrdID")
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = GetTagValue(strRes(1), "AcctID")
                    ' InsGrpID is not read from the draft; it is fixed to "1".
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID") = "1"

                    '' TBLCONTROLDEF - STORING DUMMY DATA
                    dsCsh.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = strPKID
                    If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = GetTagValue(strRes(1), "OprtnDet_GrdXml")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DAcctID") = GetTagValue(strRes(1), "DAcctID")
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("DBrID") = GetTagValue(strRes(1), "DBrID")
                        'to insert in grid for h6 option
                        strOprGrid = dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML").split("|")
                        ' The grid XML just read from the draft is replaced. BOXML is split on "|"
                        ' into one XML string per element and rebuilt through FnGetXMLForGrd,
                        ' which also refreshes the grid count and denomination totals.
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = FnGetXMLForGrd(strOprGrid)
                    End If

            End Select

            If strRes(0) = "-1" Then
            Else
                ' Any result other than "-1" appends message 1005, read from the en-US resource
                ' rather than strLang.
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "1005", "ERROR", objTdll.FNReadResource("1005", "en-US", "MSG"), "")
            End If
            ' Element 1 always ends as the serialised dsCsh with its messages, including on
            ' failure, so the caller gets data and errors in one string.
            strRes(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return strRes
        Catch
            Throw
        Finally
            Call objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
#End Region

#Region "Fetching data to edit"
    ''' <summary>
    ''' Returns element 0 as "-1" when the instrument group exists and its details were loaded, or
    ''' "0" with a message for the three status codes; element 1 is the serialised dsCsh. Work
    ''' happens only for strOperation "M", "H" or "V". For any other value dsCsh is serialised
    ''' unchanged and element 0 stays empty. dsCsh must already be parsed by the caller.
    ''' </summary>
    Private Function FnFetchForEdit() As String()
        Dim intHdrCnt As Integer
        Dim strOprGrid() As String
        Dim strBOXML As String
        Try
            Dim strRes(2) As String
            Dim strEditOrAuth As String
            strConn = objBConfg.GetCnStr

            If (strOperation = "M") Or (strOperation = "H") Or (strOperation = "V") Then


                ' Element 0 of the detail array doubles as a status code. "2", "0" and "3" each
                ' stop here with a message, and only other values go on to the group check and
                ' grid build.
                strOprGrid = FnGetTxnDetForEdit()
                If strOprGrid(0) = "2" Then
                    'To check whether there are records in approvalfile
                    strRes(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V038", "Process", objTdll.FNReadResource("V038", strLang, "MSG"), "")
                ElseIf strOprGrid(0) = "0" Then
                    'To check whether there are records in mainfile
                    strRes(0) = "0"
                    ' V002 takes the screen caption of InsGrpID as its parameter, so the message
                    ' names that field.
                    Dim strInstLdgrIDCptn As String = objXMLMsg.FnAssgnMsgParam(objXMLMsg.FnReadCaption(ScrXmlCaption, "CSH_tInstLdgrHdr", "InsGrpID"), objTdll.FNReadResource("V002", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", strInstLdgrIDCptn, "")
                ElseIf strOprGrid(0) = "3" Then
                    'To check whether record in approval state 
                    strRes(0) = "0"
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "Process", objTdll.FNReadResource("P019", strLang, "MSG"), "")
                Else
                    ' The connection is opened only on this branch, while the Finally block closes
                    ' it on every path.
                    objTxn.FuncCreateConnection(strUniqueID, strConn)
                    ' Edit "M" maps to flag "N", view "V" to "V" and draft "H" to "Y" for the
                    ' group check.
                    If strOperation = "M" Then
                        strEditOrAuth = "N"
                    ElseIf strOperation = "V" Then
                        strEditOrAuth = "V"
                    ElseIf strOperation = "H" Then
                        strEditOrAuth = "Y"
                    End If
                    'Fn_CSH_sSelChkForInsGrpID to select Record count from CSH_tInstLdgrHdr for a particular Insgrp ID
                    With objDalTxn
                        strRes = .Fn_CSH_sSelChkForInsGrpID(strUniqueID, strEditOrAuth, strBusnDt, strOprBrID, strInsGrp, strIsIDH)
                    End With

                    ' The count and details are filled only when the group check returns "-1";
                    ' otherwise element 0 keeps the check's own code.
                    If strRes(0) = "-1" Then
                        With objDalTxn
                            strRes = .Fn_CSH_sSelHdrCntForInsGrpID(strUniqueID, strInsGrp, strOprBrID, strBusnDt, strIsIDH)
                            ' intHdrCnt stays 0 when the count comes back empty.
                            If strRes(1) <> "" Then intHdrCnt = CInt(strRes(1))
                            ' OprID comes from the shared stroprID field, not from this query.
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = stroprID
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("HdrCnt") = intHdrCnt
                            ' Grid XML is built only for HM4, HM5, HM4_ABB and HM5_ABB outside
                            ' draft mode "H". Every other case fills BOXML from a fresh call,
                            ' taking its first element.
                            If (strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB") And (strOperation <> "H") Then
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = FnGetXMLForGrd(strOprGrid)
                            Else
                                ' FnGetTxnDetForEdit is called a second time here instead of
                                ' reusing strOprGrid.
                                strBOXML = FnGetTxnDetForEdit()(0)
                                dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = strBOXML
                            End If
                            If strMnuId = "HM6" Or strMnuId = "HM7" Then
                                Call FnReturnDenomString(strBOXML)
                            End If
                            ' Forces success once the details are in, overriding the count query's
                            ' code.
                            strRes(0) = "-1"
                        End With
                    End If
                End If
            End If
            ' Serialisation runs on every branch, including the ones that only add a message.
            strRes(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return strRes
        Catch
            Throw
        Finally
            Call objTxn.FuncCloseConnection(strUniqueID)
        End Try

    End Function

#End Region

#Region "Make XML for grid"
    ''' <summary>
    ''' Takes an array of detail XML strings, each parsing to a table with InsGrpSlNo, OprtnName,
    ''' BrID, AcctID, TxnAmount, CyID, OprID, PrdID and Option, and returns grid XML with one
    ''' ITEMDET row per source row. As side effects it writes the source row count to
    ''' OprtnDet_GridRecCnt and the per-currency cash totals to CSHDenmDetl_DenomDet. The class
    ''' fields blnStatus, dblTxnAmount and strCyID serve as scratch state.
    ''' </summary>
    Private Function FnGetXMLForGrd(ByVal strXML() As String) As String
        Try
            Dim dsInsGrp As New DataSet
            Dim dstemp As DataSet
            Dim intn As Integer
            Dim rowGrid As DataRow
            Dim rowDenoRow As DataRow
            Dim dstemp1, dstemp2 As DataSet
            Dim intCnt As Integer
            Dim intCnt1 As Integer
            Dim colCash As DataColumnCollection
            Dim strTxnTyp As String
            Dim intRecCnt As Integer
            Dim intRow As Integer
            Dim blnCyFound As Boolean
            Dim dsAllRecs As New DataSet
            ' blnStatus is reset here and after each grid row so that a match from an earlier row
            ' never carries over.
            blnStatus = False
            dstemp1 = New DataSet
            dstemp1.Tables.Add("Table")
            colCash = dstemp1.Tables(0).Columns
            ' Every grid column is a string, so amounts are kept as text.
            dstemp1.Tables(0).TableName = "ITEMDET"
            With colCash
                .Add("OprtnName", System.Type.GetType("System.String"))
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("Amount", System.Type.GetType("System.String"))
                .Add("Cy", System.Type.GetType("System.String"))
                .Add("XMLStr", System.Type.GetType("System.String"))
                .Add("OprtnID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))
                .Add("InsGrpSlNo", System.Type.GetType("System.String"))
            End With
            ' Empty strings are skipped. An array with only empty strings gives an empty grid, a
            ' record count of 0 and an empty DenomDet.
            For intk = 0 To strXML.Length - 1
                dstemp = New DataSet
                If strXML(intk) <> "" Then
                    dstemp = objTdll.FnXMLToDS(strXML(intk), "")
                    ' Each parsed table is merged into dsAllRecs so the denomination pass below
                    ' can search all source rows together.
                    dsAllRecs.Merge(dstemp)
                    intRecCnt = intRecCnt + dstemp.Tables(0).Rows.Count
                    For inti = 0 To dstemp.Tables(0).Rows.Count - 1
                        ' For each source row, a fresh copy of its whole table is trimmed to the
                        ' rows that share that row's InsGrpSlNo; this subset becomes the row's
                        ' XMLStr.
                        dsInsGrp = dstemp.Copy
                        intCnt = dsInsGrp.Tables(0).Rows.Count - 1
                        ' The For bound is fixed when the loop starts, so after a removal both
                        ' indices step back and the explicit exit at intCnt stops the loop before
                        ' it reads past the shrunk table. With InsGrpSlNo 1,2,1 and the first row
                        ' as key, index 1 is removed and intCnt drops from 2 to 1. Index 1 is then
                        ' checked again, now holding the second 1, and the loop exits with two
                        ' rows.
                        For intCnt1 = 0 To intCnt
                            If dsInsGrp.Tables(0).Rows(intCnt1).Item("InsGrpSlNo") <> dstemp.Tables(0).Rows(inti).Item("InsGrpSlNo") Then
                                dsInsGrp.Tables(0).Rows.Remove(dsInsGrp.Tables(0).Rows(intCnt1))
                                ' When the removed row was the last one, no step back is made and
                                ' the exit just below ends the loop.
                                If intCnt1 < intCnt Then
                                    intCnt = intCnt - 1
                                    intCnt1 = intCnt1 - 1
                                End If
                            End If
                            If intCnt1 = intCnt Then Exit For
                        Next

                        rowGrid = dstemp1.Tables(0).NewRow
                        dstemp1.Tables(0).Rows.Add(rowGrid)
                        ' intn counts rows across all input strings, so it always indexes the row
                        ' just added.
                        With dstemp1.Tables(0).Rows(intn)
                            .Item("OprtnName") = dstemp.Tables(0).Rows(inti).Item("OprtnName")
                            .Item("BrID") = dstemp.Tables(0).Rows(inti).Item("BrID")
                            .Item("AcctID") = dstemp.Tables(0).Rows(inti).Item("AcctID")
                            .Item("Amount") = dstemp.Tables(0).Rows(inti).Item("TxnAmount")
                            .Item("Cy") = dstemp.Tables(0).Rows(inti).Item("CyID")
                            .Item("XMLStr") = objTdll.FnXMLInAttrFrmt(dsInsGrp)
                            .Item("OprtnID") = dstemp.Tables(0).Rows(inti).Item("OprID")
                            .Item("PrdID") = dstemp.Tables(0).Rows(inti).Item("PrdID")
                            .Item("GrdRecStatus") = ""
                            .Item("InsGrpSlNo") = dstemp.Tables(0).Rows(inti).Item("InsGrpSlNo")
                        End With
                        intn = intn + 1
                        strTxnTyp = dstemp.Tables(0).Rows(0).Item("Option")
                    Next
                End If
            Next

            ' The count covers the source rows of all strings, which equals the number of grid
            ' rows built.
            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GridRecCnt") = intRecCnt
            ' From here on, dstemp refers to the merged set of all source rows.
            dstemp = dsAllRecs

            '====================================== Making xml for Denom
            dstemp2 = New DataSet
            dstemp2.Tables.Add("Table")
            colCash = dstemp2.Tables(0).Columns
            dstemp2.Tables(0).TableName = "ITEMDET"
            intn = 0
            dstemp2.DataSetName = "DenomDet"
            With colCash
                .Add("CyID", System.Type.GetType("System.String"))
                .Add("Amount", System.Type.GetType("System.String"))
                .Add("DenAmt", System.Type.GetType("System.String"))
                .Add("TxnType", System.Type.GetType("System.String"))
            End With
            ' Each grid row is matched back to a source row, and cash matches are summed into one
            ' DenomDet row per currency.
            If dstemp1.Tables(0).Rows.Count <> 0 Then
                For inti = 0 To dstemp1.Tables(0).Rows.Count - 1
                    ' dblTxnAmount is reset for each grid row, and the Exit For means it holds at
                    ' most one row's amount.
                    dblTxnAmount = 0
                    ' dstemp here holds the source rows of every string of the loop above.
                    For intRow = 0 To dstemp.Tables(0).Rows.Count - 1
                        ' Only cash options TCSH and BCSH count toward the summary. A source row
                        ' matches a grid row on currency, amount, account and InsGrpSlNo. A grid
                        ' row is one source row, so only its first match counts.
                        If dstemp.Tables(0).Rows(intRow).Item("CyID") = dstemp1.Tables(0).Rows(inti).Item("Cy") And dstemp.Tables(0).Rows(intRow).Item("TxnAmount") = dstemp1.Tables(0).Rows(inti).Item("Amount") And dstemp.Tables(0).Rows(intRow).Item("AcctID") = dstemp1.Tables(0).Rows(inti).Item("AcctID") And (dstemp.Tables(0).Rows(intRow).Item("Option") = "TCSH" Or dstemp.Tables(0).Rows(intRow).Item("Option") = "BCSH") And dstemp.Tables(0).Rows(intRow).Item("InsGrpSlNo") = dstemp1.Tables(0).Rows(inti).Item("InsGrpSlNo") Then
                            dblTxnAmount = dblTxnAmount + dstemp.Tables(0).Rows(intRow).Item("TxnAmount")
                            strTxnTyp = dstemp.Tables(0).Rows(intRow).Item("Option")
                            strCyID = dstemp1.Tables(0).Rows(inti).Item("Cy")
                            blnStatus = True
                            Exit For
                        End If
                    Next
                    ' With strIsIDH "N", grid rows USD 100 TCSH, USD 50 BCSH and EUR 20 TCSH give
                    ' USD Amount 150 DenAmt 150 TxnType TCSH, and EUR 20/20. Rows with other
                    ' options add nothing.
                    If blnStatus = True Then
                        If dstemp2.Tables(0).Rows.Count = 0 Then
                            rowDenoRow = dstemp2.Tables(0).NewRow
                            dstemp2.Tables(0).Rows.Add(rowDenoRow)
                            With dstemp2.Tables(0).Rows(dstemp2.Tables(0).Rows.Count - 1)
                                .Item("CyID") = strCyID
                                .Item("Amount") = dblTxnAmount
                                ' DenAmt mirrors Amount except when strIsIDH is "Y" and the
                                ' operation is neither "U" nor "V"; in that case it is 0.
                                If strIsIDH = "Y" Then
                                    If strOperation = "U" Or strOperation = "V" Then
                                        .Item("DenAmt") = dblTxnAmount
                                    Else
                                        .Item("DenAmt") = 0
                                    End If
                                Else
                                    .Item("DenAmt") = dblTxnAmount
                                End If
                                .Item("TxnType") = strTxnTyp
                            End With
                        Else
                            blnCyFound = False
                            ' Only one row is kept per currency, so at most one row matches and
                            ' takes the addition. TxnType stays as set by the first row of that
                            ' currency.
                            For intj = 0 To dstemp2.Tables(0).Rows.Count - 1

                                If dstemp2.Tables(0).Rows(intj).Item("CyID") = strCyID Then
                                    blnCyFound = True
                                    With dstemp2.Tables(0).Rows(intj)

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
                                End If
                            Next
                            ' A currency not yet present starts a new row under the same DenAmt
                            ' rule.
                            If Not blnCyFound Then
                                rowDenoRow = dstemp2.Tables(0).NewRow
                                dstemp2.Tables(0).Rows.Add(rowDenoRow)
                                With dstemp2.Tables(0).Rows(dstemp2.Tables(0).Rows.Count - 1)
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
                                    .Item("TxnType") = strTxnTyp
                                End With
                            End If
                        End If

                    End If
                    blnStatus = False
                Next

                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = objTdll.FnXMLInAttrFrmt(dstemp2)
            Else
                ' With no grid rows, the denomination field is cleared rather than left with an
                ' earlier value.
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = ""
            End If
            'Denom end
            dstemp1.Tables(0).Columns.Remove("InsGrpSlNo")
            ' InsGrpSlNo was needed only to match grid rows to source rows. It is dropped just
            ' above, so the returned XML has no such attribute.
            Return objTdll.FnXMLInAttrFrmt(dstemp1)
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
