Imports TTDataAccess.FRW.TTDataAccess

Public Class VaultOpeningTests

    ''' <summary>
    ''' xUnit builds a new instance for each fact, so FnFreshDb runs before every test and no test
    ''' sees rows left by another.
    ''' </summary>
    Public Sub New()
        FnFreshDb()
    End Sub

    ''' <summary>
    ''' Posts the vault-opening screen for branch 001 on the given business date under entity VO1.
    ''' strExtra is split on spaces into separate extra arguments, so "Status Change" becomes two
    ''' and an empty string becomes none.
    ''' </summary>
    Private Function FnVO(ByVal strMethod As String, ByVal strTag As String, Optional ByVal strPK As String = "", Optional ByVal strDt As String = "2026-12-15", Optional ByVal strExtra As String = "") As String()
        Return FnRun("OM_Vaultopening", strMethod, FnEnt("VO1", strTag, strBusnsDt:=strDt),
            "<OM_Vaultopening><CSH_tVaultDetls><BrId>001</BrId><BusnsDt>" & strDt & "</BusnsDt><Status></Status></CSH_tVaultDetls><TBLCONTROL><CSHDenmDetl_GetDenMode></CSHDenmDetl_GetDenMode></TBLCONTROL><TBLCONTROLDEF><HDU_PK_ID>" & strPK & "</HDU_PK_ID></TBLCONTROLDEF></OM_Vaultopening>",
            strExtra.Split(" "c, StringSplitOptions.RemoveEmptyEntries))
    End Function

    ''' <summary>
    ''' Used both for reads and for setup statements; for an INSERT the returned scalar is simply
    ''' ignored.
    ''' </summary>
    Private Function FnSql(ByVal strSql As String) As String
        Return New DAComCon().FuncExecuteScalar("", strSql)
    End Function

    <Fact>
    Public Sub InitPageShowsTheVaultWithItsDenominationsAndTotals()
        ' Two vault denomination rows. Received minus issued gives (5000 - 1000) + (2000 - 0) =
        ' 6000, the total the page is expected to report.
        FnSql("INSERT INTO FRW_tDenomDetl (DenType, ID, BrID, BusnsDt, CyID, DenAmt, RecdCnt, RecdAmt, IssdCnt, IssdAmt) VALUES ('VLT', 'VLT001', '001', '2026-12-15', 'INR', 500, 10, 5000, 2, 1000), ('VLT', 'VLT001', '001', '2026-12-15', 'INR', 100, 20, 2000, 0, 0)")
        Dim arrRet() As String = FnVO("FnInitPage", "N")
        Assert.Equal("-1", arrRet(0))
        Dim dr As DataRow = FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)
        Assert.Equal("V", CStr(dr("CSHDenmDetl_GetDenMode")))
        Assert.Contains("<DenAmt>100</DenAmt>", CStr(dr("CSHDenmDetl_DenomXml")))
        Assert.Contains("<ITEMDET CyID=""INR"" Amount=""6000"" DenAmt=""6000""/>", CStr(dr("CSHDenmDetl_DenomDet")))
    End Sub

    <Fact>
    Public Sub OpeningOpensTheVaultOnceADayAndAnOverrideUpdatesIt()
        ' The first opening of the day succeeds and is approved automatically, since no checker
        ' row exists for VO1.
        Dim arrRet() As String = FnVO("FnSetToDB", "E")
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("VLT001", arrRet(1))
        Assert.Equal("O|Y|Auto", FnSql("SELECT Status || '|' || Approve || '|' || LstApprvdBy FROM CSH_tVaultDetls WHERE BrID = '001' AND BusnsDt = '2026-12-15'"))
        ' A second plain opening on the same day is refused with code 0 and VLT003.
        arrRet = FnVO("FnSetToDB", "E")
        Assert.Equal("0", arrRet(0))
        Assert.Contains("VLT003", arrRet(1))
        ' The override is accepted, yet the closing counts expect one vault row and two history
        ' rows, so it updates the day's row instead of inserting a new one.
        arrRet = FnVO("FnSetToDB", "E", strExtra:="override")
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("VLT005", arrRet(1))
        Assert.Equal("1|2", FnSql("SELECT COUNT(*) FROM CSH_tVaultDetls") & "|" & FnSql("SELECT COUNT(*) FROM CSH_tVaultStatHis"))
    End Sub

    <Fact>
    Public Sub OpeningWaitsForACheckerWhereTheMenuNeedsOne()
        ' Marks menu VO1 as needing a checker, so the opening stays unapproved and is sent to
        ' edit.
        FnSql("INSERT INTO FRW_tApprvMnu (MnuID, ChkrReq) VALUES ('VO1', 'Y')")
        Assert.Contains("VLT002", FnVO("FnSetToDB", "E")(1))
        Assert.Equal("N|Y", FnSql("SELECT Approve || '|' || SendToEdit FROM CSH_tVaultDetls"))
        Assert.Equal("U", FnEntVal(FnVO("FnFetchFrmDB", "V")(1), "EVRECSTATUS"))
    End Sub

    <Fact>
    Public Sub ViewShowsTheOpenVaultAndRefusesADayNotOpened()
        FnVO("FnSetToDB", "E")
        Dim arrRet() As String = FnVO("FnFetchFrmDB", "V")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("Open", CStr(FnDetail(arrRet(1)).Tables("CSH_tVaultDetls").Rows(0)("Status")))
        Assert.Equal("A", FnEntVal(arrRet(1), "EVRECSTATUS"))
        ' No vault row exists for the next day, so the view returns 1 with VLT004.
        arrRet = FnVO("FnFetchFrmDB", "V", strDt:="2026-12-16")
        Assert.Equal("1", arrRet(0))
        Assert.Contains("VLT004", arrRet(1))
    End Sub

    <Fact>
    Public Sub ViewReportsADatabaseFailure()
        ' Points the connection at a file inside a newly named temp folder that this test never
        ' creates, so the fetch is expected to throw.
        Environment.SetEnvironmentVariable("WELNONO_DB", "Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "welnono.db"))
        Assert.ThrowsAny(Of Exception)(Function() FnVO("FnFetchFrmDB", "V"))
    End Sub

    <Fact>
    Public Sub HistoryShowsOneStatusRowByItsKey()
        FnVO("FnSetToDB", "E")
        Dim arrRet() As String = FnVO("FnFetchFrmDB", "H", "1")
        Assert.Equal("-1", arrRet(0))
        Dim dr As DataRow = FnDetail(arrRet(1)).Tables("CSH_tVaultDetls").Rows(0)
        Assert.Equal("Open|U01", CStr(dr("Status")) & "|" & CStr(dr("CrtdBy")))
        ' Key 9 matches no history row, giving 1 with V017.
        arrRet = FnVO("FnFetchFrmDB", "H", "9")
        Assert.Equal("1", arrRet(0))
        Assert.Contains("V017", arrRet(1))
    End Sub

    <Fact>
    Public Sub UIEventGivesTheScreenBack()
        ' The UI event sends back the screen data, which still carries branch 001.
        Dim arrRet() As String = FnVO("FnCallFrmUIEvent", "N", strExtra:="Status Change")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("001", CStr(FnDetail(arrRet(1)).Tables("CSH_tVaultDetls").Rows(0)("BrId")))
    End Sub
End Class
