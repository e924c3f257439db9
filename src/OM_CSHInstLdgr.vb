' Builds the appropriation (due-amount) records for the account in the first instalment-ledger
' header row and keeps them as XML in the TBLCONTROL row of the cashier dataset. A fetch either
' starts the ActualApp list or appends records for another account to it. It then frames
' settlement charges, and for closure operations adds charge business-object rows to the shared
' NewDataSet XML, adjusting the header and grid-row counters. For receipt operations that pass the
' operation check, it overlays penalty amounts onto matching records. The class-level fields carry
' the user, menu, operation and branch context between these calls, so strUniqueID and stroprID
' must be set before the helper methods run.
Imports System.Xml
Imports TTDataAccess
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDao.clsTTDaoTransaction

Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports BL_CASHIERS
Imports DAL_CASHIERS

Partial Public Class OM_CSHInstLdgr
    Private strIsIDH As String
    Private strApprove, strReject As String
    Private strPendingApp As String
    Private strActualApp As String
    ''' <summary>
    ''' dsCsh must hold a TBLCONTROL table whose first row carries PendingApp, ActualApp, HdrCnt,
    ''' GetGridRowsCnt and BOXML, and a CSH_tInstLdgrHdr table whose first row gives AcctID, PrdID,
    ''' BrID and OprID.
    ''' </summary>
    Private dsGLHd, dsDum, dsDum1, dsCsh, dsApproval As DataSet
    Private dsHdrUnqDet, dsResult, dsHdrDet As DataSet
    Private ColnEntVar() As Collection
    Private strOperation As String
    Private colParam As Collection
    Private strMnuId, strPKID, strScrMnVal, strScrKeyVal, strOprBrID, strScrChangXML As String
    Private strMode, strCrtdBy, strCrtdDt As String
    Private strBusnDt, strVchEntry As String
    Private inti, intl, intj, intk As Integer
    Private strCyID, strVchNo, strVchType, strTxnID, strFASTxnID As String
    Private strFASID() As String
    ''' <summary>
    ''' Accumulates charge rows across closure fetches as one NewDataSet document, which is also
    ''' copied into the control row's BOXML column.
    ''' </summary>
    Private strBsnsXML As String
    Private strGLHeadXML As String
    Private stroprID, strPrdID, strAcctNo, strInsGrp As String
    Private strsetlmntID, strHdrPK, strJVNo As String
    'for Generating GridRec Status
    Private XMLSchema As String
    Private _ScrXmlCaption As String
    ' For Varabile Parameter
    Private StrErrMsg As String
    Private strResult() As String
    Private strUserID, strMsgs, strLogDt, strUniqueID, strConn As String
    Private strLinkID, strScrID, strMsgID, strLang, strTxnFlg As String
    Private strAcctID, strBrID, strSendToEdit, strAppTag As String
    Private strDelXml, StrHdrFlds, strIsHis As String
    Private strOprtnXML() As String
    Private dblTxnAmount As Double
    Private blnStatus As Boolean
    Private strOprtnType As String
    ''Added for Complaint Linkage
    'Variables to Store ParentMnuId,ParentScrId,XML Passed from Complaint Screen.
    Private _ParentMnuId As String
    Private _ParentScrId As String
    Private _ParentXML As String
    Private strCshrID As String
    Private strBrXML As String
    Private strDateTime As String
    ''' <summary>
    ''' Working copy of the control row's HdrCnt, read just before a closure charge is framed and
    ''' written back one lower.
    ''' </summary>
    Private IntHdrCnt As Integer
    Private strIDHFetch As String
    Private strIsDenmReq As String


    ''' <summary>
    ''' Returns "-1" once appropriation data is in place for the header account. If the overdue
    ''' fetch yields a single-column result, it returns that first cell instead, and on a first
    ''' fetch it clears both control values.
    ''' </summary>
    Private Function FnFetchAppropDet() As String
        Try
            Dim dsApprOD, dsApprOD1 As DataSet
            Dim dvApprOD As DataView
            Dim StrBOXml As String
            Dim StrArrSetlmnt(2) As String
            ' The unique ID is the plain concatenation of user, menu and time, and the data-access
            ' calls below and the helper methods all reuse it.
            strUniqueID = strUserID + strMnuId + strDateTime
            strOprtnType = objDalTxn.Fn_SAM_sSelOprtnType(strUniqueID, stroprID)
            strPendingApp = dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp")
            strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")
            If strPendingApp = "" Then
                ' A pending list that has never been filled is replaced by a single ApprRec with
                ' empty amount attributes, so the value written back to PendingApp is never empty.
                strPendingApp = "<Apprptn><ApprRec OptnType="""" OverDueAmt="""" PendAmt="""" OSAmt="""" /></Apprptn>"
            End If
            If strActualApp <> "" Then
                dsApprOD1 = objTdll.FnXMLToDS(strActualApp, "")
                dvApprOD = New DataView(dsApprOD1.Tables(0))
                ' Looks for records already held for this header's account, product and branch;
                ' header values A1, P1 and B1 give the filter AcctID='A1' and PrdID='P1' and
                ' BrID='B1'. The filter and the count both use the table's DefaultView rather than
                ' dvApprOD itself.
                dvApprOD.Table.DefaultView.RowFilter = "AcctID='" & dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") & "' and PrdID='" & dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID") & "' and BrID='" & dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID") & "'"
                If dvApprOD.Table.DefaultView.Count = 0 Then
                    ' Overdue amounts are fetched only when this account is not yet in ActualApp,
                    ' so a repeat fetch for the same account returns "-1" at once without changing
                    ' the control row.
                    dsApprOD = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                    ' A single-column result is a message, returned as in the first fetch below;
                    ' the records already held for the other accounts stay.
                    If dsApprOD.Tables.Count <> 0 AndAlso dsApprOD.Tables(0).Rows.Count <> 0 AndAlso dsApprOD.Tables(0).Columns.Count = 1 Then Return dsApprOD.Tables(0).Rows(0).Item(0)

                    ' Execution is already inside the branch where ActualApp is non-empty, so the
                    ' Else part is the one that runs.
                    If strActualApp = "" Then
                        strActualApp = strActualApp + objTdll.FnXMLInAttrFrmt(dsApprOD)
                    Else
                        Dim StrCOD As String
                        StrCOD = objTdll.FnXMLInAttrFrmt(dsApprOD)
                        ' Merges the new records into the existing list. Existing
                        ' "<Apprptn><ApprRec a='1'/></Apprptn>" and new "<Apprptn><ApprRec
                        ' a='2'/></Apprptn>" give "<Apprptn><ApprRec a='1'/><ApprRec
                        ' a='2'/></Apprptn>".
                        StrCOD = StrCOD.Replace("<Apprptn>", "")
                        strActualApp = strActualApp.Replace("</Apprptn>", StrCOD)
                        ' The merged list is saved before the charges are framed, because the
                        ' framing reads dsCsh and its result is then read back from the control
                        ' row.
                        dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                        dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                        'Code for Setlmnt-Charges Framing
                        StrArrSetlmnt = objDalTxn.Fn_SAM_sGetSetlmnt(strUniqueID, strMnuId, stroprID)
                        ' The first element works as a status flag, and "-1" means the second
                        ' element holds the settlement details to frame.
                        If StrArrSetlmnt(0) = "-1" Then
                            Fn_SAM_sFrameChrgs(strUniqueID, dsCsh, StrArrSetlmnt(1))
                            ' ActualApp is read again from the control row because charge framing
                            ' works on dsCsh, not on the local string.
                            strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")
                        End If
                        'Code for Setlmnt-Charges Framing
                        If UCase(strOprtnType) = "CLOSURE" Then
                            ' The closure charge helper can rewrite strActualApp through its ByRef
                            ' argument with the records it processed.
                            IntHdrCnt = dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt")
                            StrBOXml = FnBOforXsIntRev(strUniqueID, dsCsh, strActualApp)
                            If StrBOXml <> "" Then
                                ' Unwraps the stored document so the new charge rows join the same
                                ' root. "<NewDataSet><X/></NewDataSet>" plus new rows "<Y/>"
                                ' becomes "<NewDataSet><X/><Y/></NewDataSet>".
                                If strBsnsXML <> "" Then
                                    strBsnsXML = clsXMLMessage.GetTagValue(strBsnsXML, "NewDataSet")
                                End If
                                strBsnsXML = "<NewDataSet>" + strBsnsXML + clsXMLMessage.GetTagValue(StrBOXml, "NewDataSet") + "</NewDataSet>"
                                dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = strBsnsXML
                                ' Each closure fetch that produces charges takes one from HdrCnt
                                ' and adds one to GetGridRowsCnt; HdrCnt 3 and GetGridRowsCnt 5
                                ' become 2 and 6.
                                dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt") = IntHdrCnt - 1
                                dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") = dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") + 1
                            End If
                        ElseIf UCase(strOprtnType) = "RECEIPTS" Then
                            'For Penalwaiver Txn, IL has to set either ReadProcess or Adhoc
                            If objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y" Then
                                ' The penalty lookup uses the class fields for branch, product and
                                ' account, not the header row. The penalty helper then applies
                                ' only where these also match the header row.
                                strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, strBrID, strPrdID, strAcctID, strBusnDt)
                                ' Element 0 "-1" marks success, and element 1 carries the penalty
                                ' XML.
                                If strPenAmt(0) = "-1" Then
                                    ' The penalty amounts are applied to the merged records, with
                                    ' their charges, and ActualApp is rebuilt from them.
                                    dsApprOD = objTdll.FnXMLToDS(strActualApp, "")
                                    Fn_DEP_sCalcPenalty(strUniqueID, dsCsh, strPenAmt(1), dsApprOD)
                                    ' The list is rebuilt with FnDSToXML, not with the
                                    ' attribute-format writer used elsewhere in this method.
                                    strActualApp = objTdll.FnDSToXML(dsApprOD)
                                End If
                            End If
                            ' For receipts the control row is written again after any penalty
                            ' change. For closure it was written before charge framing, and BOXML
                            ' and the counters were updated in place.
                            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                            Return "-1"
                        End If
                    End If
                    ' Operations other than closure and receipts return here after the merge and
                    ' charge framing.
                    Return "-1"
                Else
                    Return "-1"
                End If
            Else
                ' First fetch, when no appropriation records are held yet. An empty dataset or a
                ' result with no rows skips every branch, leaves the control row untouched and
                ' ends in "-1".
                dsApprOD = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")


                If dsApprOD.Tables.Count <> 0 Then
                    If dsApprOD.Tables(0).Rows.Count <> 0 Then
                        ' More than one column means real appropriation records. A single column
                        ' is treated as a message row and returned to the caller.
                        If dsApprOD.Tables(0).Columns.Count > 1 Then
                            strActualApp = objTdll.FnXMLInAttrFrmt(dsApprOD)
                            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                            'Code for Setlmnt-Charges Framing
                            StrArrSetlmnt = objDalTxn.Fn_SAM_sGetSetlmnt(strUniqueID, strMnuId, stroprID)
                            If StrArrSetlmnt(0) = "-1" Then
                                Fn_SAM_sFrameChrgs(strUniqueID, dsCsh, StrArrSetlmnt(1))
                                strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")
                            End If
                            'Code for Setlmnt-Charges Framing

                            If UCase(strOprtnType) = "CLOSURE" Then
                                IntHdrCnt = dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt")
                                StrBOXml = FnBOforXsIntRev(strUniqueID, dsCsh, strActualApp)
                                If StrBOXml <> "" Then
                                    If strBsnsXML <> "" Then
                                        strBsnsXML = clsXMLMessage.GetTagValue(strBsnsXML, "NewDataSet")
                                    End If
                                    strBsnsXML = "<NewDataSet>" + strBsnsXML + clsXMLMessage.GetTagValue(StrBOXml, "NewDataSet") + "</NewDataSet>"
                                    dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = strBsnsXML
                                    dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt") = IntHdrCnt - 1
                                    dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") = dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") + 1
                                End If
                            ElseIf UCase(strOprtnType) = "RECEIPTS" Then
                                'For Penalwaiver Txn, IL has to set either ReadProcess or Adhoc
                                If objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y" Then
                                    strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, strBrID, strPrdID, strAcctID, strBusnDt)
                                    If strPenAmt(0) = "-1" Then
                                        dsApprOD = objTdll.FnXMLToDS(strActualApp, "")
                                        Fn_DEP_sCalcPenalty(strUniqueID, dsCsh, strPenAmt(1), dsApprOD)
                                        strActualApp = objTdll.FnDSToXML(dsApprOD)
                                    End If
                                End If
                                dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                                dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                                Return "-1"
                            End If
                            Return "-1"
                        Else
                            ' Both control values are cleared so that a later fetch starts again
                            ' with the first-fetch path.
                            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = ""
                            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = ""
                            Return dsApprOD.Tables(0).Rows(0).Item(0)
                        End If
                    End If
                End If
            End If
            Return "-1"

        Catch
            ' Exceptions are rethrown unchanged with their stack trace, and no control-row change
            ' made before the failure is undone.
            Throw
        End Try
    End Function

    'Framing Penalty amount if Setoff option selected
    Private Function Fn_DEP_sCalcPenalty(ByVal StrUnqID As String, ByRef DsCsh As DataSet, ByVal strPnlAmtXml As String, ByRef DsApprop As DataSet) As String
        Try
            Dim DsPenaltyDtls As DataSet
            Dim Intcnt As Integer

            ' Only the first row of the penalty result is ever compared, so a penalty XML that
            ' parses to no rows fails on the first comparison.
            DsPenaltyDtls = objTdll.FnXMLToDS(strPnlAmtXml, "")
            For Intcnt = 0 To DsApprop.Tables(0).Rows.Count - 1
                'Refer Cr No 1018 requirement.
                If (DsApprop.Tables(0).Rows(Intcnt).Item("OptnTypeID") = "8" And DsApprop.Tables(0).Rows(Intcnt).Item("OptnTypeID") = DsPenaltyDtls.Tables(0).Rows(0).Item("OptnTypeID") And
                        DsApprop.Tables(0).Rows(Intcnt).Item("BrID") = DsPenaltyDtls.Tables(0).Rows(0).Item("BrID") And
                        DsApprop.Tables(0).Rows(Intcnt).Item("PrdID") = DsPenaltyDtls.Tables(0).Rows(0).Item("PrdID") And DsApprop.Tables(0).Rows(Intcnt).Item("AcctID") = DsPenaltyDtls.Tables(0).Rows(0).Item("AcctID") And _
                        DsApprop.Tables(0).Rows(Intcnt).Item("BrID") = DsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") And _
                        DsApprop.Tables(0).Rows(Intcnt).Item("PrdID") = DsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") And _
                        DsApprop.Tables(0).Rows(Intcnt).Item("AcctID") = DsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")) Then

                    ' Amounts are passed through CDbl before assignment, so a non-numeric penalty
                    ' value raises a conversion error and aborts the loop.
                    DsApprop.Tables(0).Rows(Intcnt).Item("OverDueAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("OverDueAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("PendAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("PendAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("CurrDueAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("CurrDueAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("CurrPendingAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("CurrPendingAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("PrevDueAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("PrevDueAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("PrevPendingAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("PrevPendingAmt"))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same overlay as Fn_DEP_sCalcPenalty, but it takes no cashier dataset and matches only
    ''' against the penalty record's option type, branch, product and account, without the
    ''' header-row check.
    ''' </summary>
    Private Function Fn_DEP_sCalcPenalty_Fetch(ByVal StrUnqID As String, ByVal strPnlAmtXml As String, ByRef DsApprop As DataSet) As String
        Try
            Dim DsPenaltyDtls As DataSet
            Dim Intcnt As Integer

            DsPenaltyDtls = objTdll.FnXMLToDS(strPnlAmtXml, "")
            ' Every appropriation row is tested, so several rows matching the same penalty record
            ' all receive the same amounts.
            For Intcnt = 0 To DsApprop.Tables(0).Rows.Count - 1
                'Bug no.995, changing filter condition
                If (DsApprop.Tables(0).Rows(Intcnt).Item("OptnTypeID") = "8" And DsApprop.Tables(0).Rows(Intcnt).Item("OptnTypeID") = DsPenaltyDtls.Tables(0).Rows(0).Item("OptnTypeID") _
                    And DsApprop.Tables(0).Rows(Intcnt).Item("BrID") = DsPenaltyDtls.Tables(0).Rows(0).Item("BrID") _
                    And DsApprop.Tables(0).Rows(Intcnt).Item("PrdID") = DsPenaltyDtls.Tables(0).Rows(0).Item("PrdID") _
                    And DsApprop.Tables(0).Rows(Intcnt).Item("AcctID") = DsPenaltyDtls.Tables(0).Rows(0).Item("AcctID")) Then


                    DsApprop.Tables(0).Rows(Intcnt).Item("OverDueAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("OverDueAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("PendAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("PendAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("CurrDueAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("CurrDueAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("CurrPendingAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("CurrPendingAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("PrevDueAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("PrevDueAmt"))
                    DsApprop.Tables(0).Rows(Intcnt).Item("PrevPendingAmt") = CDbl(DsPenaltyDtls.Tables(0).Rows(0).Item("PrevPendingAmt"))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Frames charge rows for a closure from the appropriation XML. It returns them in
    ''' attribute-format XML, or an empty string when no charge row results. AppropXml is ByRef and
    ''' is replaced with the records as FnFrameBO left them.
    ''' </summary>
    Private Function FnBOforXsIntRev(ByVal strUnqID As String, ByVal DsOM As DataSet, ByRef AppropXml As String) As String
        'Function to Frame Charges for Excess Still Dormant Closure Operation.
        Try
            Dim dsAppr As DataSet
            Dim dsCharge As DataSet
            Dim StrChrgXML As String
            ' dsCharge starts as an empty dataset, so the table checks below are safe when the
            ' appropriation XML has no rows and no charge table was built.
            dsCharge = New DataSet
            StrChrgXML = ""
            dsAppr = objTdll.FnXMLToDS(AppropXml, "")
            If dsAppr.Tables.Count <> 0 Then
                If dsAppr.Tables(0).Rows.Count <> 0 Then
                    ' The charge dataset's columns are built first, because FnFrameBO fills rows
                    ' into the table laid out by FnInitBODS.
                    FnInitBODS(dsCharge)
                    FnFrameBO(strUnqID, dsCharge, dsAppr, DsOM)
                    ' The appropriation XML is rewritten only when it had rows, so an empty input
                    ' comes back unchanged.
                    AppropXml = objTdll.FnDSToXML(dsAppr)
                End If
            End If
            If dsCharge.Tables.Count <> 0 Then
                If dsCharge.Tables(0).Rows.Count <> 0 Then
                    StrChrgXML = objTdll.FnXMLInAttrFrmt(dsCharge)
                End If
            End If
            Return StrChrgXML
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces dsCharge with a new dataset holding one ITEMDET table. The layout is four key
    ''' columns, one column per GL head name from the operation's options, then the fixed
    ''' transaction columns. It reads strUniqueID and stroprID from the class fields, so these must
    ''' already be set.
    ''' </summary>
    Private Function FnInitBODS(ByRef dsCharge As DataSet)
        'Function to Initialize BO Dataset.
        Try
            '' Added for Charges Unique ID initialisation
            DsOprDet = New DataSet
            Dim dcBO As DataColumnCollection
            Dim intCnt As Integer
            ' Element 0 is a status; "0" means no options were found. ITEMDET is then left with no
            ' columns and DsOprDet stays an empty dataset.
            Dim StrArrOpDet(2) As String
            dsCharge = New DataSet
            dsCharge.Tables.Add("ITEMDET")
            dcBO = dsCharge.Tables(0).Columns
            StrArrOpDet = objDalTxn.Func_sSelOprsOptions(strUniqueID, stroprID)
            If StrArrOpDet(0) <> "0" Then
                DsOprDet = objTdll.FnXMLToDS(StrArrOpDet(1), "")
                With dcBO
                    .Add("HeadName", System.Type.GetType("System.String"))
                    .Add("BrID", System.Type.GetType("System.String"))
                    .Add("PrdID", System.Type.GetType("System.String"))
                    .Add("AcctID", System.Type.GetType("System.String"))
                    ' GL head names become column names in the order returned. A duplicate name or
                    ' one equal to a fixed column name makes the Add call throw.
                    For intCnt = 0 To DsOprDet.Tables(0).Rows.Count - 1 Step 1
                        .Add(DsOprDet.Tables(0).Rows(intCnt)("GLHeadName"), System.Type.GetType("System.String"))
                    Next
                    .Add("TxnAmount", System.Type.GetType("System.String"))
                    .Add("AOprtnID", System.Type.GetType("System.String"))
                    .Add("TxnBranch", System.Type.GetType("System.String"))
                    .Add("TxnProduct", System.Type.GetType("System.String"))
                    .Add("TxnACNo", System.Type.GetType("System.String"))
                    .Add("TxnJVNo", System.Type.GetType("System.String"))
                    .Add("TxnChqNo", System.Type.GetType("System.String"))
                    .Add("TxnChqDt", System.Type.GetType("System.String"))
                    .Add("TxnDraweeBnk", System.Type.GetType("System.String"))
                    .Add("TxnDraweeBrn", System.Type.GetType("System.String"))
                    .Add("TxnInFavour", System.Type.GetType("System.String"))
                    .Add("GLType", System.Type.GetType("System.String"))
                    .Add("GLHead", System.Type.GetType("System.String"))
                    .Add("ValueDt", System.Type.GetType("System.String"))
                    .Add("AvailDt", System.Type.GetType("System.String"))
                    .Add("Narration", System.Type.GetType("System.String"))
                    .Add("Option", System.Type.GetType("System.String"))
                    .Add("PKID", System.Type.GetType("System.String"))
                    .Add("IDHID", System.Type.GetType("System.String"))
                    .Add("AutoCr", System.Type.GetType("System.String"))
                    .Add("GLHeadGrp", System.Type.GetType("System.String"))
                    .Add("VchType", System.Type.GetType("System.String"))
                    .Add("HdrUnqID", System.Type.GetType("System.String"))
                    .Add("InsGrpSlNo", System.Type.GetType("System.String"))
                    .Add("IsIDH", System.Type.GetType("System.String"))
                    .Add("GrdRecStatus", System.Type.GetType("System.String"))
                    ' TokenNo is the only non-string column, so values written to it must convert
                    ' to Int32.
                    .Add("TokenNo", System.Type.GetType("System.Int32"))
                    .Add("TmpVch", System.Type.GetType("System.String"))
                    .Add("Purpose", System.Type.GetType("System.String"))
                    .Add("ChargeID", System.Type.GetType("System.String"))
                    .Add("CyID", System.Type.GetType("System.String"))
                    .Add("TxnID", System.Type.GetType("System.String"))
                    .Add("FASTxnID", System.Type.GetType("System.String"))
                    .Add("BRSID", System.Type.GetType("System.String"))       'Added for BillCollection
                    .Add("OprID", System.Type.GetType("System.String"))       'Added for BillCollection

                End With

            End If
        Catch
            Throw
        End Try
    End Function

End Class
