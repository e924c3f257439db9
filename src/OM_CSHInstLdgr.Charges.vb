' Builds posting and charge data for an instalment ledger operation, working on datasets shared
' across the class. FnFrameBO takes the negative overdue amounts on the approval rows for the
' header's account and turns them into one transaction row in DsXsInt, using settlement details
' fetched through Fn_SAM_sGetXsIntRev. The two charge paths fetch the charges that apply, compute
' each one with ObjChrgCal.FnChrgRoutine and add the result into matching approval rows. The plain
' path reads and writes the approval set as XML in the TBLCONTROL ActualApp column; the _Fetch
' path edits the caller's DataSet in place and also writes the XML there. FnSelect loads request
' XML into dsCsh and dispatches on strOperation, and FnAssignToDS adds a string column holding one
' value.
#Region "Imports"
Imports System.Data
Imports System.Data.SqlClient
Imports System.String

Imports TTDataAccess
Imports Microsoft.VisualBasic.DateAndTime
Imports WELNONOFRW.FRW
#End Region

Partial Public Class OM_CSHInstLdgr
#Region "Variable Declaration"
#End Region

#Region "Data Dictionary"
#Region "Classwide variables Declaration"

#End Region
#End Region
    ''' <summary>
    ''' Works only from row 0 of CSH_tInstLdgrHdr, which gives the account, product and branch.
    ''' Qualifying approval rows (OptnTypeID not 1, OverDueAmt below zero) become a single new
    ''' DsXsInt row. The first such row creates it and any later ones add to it. DsApp is modified
    ''' directly: the first qualifying row has its due and pending amounts zeroed.
    ''' </summary>
    Private Function FnFrameBO(ByVal StrUnqID As String, ByRef DsXsInt As DataSet, ByRef DsApp As DataSet, ByVal DsOM As DataSet)
        Try
            Dim drXsInt As DataRow
            Dim intXsIntOvrDue As Integer = 0
            Dim dsXsIntRev As New DataSet
            Dim dv As DataView
            Dim i, j, k As Integer
            Dim arrString(2) As String
            dv = New DataView(DsApp.Tables("ApprRec"))
            ' The filter is set on the table's DefaultView, and the loops below read that same
            ' DefaultView, not dv's own rows.
            dv.Table.DefaultView.RowFilter = "AcctID='" & DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") & "' and PrdID='" & DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") & "' and BrID='" & DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") & "'"
            For i = 0 To dv.Table.DefaultView.Count - 1
                For j = 0 To DsApp.Tables("ApprRec").Rows.Count - 1
                    ' For each filtered row i, j finds that same row in ApprRec, so each row's
                    ' amount is taken once.
                    If DsApp.Tables("ApprRec").Rows(j).Item("BrID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") And DsApp.Tables("ApprRec").Rows(j).Item("PrdID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID") And DsApp.Tables("ApprRec").Rows(j).Item("AcctID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") And DsApp.Tables("ApprRec").Rows(j) Is dv.Table.DefaultView(i).Row Then
                        ' intXsIntOvrDue is 0 until the first transaction row is created; once it
                        ' is set, later matches take the ElseIf branch instead of adding another
                        ' row.
                        If intXsIntOvrDue = 0 And dv.Table.DefaultView(i).Item("OptnTypeID") <> 1 And dv.Table.DefaultView(i).Item("OverDueAmt") < 0 Then
                            '**************generating the TTxnInsts dataset
                            intXsIntOvrDue = 2 ' the set DS is generated

                            ' The row is added to the table before it is filled, so the With
                            ' block, and any later ElseIf match, can reach it as the last row of
                            ' the table.
                            drXsInt = DsXsInt.Tables(0).NewRow
                            DsXsInt.Tables(0).Rows.Add(drXsInt)

                            With DsXsInt.Tables(0).Rows(DsXsInt.Tables(0).Rows.Count - 1)
                                ' Sets every GL head column named in DsOprDet to 0.0, so heads
                                ' that get no amount hold zero instead of DBNull. Each GLHeadName
                                ' must exist as a column in DsXsInt table 0, or the assignment
                                ' throws.
                                For k = 0 To DsOprDet.Tables(0).Rows.Count - 1
                                    .Item(DsOprDet.Tables(0).Rows(k).Item("GLHeadName")) = 0.0
                                Next
                                .Item("BrID") = DsApp.Tables("ApprRec").Rows(j).Item("BrID")
                                .Item("PrdID") = DsApp.Tables("ApprRec").Rows(j).Item("PrdID")
                                .Item("AcctID") = DsApp.Tables("ApprRec").Rows(j).Item("AcctID")

                                ' The sign is flipped so that a negative overdue becomes a
                                ' positive transaction amount. For example, OverDueAmt -125.456
                                ' rounds to -125.46 and is stored as 125.46.
                                .Item("TxnAmount") = Math.Round(CDbl(dv.Table.DefaultView(i).Item("OverDueAmt")), 2) * -1
                                .Item("TxnBranch") = strOprBrID
                                ' Looks for the first ApprRec row with the same branch, product
                                ' and account whose MainHead is "Y" and puts the same amount into
                                ' that row's GL head column. If no row is marked "Y", every head
                                ' column stays at zero.
                                For k = 0 To DsApp.Tables("ApprRec").Rows.Count - 1
                                    If DsApp.Tables("ApprRec").Rows(j).Item("BrID") = DsApp.Tables("ApprRec").Rows(k).Item("BrID") And DsApp.Tables("ApprRec").Rows(j).Item("PrdID") = DsApp.Tables("ApprRec").Rows(k).Item("PrdID") And DsApp.Tables("ApprRec").Rows(j).Item("AcctID") = DsApp.Tables("ApprRec").Rows(k).Item("AcctID") And DsApp.Tables("ApprRec").Rows(k).Item("MainHead") = "Y" Then
                                        .Item(DsApp.Tables("ApprRec").Rows(k).Item("GLHeadName")) = Math.Round(CDbl(dv.Table.DefaultView(i).Item("OverDueAmt")), 2) * -1
                                        Exit For
                                    End If
                                Next
                                ' A first element of "-1" is the only case in which the XML in the
                                ' second element is read. With any other value, the new row keeps
                                ' just its keys, its amount and its GL head columns, and DsApp is
                                ' left unzeroed.
                                arrString = Fn_SAM_sGetXsIntRev(StrUnqID, strMnuId, stroprID, DsApp.Tables("ApprRec").Rows(j).Item("OptnTypeID"), DsApp.Tables("ApprRec").Rows(j).Item("PrdID"))
                                If arrString(0) = "-1" Then
                                    dsXsIntRev = objTdll.FnXMLToDS(arrString(1), "")

                                    ' Only row 0 of the returned dataset is used; if it has no
                                    ' rows, the lookup throws and the Catch rethrows the error.
                                    .Item("AOprtnID") = dsXsIntRev.Tables(0).Rows(0).Item("AOprtnID")
                                    .Item("TxnProduct") = dsXsIntRev.Tables(0).Rows(0).Item("TxnProduct")
                                    .Item("TxnACNo") = dsXsIntRev.Tables(0).Rows(0).Item("TxnACNo")
                                    .Item("Option") = dsXsIntRev.Tables(0).Rows(0).Item("SetlmntID")
                                    .Item("HeadName") = dsXsIntRev.Tables(0).Rows(0).Item("HeadName")
                                    .Item("GLHeadGrp") = dsXsIntRev.Tables(0).Rows(0).Item("GLHeadGrp")
                                    .Item("VchType") = dsXsIntRev.Tables(0).Rows(0).Item("VchType")
                                    .Item("GLType") = dsXsIntRev.Tables(0).Rows(0).Item("GLType")
                                    .Item("GLHead") = dsXsIntRev.Tables(0).Rows(0).Item("GLHead")
                                    .Item("AutoCr") = dsXsIntRev.Tables(0).Rows(0).Item("AutoCr")
                                    .Item("IDHID") = dsXsIntRev.Tables(0).Rows(0).Item("IDHID")

                                    .Item("OprID") = stroprID
                                    .Item("CyID") = DsOM.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID")
                                    '********* this is to avoid unwanted errors
                                    .Item("TxnChqNo") = " "
                                    .Item("TxnChqDt") = " "
                                    .Item("TxnDraweeBnk") = " "
                                    .Item("TxnDraweeBrn") = " "
                                    .Item("TxnInFavour") = " "
                                    .Item("PKID") = " "
                                    .Item("IsIDH") = strIDHFetch
                                    .Item("GrdRecStatus") = "NI"
                                    .Item("TokenNo") = 0
                                    .Item("TmpVch") = " "
                                    .Item("TxnJVNo") = ""
                                    .Item("ValueDt") = strBusnDt
                                    .Item("AvailDt") = strBusnDt
                                    .Item("Purpose") = "Auto"
                                    .Item("ChargeID") = ""
                                    .Item("Narration") = "Oprtn. ID " & stroprID & " "
                                    ' HdrUnqID comes from the class-level header counter.
                                    ' InsGrpSlNo is one more than the grid row count held in dsCsh
                                    ' TBLCONTROL; for example, a count of 3 gives 4.
                                    .Item("HdrUnqID") = IntHdrCnt
                                    .Item("InsGrpSlNo") = dsCsh.Tables("TBLCONTROL").Rows(0).Item("GetGridRowsCnt") + 1

                                    '*************Setting the OverDueAmt =0 and PendingAmt =0 
                                    DsApp.Tables("ApprRec").Rows(j).Item("OverDueAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(j).Item("PendAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(j).Item("CurrDueAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(j).Item("CurrPendingAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(j).Item("PrevDueAmt") = 0
                                    DsApp.Tables("ApprRec").Rows(j).Item("PrevPendingAmt") = 0
                                End If
                            End With
                            '*************end Generting the TTxnsInt 
                        ElseIf intXsIntOvrDue <> 0 And dv.Table.DefaultView(i).Item("OptnTypeID") <> 1 And dv.Table.DefaultView(i).Item("OverDueAmt") < 0 Then
                            ' A later qualifying row for the same key adds to the existing row
                            ' instead of creating one. For example, 125.46 plus an overdue of -30
                            ' gives a TxnAmount of 155.46.
                            With DsXsInt.Tables(0).Rows(DsXsInt.Tables(0).Rows.Count - 1)
                                .Item("TxnAmount") = .Item("TxnAmount") + Math.Round(CDbl(dv.Table.DefaultView(i).Item("OverDueAmt")), 2) * -1
                                ' This assigns rather than adds. If two qualifying rows share a
                                ' GLHeadName, the later amount replaces the earlier one in that
                                ' column, while TxnAmount still holds the sum of both.
                                .Item(DsApp.Tables("ApprRec").Rows(j).Item("GLHeadName")) = Math.Round(CDbl(dv.Table.DefaultView(i).Item("OverDueAmt")), 2) * -1
                            End With
                        End If
                    End If
                Next
            Next
            intXsIntOvrDue = 0
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Uses the account, product and branch from row 0 of the CSH_tInstLdgrHdr table in the dsCsh
    ''' argument, the settlement code passed in, and the business date.
    ''' </summary>
    Private Function Fn_SAM_sFrameChrgs(ByVal StrUnqID As String, ByVal dsCsh As DataSet, ByVal Setlmnt As String) As String
        '************
        Dim DsChrg, dsAdjChrg As DataSet
        Dim i As Integer
        Dim strALoanChrgs As String
        Try
            DsChrg = New DataSet
            strALoanChrgs = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strMnuId, stroprID, Setlmnt, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID"), dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID"), strBusnDt)
            ' An empty reply leaves DsChrg as a new DataSet with no tables, so the checks below
            ' skip all charge processing.
            If strALoanChrgs <> "" Then DsChrg = objTdll.FnXMLToDS(strALoanChrgs, "")
            If DsChrg.Tables.Count > 0 Then
                If DsChrg.Tables(0).Rows.Count > 0 Then
                    For i = 0 To DsChrg.Tables(0).Rows.Count - 1
                        ' Runs once per charge row, in order. Each pass serializes the adjusted
                        ' approval set back into ActualApp, and FnAppendAdjChrgs reads ActualApp
                        ' again at its start.
                        dsAdjChrg = FnAppendAdjChrgs(StrUnqID, DsChrg, i, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID"))
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("ActualApp") = objTdll.FnDSToXML(dsAdjChrg)
                    Next
                End If
            End If
        Catch Exi As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Computes one charge and applies it to approval rows parsed from the ActualApp XML. It
    ''' returns the adjusted dataset and does not write it back itself.
    ''' </summary>
    Private Function FnAppendAdjChrgs(ByVal StrUnqID As String, ByVal DsChrg As DataSet, ByVal intChrg As Integer, ByVal StrPrdID As String) As DataSet
        Dim dsChrgAdj, DsApp As DataSet
        Dim strAppXml, strFilter As String
        Dim dview As DataView
        Dim i As Integer
        Try
            ' This reads the dsCsh visible at class level, not the dataset the caller received as
            ' a parameter.
            strAppXml = dsCsh.Tables("TBLCONTROL").Rows(0).Item("ActualApp")

            ' Passes the product plus the charge row's PrdChrgID, Amt, Yrs, Mnths, Days and
            ' CalcDays. Only row 0 of the result, with its ChrgAmt and OptnTypeID, is used below.
            dsChrgAdj = ObjChrgCal.FnChrgRoutine(StrUnqID, StrPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), DsChrg.Tables(0).Rows(intChrg).Item("Amt"), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"))
            DsApp = objTdll.FnXMLToDS(strAppXml, "")
            For i = 0 To DsApp.Tables(0).Rows.Count - 1
                dview = New DataView(DsApp.Tables(0))
                ' Selects the rows with the same account, branch and product as row i whose
                ' OverDueAmt already equals the charge amount and whose option type matches the
                ' charge.
                strFilter = "AcctID='" & DsApp.Tables(0).Rows(i).Item("AcctID") & "' and BrID='" & DsApp.Tables(0).Rows(i).Item("BrID") & "' And PrdID='" & DsApp.Tables(0).Rows(i).Item("PrdID") & "' AND OverDueAmt='" & CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt")) & "' AND OptnTypeID='" & dsChrgAdj.Tables(0).Rows(0).Item("OptnTypeID") & "'"

                dview.Table.DefaultView.RowFilter = strFilter
                ' Row i is adjusted only when no such row exists and row i's own OptnTypeID equals
                ' the charge's.
                If dview.Table.DefaultView.Count = 0 Then
                    If dsChrgAdj.Tables(0).Rows(0).Item("OptnTypeID") = DsApp.Tables(0).Rows(i).Item("OptnTypeID") Then
                        DsApp.Tables(0).Rows(i).Item("OptnAmt") = 0
                        ' The same charge amount is added to OverDueAmt, PendAmt, CurrDueAmt and
                        ' CurrPendingAmt, and OptnAmt is reset to 0. For example, ChrgAmt 150 on
                        ' OverDueAmt 200 gives 350.
                        DsApp.Tables(0).Rows(i).Item("OverDueAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("OverDueAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsApp.Tables(0).Rows(i).Item("PendAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("PendAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsApp.Tables(0).Rows(i).Item("CurrDueAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("CurrDueAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsApp.Tables(0).Rows(i).Item("CurrPendingAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("CurrPendingAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                    End If
                End If
            Next
            Return DsApp
        Catch SQLExi As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Takes the settlement (SetGLHeadID), branch, product and account from the first row of the
    ''' table's DefaultView, so the caller must have set its filter there. The view needs at least
    ''' one row.
    ''' </summary>
    Private Function Fn_SAM_sFrameChrgs_Fetch(ByVal StrUnqID As String, ByVal Dview As DataView, ByRef DsAppr As DataSet) As String
        '************
        Dim DsChrg, dsAdjChrg As DataSet
        Dim i As Integer
        Dim strALoanChrgs As String
        Try
            DsChrg = New DataSet
            strALoanChrgs = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strMnuId, stroprID, Dview.Table.DefaultView.Item(0).Item("SetGLHeadID"), Dview.Table.DefaultView.Item(0).Item("BrID"), Dview.Table.DefaultView.Item(0).Item("PrdID"), Dview.Table.DefaultView.Item(0).Item("AcctID"), strBusnDt)
            If strALoanChrgs <> "" Then DsChrg = objTdll.FnXMLToDS(strALoanChrgs, "")
            If DsChrg.Tables.Count > 0 Then
                If DsChrg.Tables(0).Rows.Count > 0 Then
                    For i = 0 To DsChrg.Tables(0).Rows.Count - 1
                        ' DsAppr is passed ByRef and edited in place, so each charge builds on the
                        ' previous one. ActualApp is overwritten after every charge and ends up
                        ' holding the final state.
                        dsAdjChrg = FnAppendAdjChrgs_Fetch(StrUnqID, DsChrg, i, Dview.Table.DefaultView.Item(0).Item("PrdID"), DsAppr)
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("ActualApp") = objTdll.FnDSToXML(dsAdjChrg)
                    Next
                End If
            End If
        Catch Exi As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works like FnAppendAdjChrgs, but applies the charge to the caller's dataset instead of one
    ''' parsed from ActualApp.
    ''' </summary>
    Private Function FnAppendAdjChrgs_Fetch(ByVal StrUnqID As String, ByVal DsChrg As DataSet, ByVal intChrg As Integer, ByVal StrPrdID As String, ByRef DsAppr As DataSet) As DataSet
        Dim dsChrgAdj, DsApp As DataSet
        Dim strFilter As String
        Dim dview As DataView
        Dim i As Integer
        Try

            dsChrgAdj = ObjChrgCal.FnChrgRoutine(StrUnqID, StrPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), DsChrg.Tables(0).Rows(intChrg).Item("Amt"), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"))
            ' This copies the reference, not the data, so every change below lands in the caller's
            ' DsAppr.
            DsApp = DsAppr
            For i = 0 To DsApp.Tables(0).Rows.Count - 1
                dview = New DataView(DsApp.Tables(0))
                strFilter = "AcctID='" & DsApp.Tables(0).Rows(i).Item("AcctID") & "' and BrID='" & DsApp.Tables(0).Rows(i).Item("BrID") & "' And PrdID='" & DsApp.Tables(0).Rows(i).Item("PrdID") & "' AND OverDueAmt='" & CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt")) & "' AND OptnTypeID='" & dsChrgAdj.Tables(0).Rows(0).Item("OptnTypeID") & "'"

                dview.Table.DefaultView.RowFilter = strFilter
                If dview.Table.DefaultView.Count = 0 Then
                    If dsChrgAdj.Tables(0).Rows(0).Item("OptnTypeID") = DsApp.Tables(0).Rows(i).Item("OptnTypeID") Then
                        DsApp.Tables(0).Rows(i).Item("OptnAmt") = 0
                        DsApp.Tables(0).Rows(i).Item("OverDueAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("OverDueAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsApp.Tables(0).Rows(i).Item("PendAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("PendAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsApp.Tables(0).Rows(i).Item("CurrDueAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("CurrDueAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsApp.Tables(0).Rows(i).Item("CurrPendingAmt") = CDbl(DsApp.Tables(0).Rows(i).Item("CurrPendingAmt")) + CDbl(dsChrgAdj.Tables(0).Rows(0).Item("ChrgAmt"))
                    End If
                End If
            Next
            Return DsApp
        Catch SQLExi As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns a three-element array. For operation codes other than V, M, G, U and H, all three
    ''' elements stay Nothing.
    ''' </summary>
    Private Function FnSelect(ByVal strXML As String) As String()
        Try
            Dim arrString(2) As String
            ' Fills dsCsh and the class-level entry values from the request XML. This must happen
            ' first, because strOperation and the fetch routines read the state it sets up.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)

            Select Case strOperation
                Case "V", "M"
                    arrString = FnFetchForEdit()
                ' Only this branch receives the request XML; FnFetchForEdit works from the already
                ' loaded class state.
                Case "G", "U", "H"
                    arrString = FnFetchForHDU(strXML)
            End Select
            ' For every operation except G, asks objBnkSys to return the record status using the
            ' approval XML built for the current operation ID.
            If strOperation <> "G" Then objBnkSys.FnReturnRecStatusTxn(strUniqueID, strLang, FnRtnXMLForApprvl(stroprID), ColnEntVar, strApprove, strReject)
            Return arrString
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The column is typed System.String, and adding a name that already exists in table 0 throws
    ''' DuplicateNameException.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            Dim i As Integer
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            For i = 0 To DSet.Tables(0).Rows.Count - 1
                ' An empty ItmVal leaves the new column DBNull in every row. A table with no rows
                ' just gains the column.
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(i).Item(ItmName) = ItmVal.ToString
                End If
            Next
        Catch
            Throw
        End Try
    End Function
End Class
