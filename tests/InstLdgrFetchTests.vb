''' <summary>
''' Checks FnFetchFrmDB, the list items and the cashier lookup on both instrument ledger classes,
''' strT and strC, which the loops expect to answer alike. Each test starts from FnIlSetup, saves
''' groups with FnIlSet, and sometimes edits tables first with FnIlSql, such as switching ChkrReq on
''' for HM4 so that saves wait for a checker. It then fetches with FnIlRun under an operation tag
''' (V, M, U, H, G or N). Replies are read with FnCol, FnEntVal and FnIlMsgs, and FnCol reads only
''' the first row of one table in the reply's screen DataSet.
''' </summary>
Public Class InstLdgrFetchTests
    Public Sub New()
        ' Fresh database with cashier rows for U01 and U03 only.
        FnIlSetup()
    End Sub

    ''' <summary>
    ''' Takes row 0 only; a table missing from the reply makes this throw.
    ''' </summary>
    Private Function FnCol(ByVal arrRet() As String, ByVal strTable As String, ByVal strCol As String) As String
        Return CStr(FnDetail(arrRet(1)).Tables(strTable).Rows(0)(strCol))
    End Function

    <Fact>
    Public Sub FinalGroupIsViewedAndModifiedAsSaved()
        ' A final HM4 group (no checker by default) of two items: a 5000 deposit to SB0001, and
        ' operation 12 of 900 on loan LN0001 under product LN01, with strDen's denominations.
        FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:5000,LN0001:12:900:LN01", "C.CSHDenmDetl_DenomXml=" & strDen)
        ' Both classes, in both view and modify, must give the same reply.
        For Each strCls As String In {strT, strC}
            For Each strTag As String In {"V", "M"}
                Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM4", strTag, "U01", "")
                Assert.Equal("-1", arrRet(0))
                ' Two header rows, two grid rows and record status A.
                Assert.Equal({"2", "2", "A"}, {FnCol(arrRet, "TBLCONTROL", "HdrCnt"), FnCol(arrRet, "TBLCONTROL", "OprtnDet_GridRecCnt"), FnEntVal(arrRet(1), "EVRECSTATUS")})
                Dim dsGrd As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(FnCol(arrRet, "TBLCONTROL", "OprtnDet_GrdXml"))
                ' The grid keeps the saved order of accounts and amounts.
                Assert.Equal("SB0001 5000 LN0001 900", String.Join(" ", dsGrd.Tables(0).Rows.Cast(Of DataRow).Select(Function(dr) CStr(dr("AcctID")) & " " & CStr(dr("Amount")))))
                ' The loan's 900 is shown against its Principal head.
                Assert.Contains("OptnAmt=""900"" GLHeadName=""Principal""", FnCol(arrRet, "TBLCONTROL", "ActualApp"))
                ' The 6 received notes of strDen come back.
                Assert.Contains("<RecdCnt>6</RecdCnt>", FnCol(arrRet, "TBLCONTROL", "CSHDenmDetl_DenomXml"))
            Next
        Next
        ' Group 9 does not exist: strT viewing answers P019, and strC modifying answers V038.
        Assert.Equal("P019", FnIlMsgs(FnIlRun(strT, "FnFetchFrmDB", "HM4", "V", "U01", "", "H.InsGrpID=9")))
        Assert.Equal("V038", FnIlMsgs(FnIlRun(strC, "FnFetchFrmDB", "HM4", "M", "U01", "", "H.InsGrpID=9")))
    End Sub

    <Fact>
    Public Sub PaymentBeyondThePreviousPendingReducesTheCurrentAndChargesApply()
        ' Adds the flat charge of 15 on RD0001 before the group is saved.
        FnIlSql(strRDChrg)
        FnIlSet(strT, "HM4", "NC", "U01", "LN0001:12:1500:LN01,RD0001:13:1500:RD01", "C.CSHDenmDetl_DenomXml=" & strDen)
        Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip()
        For Each strCls As String In {strT, strC}
            Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "M", "U01", "")
            Dim dtApp As DataTable = objTdll.FnXMLToDS(FnCol(arrRet, "TBLCONTROL", "ActualApp")).Tables(0)
            Dim drRD As DataRow = dtApp.Select("AcctID = 'RD0001' AND OptnTypeID = '1'")(0)
            ' RD0001's pending amount exceeds LN0001's by the 15 of strRDChrg (515 against 500),
            ' and its overdue 2015 equals the 1500 paid plus 515.
            Assert.Equal({"500", "515", "2015"}, {CStr(dtApp.Select("AcctID = 'LN0001' AND OptnTypeID = '1'")(0)("PendAmt")), CStr(drRD("PendAmt")), CStr(drRD("OverDueAmt"))})
            Assert.True(objTdll.FnXMLToDS(FnCol(arrRet, "TBLCONTROL", "PendingApp")).Tables("ApprRec").Columns.Contains("PendAmt"))
        Next
        ' The account charge stays but its product charge row goes, and then the modify fetch must
        ' throw in both classes.
        FnIlSql("DELETE FROM SAM_tPrdChrg WHERE PrdID = 'RD01'")
        For Each strCls As String In {strT, strC}
            Assert.ThrowsAny(Of Exception)(Function() FnIlRun(strCls, "FnFetchFrmDB", "HM4", "M", "U01", ""))
        Next
    End Sub

    <Fact>
    Public Sub CheckerOpensTheWaitingGroupAndHistoryAndDraftOpen()
        ' With the checker switched on, the group saved next only waits.
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        FnIlSet(strT, "HM4", "NC", "U01", "SB0002:11:100,LN0001:12:200:LN01")
        Dim arrRet() As String = Nothing
        For Each strCls As String In {strT, strC}
            ' U02 fetches with tag U, sending HDU_PK_ID 1 with the cashier and group left blank;
            ' the reply must fill them in.
            arrRet = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "U", "U02", "", "D.HDU_PK_ID=1", "H.CshrID=", "H.InsGrpID=")
            Assert.Equal("-1", arrRet(0))
            ' The header shows group 1, account LN0001 (the second item), cashier U01, customer
            ' CUS01 and status U.
            Assert.Equal({"1", "LN0001", "U01", "CUS01", "U"}, {FnCol(arrRet, "CSH_tInstLdgrHdr", "InsGrpID"), FnCol(arrRet, "CSH_tInstLdgrHdr", "AcctID"), FnCol(arrRet, "CSH_tInstLdgrHdr", "CshrID"),
                FnCol(arrRet, "TBLCONTROL", "CusID"), FnEntVal(arrRet(1), "EVRECSTATUS")})
            ' The loan also carries an option type 5 row with its own overdue amount.
            Assert.Contains("AcctID=""LN0001"" PrdID=""LN01"" BrID=""001"" OptnTypeID=""5"" OverDueAmt=""118.36""", FnCol(arrRet, "TBLCONTROL", "ActualApp"))
        Next
        ' U02 approves as checker, and the history fetch with tag H then shows the 100 item in
        ' BOXML.
        FnIlSet(strT, "HM4", "A", "U02", "SB0001:11:100", "H.CshrID=U01")
        arrRet = FnIlRun(strT, "FnFetchFrmDB", "HM4", "H", "U02", "")
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("TxnAmount=""100""", FnCol(arrRet, "TBLCONTROL", "BOXML"))
        FnIlSet(strT, "HM4", "NF", "U01", "SB0002:11:400")
        ' A group fetch (tag G) by HDU_PK_ID 1 with a blank cashier fills in U01 and finds one
        ' grid row.
        arrRet = FnIlRun(strC, "FnFetchFrmDB", "HM4", "G", "U01", "", "D.HDU_PK_ID=1", "H.CshrID=")
        Assert.Equal({"-1", "U01", "1"}, {arrRet(0), FnCol(arrRet, "CSH_tInstLdgrHdr", "CshrID"), FnCol(arrRet, "TBLCONTROL", "OprtnDet_GridRecCnt")})
    End Sub

    <Fact>
    Public Sub CashierTakesUpAWaitingGroupByItsNumber()
        ' U01 gets an open cashier-details row for the business date.
        FnIlSql("INSERT INTO CSH_tCashierDetls VALUES ('001', '2026-12-15', 'U01', 'INR', 'TILL01', 0, 'O', 'U01', '2026-12-15')")
        ' Group 1 is final, being saved before the checker is switched on; group 2, saved by U03
        ' afterwards, waits.
        FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:10")
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        FnIlSet(strT, "HM4", "NC", "U03", "SB0001:11:300")
        For Each strCls As String In {strT, strC}
            ' With ChkForIDH Y, U01 takes up waiting group 2. The reply names U01 as its cashier
            ' and keeps tag N.
            Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "N", "U01", "", "C.ChkForIDH=Y", "H.InsGrpID=2")
            Assert.Equal({"-1", "U01", "SB0001", "N"}, {arrRet(0), FnCol(arrRet, "CSH_tInstLdgrHdr", "CshrID"), FnCol(arrRet, "CSH_tInstLdgrHdr", "AcctID"), FnEntVal(arrRet(1), "evOprtnTag")})
            ' Group 1 is already final, so taking it up returns 0 with ILP005.
            arrRet = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "N", "U01", "", "C.ChkForIDH=Y", "H.InsGrpID=1")
            Assert.Equal({"0", "ILP005"}, {arrRet(0), FnIlMsgs(arrRet)})
        Next
    End Sub

    <Fact>
    Public Sub ListsAndTheCashierOfAGroup()
        FnIlSet(strT, "HM4", "NC", "U03", "SB0001:11:10")
        ' One request file is written here and reused by every host call below.
        Dim strFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(strFile, "<SCREEN><ENTITYVARS>" & FnEnt("HM4", "N") & "</ENTITYVARS><DETAIL></DETAIL><ERRMSG></ERRMSG></SCREEN>")
        ' The host is called directly because the list name follows the file path. BSOPR lists
        ' operations 11, 12 and 13 in that order.
        Dim strOpr As String = WELNONOExample.Host.FnRun({"OM_CSHInstLdgr", "FnRtnListItem", strFile, "BSOPR"})(0)
        Assert.Equal("11 12 13", String.Join(" ", New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strOpr).Tables(0).Rows.Cast(Of DataRow).Select(Function(dr) CStr(dr("OprID")))))
        Assert.Contains("<CashierID>U03</CashierID>", WELNONOExample.Host.FnRun({"OM_CSHInstLdgr_can", "FnRtnListItem", strFile, "CSHID"})(0))
        ' For group 1, branch 001 and operation 11 on the date, the lookup names U03, who saved
        ' the group.
        Dim arrRet() As String = WELNONOExample.Host.FnRun({"OM_CSHInstLdgr", "Fn_CSH_sCSelCSHRID", strFile, "2026-12-15", "1", "001", "11"})
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("<CshrID>U03</CshrID>", arrRet(1))
        ' Group 7 does not exist, so the lookup returns 0.
        Assert.Equal("0", WELNONOExample.Host.FnRun({"OM_CSHInstLdgr_can", "Fn_CSH_sCSelCSHRID", strFile, "2026-12-15", "7", "001", ""})(0))
    End Sub
End Class
