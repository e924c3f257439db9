Imports TTDataAccess.FRW.TTDataAccess

''' <summary>
''' Opens a vault through OM_Vaultopening where needed, then drives OM_VaultClose under menu VC1 and
''' checks the vault status, the history rows and the denomination totals, each test on a fresh
''' database.
''' </summary>
Public Class VaultCloseTests

    Public Sub New()
        FnFreshDb()
    End Sub

    Private Function FnVC(ByVal strMethod As String, ByVal strTag As String, ByVal ParamArray arrExtra() As String) As String()
        ' The close request sends IsParent true with branch and HDU_PK_ID blank; arrExtra goes to
        ' the host after the request file.
        Return FnRun("OM_VaultClose", strMethod, FnEnt("VC1", strTag),
            "<OM_VaultClose><TBLCONTROL><IsParent>true</IsParent></TBLCONTROL><CSH_tCashierDetls><BrID></BrID></CSH_tCashierDetls><TBLCONTROLDEF><HDU_PK_ID></HDU_PK_ID></TBLCONTROLDEF></OM_VaultClose>", arrExtra)
    End Function

    Private Function FnSql(ByVal strSql As String) As String
        Return New DAComCon().FuncExecuteScalar("", strSql)
    End Function

    ''' <summary>
    ''' Vault opening request for branch 001 on FnEnt's business date, with status and denomination
    ''' mode left blank.
    ''' </summary>
    Private Const strVO As String = "<OM_Vaultopening><CSH_tVaultDetls><BrId>001</BrId><BusnsDt>2026-12-15</BusnsDt><Status></Status></CSH_tVaultDetls><TBLCONTROL><CSHDenmDetl_GetDenMode></CSHDenmDetl_GetDenMode></TBLCONTROL><TBLCONTROLDEF><HDU_PK_ID></HDU_PK_ID></TBLCONTROLDEF></OM_Vaultopening>"

    Private Sub FnOpenVault()
        ' Opens the vault under menu VO1 with tag E; its reply is not checked.
        FnRun("OM_Vaultopening", "FnSetToDB", FnEnt("VO1", "E"), strVO)
    End Sub

    <Fact>
    Public Sub InitPageShowsTheVaultsDenominations()
        FnOpenVault()
        ' Group 7 under HM6 by cashier '000'. Below, it gets a denomination row keyed by its
        ' number beside the vault's own row.
        FnSql("INSERT INTO CSH_tInstLdgrHdr (BrID, BusnDt, InsGrpID, MnuID, CshrID) VALUES ('001', '2026-12-15', 7, 'HM6', '000')")
        FnSql("INSERT INTO FRW_tDenomDetl (DenType, ID, BrID, BusnsDt, CyID, DenAmt, RecdCnt, RecdAmt) VALUES ('VLT', 'VLT001', '001', '2026-12-15', 'INR', 500, 4, 2000), ('VLT', '7', '001', '2026-12-15', 'INR', 100, 3, 300)")
        Dim arrRet() As String = FnVC("FnInitPage", "N")
        Assert.Equal("-1", arrRet(0))
        Dim ds As DataSet = FnDetail(arrRet(1))
        Dim dr As DataRow = ds.Tables("TBLCONTROL").Rows(0)
        Assert.Equal("Y|V", CStr(dr("IsDenmReq")) & "|" & CStr(dr("CSHDenmDetl_GetDenMode")))
        Assert.Contains("<RecdCnt>4</RecdCnt>", CStr(dr("CSHDenmDetl_DenomXml")))
        Assert.Contains("<RecdCnt>3</RecdCnt>", CStr(dr("CSHDenmDetl_DenomXml")))
        ' Worked: 4 × 500 = 2000 from the vault row plus 3 × 100 = 300 from group 7's row gives
        ' 2300.
        Assert.Contains("Amount=""2300""", CStr(dr("CSHDenmDetl_DenomDet")))
        ' Branch and date come back filled, although the request sent the branch blank.
        Assert.Equal("001|2026-12-15", CStr(ds.Tables("CSH_tCashierDetls").Rows(0)("BrID")) & "|" & CStr(ds.Tables("CSH_tCashierDetls").Rows(0)("BusnsDt")))
    End Sub

    <Fact>
    Public Sub CloseClosesTheOpenVaultOnce()
        FnOpenVault()
        Dim arrRet() As String = FnVC("FnSetToDB", "E")
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("P017", arrRet(1))
        ' Closed (C) and last modified by U01, FnEnt's default user.
        Assert.Equal("C|U01", FnSql("SELECT Status || '|' || LstModBy FROM CSH_tVaultDetls"))
        ' Two status history rows after one opening and one close.
        Assert.Equal("2", FnSql("SELECT COUNT(*) FROM CSH_tVaultStatHis"))
        ' A second close is answered with P018 instead of P017.
        Assert.Contains("P018", FnVC("FnSetToDB", "E")(1))
    End Sub

    <Fact>
    Public Sub CloseIsRefusedWhileACashierIsOpen()
        FnOpenVault()
        ' An open cashier row for U02 blocks the close with V053, and the vault stays open.
        FnSql("INSERT INTO CSH_tCashierDetls (BrID, BusnsDt, CshrID, Status) VALUES ('001', '2026-12-15', 'U02', 'O')")
        Assert.Contains("V053", FnVC("FnSetToDB", "E")(1))
        Assert.Equal("O", FnSql("SELECT Status FROM CSH_tVaultDetls"))
    End Sub

    <Fact>
    Public Sub FetchGivesTheScreenForViewing()
        ' No vault is opened here, yet the fetch still succeeds in view mode.
        Dim arrRet() As String = FnVC("FnFetchFrmDB", "V")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("V", CStr(FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode")))
    End Sub

    <Fact>
    Public Sub VaultScreensShowEachCurrencysTotalInARowOfItsOwn()
        FnOpenVault()
        ' Issued-only rows: INR 6 × 500 = 3000 and USD 2 × 100 = 200, with nothing received.
        FnSql("INSERT INTO FRW_tDenomDetl (DenType, ID, BrID, BusnsDt, CyID, DenAmt, RecdCnt, RecdAmt, IssdCnt, IssdAmt) VALUES ('VLT', 'VLT001', '001', '2026-12-15', 'INR', 500, 0, 0, 6, 3000), ('VLT', 'VLT001', '001', '2026-12-15', 'USD', 100, 0, 0, 2, 200)")
        ' The same vault figures, read through closing init, opening init and the denomination
        ' view of VLT001.
        For Each arrRet() As String In {FnVC("FnInitPage", "N"),
                FnRun("OM_Vaultopening", "FnInitPage", FnEnt("VO1", "N"), strVO),
                FnRun("OM_CSHDenmView", "FnSetToDB", FnEnt("HM8", "E"), "<OM_CSHDenmView><TBLCONTROL><AcctID>VLT001</AcctID></TBLCONTROL><CSH_tCashierEntity><CashierID>U01</CashierID></CSH_tCashierEntity></OM_CSHDenmView>")}
            ' Received less issued is negative (-3000 and -200), and each currency gets a row of
            ' its own in that order.
            Assert.Matches("^<DenomDet>\s*<ITEMDET CyID=""INR"" Amount=""-3000"" DenAmt=""-3000""/>\s*<ITEMDET CyID=""USD"" Amount=""-200"" DenAmt=""-200""/>\s*</DenomDet>$",
                CStr(FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet")))
        Next
    End Sub

    <Fact>
    Public Sub UIEventSetsTheTaskFromIsParent()
        ' A Change event on IsParent, with IsParent sent as true, sets the task name to "TopLevel
        ' D".
        Dim arrRet() As String = FnVC("FnCallFrmUIEvent", "N", "IsParent", "Change")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal("TopLevel D", FnEntVal(arrRet(1), "evTASKNAME"))
    End Sub
End Class
