' Fills the header and control rows of the shared dsCsh dataset for a transaction screen.
' FnInitCashOpen opens a connection keyed by strUniqueID, looks up the operation for the menu and
' branch and then the vault account, and always closes the connection. FnReturnOprID splits the
' business XML held in strBsnsXML into one document per ITEMDET block and joins their OprID
' values. FnFetchAppropDetEdit fetches dues for one account and allocates the entered amounts to
' them. It then stores the resulting records as XML in the control row's ActualApp column.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.CASHIERS.DAL
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONO.DALAppropriation

Partial Public Class OM_CSHInstLdgr_can

    ''' <summary>
    ''' The account, product and branch come only from the first DView row. All DView rows take part
    ''' when amounts are matched to GL heads below. When ActualApp already holds records for that
    ''' account, nothing is fetched and both XML strings are written back as they are.
    ''' </summary>
    Private Function FnFetchAppropDetEdit(ByVal DView As DataView) As String
        Try
            Dim dsAmtRec As New DataSet
            Dim dsAppr As New DataSet
            Dim i As Integer
            Dim j As Integer
            Dim val As Double

            ' The operation type is passed to FnGetODAmt and also decides below whether a penalty
            ' is calculated.
            strOprtnType = objDalTxn.Fn_SAM_sSelOprtnType(strUniqueID, stroprID)

            strPendingApp = dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp")
            strActualApp = dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp")


            ' An empty PendingApp is replaced by a root with one record of empty attributes, so
            ' the control row never gets an empty PendingApp back from this method.
            If strPendingApp = "" Then
                strPendingApp = "<Apprptn><ApprRec GLHeadName="""" OverDueAmt="""" " & _
                                "PendAmt="""" /></Apprptn>"
            End If

            If strActualApp <> "" Then
                dsAppr = objTdll.FnXMLToDS(strActualApp, "")
                Dim DViewApprRec As New DataView(dsAppr.Tables(0))
                ' The filter is set on the table's DefaultView, and the count below is read from
                ' the same DefaultView, so the check sees only records for this account.
                DViewApprRec.Table.DefaultView.RowFilter = "AcctID='" & DView.Table.DefaultView.Item(0)("AcctID") & "' and PrdID='" & _
                                        DView.Table.DefaultView.Item(0)("PrdID") & "' and BrID='" & DView.Table.DefaultView.Item(0)("BrID") & "'"

                If (DViewApprRec.Table.DefaultView.Count() = 0) Then
                    dsAmtRec = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, DView.Table.DefaultView.Item(0)("AcctID"), DView.Table.DefaultView.Item(0)("PrdID"), DView.Table.DefaultView.Item(0)("BrID"), DView.Table.DefaultView.Item(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                    If dsAmtRec.Tables.Count = 0 Then dsAmtRec.Tables.Add("ApprRec") ' an account with no dues gives no ApprRec table
                    For i = 0 To dsAmtRec.Tables("ApprRec").Rows.Count - 1
                        ' A row with a negative overdue amount has all six due and pending amounts
                        ' set to 0, so the allocation below subtracts nothing from it.
                        If dsAmtRec.Tables(0).Rows(i)("OverDueAmt") < 0 Then
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("OverDueAmt") = 0
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("PendAmt") = 0
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevDueAmt") = 0
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt") = 0
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrDueAmt") = 0
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt") = 0
                        End If
                    Next

                    ' "-1" in the first element is the success marker this class uses, and the
                    ' second element then carries the data passed on to the penalty calculation.
                    If (UCase(strOprtnType) = "RECEIPTS") Then
                        If (objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y") Then
                            strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, DView.Table.DefaultView.Item(0)("BrID"), DView.Table.DefaultView.Item(0)("PrdID"), DView.Table.DefaultView.Item(0)("AcctID"), strBusnDt)
                            If strPenAmt(0) = "-1" Then
                                Fn_DEP_sCalcPenalty_Fetch(strUniqueID, strPenAmt(1), dsAmtRec)
                            End If
                        End If
                    End If
                    ' Charges are added to the fetched records only in this branch, not in the
                    ' branch where ActualApp was empty.
                    Call Fn_SAM_sFrameChrgs_Fetch(strUniqueID, DView, dsAmtRec)
                    For i = 0 To dsAmtRec.Tables("ApprRec").Rows.Count - 1
                        For j = 0 To DView.Table.DefaultView.Count - 1
                            ' Each entered amount is taken first from PrevPendingAmt and then from
                            ' CurrPendingAmt. With TxnAmt 150, Prev 100 and Curr 80, Prev becomes
                            ' 0, val 50, Curr 30 and PendAmt 30. With TxnAmt 200, both become 0
                            ' and OptnAmt alone records the 200.
                            If (dsAmtRec.Tables("ApprRec").Rows(i).Item("BrID") = DView.Table.DefaultView(j)("BrID") And dsAmtRec.Tables("ApprRec").Rows(i).Item("PrdID") = DView.Table.DefaultView(j)("PrdID") And dsAmtRec.Tables("ApprRec").Rows(i).Item("AcctID") = DView.Table.DefaultView(j)("AcctID") And dsAmtRec.Tables("ApprRec").Rows(i).Item("GLHeadName") = DView.Table.DefaultView(j)("GLHeadName")) Then
                                val = Math.Round(CDbl(DView.Table.DefaultView.Item(j)("TxnAmt")), 2)
                                dsAmtRec.Tables("ApprRec").Rows(i).Item("OptnAmt") = Math.Round(CDbl(DView.Table.DefaultView.Item(j)("TxnAmt")), 2)
                                If (val <= dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")) Then
                                    dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt") = Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")), 2) - val
                                    val = 0
                                Else
                                    val = val - Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")), 2)
                                    dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt") = 0
                                End If
                                If (val <= dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt")) Then
                                    dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt") = Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt")), 2) - val
                                    val = 0
                                Else
                                    dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt") = 0
                                End If
                            End If
                        Next
                        ' PendAmt is recomputed for every record, including records no DView row
                        ' matched, which keep their fetched pending amounts.
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("PendAmt") = Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt")), 2) + Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")), 2)
                    Next
                    If strActualApp = "" Then
                        strActualApp = strActualApp + objTdll.FnXMLInAttrFrmt(dsAmtRec)
                    Else
                        Dim XMLAppr As String
                        XMLAppr = objTdll.FnXMLInAttrFrmt(dsAmtRec)
                        ' The new records are spliced inside the existing root. "<A><R1/></A>"
                        ' with new "<A><R2/></A>" gives "<A><R1/><R2/></A>", because the new XML
                        ' supplies the closing tag that is replaced.
                        XMLAppr = XMLAppr.Replace("<Apprptn>", "")
                        strActualApp = strActualApp.Replace("</Apprptn>", XMLAppr)
                    End If
                End If
            Else
                ' With no ActualApp yet, the same fetch, zeroing and penalty steps run. Charges
                ' are not framed here.
                dsAmtRec = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, DView.Table.DefaultView.Item(0)("AcctID"), DView.Table.DefaultView.Item(0)("PrdID"), DView.Table.DefaultView.Item(0)("BrID"), DView.Table.DefaultView.Item(0)("OprID"), strBusnDt, strBusnDt, strOprtnType), "")
                If dsAmtRec.Tables.Count = 0 Then dsAmtRec.Tables.Add("ApprRec") ' an account with no dues gives no ApprRec table
                For i = 0 To dsAmtRec.Tables("ApprRec").Rows.Count - 1
                    If dsAmtRec.Tables(0).Rows(i)("OverDueAmt") < 0 Then
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("OverDueAmt") = 0
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("PendAmt") = 0
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevDueAmt") = 0
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt") = 0
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrDueAmt") = 0
                        dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt") = 0
                    End If
                Next
                If (UCase(strOprtnType) = "RECEIPTS") Then
                    If (objDalTxn.Fn_DEP_sChkRDOprtn(strUniqueID, stroprID) = "Y") Then
                        strPenAmt = objDalTxn.FnDEP_sGetPenalAmt(strUniqueID, DView.Table.DefaultView.Item(0)("BrID"), DView.Table.DefaultView.Item(0)("PrdID"), DView.Table.DefaultView.Item(0)("AcctID"), strBusnDt)
                        If strPenAmt(0) = "-1" Then
                            Fn_DEP_sCalcPenalty_Fetch(strUniqueID, strPenAmt(1), dsAmtRec)
                        End If
                    End If
                End If
                For i = 0 To dsAmtRec.Tables("ApprRec").Rows.Count - 1
                    For j = 0 To DView.Table.DefaultView.Count - 1
                        If (dsAmtRec.Tables("ApprRec").Rows(i).Item("BrID") = DView.Table.DefaultView(j)("BrID") And dsAmtRec.Tables("ApprRec").Rows(i).Item("PrdID") = DView.Table.DefaultView(j)("PrdID") And dsAmtRec.Tables("ApprRec").Rows(i).Item("AcctID") = DView.Table.DefaultView(j)("AcctID") And dsAmtRec.Tables("ApprRec").Rows(i).Item("GLHeadName") = DView.Table.DefaultView(j)("GLHeadName")) Then
                            val = Math.Round(CDbl(DView.Table.DefaultView.Item(j)("TxnAmt")), 2)
                            dsAmtRec.Tables("ApprRec").Rows(i).Item("OptnAmt") = Math.Round(CDbl(DView.Table.DefaultView.Item(j)("TxnAmt")), 2)
                            If (val <= dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")) Then
                                dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt") = Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")), 2) - val
                                val = 0
                            Else
                                val = val - Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")), 2)
                                dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt") = 0
                            End If
                            If (val <= dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt")) Then
                                dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt") = Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt")), 2) - val
                                val = 0
                            Else
                                dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt") = 0
                            End If
                        End If
                    Next
                    dsAmtRec.Tables("ApprRec").Rows(i).Item("PendAmt") = Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("CurrPendingAmt")), 2) + Math.Round(CDbl(dsAmtRec.Tables("ApprRec").Rows(i).Item("PrevPendingAmt")), 2)
                Next
                ' ActualApp is written only when at least one record was fetched, so an account
                ' with no dues leaves it empty.
                If dsAmtRec.Tables.Count <> 0 Then
                    If dsAmtRec.Tables(0).Rows.Count <> 0 Then
                        strActualApp = objTdll.FnXMLInAttrFrmt(dsAmtRec)
                    End If
                End If
            End If

            ' Both strings go back to the control row, and that row is the only place this method
            ' leaves its result.
            dsCsh.Tables("TBLCONTROL").Rows(0)("PendingApp") = strPendingApp
            dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = strActualApp
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the OprID of each ITEMDET document joined with "|" (for example "5|7"), or Nothing
    ''' when none is found. It also rewrites the shared strBsnsXML with the split markers.
    ''' </summary>
    Private Function FnReturnOprID() As String
        Try
            ' Line feeds are removed so that the end of one element is followed directly by a tab
            ' and the next "<ITEMDET", the pattern the next replacement looks for.
            strBsnsXML = Replace(strBsnsXML, Chr(10), "", 1, -1)
            ' Each boundary between items becomes "</NewDataSet>|<NewDataSet>", so splitting on
            ' "|" yields one NewDataSet document per item. A "|" anywhere else in the XML would
            ' also split it.
            strBsnsXML = Replace(strBsnsXML, "/>" & Chr(9) & "<ITEMDET", "/></NewDataSet>|<NewDataSet>" & Chr(9) & "<ITEMDET", 1, -1)
            strOprtnXML = strBsnsXML.Split("|")

            Dim dsTempOprtn As DataSet

            For inti = 0 To strOprtnXML.Length - 1
                dsHdrDet = New DataSet
                dsTempOprtn = objTdll.FnXMLToDS(strOprtnXML(inti), "")
                If dsTempOprtn.Tables.Count <> 0 Then
                    If dsTempOprtn.Tables(0).Rows.Count <> 0 Then
                        ' The function name serves as the accumulator and starts as Nothing. VB
                        ' compares Nothing equal to "", so the first OprID is assigned without a
                        ' leading "|".
                        If FnReturnOprID <> "" Then
                            FnReturnOprID = FnReturnOprID + "|" + dsTempOprtn.Tables(0).Rows(0).Item("OprID")
                        Else
                            FnReturnOprID = dsTempOprtn.Tables(0).Rows(0).Item("OprID")
                        End If
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns "-1" when both lookups succeed and "0" otherwise. Both lookups write into row 0 of
    ''' the header and control tables, so those rows must already exist.
    ''' </summary>
    Private Function FnInitCashOpen() As String
        Try
            strConn = objBConfg.GetCnStr
            ' The connection is registered under strUniqueID, and the Finally block closes it on
            ' every exit, including a rethrown error.
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            dsDum = New DataSet
            strResult = objDalTxn.Fn_SAM_sSelOperation(strUniqueID, strMnuId, strOprBrID)
            If strResult(0) = "-1" Then
                dsDum = objTdll.FnXMLToDS(strResult(1), "")
                If dsDum.Tables.Count <> 0 Then
                    If dsDum.Tables(0).Rows.Count <> 0 Then
                        ' Only the first returned row is used. An empty result still counts as
                        ' success and leaves the header unchanged.
                        dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") = dsDum.Tables(0).Rows(0)("OprtnID")
                        dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnName") = dsDum.Tables(0).Rows(0)("OprtnName")
                    End If
                End If
                strResult(0) = "-1"
            Else
                strResult(0) = "0"
                ' A failed operation lookup adds validation message V039, read in strLang, to
                ' StrErrMsg and skips the vault lookup.
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V039", _
                    "VALIDATION", objTdll.FNReadResource("V039", strLang, "MSG"), "")
            End If

            If strResult(0) = "-1" Then
                dsDum = New DataSet
                ' strResult is overwritten here, so the value returned reflects the vault lookup
                ' whenever the operation lookup succeeded.
                strResult = objDalTxn.Fn_CSH_tSelVaultACID(strUniqueID, "VLT")
                If strResult(0) = "-1" Then
                    dsDum = objTdll.FnXMLToDS(strResult(1), "")
                    If dsDum.Tables.Count <> 0 Then
                        If dsDum.Tables(0).Rows.Count <> 0 Then
                            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") = dsDum.Tables(0).Rows(0)("AcctID")
                        End If
                    End If
                    strResult(0) = "-1"
                Else
                    strResult(0) = "0"
                End If
            End If

            ' The first element is returned instead of the whole array, so a caller sees only the
            ' success flag.
            Return strResult(0)

        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
End Class
