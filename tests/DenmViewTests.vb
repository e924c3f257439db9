Public Class DenmViewTests

    Public Sub New()
        FnFreshDb()
    End Sub

    <Fact>
    Public Sub InitPageShowsTheScreenForTheBranchAndDate()
        Dim arrRet() As String = FnRun("OM_CSHDenmView", "FnInitPage", FnEnt("HM8", "N"),
            "<OM_CSHDenmView><TBLCONTROL><AcctID></AcctID></TBLCONTROL><CSH_tCashierEntity><CashierID>C01</CashierID></CSH_tCashierEntity></OM_CSHDenmView>")
        Assert.Equal("-1", arrRet(0))
        Dim ds As DataSet = FnDetail(arrRet(1))
        Assert.Equal("Y", CStr(ds.Tables("TBLCONTROL").Rows(0)("IsDenmReq")))
        Assert.Equal("2026-12-15", CStr(ds.Tables("TBLCONTROL").Rows(0)("BusnDt")))
        Assert.Equal("V", CStr(ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode")))
        Assert.Equal("001", CStr(ds.Tables("CSH_tCashierEntity").Rows(0)("BrID")))
        Assert.Equal("", FnEntVal(arrRet(1), "EVRECSTATUS"))
    End Sub
End Class
