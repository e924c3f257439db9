' Reverses negative overdue amounts on approval rows into voucher rows, folds product charges into
' the overdue and pending amounts of approval rows, and routes fetch requests by operation code.
' Charge framing comes in two pairs. Fn_SAM_sFrameChrgs fetches the charge list and hands each
' charge to FnAppendAdjChrgs, which rebuilds the approval rows from the ActualApp XML in
' TBLCONTROL; the result is written back there. The _Fetch pair instead works on a caller-supplied
' DataSet in place. The methods share class-level state such as dsCsh, stroprID, strMnuId and
' strBusnDt, which must be set before they run. Several filters are set on a table's DefaultView
' rather than on a private view, so they stay on that table after a method returns.
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW

Partial Public Class OM_CSHInstLdgr_can

    ''' <summary>
    ''' Adds at most one voucher row to DsXsInt.Tables(0) per call. It reverses the negative
    ''' overdue amounts of the ApprRec rows for the account in DsOM's CSH_tInstLdgrHdr, skipping
    ''' rows whose OptnTypeID is 1. DsOprDet, dsCsh and strIsIDH must already be loaded.
    ''' </summary>
    Private Function FnFrameBO(ByVal StrUnqID As String,
                               ByRef DsXsInt As System.Data.DataSet,
                               ByRef DsApp As System.Data.DataSet,
                               ByVal DsOM As System.Data.DataSet)
        Try
            Dim intGl As Integer
            Dim intRow As Integer
            Dim newRwXsInt As System.Data.DataRow
            Dim DsXMLStrt As New System.Data.DataSet
            Dim intIPID As Integer
            ' arr receives the reply of Fn_SAM_sGetXsIntRev: index 0 is read as a status and index
            ' 1 as an XML payload.
            Dim arr(2) As String
            Dim dvChkAmt As System.Data.DataView
            Dim intChkAmt As Integer
            Dim intVchRowMade As Integer
            intVchRowMade = 0
            'Frame Tbl_XsInt from TblIPApp using TblAppCdn for Cash Trsns only
            dvChkAmt = New System.Data.DataView(DsApp.Tables("ApprRec"))
            ' The filter goes on the ApprRec table's DefaultView, which the loops read, not on
            ' dvChkAmt itself. It replaces any filter set there before and stays on the table
            ' after return.
            dvChkAmt.Table.DefaultView.RowFilter = "AcctID='" & DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") & "' and PrdID='" & DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID") & "' and BrID='" & DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID") & "'"
            For intChkAmt = 0 To dvChkAmt.Table.DefaultView.Count - 1
                ' The inner loop finds the table index of the current view row, matched by
                ' reference with Is. The key comparisons repeat what the filter already
                ' guarantees. The index is needed to write back into ApprRec.
                For intIPID = 0 To DsApp.Tables("ApprRec").Rows.Count - 1
                    If (DsApp.Tables("ApprRec").Rows(intIPID)("BrID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID")) And (DsApp.Tables("ApprRec").Rows(intIPID)("PrdID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID")) And (DsApp.Tables("ApprRec").Rows(intIPID)("AcctID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID")) And (DsApp.Tables("ApprRec").Rows(intIPID) Is dvChkAmt.Table.DefaultView(intChkAmt).Row) Then
                        ' intVchRowMade = 0 means no voucher row has been made yet in this
                        ' call. Only negative overdue amounts qualify.
                        If intVchRowMade = 0 And dvChkAmt.Table.DefaultView(intChkAmt)("OptnTypeID") <> 1 And dvChkAmt.Table.DefaultView(intChkAmt)("OverDueAmt") < 0 Then
                            ' Any nonzero value sends later qualifying rows of this call to the
                            ' ElseIf branch, which adds into this same voucher row.
                            intVchRowMade = 2
                            newRwXsInt = DsXsInt.Tables(0).NewRow()
                            DsXsInt.Tables(0).Rows().Add(newRwXsInt)
                            With DsXsInt.Tables(0).Rows(DsXsInt.Tables(0).Rows.Count - 1)
                                ' Every GL head column listed in DsOprDet starts at zero, so only
                                ' heads given an amount below carry a value.
                                For intGl = 0 To DsOprDet.Tables(0).Rows.Count - 1
                                    .Item(DsOprDet.Tables(0).Rows(intGl)("GLHeadName")) = 0.0
                                Next intGl

                                .Item("BrID") = DsApp.Tables("ApprRec").Rows(intIPID)("BrID")
                                .Item("PrdID") = DsApp.Tables("ApprRec").Rows(intIPID)("PrdID")
                                .Item("AcctID") = DsApp.Tables("ApprRec").Rows(intIPID)("AcctID")
                                ' Rounding and then negating turns the debt into a positive
                                ' amount: an OverDueAmt of -125.456 rounds to -125.46 and gives a
                                ' TxnAmount of 125.46.
                                .Item("TxnAmount") = System.Math.Round(CDbl(dvChkAmt.Table.DefaultView(intChkAmt)("OverDueAmt")), 2) * -1
                                .Item("TxnBranch") = strOprBrID
                                ' The amount goes into the GL head column of the first ApprRec row
                                ' for the same account flagged MainHead = "Y", which may not be
                                ' the current row. If no row is flagged, no head column receives
                                ' it.
                                For intRow = 0 To DsApp.Tables("ApprRec").Rows.Count - 1
                                    If (DsApp.Tables("ApprRec").Rows(intIPID)("BrID") = DsApp.Tables("ApprRec").Rows(intRow)("BrID")) And (DsApp.Tables("ApprRec").Rows(intIPID)("PrdID") = DsApp.Tables("ApprRec").Rows(intRow)("PrdID")) And (DsApp.Tables("ApprRec").Rows(intIPID)("AcctID") = DsApp.Tables("ApprRec").Rows(intRow)("AcctID")) And (DsApp.Tables("ApprRec").Rows(intRow)("MainHead") = "Y") Then
                                        .Item(DsApp.Tables("ApprRec").Rows(intRow)("GLHeadName")) = System.Math.Round(CDbl(dvChkAmt.Table.DefaultView(intChkAmt)("OverDueAmt")), 2) * -1
                                        Exit For
                                    End If
                                Next

                                ' The fields below are filled only when the status is "-1". With
                                ' any other status, the row stays in the table holding just keys,
                                ' amounts and TxnBranch, and the ApprRec amounts are not cleared.
                                arr = Fn_SAM_sGetXsIntRev(StrUnqID, strMnuId, stroprID, DsApp.Tables("ApprRec").Rows(intIPID)("OptnTypeID"), DsApp.Tables("ApprRec").Rows(intIPID)("PrdID"))
                                If arr(0) = "-1" Then
                                    ' Only the first row of the reply's first table is read.
                                    DsXMLStrt = objTdll.FnXMLToDS(arr(1), "")
                                    .Item("AOprtnID") = DsXMLStrt.Tables(0).Rows(0)("AOprtnID") 'Change SPL
                                    .Item("TxnProduct") = DsXMLStrt.Tables(0).Rows(0)("TxnProduct")
                                    .Item("TxnACNo") = DsXMLStrt.Tables(0).Rows(0)("TxnACNo")
                                    .Item("Option") = DsXMLStrt.Tables(0).Rows(0)("SetlmntID") 'Change SPL
                                    .Item("HeadName") = DsXMLStrt.Tables(0).Rows(0)("HeadName")
                                    .Item("GLHeadGrp") = DsXMLStrt.Tables(0).Rows(0)("GLHeadGrp")
                                    .Item("VchType") = DsXMLStrt.Tables(0).Rows(0)("VchType")
                                    .Item("GLType") = DsXMLStrt.Tables(0).Rows(0)("GLType")
                                    .Item("GLHead") = DsXMLStrt.Tables(0).Rows(0)("GLHead") 'BRS For Check 
                                    .Item("AutoCr") = DsXMLStrt.Tables(0).Rows(0)("AutoCr")
                                    .Item("IDHID") = DsXMLStrt.Tables(0).Rows(0)("IDHID") 'Change IDH
                                    .Item("OprID") = stroprID
                                    .Item("CyID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0)("CyID")
                                    .Item("TxnChqNo") = " "
                                    .Item("TxnChqDt") = " "
                                    .Item("TxnDraweeBnk") = " "
                                    .Item("TxnDraweeBrn") = " "
                                    .Item("TxnInFavour") = " "
                                    .Item("PKID") = " "
                                    .Item("IsIDH") = strIsIDH
                                    .Item("GrdRecStatus") = "NI" 'Change Temp
                                    .Item("TokenNo") = 0 'Change Temp
                                    .Item("TmpVch") = " " 'Change Temp
                                    .Item("TxnJVNo") = ""
                                    .Item("ValueDt") = strBusnDt
                                    .Item("AvailDt") = strBusnDt
                                    .Item("Purpose") = "Auto"
                                    .Item("ChargeID") = ""
                                    .Item("Narration") = "Oprtn. ID " & stroprID & " "
                                    .Item("HdrUnqID") = IntHdrCnt
                                    ' One more than the grid row count held in TBLCONTROL; the
                                    ' count itself is not changed here.
                                    .Item("InsGrpSlNo") = dsCsh.Tables("TBLCONTROL").Rows(0)("GetGridRowsCnt") + 1
                                    ' Only the row that opened the voucher is cleared; rows folded
                                    ' in by the ElseIf branch keep their amounts. The row stays in
                                    ' the filtered view because the filter uses only account keys.
                                    DsApp.Tables("ApprRec").Rows(intIPID)("OverDueAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(intIPID)("PendAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(intIPID)("CurrDueAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(intIPID)("CurrPendingAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(intIPID)("PrevDueAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(intIPID)("PrevPendingAmt") = 0
                                End If
                            End With
                        ElseIf Not (intVchRowMade = 0) And dvChkAmt.Table.DefaultView(intChkAmt)("OptnTypeID") <> 1 And dvChkAmt.Table.DefaultView(intChkAmt)("OverDueAmt") < 0 Then
                            ' The last row is the one added earlier in this call, since the flag
                            ' is set only when a row is added. TxnAmount accumulates, but the
                            ' current row's head column is assigned, not added to. For example,
                            ' -100 then -20.004 give a TxnAmount of 120 and 20 in the second row's
                            ' head column; if that head is the MainHead column, its 100 is
                            ' replaced.
                            With DsXsInt.Tables(0).Rows(DsXsInt.Tables(0).Rows.Count - 1)
                                .Item("TxnAmount") = .Item("TxnAmount") + System.Math.Round(CDbl(dvChkAmt.Table.DefaultView(intChkAmt)("OverDueAmt")), 2) * -1
                                .Item(DsApp.Tables("ApprRec").Rows(intIPID)("GLHeadName")) = System.Math.Round(CDbl(dvChkAmt.Table.DefaultView(intChkAmt)("OverDueAmt")), 2) * -1
                            End With
                        End If
                    End If
                Next intIPID
            Next intChkAmt
            intVchRowMade = 0
        Catch
            ' A bare Throw rethrows the original exception with its stack trace.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The dsCsh parameter hides the class-level dsCsh. Each FnAppendAdjChrgs call reads ActualApp
    ''' from the class-level one, while its result is written to the parameter's. So charges build
    ''' on each other only when the caller passes that same DataSet.
    ''' </summary>
    Private Function Fn_SAM_sFrameChrgs(ByVal StrUnqID As String, ByVal dsCsh As System.Data.DataSet, ByVal Setlmnt As String) As String
        Dim DsChrg As New System.Data.DataSet
        Dim DsAppend As New System.Data.DataSet
        Dim StrXMlChrg As String
        Dim intChrg As Integer
        Try
            StrXMlChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strMnuId, stroprID, Setlmnt, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID"), strBusnDt)
            ' An empty reply leaves DsChrg with no tables, so the loop is skipped and ActualApp is
            ' unchanged.
            If StrXMlChrg <> "" Then
                DsChrg = objTdll.FnXMLToDS(StrXMlChrg, "")
            End If
            If DsChrg.Tables.Count > 0 AndAlso DsChrg.Tables(0).Rows.Count > 0 Then
                For intChrg = 0 To DsChrg.Tables(0).Rows.Count - 1
                    DsAppend = FnAppendAdjChrgs(StrUnqID, DsChrg, intChrg, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID"))
                    ' Each iteration overwrites ActualApp with the whole adjusted approval set, so
                    ' the next charge starts from this result.
                    dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = objTdll.FnDSToXML(DsAppend)
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Computes one charge through ObjChrgCal.FnChrgRoutine and adds its ChrgAmt to approval rows
    ''' of matching OptnTypeID. It works on a fresh DataSet parsed from the class-level ActualApp
    ''' XML. Only row 0 of the routine's result is used.
    ''' </summary>
    Private Function FnAppendAdjChrgs(ByVal StrUnqID As String, ByVal DsChrg As System.Data.DataSet, ByVal intChrg As Integer, ByVal StrPrdID As String) As System.Data.DataSet
        Try
            Dim DsChrgCalc As New System.Data.DataSet
            Dim KeyView As System.Data.DataView
            Dim DsRtnApp As New System.Data.DataSet
            Dim intRow As Integer
            Dim strApp As String
            Dim StrFilterApp As String
            strApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")
            DsChrgCalc = ObjChrgCal.FnChrgRoutine(StrUnqID, StrPrdID, DsChrg.Tables(0).Rows(intChrg)("PrdChrgID"), DsChrg.Tables(0).Rows(intChrg)("Amt"), DsChrg.Tables(0).Rows(intChrg)("Yrs"), DsChrg.Tables(0).Rows(intChrg)("Mnths"), DsChrg.Tables(0).Rows(intChrg)("Days"), DsChrg.Tables(0).Rows(intChrg)("CalcDays"))
            DsRtnApp = objTdll.FnXMLToDS(strApp, "")
            For intRow = 0 To DsRtnApp.Tables(0).Rows.Count - 1
                KeyView = New System.Data.DataView(DsRtnApp.Tables(0))
                ' The filter looks for any row of the same account whose OverDueAmt already equals
                ' the charge and whose option type matches, so one such row blocks the update for
                ' all of them. For example, with a charge of 50 and a matching row at OverDueAmt
                ' 0, that row becomes 50. Later rows of the same account and type then find it and
                ' are left unchanged, because the DefaultView reflects earlier updates.
                StrFilterApp = "AcctID='" & DsRtnApp.Tables(0).Rows(intRow)("AcctID") & "' and BrID='" & DsRtnApp.Tables(0).Rows(intRow)("BrID") & "' And PrdID='" & DsRtnApp.Tables(0).Rows(intRow)("PrdID") & "' AND OverDueAmt='" & CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt")) & "' AND OptnTypeID='" & DsChrgCalc.Tables(0).Rows(0)("OptnTypeID") & "'"
                KeyView.Table.DefaultView.RowFilter = StrFilterApp
                If KeyView.Table.DefaultView.Count = 0 Then
                    If DsChrgCalc.Tables(0).Rows(0)("OptnTypeID") = DsRtnApp.Tables(0).Rows(intRow)("OptnTypeID") Then
                        ' OptnAmt is zeroed and ChrgAmt is added to four amount columns;
                        ' PrevDueAmt and PrevPendingAmt are left as they are.
                        DsRtnApp.Tables(0).Rows(intRow)("OptnAmt") = 0
                        DsRtnApp.Tables(0).Rows(intRow)("OverDueAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("OverDueAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                        DsRtnApp.Tables(0).Rows(intRow)("PendAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("PendAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                        DsRtnApp.Tables(0).Rows(intRow)("CurrDueAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("CurrDueAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                        DsRtnApp.Tables(0).Rows(intRow)("CurrPendingAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("CurrPendingAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                    End If
                End If
            Next
            Return DsRtnApp

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same flow as Fn_SAM_sFrameChrgs, but the settlement comes from SetGLHeadID. The keys come
    ''' from the first row of the underlying table's DefaultView, not of Dview itself, so that row
    ''' depends on the filter last set there; an empty DefaultView throws.
    ''' </summary>
    Private Function Fn_SAM_sFrameChrgs_Fetch(ByVal StrUnqID As String, ByVal Dview As System.Data.DataView, ByRef DsAppr As System.Data.DataSet) As String
        Dim DsChrg As New System.Data.DataSet
        Dim DsAppend As New System.Data.DataSet
        Dim intChrg As Integer
        Dim StrXMlChrg As String
        Try
            StrXMlChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strMnuId, stroprID, Dview.Table.DefaultView(0)("SetGLHeadID"), Dview.Table.DefaultView(0)("BrID"), Dview.Table.DefaultView(0)("PrdID"), Dview.Table.DefaultView(0)("AcctID"), strBusnDt)
            If StrXMlChrg <> "" Then
                DsChrg = objTdll.FnXMLToDS(StrXMlChrg, "")
            End If
            If DsChrg.Tables.Count > 0 AndAlso DsChrg.Tables(0).Rows.Count > 0 Then
                For intChrg = 0 To DsChrg.Tables(0).Rows.Count - 1
                    ' DsAppr is changed in place, so each charge builds on the previous one, and
                    ' ActualApp is rewritten from it after every charge.
                    DsAppend = FnAppendAdjChrgs_Fetch(StrUnqID, DsChrg, intChrg, Dview.Table.DefaultView(0)("PrdID"), DsAppr)
                    dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = objTdll.FnDSToXML(DsAppend)
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Unlike FnAppendAdjChrgs, it does not parse ActualApp. DsRtnApp refers to the caller's
    ''' DsAppr, so every change lands there and the returned DataSet is that same object. The filter
    ''' test and the four-column update match FnAppendAdjChrgs.
    ''' </summary>
    Private Function FnAppendAdjChrgs_Fetch(ByVal StrUnqID As String, ByVal DsChrg As System.Data.DataSet, ByVal intChrg As Integer, ByVal StrPrdID As String, ByRef DsAppr As System.Data.DataSet) As System.Data.DataSet
        Try
            Dim DsChrgCalc As New System.Data.DataSet
            Dim KeyView As System.Data.DataView
            Dim DsRtnApp As New System.Data.DataSet
            Dim intRow As Integer
            Dim StrFilterApp As String
            DsChrgCalc = ObjChrgCal.FnChrgRoutine(StrUnqID, StrPrdID, DsChrg.Tables(0).Rows(intChrg)("PrdChrgID"), DsChrg.Tables(0).Rows(intChrg)("Amt"), DsChrg.Tables(0).Rows(intChrg)("Yrs"), DsChrg.Tables(0).Rows(intChrg)("Mnths"), DsChrg.Tables(0).Rows(intChrg)("Days"), DsChrg.Tables(0).Rows(intChrg)("CalcDays"))
            DsRtnApp = DsAppr
            For intRow = 0 To DsRtnApp.Tables(0).Rows.Count - 1
                KeyView = New System.Data.DataView(DsRtnApp.Tables(0))
                StrFilterApp = "AcctID='" & DsRtnApp.Tables(0).Rows(intRow)("AcctID") & "' and BrID='" & DsRtnApp.Tables(0).Rows(intRow)("BrID") & "' And PrdID='" & DsRtnApp.Tables(0).Rows(intRow)("PrdID") & "' AND OverDueAmt='" & CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt")) & "' AND OptnTypeID='" & DsChrgCalc.Tables(0).Rows(0)("OptnTypeID") & "'"
                KeyView.Table.DefaultView.RowFilter = StrFilterApp
                If KeyView.Table.DefaultView.Count = 0 Then
                    If DsChrgCalc.Tables(0).Rows(0)("OptnTypeID") = DsRtnApp.Tables(0).Rows(intRow)("OptnTypeID") Then
                        DsRtnApp.Tables(0).Rows(intRow)("OptnAmt") = 0
                        DsRtnApp.Tables(0).Rows(intRow)("OverDueAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("OverDueAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt")) 'Fix AsonDate ***New Out
                        DsRtnApp.Tables(0).Rows(intRow)("PendAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("PendAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                        DsRtnApp.Tables(0).Rows(intRow)("CurrDueAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("CurrDueAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                        DsRtnApp.Tables(0).Rows(intRow)("CurrPendingAmt") = CDbl(DsRtnApp.Tables(0).Rows(intRow)("CurrPendingAmt")) + CDbl(DsChrgCalc.Tables(0).Rows(0)("ChrgAmt"))
                    End If
                End If
            Next
            Return DsRtnApp

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Loads the request XML through objXMLMsg.FuncGetXMLString, then dispatches on strOperation: V
    ''' and M go to FnFetchForEdit, and H, U and G go to FnFetchForHDU. Any other code leaves the
    ''' three-element result holding Nothing.
    ''' </summary>
    Private Function FnSelect(ByVal strXML As String) As String()
        Try
            Dim strFetchRes(2) As String
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            Select Case strOperation
                Case "V", "M"
                    strFetchRes = FnFetchForEdit()
                Case "H", "U", "G"
                    strFetchRes = FnFetchForHDU(strXML)
            End Select
            ' The approval status reply is built for every code except G, including codes that
            ' matched no Case.
            If strOperation <> "G" Then
                objBnkSys.FnReturnRecStatusTxn(strUniqueID, strLang, FnRtnXMLForApprvl(stroprID), ColnEntVar, strApprove, strReject) 'Change Var
            End If
            Return strFetchRes
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds a string column named ItmName to the first table and sets it to ItmVal in every
    ''' existing row. An empty ItmVal, or Nothing, which VB compares equal to an empty string,
    ''' leaves the column DBNull. A name already used by another column makes Columns.Add throw.
    ''' Returns Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As System.Data.DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            Dim intRow As Integer
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            For intRow = 0 To DSet.Tables(0).Rows.Count - 1
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(intRow)(ItmName) = ItmVal.ToString
                End If
            Next
            Return Nothing
        Catch
            Throw
        End Try
    End Function
End Class
