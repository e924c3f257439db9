''' <summary>
''' Drives the OM_CSHDenmView screen through the host under menu HM8 and checks the denomination
''' fields it writes into TBLCONTROL. Each test starts on an empty database of its own. FnView
''' builds the request from an account ID and a cashier ID. FnDenom seeds one cashier (C01 with till
''' TILL01), two instrument group headers, and two denomination rows: one cash, one vault. A blank
''' AcctID gives the cashier's till view, while "VLT001" gives the vault view through the same
''' FnSetToDB call, and every reply is read back with FnDetail and FnEntVal.
''' </summary>
Public Class DenmViewTests

    Public Sub New()
        ' Every instance points WELNONO_DB at a new empty file, so rows seeded by FnDenom in one
        ' test are never seen by another.
        FnFreshDb()
    End Sub

    <Fact>
    Public Sub InitPageShowsTheScreenForTheBranchAndDate()
        Dim arrRet() As String = FnRun("OM_CSHDenmView", "FnInitPage", FnEnt("HM8", "N"),
            "<OM_CSHDenmView><TBLCONTROL><AcctID></AcctID></TBLCONTROL><CSH_tCashierEntity><CashierID>C01</CashierID></CSH_tCashierEntity></OM_CSHDenmView>")
        Assert.Equal("-1", arrRet(0))
        Dim ds As DataSet = FnDetail(arrRet(1))
        ' No rows are seeded for this test, yet the reply must still carry denominations as
        ' required, the business date, view mode V and the branch; date and branch equal FnEnt's
        ' defaults, 2026-12-15 and 001.
        Assert.Equal("Y", CStr(ds.Tables("TBLCONTROL").Rows(0)("IsDenmReq")))
        Assert.Equal("2026-12-15", CStr(ds.Tables("TBLCONTROL").Rows(0)("BusnDt")))
        Assert.Equal("V", CStr(ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode")))
        Assert.Equal("001", CStr(ds.Tables("CSH_tCashierEntity").Rows(0)("BrID")))
        Assert.Equal("", FnEntVal(arrRet(1), "EVRECSTATUS"))
    End Sub

    ''' <summary>
    ''' The account and cashier IDs are pasted into the XML without escaping, so they must be plain
    ''' IDs with no markup characters.
    ''' </summary>
    Private Function FnView(ByVal strMethod As String, ByVal strTag As String, ByVal strAcctID As String, ByVal strCshrID As String) As String()
        Return FnRun("OM_CSHDenmView", strMethod, FnEnt("HM8", strTag),
            "<OM_CSHDenmView><TBLCONTROL><AcctID>" & strAcctID & "</AcctID></TBLCONTROL><CSH_tCashierEntity><CashierID>" & strCshrID & "</CashierID></CSH_tCashierEntity></OM_CSHDenmView>")
    End Function

    Private Sub FnDenom()
        ' The cash row is keyed by ID '2', the same number as the HM6 header's InsGrpID, while the
        ' vault row is keyed by the vault account VLT001; the HM4 header with group 3 has no
        ' denominations.
        Call New TTDataAccess.FRW.TTDataAccess.DAComCon().FuncExecuteNonQuery("",
            "INSERT INTO CSH_tCashierEntity (BrID, CashierID, CyID, AcctID, Approve) VALUES ('001', 'C01', 'INR', 'TILL01', 'Y');" &
            "INSERT INTO CSH_tInstLdgrHdr (BrID, BusnDt, InsGrpID, CshrID, MnuID) VALUES ('001', '2026-12-15', 2, 'C01', 'HM6'), ('001', '2026-12-15', 3, 'C01', 'HM4');" &
            "INSERT INTO FRW_tDenomDetl (DenType, ID, BrID, BusnsDt, CyID, DenAmt, RecdCnt, RecdAmt, IssdCnt, IssdAmt) VALUES ('CSH', '2', '001', '2026-12-15', 'INR', 200, 5, 1000, 1, 200)," &
            "('VLT', 'VLT001', '001', '2026-12-15', 'INR', 2000, 10, 20000, 0, 0)")
    End Sub

    <Fact>
    Public Sub TillViewListsTheCashiersDenominationsAndNothingForACashierWithout()
        FnDenom()
        Dim arrRet() As String = FnView("FnSetToDB", "E", "", "C01")
        Assert.Equal("-1", arrRet(0))
        Dim dr As DataRow = FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)
        Assert.Equal("TILL01", CStr(dr("AcctID")))
        Assert.Contains("<DenAmt>200</DenAmt>", CStr(dr("CSHDenmDetl_DenomXml")))
        ' Worked: the till's 200 notes show 5 received (1000) and 1 issued (200), so the net
        ' listed for INR is 1000 - 200 = 800.
        Assert.Contains("CyID=""INR"" Amount=""800""", CStr(dr("CSHDenmDetl_DenomDet")))
        ' C02 has no CSH_tCashierEntity row, yet the call must still succeed and return no
        ' denomination rows at all.
        arrRet = FnView("FnSetToDB", "E", "", "C02")
        Assert.Equal("-1", arrRet(0))
        Assert.DoesNotContain("DenAmt", arrRet(1))
    End Sub

    <Fact>
    Public Sub VaultViewListsTheVaultsDenominations()
        FnDenom()
        Dim arrRet() As String = FnView("FnSetToDB", "E", "VLT001", "C01")
        Assert.Equal("-1", arrRet(0))
        Dim dr As DataRow = FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)
        Assert.Contains("<DenAmt>2000</DenAmt>", CStr(dr("CSHDenmDetl_DenomXml")))
        ' The till's 200 row must not leak into the vault view.
        Assert.DoesNotContain("<DenAmt>200</DenAmt>", CStr(dr("CSHDenmDetl_DenomXml")))
        ' 20000 received less 0 issued gives the 20000 total.
        Assert.Contains("Amount=""20000""", CStr(dr("CSHDenmDetl_DenomDet")))
    End Sub

    <Fact>
    Public Sub FetchNewClearsTheRecordStatus()
        ' The request's record status is forced to A before fetching with tag N, and the reply
        ' must carry it blank again.
        Dim arrRet() As String = FnRun("OM_CSHDenmView", "FnFetchFrmDB", FnEnt("HM8", "N").Replace("<EVRECSTATUS></EVRECSTATUS>", "<EVRECSTATUS>A</EVRECSTATUS>"),
            "<OM_CSHDenmView><TBLCONTROL><AcctID></AcctID></TBLCONTROL><CSH_tCashierEntity><CashierID>C01</CashierID></CSH_tCashierEntity></OM_CSHDenmView>")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("", FnEntVal(arrRet(1), "EVRECSTATUS"))
    End Sub
End Class
