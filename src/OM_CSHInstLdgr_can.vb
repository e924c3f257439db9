' Fetches the overdue and pending appropriation amounts for the account on the instalment ledger
' header. It keeps them as XML in the TBLCONTROL row of the shared cash DataSet. FnFetchAppropDet
' reads the XML already stored and fetches records only for an account, product and branch not yet
' held, then appends them. Charge framing, closure reversal entries or penalty recalculation may
' then adjust the result. The penalty routines overwrite amount columns on matching records in
' place, and FnBOforXsIntRev builds back-office rows through FnInitBODS and FnFrameBO. The fields
' dsCsh, strUserID, strMnuId, strDateTime, stroprID and strBusnDt are read unchecked, so they must
' be set before FnFetchAppropDet runs.
Imports System.Data
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Math
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTUnAuthorized

Imports WELNONO.CASHIERS.DAL
Imports WELNONO.CASHIERS.BL
Imports WELNONOFRW.FRW.TTDraft
Imports TTDataAccess
Imports System.Globalization


Partial Public Class OM_CSHInstLdgr_can

#Region "Variable Declaration"
    Private colPmName As Collection
    Private intResult As Integer
    Private strIsIDH As String
    Private strApprove As String
    Private strReject As String
    ''' <summary>
    ''' Appropriation XML read from TBLCONTROL.PendingApp; when it is empty, FnFetchAppropDet puts
    ''' in a skeleton with one blank ApprRec before writing it back.
    ''' </summary>
    Private strPendingApp As String
    ''' <summary>
    ''' Appropriation records held so far, as one Apprptn-rooted XML string; records for a further
    ''' account are spliced in before its closing tag.
    ''' </summary>
    Private strActualApp As String
    Private dsGLHd As DataSet
    Private dsDum As DataSet
    Private dsDum1 As DataSet
    ''' <summary>
    ''' Cash DataSet shared by the methods here: TBLCONTROL row 0 holds PendingApp, ActualApp,
    ''' BOXML, HdrCnt and GetGridRowsCnt, and CSH_tInstLdgrHdr row 0 holds the account keys.
    ''' </summary>
    Private dsCsh As DataSet
    Private dsApproval As DataSet
    Private dsHdrUnqDet As DataSet
    Private dsResult As DataSet
    Private dsHdrDet As DataSet
    Private ColnEntVar() As Collection
    Private strOperation As String
    Private colParam As Collection
    Private strMnuId As String
    Private strPKID As String
    Private strScrMnVal As String
    Private strScrKeyVal As String
    Private strOprBrID As String
    Private strScrChangXML As String
    Private strMode As String
    Private strCrtdBy As String
    Private strCrtdDt As String
    Private strBusnDt As String
    Private strVchEntry As String
    Private inti As Integer
    Private intl As Integer
    Private intj As Integer
    Private intk As Integer
    Private strCyID As String
    Private strVchNo As String
    Private strVchType As String
    Private strTxnID As String
    Private strFASTxnID As String
    Private strFASID() As String
    ''' <summary>
    ''' Back-office entry XML under a NewDataSet root; closure reversal rows are merged into it and
    ''' the result is saved to TBLCONTROL.BOXML.
    ''' </summary>
    Private strBsnsXML As String
    Private strGLHeadXML As String
    Private stroprID As String
    Private strPrdID As String
    Private strAcctNo As String
    Private strInsGrp As String
    Private strsetlmntID As String
    Private strHdrPK As String
    Private strJVNo As String
    Private XMLSchema As String
    Private _ScrXmlCaption As String
    Private StrErrMsg As String
    Private strResult() As String
    Private strUserID As String
    Private strMsgs As String
    Private strLogDt As String
    ''' <summary>
    ''' Joins strUserID, strMnuId and strDateTime, built at the start of FnFetchAppropDet and passed
    ''' to each data-access call.
    ''' </summary>
    Private strUniqueID As String
    Private strConn As String
    Private strLinkID As String
    Private strScrID As String
    Private strMsgID As String
    Private strLang As String
    Private strTxnFlg As String
    Private strAcctID As String
    Private strBrID As String
    Private strSendToEdit As String
    Private strAppTag As String
    Private strDelXml As String
    Private StrHdrFlds As String
    Private strIsHis As String

    Private strOprtnXML() As String
    Private dblTxnAmount As Double
    Private blnStatus As Boolean
    ''' <summary>
    ''' Operation type name looked up for stroprID; it is compared with CLOSURE and RECEIPTS after
    ''' UCase to pick the follow-up step.
    ''' </summary>
    Private strOprtnType As String

    Private _ParentMnuId As String
    Private _ParentScrId As String
    Private _ParentXML As String
    Private strCshrID As String
    Private strBrXML As String
    Private strDateTime As String
    ''' <summary>
    ''' Snapshot of TBLCONTROL.HdrCnt taken before a closure reversal; once reversal rows are
    ''' merged, the stored count is set to this value minus one.
    ''' </summary>
    Private IntHdrCnt As Integer

    Private strIsDenmReq As String

#End Region


    ''' <summary>
    ''' Returns "-1" on every path except a single-column fetch result, where the first cell is
    ''' returned instead. Example: ActualApp holds records for branch B1, product P1, account A1 and
    ''' the header names A2, so the filter finds nothing and A2's records are fetched and appended.
    ''' A later call for A1 changes nothing.
    ''' </summary>
    Private Function FnFetchAppropDet() As String '''' This Function is used to fetch the overdue amount

        Try
            Dim dsOverDue As New DataSet
            Dim strNewApp As String
            Dim dsOvDueHdr As New DataSet
            Dim DvFilter As DataView
            Dim strRevXML As String
            Dim strSetlmntVal() As String = New String(2) {}

            strUniqueID = strUserID & strMnuId & strDateTime

            'Get the OprtnTypeID 
            strOprtnType = objDalTxn.Fn_SAM_sSelOprtnType(strUniqueID, stroprID)


            ' CStr needs TBLCONTROL row 0 to exist and both columns to be non-null; a DBNull value
            ' makes CStr throw, and the Catch rethrows it.
            strPendingApp = CStr(dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp"))
            strActualApp = CStr(dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp"))
            If strPendingApp = "" Then
                ' This blank skeleton makes the later writes of strPendingApp store well-formed
                ' XML rather than an empty value.
                strPendingApp = "<Apprptn><ApprRec OptnType="""" OverDueAmt="""" PendAmt="""" OSAmt="""" /></Apprptn>"
            End If
            If (strActualApp <> "") Then

                dsOvDueHdr = objTdll.FnXMLToDS(strActualApp, "")
                DvFilter = New DataView(dsOvDueHdr.Tables(0))
                ' The filter is set on the table's DefaultView, so the count below covers only
                ' held records with the same account, product and branch as header row 0.
                DvFilter.Table.DefaultView.RowFilter = "AcctID='" & dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") & "' and PrdID='" & dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID") & "' and BrID='" & dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID") & "'"
                ' Records are fetched only for an account not yet present; when a match exists,
                ' the method returns "-1" and leaves TBLCONTROL as it is.
                If DvFilter.Table.DefaultView.Count = 0 Then
                    dsOverDue = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                    ' A single-column result is a status value, returned as in the first fetch
                    ' below; the records already held for the other accounts stay.
                    If dsOverDue.Tables.Count <> 0 AndAlso dsOverDue.Tables(0).Rows.Count <> 0 AndAlso dsOverDue.Tables(0).Columns.Count = 1 Then Return dsOverDue.Tables(0).Rows(0)(0)

                    If strActualApp = "" Then
                        strActualApp += objTdll.FnXMLInAttrFrmt(dsOverDue)
                    Else
                        ' The new XML loses its opening Apprptn tag and takes the place of the old
                        ' closing tag, so its records and its own closing tag follow the held
                        ' ones. Example: <Apprptn><ApprRec A/></Apprptn> plus <Apprptn><ApprRec
                        ' B/></Apprptn> gives <Apprptn><ApprRec A/><ApprRec B/></Apprptn>.
                        strNewApp = objTdll.FnXMLInAttrFrmt(dsOverDue).Replace("<Apprptn>", "")
                        strActualApp = strActualApp.Replace("</Apprptn>", strNewApp)
                        ' The merged records are stored before dsCsh goes to Fn_SAM_sFrameChrgs;
                        ' if charges are framed, strActualApp is afterwards reloaded from the
                        ' ActualApp column.
                        dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                        dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                        'Charge frames if Charges are Modified at the time of PO
                        strSetlmntVal = objDalTxn.Fn_SAM_sGetSetlmnt(strUniqueID, strMnuId, stroprID)
                        ' Charges are framed only when the first element is "-1", and the second
                        ' element is passed on as their input.
                        If strSetlmntVal(0) = "-1" Then
                            Fn_SAM_sFrameChrgs(strUniqueID, dsCsh, strSetlmntVal(1))
                            strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")
                        End If
                        If UCase(strOprtnType) = "CLOSURE" Then
                            IntHdrCnt = dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt")
                            ' strActualApp is passed ByRef and comes back reserialised from the
                            ' records given to FnFrameBO; an empty return means no reversal rows,
                            ' and nothing below changes.
                            strRevXML = FnBOforXsIntRev(strUniqueID, dsCsh, strActualApp)
                            If strRevXML <> "" Then
                                If strBsnsXML <> "" Then
                                    strBsnsXML = clsXMLMessage.GetTagValue(strBsnsXML, "NewDataSet")
                                End If
                                ' Existing BOXML records and the new reversal records end up
                                ' under one NewDataSet root. The wrapper is taken off
                                ' strBsnsXML when it is non-empty and off strRevXML, then a
                                ' single wrapper is put round both.
                                strBsnsXML = "<NewDataSet>" & strBsnsXML & clsXMLMessage.GetTagValue(strRevXML, "NewDataSet") & "</NewDataSet>"
                                dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = strBsnsXML
                                ' Each reversal merge takes one off the header count and adds one
                                ' to the grid row count.
                                dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt") = IntHdrCnt - 1
                                dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") += 1
                            End If
                        ElseIf UCase(strOprtnType) = "RECEIPTS" Then
                            ' Penalties are recalculated only when Fn_DEP_sChkRDOprtn answers "Y";
                            ' the penalty lookup uses the strBrID, strPrdID and strAcctID fields,
                            ' not header row 0.
                            If objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y" Then
                                strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, strBrID, strPrdID, strAcctID, strBusnDt)
                                If strPenAmt(0) = "-1" Then
                                    ' dsOverDue is reused: the freshly fetched rows give way to
                                    ' the full merged set, so the penalty lands on the matching
                                    ' record among all held ones.
                                    dsOverDue = objTdll.FnXMLToDS(strActualApp, "")
                                    Fn_DEP_sCalcPenalty(strUniqueID, dsCsh, strPenAmt(1), dsOverDue)
                                    strActualApp = objTdll.FnDSToXML(dsOverDue)
                                End If
                            End If
                            ' Written again because the penalty step may replace strActualApp
                            ' after the first write above.
                            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                            Return "-1"
                        End If
                    End If
                    Return "-1"
                Else
                    Return "-1"
                End If
            Else
                ' With nothing held yet, the fetch result becomes ActualApp outright instead of
                ' being spliced into existing XML.
                dsOverDue = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                ' If the fetch yields no table or no rows, "-1" is returned at the end and
                ' TBLCONTROL is left untouched.
                If (dsOverDue.Tables.Count <> 0) Then
                    If (dsOverDue.Tables(0).Rows.Count <> 0) Then
                        ' More than one column means appropriation records; a single column
                        ' carries a status value instead.
                        If dsOverDue.Tables(0).Columns.Count > 1 Then
                            strActualApp = objTdll.FnXMLInAttrFrmt(dsOverDue)
                            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                            'Charge frames if Charges are Modified at the time of PO
                            strSetlmntVal = objDalTxn.Fn_SAM_sGetSetlmnt(strUniqueID, strMnuId, stroprID)
                            If strSetlmntVal(0) = "-1" Then
                                Fn_SAM_sFrameChrgs(strUniqueID, dsCsh, strSetlmntVal(1))
                                strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")
                            End If
                            If UCase(strOprtnType) = "CLOSURE" Then
                                IntHdrCnt = dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt")
                                strRevXML = FnBOforXsIntRev(strUniqueID, dsCsh, strActualApp)
                                If strRevXML <> "" Then
                                    If strBsnsXML <> "" Then
                                        strBsnsXML = clsXMLMessage.GetTagValue(strBsnsXML, "NewDataSet")
                                    End If
                                    strBsnsXML = "<NewDataSet>" & strBsnsXML & clsXMLMessage.GetTagValue(strRevXML, "NewDataSet") & "</NewDataSet>"
                                    dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = strBsnsXML
                                    dsCsh.Tables("TBLCONTROL").Rows(0)("HdrCnt") = IntHdrCnt - 1
                                    dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") += 1
                                End If
                            ElseIf UCase(strOprtnType) = "RECEIPTS" Then
                                If objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y" Then
                                    strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, strBrID, strPrdID, strAcctID, strBusnDt)
                                    If strPenAmt(0) = "-1" Then
                                        dsOverDue = objTdll.FnXMLToDS(strActualApp, "")
                                        Fn_DEP_sCalcPenalty(strUniqueID, dsCsh, strPenAmt(1), dsOverDue)
                                        ' Reserialised from the penalised records, with their
                                        ' charges, so the stored ActualApp carries the penalty
                                        ' amounts.
                                        strActualApp = objTdll.FnDSToXML(dsOverDue)
                                    End If
                                End If
                                dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
                                dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
                                Return "-1"
                            End If
                            Return "-1"
                        Else
                            ' Both columns are cleared before the status value is returned,
                            ' whereas a single-column result in the branch above leaves TBLCONTROL
                            ' as it was.
                            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = ""
                            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = ""
                            Return dsOverDue.Tables(0).Rows(0)(0)
                        End If
                    End If
                End If
            End If
            Return "-1"


        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Overwrites six due and pending amount columns on records whose OptnTypeID is "8" and whose
    ''' branch, product and account match both the first penalty row and header row 0. Only row 0 of
    ''' the penalty data is used. VB's And evaluates every comparison, so an empty penalty table
    ''' throws once any appropriation row exists. CDbl throws on a blank or DBNull amount, and both
    ''' errors are rethrown. DsApprop is changed in place.
    ''' </summary>
    Private Function Fn_DEP_sCalcPenalty(ByVal StrUnqID As String, ByRef DsCsh As DataSet, ByVal strPnlAmtXml As String, ByRef DsApprop As DataSet) As String
        Try
            Dim DsPnlAmt As New DataSet
            Dim i As Integer
            DsPnlAmt = objTdll.FnXMLToDS(strPnlAmtXml, "")
            For i = 0 To DsApprop.Tables(0).Rows.Count - 1
                If DsApprop.Tables(0).Rows(i)("OptnTypeID") = "8" And DsApprop.Tables(0).Rows(i)("OptnTypeID") = DsPnlAmt.Tables(0).Rows(0)("OptnTypeID") And DsApprop.Tables(0).Rows(i)("BrID") = DsPnlAmt.Tables(0).Rows(0)("BrID") And DsApprop.Tables(0).Rows(i)("PrdID") = DsPnlAmt.Tables(0).Rows(0)("PrdID") And DsApprop.Tables(0).Rows(i)("AcctID") = DsPnlAmt.Tables(0).Rows(0)("AcctID") And DsApprop.Tables(0).Rows(i)("BrID") = DsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID") And DsApprop.Tables(0).Rows(i)("PrdID") = DsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID") And DsApprop.Tables(0).Rows(i)("AcctID") = DsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") Then
                    DsApprop.Tables(0).Rows(i)("OverDueAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("OverDueAmt"))
                    DsApprop.Tables(0).Rows(i)("PendAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("PendAmt"))
                    DsApprop.Tables(0).Rows(i)("CurrDueAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("CurrDueAmt"))
                    DsApprop.Tables(0).Rows(i)("CurrPendingAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("CurrPendingAmt"))
                    DsApprop.Tables(0).Rows(i)("PrevDueAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("PrevDueAmt"))
                    DsApprop.Tables(0).Rows(i)("PrevPendingAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("PrevPendingAmt"))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Same update as Fn_DEP_sCalcPenalty but with no check against a ledger header row, so it
    ''' needs no cash DataSet. A record matches on OptnTypeID "8" and on the branch, product and
    ''' account of the first penalty row alone.
    ''' </summary>
    Private Function Fn_DEP_sCalcPenalty_Fetch(ByVal StrUnqID As String, ByVal strPnlAmtXml As String, ByRef DsApprop As DataSet) As String
        Try
            Dim DsPnlAmt As New DataSet
            Dim i As Integer
            DsPnlAmt = objTdll.FnXMLToDS(strPnlAmtXml, "")
            For i = 0 To DsApprop.Tables(0).Rows.Count - 1
                If DsApprop.Tables(0).Rows(i)("OptnTypeID") = "8" And DsApprop.Tables(0).Rows(i)("OptnTypeID") = DsPnlAmt.Tables(0).Rows(0)("OptnTypeID") And DsApprop.Tables(0).Rows(i)("BrID") = DsPnlAmt.Tables(0).Rows(0)("BrID") And DsApprop.Tables(0).Rows(i)("PrdID") = DsPnlAmt.Tables(0).Rows(0)("PrdID") And DsApprop.Tables(0).Rows(i)("AcctID") = DsPnlAmt.Tables(0).Rows(0)("AcctID") Then
                    DsApprop.Tables(0).Rows(i)("OverDueAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("OverDueAmt"))
                    DsApprop.Tables(0).Rows(i)("PendAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("PendAmt"))
                    DsApprop.Tables(0).Rows(i)("CurrDueAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("CurrDueAmt"))
                    DsApprop.Tables(0).Rows(i)("CurrPendingAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("CurrPendingAmt"))
                    DsApprop.Tables(0).Rows(i)("PrevDueAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("PrevDueAmt"))
                    DsApprop.Tables(0).Rows(i)("PrevPendingAmt") = CDbl(DsPnlAmt.Tables(0).Rows(0)("PrevPendingAmt"))
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the back-office rows as attribute-format XML, or an empty string when AppropXml
    ''' holds no records or no rows result. AppropXml is rewritten from dsInput after FnFrameBO
    ''' runs, so the caller sees the records as they stand after framing.
    ''' </summary>
    Private Function FnBOforXsIntRev(ByVal strUnqID As String, ByVal DsOM As DataSet, ByRef AppropXml As String) As String
        Try
            Dim strBOXML As String = ""
            ' This local hides the class field dsResult, so the field is left untouched here.
            Dim dsResult As New DataSet
            Dim dsInput As New DataSet

            dsInput = objTdll.FnXMLToDS(AppropXml, "")
            If dsInput.Tables.Count <> 0 AndAlso dsInput.Tables(0).Rows.Count <> 0 Then
                ' FnInitBODS replaces dsResult with a DataSet holding the ITEMDET layout before it
                ' goes to FnFrameBO; its rows are counted afterwards.
                Call FnInitBODS(dsResult)
                Call FnFrameBO(strUnqID, dsResult, dsInput, DsOM)
                AppropXml = objTdll.FnDSToXML(dsInput)
            End If

            ' When the input had no records, dsResult is still a DataSet with no tables, so this
            ' check also covers that path and yields an empty string.
            If dsResult.Tables.Count <> 0 AndAlso dsResult.Tables(0).Rows.Count <> 0 Then
                strBOXML = objTdll.FnXMLInAttrFrmt(dsResult)
            End If
            Return strBOXML
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the empty ITEMDET layout for back-office entries: fixed leading columns, one
    ''' column per GL head of the operation, then fixed trailing columns. dsBO is replaced,
    ''' so the caller's earlier DataSet is dropped.
    ''' </summary>
    Private Function FnInitBODS(ByRef dsBO As DataSet)
        Try
            Dim dC As DataColumnCollection
            Dim i As Integer

            Dim strOprsOptions() As String

            ' DsOprDet is reset before the lookup, so it stays an empty DataSet when the operation
            ' has no options.
            DsOprDet = New DataSet
            dsBO = New DataSet
            dsBO.Tables.Add("ITEMDET")
            dC = dsBO.Tables(0).Columns
            ' When the first element is "0", ITEMDET is left with no columns and no operation
            ' details are loaded.
            strOprsOptions = objDalTxn.Func_sSelOprsOptions(strUniqueID, stroprID)
            If (strOprsOptions(0) <> "0") Then


                DsOprDet = objTdll.FnXMLToDS(strOprsOptions(1), "")
                With dC
                    .Add("HeadName", Type.GetType("System.String"))
                    .Add("BrID", Type.GetType("System.String"))
                    .Add("PrdID", Type.GetType("System.String"))
                    .Add("AcctID", Type.GetType("System.String"))
                    ' Each GLHeadName value becomes a column. A name repeated in the options, or
                    ' one equal to a fixed column such as TxnAmount (ignoring case), makes Add
                    ' throw DuplicateNameException, which is rethrown.
                    For i = 0 To DsOprDet.Tables(0).Rows.Count - 1
                        .Add(DsOprDet.Tables(0).Rows(i)("GLHeadName"), Type.GetType("System.String"))
                    Next
                    .Add("TxnAmount", Type.GetType("System.String"))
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
                    .Add("GLHeadGrp", Type.GetType("System.String"))
                    .Add("VchType", Type.GetType("System.String"))
                    .Add("HdrUnqID", Type.GetType("System.String"))
                    .Add("InsGrpSlNo", Type.GetType("System.String"))
                    .Add("IsIDH", Type.GetType("System.String"))
                    .Add("GrdRecStatus", Type.GetType("System.String"))
                    ' TokenNo is the only Int32 column; every other column holds strings.
                    .Add("TokenNo", Type.GetType("System.Int32"))
                    .Add("TmpVch", Type.GetType("System.String"))
                    .Add("Purpose", Type.GetType("System.String"))
                    .Add("ChargeID", Type.GetType("System.String"))
                    .Add("CyID", Type.GetType("System.String"))
                    .Add("TxnID", Type.GetType("System.String"))
                    .Add("FASTxnID", Type.GetType("System.String"))
                    .Add("BRSID", Type.GetType("System.String"))
                    .Add("OprID", Type.GetType("System.String"))
                End With
            End If
        Catch
            Throw
        End Try
    End Function

End Class
