Imports System.IO
Imports TTDataAccess.FRW.TTDataAccess

''' <summary>
''' Tests drive the cashier entity screen object through its init, fetch, save, delete, list and
''' UI-event entry points, and each test begins from the FnFreshDb call in the constructor. Requests
''' come from one screen XML template (branch 001, currency INR, product CSH01) that varies only by
''' cashier, account, draft or queue key, tag and user. Each test checks element 0 of the result for
''' status and element 1 for message IDs and detail, then reads the rows back with SQL. Setting
''' ChkrReq to Y for HM1 turns on the checker, so a second user, U02, approves or rejects entries.
''' </summary>
Public Class CashierEntityTests
    Private objDA As New DAComCon

    ''' <summary>
    ''' xUnit makes a new instance for every Fact, so this runs before each test; assertions such as
    ''' COUNT(*) = 0 depend on no rows being left from another test.
    ''' </summary>
    Public Sub New()
        FnFreshDb()
    End Sub

    ''' <summary>
    ''' Empty cashier and account give empty elements, which is what the init and list calls send.
    ''' HDU_PK_ID carries the draft, queue or history PKID that the G, U and H fetches and the GF
    ''' and GC saves need.
    ''' </summary>
    Private Function FnScr(ByVal strCashierID As String, ByVal strAcctID As String, Optional ByVal strPKID As String = "") As String
        Return "<OM_CashierEntity><CSH_tCashierEntity><BrID>001</BrID><DBrID>Main Branch</DBrID><CashierID>" & strCashierID & "</CashierID><DCashierID/><CyID>INR</CyID><PrdID>CSH01</PrdID><AcctID>" & strAcctID &
            "</AcctID><DAcctID/></CSH_tCashierEntity><TBLCONTROL><OprBrId/></TBLCONTROL><TBLCONTROLDEF><HDU_PK_ID>" & strPKID & "</HDU_PK_ID></TBLCONTROLDEF><TBLOMTASK><CTLID/><ENABLE/><VISIBLE/><READONLY/><ROWHIDE/><CLEARCTL/><FOCUSTOCTRL/></TBLOMTASK></OM_CashierEntity>"
    End Function

    ''' <summary>
    ''' Every save runs under menu HM1. The user defaults to U01, so approvals pass U02 to act as
    ''' someone other than the maker.
    ''' </summary>
    Private Function FnSet(ByVal strTag As String, ByVal strCashierID As String, ByVal strAcctID As String, Optional ByVal strUsrID As String = "U01", Optional ByVal strPKID As String = "") As String()
        Return FnRun("OM_CashierEntity", "FnSetToDB", FnEnt("HM1", strTag, strUsrID), FnScr(strCashierID, strAcctID, strPKID))
    End Function

    ''' <summary>
    ''' The fetch sends an empty account, so any AcctID read back comes from stored data, not from
    ''' the request.
    ''' </summary>
    Private Function FnFetch(ByVal strTag As String, ByVal strCashierID As String, Optional ByVal strPKID As String = "", Optional ByVal strUsrID As String = "U01") As String()
        Return FnRun("OM_CashierEntity", "FnFetchFrmDB", FnEnt("HM1", strTag, strUsrID), FnScr(strCashierID, "", strPKID))
    End Function

    ''' <summary>A save from the screen opened under the parent menu HM0, as a host that sets ParentMnuId sends it.</summary>
    Private Function FnSetUnderParent(ByVal strTag As String, ByVal strCashierID As String, ByVal strAcctID As String) As String()
        ' The object is built here, not through FnRun, so that ParentMnuId and ParentXML can be
        ' set. Its schema is read from the Screens folder beside the test binaries.
        Dim objOM As New WELNONO.Cashier_OM.OM_CashierEntity With {.ParentMnuId = "HM0", .ParentXML = "<HM0/>",
            .ScrXmlSchema = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Screens", "OM_CashierEntity.xsd"))}
        Return objOM.FnSetToDB("<SCREEN><ENTITYVARS>" & FnEnt("HM1", strTag) & "</ENTITYVARS><DETAIL>" & FnScr(strCashierID, strAcctID) & "</DETAIL><ERRMSG></ERRMSG></SCREEN>", "False")
    End Function

    Private Function FnAcct(ByVal arrRet() As String) As String
        ' Reads the first CSH_tCashierEntity row of the returned detail; this throws where the
        ' fetch returned no such row.
        Return CStr(FnDetail(arrRet(1)).Tables("CSH_tCashierEntity").Rows(0)("AcctID"))
    End Function

    Private Function FnSql(ByVal strSql As String) As String
        ' Also used for UPDATE statements, whose scalar result is ignored.
        Return objDA.FuncExecuteScalar("", strSql)
    End Function

    <Fact>
    Public Sub InitPageGivesTheBranchNameAndCurrency()
        Dim arrRet() As String = FnRun("OM_CashierEntity", "FnInitPage", FnEnt("HM1", "N"), FnScr("", ""))
        Assert.Equal("-1", arrRet(0))
        Dim dr As DataRow = FnDetail(arrRet(1)).Tables("CSH_tCashierEntity").Rows(0)
        Assert.Equal("Main Branch", CStr(dr("DBrID")))
        Assert.Equal("INR", CStr(dr("CyID")))
    End Sub

    <Fact>
    Public Sub WithoutACheckerACashierIsCreatedViewedModifiedAndDeleted()
        ' Without a checker the first save is approved at once, so LstApprvdBy reads AUTO.
        Assert.Equal("-1", FnSet("NC", "C01", "TILL01")(0))
        Assert.Equal("AUTO", FnSql("SELECT LstApprvdBy FROM CSH_tCashierEntity WHERE CashierID = 'C01'"))
        Dim arrRet() As String = FnFetch("V", "C01")
        Assert.Equal("TILL01", FnAcct(arrRet))
        Assert.Equal("A", FnEntVal(arrRet(1), "EVRECSTATUS"))
        arrRet = FnFetch("M", "C01")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("001", CStr(FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)("OprBrId")))
        arrRet = FnSet("MC", "C01", "TILL02")
        Assert.Contains("P001", arrRet(1))
        Assert.Equal("TILL02", FnAcct(FnFetch("V", "C01")))
        Assert.Contains("P002", FnSet("D", "C01", "TILL02")(1))
        Assert.Contains("P019", FnFetch("V", "C01")(1))
        ' C01 is saved again so that FnDeleteFrmDB has a row to remove; the table is empty
        ' afterwards.
        FnSet("NC", "C01", "TILL01")
        arrRet = FnRun("OM_CashierEntity", "FnDeleteFrmDB", FnEnt("HM1", "D"), FnScr("C01", "TILL01"))
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("0", FnSql("SELECT COUNT(*) FROM CSH_tCashierEntity"))
    End Sub

    <Fact>
    Public Sub ADraftIsSavedReopenedOverwrittenAndConfirmed()
        Assert.Contains("P005", FnSet("NF", "C04", "TILL03")(1))
        ' The database is fresh, so MAX(PKID) is the draft just saved. GF overwrites it with
        ' TILL02 and G reads it back. GC then empties FRW_tDraft and leaves an approved row.
        Dim strPKID As String = FnSql("SELECT MAX(PKID) FROM FRW_tDraft")
        Assert.Contains("P005", FnSet("GF", "C04", "TILL02", , strPKID)(1))
        Dim arrRet() As String = FnFetch("G", "", strPKID)
        Assert.Equal("TILL02", FnAcct(arrRet))
        Assert.Equal("C04", CStr(FnDetail(arrRet(1)).Tables("CSH_tCashierEntity").Rows(0)("CashierID")))
        FnSet("GC", "C04", "TILL02", , strPKID)
        Assert.Equal("0", FnSql("SELECT COUNT(*) FROM FRW_tDraft"))
        Assert.Equal("TILL02", FnSql("SELECT AcctID FROM CSH_tCashierEntity WHERE CashierID = 'C04' AND Approve = 'Y'"))
    End Sub

    <Fact>
    Public Sub WithACheckerACreateWaitsAndIsApprovedOnceByAnotherUser()
        ' With the checker on, the create answers P006 and shows EVRECSTATUS U. Its queue key is
        ' BrID|CashierID|CyID. Approving a second time answers P014.
        FnSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM1'")
        Assert.Contains("P006", FnSet("NC", "C02", "TILL02")(1))
        Dim arrRet() As String = FnFetch("M", "C02")
        Assert.Equal("U", FnEntVal(arrRet(1), "EVRECSTATUS"))
        arrRet = FnFetch("U", "C02", FnSql("SELECT PKID FROM FRW_tUnAuth WHERE KeyVal = '001|C02|INR'"), "U02")
        Assert.Equal("TILL02", FnAcct(arrRet))
        Assert.Contains("P003", FnSet("A", "C02", "TILL02", "U02")(1))
        Assert.Equal("U02", FnSql("SELECT LstApprvdBy FROM CSH_tCashierEntity WHERE CashierID = 'C02' AND Approve = 'Y'"))
        Assert.Equal("2026-12-15", FnSql("SELECT BusnDt FROM CSH_tCashierBaln WHERE AcctID = 'TILL02'"))
        Assert.Contains("P014", FnSet("A", "C02", "TILL02", "U02")(1))
    End Sub

    <Fact>
    Public Sub WithACheckerAModifyWaitsInOneEntryUntilApproved()
        FnSet("NC", "C01", "TILL01")
        FnSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM1'")
        ' Both modifies land in one queue entry. The stored row keeps TILL01 with SendToEdit Y,
        ' while the M fetch shows the pending TILL03. Approval writes TILL03 and sets SendToEdit
        ' back to N.
        Assert.Contains("P001", FnSet("MC", "C01", "TILL02")(1))
        Assert.Contains("P001", FnSet("MC", "C01", "TILL03")(1))
        Assert.Equal("TILL01|Y|1", FnSql("SELECT AcctID || '|' || SendToEdit || '|' || (SELECT COUNT(*) FROM FRW_tUnAuth) FROM CSH_tCashierEntity"))
        Assert.Equal("TILL03", FnAcct(FnFetch("M", "C01")))
        Assert.Contains("P003", FnSet("A", "C01", "TILL03", "U02")(1))
        Assert.Equal("TILL03|N", FnSql("SELECT AcctID || '|' || SendToEdit FROM CSH_tCashierEntity"))
    End Sub

    <Fact>
    Public Sub ARejectedCreateIsGoneAndCannotBeApproved()
        FnSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM1'")
        FnSet("NC", "C03", "TILL03")
        ' Rejecting a waiting create removes the row, so a later approval answers P008.
        Assert.Contains("P004", FnSet("R", "C03", "TILL03", "U02")(1))
        Assert.Equal("0", FnSql("SELECT COUNT(*) FROM CSH_tCashierEntity"))
        Assert.Contains("P008", FnSet("A", "C03", "TILL03", "U02")(1))
    End Sub

    <Fact>
    Public Sub UnderAParentMenuTheParentEntryIsFiledOnceUnderTheRecordKey()
        FnSet("NC", "C01", "TILL01")
        FnSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM1'")
        Assert.Contains("P001", FnSetUnderParent("MC", "C01", "TILL02")(1))
        ' A C02 entry is filed under HM0 by hand before C02 is saved under that parent. The
        ' expected GROUP_CONCAT lists exactly two keys, so the save adds no second HM0 entry for
        ' C02.
        Call New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized().FnInsertUnAuth("", "HM0", "001|C02|INR", "001", "", "U01", "2026-12-15", "<HM0/>")
        Assert.Contains("P006", FnSetUnderParent("NC", "C02", "TILL03")(1))
        Assert.Equal("001|C01|INR 001,001|C02|INR 001", FnSql("SELECT GROUP_CONCAT(KeyVal || ' ' || BrID) FROM FRW_tUnAuth WHERE MnuID = 'HM0'"))
    End Sub

    <Fact>
    Public Sub ASaveTellsByItsStatusAndMessagesWhetherItWasKept()
        Dim arrRet() As String = FnSet("NC", "C01", "TILL01")
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("P020", arrRet(1))
        ' Draft key 99 is not in FRW_tDraft, so the save reports E001 with status 0. The MC of
        ' unknown cashier C09 likewise returns 0.
        arrRet = FnSet("GC", "C04", "TILL02", , "99")
        Assert.Equal("0", arrRet(0))
        Assert.Contains("E001", arrRet(1))
        Assert.Equal("0", FnSet("MC", "C09", "TILL01")(0))
        FnSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM1'")
        FnSet("NC", "C03", "TILL03")
        FnSet("A", "C03", "TILL03", "U02")
        ' C03 is already approved, so rejecting it fails; the final query shows both rows still
        ' approved.
        arrRet = FnSet("R", "C03", "TILL03", "U02")
        Assert.Equal("0", arrRet(0))
        Assert.Contains("E001", arrRet(1))
        Assert.Equal("C01 Y,C03 Y", FnSql("SELECT GROUP_CONCAT(CashierID || ' ' || Approve) FROM CSH_tCashierEntity"))
    End Sub

    <Fact>
    Public Sub AHistoryRowIsShownByItsId()
        FnSet("NC", "C01", "TILL01")
        FnSet("MC", "C01", "TILL02")
        ' The create and modify leave history behind; the lowest history PKID holds the first
        ' account, TILL01.
        Dim arrRet() As String = FnFetch("H", "C01", FnSql("SELECT MIN(PKID) FROM CSH_tCashierEntityHis"))
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("TILL01", FnAcct(arrRet))
    End Sub

    <Fact>
    Public Sub ATakenKeyATakenAccountAndAnInvalidAccountAreRefused()
        FnSet("NC", "C01", "TILL01")
        ' A cashier key already taken gives V601, on save and on an N fetch. An account held by
        ' another cashier gives V098, SB0001 gives V602, and an M fetch of an unknown cashier
        ' gives P019. Only C01 is stored.
        Dim arrRet() As String = FnSet("NC", "C01", "TILL02")
        Assert.Equal("0", arrRet(0))
        Assert.Contains("V601", arrRet(1))
        Assert.Contains("V601", FnFetch("N", "C01")(1))
        arrRet = FnSet("NC", "C05", "TILL01")
        Assert.Equal("0", arrRet(0))
        Assert.Contains("V098", arrRet(1))
        Assert.Contains("V602", FnSet("NC", "C05", "SB0001")(1))
        Assert.Contains("P019", FnFetch("M", "C09")(1))
        Assert.Equal("1", FnSql("SELECT COUNT(*) FROM CSH_tCashierEntity"))
    End Sub

    <Fact>
    Public Sub TheListOfTillAccountsAndAUIEventComeBack()
        ' The list call passes the purpose CSHTillAcct as an extra argument, and the UI-event call
        ' passes the control and event names.
        Dim strXml As String = FnRun("OM_CashierEntity", "FnRtnListItem", FnEnt("HM1", "N"), FnScr("", ""), "CSHTillAcct")(0)
        Assert.Contains("<AcctID>TILL03</AcctID>", strXml)
        Assert.Equal("-1", FnRun("OM_CashierEntity", "FnCallFrmUIEvent", FnEnt("HM1", "N"), FnScr("C01", "TILL01"), "TXTAcctID", "OnChange")(0))
    End Sub
End Class
