Imports System.IO
Imports System.Text.RegularExpressions
Imports TTDataAccess.FRW.TTDataAccess

''' <summary>
''' Shared data and request helpers for both instrument ledger test classes: the two class names, a
''' charge setup, one denomination table, and functions that build, send and inspect requests.
''' </summary>
Friend Module InstLdgrPostData
    ''' <summary>
    ''' Every Theory and every loop runs through both names, so each behaviour is checked on both
    ''' classes.
    ''' </summary>
    Friend Const strT As String = "OM_CSHInstLdgr", strC As String = "OM_CSHInstLdgr_can"
    ''' <summary>A flat service charge of 15 on RD0001, due under its instalment (option type 1).</summary>
    Friend Const strRDChrg As String = "INSERT INTO SAM_tAcctChrg VALUES ('001', 'RD01', 'RD0001', 'TCSH', 'SVC', 1000, '2026-12-01'); INSERT INTO SAM_tPrdChrg VALUES ('RD01', 'SVC', 'Service', 'F', 15, '1')"
    ''' <summary>
    ''' One INR row of 500 notes, 6 received and 6 issued (3000 each way). It travels as text inside
    ''' TBLCONTROL's CSHDenmDetl_DenomXml, and the fetch tests look for its RecdCnt of 6.
    ''' </summary>
    Friend Const strDen As String = "<NewDataSet><Table><CyID>INR</CyID><DenAmt>500</DenAmt><RecdCnt>6</RecdCnt><RecdAmt>3000</RecdAmt><IssdCnt>6</IssdCnt><IssdAmt>3000</IssdAmt></Table></NewDataSet>"

    ''' <summary>H., C., D. name the header, TBLCONTROL, TBLCONTROLDEF; strBO "acct:opr:amount[:prd[:br[:option]]],…" gives BOXML, arrSet "Table.Col=value" the other fields.</summary>
    Friend Function FnIlRun(ByVal strCls As String, ByVal strMethod As String, ByVal strMnu As String, ByVal strTag As String, ByVal strUsr As String, ByVal strBO As String, ByVal ParamArray arrSet() As String) As String()
        ' Defaults for every request. Business date and branch match FnEnt, the group is 1 and the
        ' user is the cashier. CVType is "HM4,HS4" only for menu HM4 (not HM4_ABB), and IsDenmReq
        ' is Y only for HM6 and HM7.
        Dim colVal As New Dictionary(Of String, String) From {{"H.BusnDt", "2026-12-15"}, {"H.BrID", "001"}, {"H.CyID", "INR"},
            {"H.CVType", If(strMnu = "HM4", "HM4,HS4", "")}, {"H.CshrID", strUsr}, {"H.InsGrpID", "1"}, {"C.OprBrID", "001"},
            {"C.ChkForIDH", "N"}, {"C.IsDenmReq", If(strMnu = "HM6" Or strMnu = "HM7", "Y", "N")}}
        ' Captured by the lambda below and raised once per item as String.Concat walks them, so
        ' items get InsGrpSlNo 1, 2, … in the order written.
        Dim intSl As Integer = 0
        ' An empty strBO leaves C.BOXML unset, so a test can supply its own BOXML through arrSet
        ' instead.
        If strBO <> "" Then colVal("C.BOXML") = "<NewDataSet>" & String.Concat(strBO.Split(","c).Select(Function(s)
                Dim p() As String = s.Split(":"c)
                intSl += 1
                ' Worked: "LN0001:12:900:LN01" as the second item gives AcctID LN0001, OprID 12,
                ' TxnAmount and Principal 900, PrdID LN01, BrID 001, Option TCSH, InsGrpSlNo 2,
                ' and the user as CshrID.
                Return vbLf & vbTab & String.Format("<ITEMDET OprID=""{1}"" AcctID=""{0}"" BrID=""{4}"" PrdID=""{3}"" CyID=""INR"" TxnAmount=""{2}"" Principal=""{2}"" Option=""{7}"" InsGrpSlNo=""{5}"" CshrID=""{6}"" OprtnName=""op""/>",
                    p(0), p(1), p(2), If(p.Length > 3, p(3), "SB01"), If(p.Length > 4, p(4), "001"), intSl, strUsr, If(p.Length > 5, p(5), "TCSH"))
            End Function)) & vbLf & "</NewDataSet>"
        ' Overrides run after the defaults and after BOXML, so they win. Each is split at its
        ' first "=", so values such as XML with attributes keep their own "=" signs, and
        ' "H.CshrID=" sets an empty value.
        For Each strSet As String In arrSet
            colVal(strSet.Substring(0, strSet.IndexOf("="c))) = strSet.Substring(strSet.IndexOf("="c) + 1)
        Next
        ' The schema comes from the Screens folder beside the test binaries, one file per class
        ' name.
        Dim strXsd As String = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Screens", strCls & ".xsd"))
        Dim strDet As String = ""
        ' The lazy match in Singleline mode stops each table at its own closing sequence tag, so
        ' one table's columns never run into the next.
        For Each m As Match In Regex.Matches(strXsd, "<xs:element name=""(\w+)"">\s*<xs:complexType>\s*<xs:sequence>(.*?)</xs:sequence>", RegexOptions.Singleline)
            ' TBLCONTROLDEF must be replaced before TBLCONTROL, or it would become "CDEF" and no
            ' D. key would match; any other table is looked up under its full name. Values are
            ' escaped, so XML such as strDen goes through as column text.
            strDet &= "<" & m.Groups(1).Value & ">" & String.Concat(Regex.Matches(m.Groups(2).Value, "name=""(\w+)""").Select(Function(c) "<" & c.Groups(1).Value & ">" &
                Security.SecurityElement.Escape(If(colVal.GetValueOrDefault(m.Groups(1).Value.Replace("CSH_tInstLdgrHdr", "H").Replace("TBLCONTROLDEF", "D").Replace("TBLCONTROL", "C") & "." & c.Groups(1).Value), "")) & "</" & c.Groups(1).Value & ">")) & "</" & m.Groups(1).Value & ">"
        Next
        ' The columns come out in schema order, inside a root named after the class.
        Return FnRun(strCls, strMethod, FnEnt(strMnu, strTag, strUsr), "<" & strCls & ">" & strDet & "</" & strCls & ">")
    End Function

    ''' <summary>
    ''' FnIlRun fixed to FnSetToDB. The tests pass tags such as NC, MC, A, R, NF, GF, GC and ZC.
    ''' </summary>
    Friend Function FnIlSet(ByVal strCls As String, ByVal strMnu As String, ByVal strTag As String, ByVal strUsr As String, ByVal strBO As String, ByVal ParamArray arrSet() As String) As String()
        Return FnIlRun(strCls, "FnSetToDB", strMnu, strTag, strUsr, strBO, arrSet)
    End Function

    ''' <summary>
    ''' Runs any SQL under the empty connection key on a new DAComCon and returns the scalar as
    ''' text; it serves both for updates and for single-value queries.
    ''' </summary>
    Friend Function FnIlSql(ByVal strSql As String) As String
        Return New DAComCon().FuncExecuteScalar("", strSql)
    End Function

    ''' <summary>
    ''' The reply's message IDs in order, comma-joined, such as "P020,P023"; empty when the reply
    ''' has none.
    ''' </summary>
    Friend Function FnIlMsgs(ByVal arrRet() As String) As String
        Return String.Join(",", Regex.Matches(arrRet(1), "<MSG ID=""(\w*)""").Select(Function(m) m.Groups(1).Value))
    End Function

    Friend Sub FnIlSetup()
        FnFreshDb()
        ' U02 gets no row here, which the refusal tests rely on.
        FnIlSql("INSERT INTO CSH_tCashierEntity (BrID, CashierID, CyID, PrdID, AcctID, Approve) VALUES ('001','U01','INR','CSH01','TILL01','Y'), ('001','U03','INR','CSH01','TILL03','Y')")
    End Sub

    Friend Function FnIlBal(ByVal strAcct As String) As Double
        ' The account ID goes into the SQL as written, so only plain IDs such as SB0001 fit.
        Return CDbl(FnIlSql("SELECT Balance FROM SAM_tAcct WHERE AcctID = '" & strAcct & "'"))
    End Function
End Module

''' <summary>
''' Saves, approves, rejects, modifies, deletes and confirms instrument groups through both classes,
''' then checks message IDs, account balances and table rows directly.
''' </summary>
Public Class InstLdgrPostTests
    Public Sub New()
        FnIlSetup()
    End Sub

    <Fact>
    Public Sub DepositAndWithdrawalAreFinalWhereTheMenuNeedsNoChecker()
        ' HM4 needs no checker by default, so this 5000 deposit (operation 11) is final at once.
        Dim arrRet() As String = FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:5000")
        Assert.Equal("P020,P023", FnIlMsgs(arrRet))
        arrRet = FnIlSet(strC, "HM5", "NC", "U01", "SB0002:14:1200")
        Assert.Contains("Instrument group 2 saved.", arrRet(1))
        ' Worked: SB0001 gains 5000 to reach 15000, SB0002 loses 1200 to reach 1800, and the till
        ' takes 5000 in and pays 1200 out, leaving 3800. Each final group leaves one history row.
        Assert.Equal({15000.0, 1800.0, 3800.0}, {FnIlBal("SB0001"), FnIlBal("SB0002"), FnIlBal("TILL01")})
        Assert.Equal("2", FnIlSql("SELECT COUNT(*) FROM CSH_tInstLdgrHis"))
        ' The ABB menu at branch 002, with item and header both on 002; the reply adds P042 after
        ' the usual two.
        arrRet = FnIlSet(strT, "HM4_ABB", "NC", "U01", "SB2001:21:700:SB01:002", "H.BrID=002")
        Assert.Equal("P020,P023,P042", FnIlMsgs(arrRet))
        Assert.Equal(8700.0, FnIlBal("SB2001"))
    End Sub

    <Fact>
    Public Sub RulesAndValidationRefuseAndNothingMoves()
        ' A 9999 withdrawal from SB0002, which the final assertion shows holding 3000.
        Assert.Equal("ILP004", FnIlMsgs(FnIlSet(strT, "HM5", "NC", "U01", "SB0002:14:9999")))
        Assert.Contains("Account SB0003 is closed.", FnIlSet(strC, "HM5", "NC", "U01", "SB0003:14:10")(1))
        Assert.Equal("V002", FnIlMsgs(FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:-5")))
        ' U02 has no cashier row from FnIlSetup.
        Assert.Equal("V097", FnIlMsgs(FnIlSet(strT, "HM4", "NC", "U02", "SB0001:11:5")))
        ' No refused request moved a balance or wrote a header row.
        Assert.Equal({3000.0, 0.0, 0.0}, {FnIlBal("SB0002"), FnIlBal("TILL01"), CDbl(FnIlSql("SELECT COUNT(*) FROM CSH_tInstLdgrHdr"))})
    End Sub

    <Fact>
    Public Sub CashOpeningAndClosingMoveTheTillAndTheVault()
        ' Cash opening under HM6: two operation-31 items totalling 3000 leave vault VLT001. The
        ' header names the vault, and the denominations go with them.
        Dim arrRet() As String = FnIlSet(strT, "HM6", "NC", "U01", "VLT001:31:1000:VLT01,VLT001:31:2000:VLT01", "H.AcctID=VLT001", "C.CSHDenmDetl_DenomXml=" & strDen)
        Assert.Equal("-1", arrRet(0))
        ' The vault reads 500000 again once closing returns the 3000, so opening took exactly what
        ' the till gained.
        Assert.Equal({3000.0, 497000.0}, {FnIlBal("TILL01"), FnIlBal("VLT001")})
        ' The cashier row is open (O). The cash denomination row shows 6 received and 6 issued,
        ' and the vault row 0 received and 6 issued.
        Assert.Equal("O|CSH6/6|VLT0/6", FnIlSql("SELECT (SELECT Status FROM CSH_tCashierDetls) || '|' || GROUP_CONCAT(DenType || RecdCnt || '/' || IssdCnt, '|') FROM FRW_tDenomDetl"))
        For Each strCls As String In {strT, strC}
            ' Both classes show the saved opening as 3000 INR.
            Assert.Contains("CyID=""INR"" Amount=""3000"" DenAmt=""3000""", FnDetail(FnIlRun(strCls, "FnFetchFrmDB", "HM6", "V", "U01", "")(1)).Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet").ToString())
        Next
        ' Cash closing under HM7 returns the 3000 with operation 32. The header product CSH01 is
        ' the cashier's product from FnIlSetup, and TotalXML carries the total.
        arrRet = FnIlSet(strC, "HM7", "NC", "U01", "VLT001:32:3000:VLT01", "H.AcctID=VLT001", "H.PrdID=CSH01",
            "C.TotalXML=<ITEMDET TxnAmount=""3000""/>", "C.CSHDenmDetl_DenomXml=" & strDen)
        Assert.Equal("P020,P023", FnIlMsgs(arrRet))
        Assert.Equal({0.0, 500000.0}, {FnIlBal("TILL01"), FnIlBal("VLT001")})
        ' Afterwards the cashier row reads C, and the vault rows hold 6 received notes.
        Assert.Equal("C|6", FnIlSql("SELECT (SELECT Status FROM CSH_tCashierDetls) || '|' || SUM(RecdCnt) FROM FRW_tDenomDetl WHERE DenType = 'VLT'"))
    End Sub

    <Fact>
    Public Sub CheckerApprovesOneWaitingGroupAndRejectsAnother()
        ' From here HM4 saves wait for a checker instead of posting.
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        ' Each class saves one waiting group (groups 1 and 2) with P006, and SB0001 stays at
        ' 10000.
        Assert.Equal("P006,P023", FnIlMsgs(FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:100")))
        Assert.Equal("P006,P023", FnIlMsgs(FnIlSet(strC, "HM4", "NC", "U01", "SB0001:11:200")))
        Assert.Equal(10000.0, FnIlBal("SB0001"))
        ' U02 approves group 1, naming U01 as its cashier, and the 100 posts to both SB0001 and
        ' the till.
        Dim arrRet() As String = FnIlSet(strT, "HM4", "A", "U02", "SB0001:11:100", "H.CshrID=U01")
        Assert.Equal({"-1", "P003"}, {arrRet(0), FnIlMsgs(arrRet)})
        Assert.Equal({10100.0, 100.0}, {FnIlBal("SB0001"), FnIlBal("TILL01")})
        ' Group 1 is no longer waiting, so a second approval gets P014.
        Assert.Equal("P014", FnIlMsgs(FnIlSet(strC, "HM4", "A", "U02", "SB0001:11:100", "H.CshrID=U01")))
        ' strC rejects group 2 with P004. A second reject by strT then gets Err006, and approving
        ' the rejected group gets P008; SB0001 stays at 10100.
        Assert.Equal("P004", FnIlMsgs(FnIlSet(strC, "HM4", "R", "U02", "SB0001:11:200", "H.InsGrpID=2")))
        Assert.Equal("Err006", FnIlMsgs(FnIlSet(strT, "HM4", "R", "U02", "SB0001:11:200", "H.InsGrpID=2")))
        Assert.Equal("P008", FnIlMsgs(FnIlSet(strT, "HM4", "A", "U02", "SB0001:11:200", "H.InsGrpID=2")))
        Assert.Equal(10100.0, FnIlBal("SB0001"))
    End Sub

    <Fact>
    Public Sub WaitingGroupIsModifiedThenDeletedButAFinalOneIsNot()
        ' Group 1 (10) is final because the checker is still off. Group 2 (300, with
        ' denominations) waits.
        FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:10")
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        FnIlSet(strT, "HM4", "NC", "U01", "SB0001:11:300", "C.CSHDenmDetl_DenomXml=" & strDen)
        ' Modifying waiting group 2 replaces its single item with two, 350 + 50, so its header
        ' rows sum to 400 across 2 rows.
        Dim arrRet() As String = FnIlSet(strC, "HM4", "MC", "U01", "SB0001:11:350,SB0002:11:50", "H.InsGrpID=2")
        Assert.Equal("P001", FnIlMsgs(arrRet))
        Assert.Equal("400.0|2", FnIlSql("SELECT SUM(TxnAmount) || '|' || COUNT(*) FROM CSH_tInstLdgrHdr WHERE InsGrpID = 2"))
        ' Deleting waiting group 2 removes its header rows and denomination rows and marks its
        ' unauthorised-transaction row D.
        Assert.Equal("P002", FnIlMsgs(FnIlRun(strT, "FnDeleteFrmDB", "HM4", "D", "U01", "", "H.InsGrpID=2")))
        Assert.Equal("0|0|D", FnIlSql("SELECT (SELECT COUNT(*) FROM CSH_tInstLdgrHdr WHERE InsGrpID = 2) || '|' || (SELECT COUNT(*) FROM FRW_tDenomDetl) || '|' || (SELECT Status FROM FRW_tUnAuthTxn)"))
        ' Final group 1 cannot be deleted: return 0 with ILP001. Deleting group 2 a second time
        ' gets ILP002.
        arrRet = FnIlRun(strC, "FnDeleteFrmDB", "HM4", "D", "U01", "", "H.InsGrpID=1")
        Assert.Equal({"0", "ILP001"}, {arrRet(0), FnIlMsgs(arrRet)})
        Assert.Equal("ILP002", FnIlMsgs(FnIlRun(strT, "FnDeleteFrmDB", "HM4", "D", "U01", "", "H.InsGrpID=2")))
    End Sub

    <Theory, InlineData(strT), InlineData(strC)>
    Public Sub SaveAndModifyStopAtTheFirstOperationThatFails(ByVal strCls As String)
        ' The first item's -5 fails with V002, and the valid second item is not saved either: no
        ' header row at all.
        Dim arrRet() As String = FnIlSet(strCls, "HM4", "NC", "U01", "SB0001:11:-5,SB0002:11:100")
        Assert.Equal({"0", "V002", "0"}, {arrRet(0), FnIlMsgs(arrRet), FnIlSql("SELECT COUNT(*) FROM CSH_tInstLdgrHdr")})
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        FnIlSet(strCls, "HM4", "NC", "U01", "SB0001:11:300")
        ' Modifying the waiting group stops at its failing first item too.
        arrRet = FnIlSet(strCls, "HM4", "MC", "U01", "SB0001:11:-5,SB0002:11:50")
        Assert.Equal({"0", "V002"}, {arrRet(0), FnIlMsgs(arrRet)})
        ' A BOXML supplied directly in USD is refused with V097.
        arrRet = FnIlSet(strCls, "HM4", "MC", "U01", "", "C.BOXML=<NewDataSet><ITEMDET OprID=""11"" AcctID=""SB0001"" BrID=""001"" PrdID=""SB01"" CyID=""USD"" TxnAmount=""50""/></NewDataSet>")
        Assert.Equal({"0", "V097"}, {arrRet(0), FnIlMsgs(arrRet)})
        ' The waiting group keeps its one 300 item, and SB0002 never moved.
        Assert.Equal({"SB0001 300.0", 3000.0}, {FnIlSql("SELECT GROUP_CONCAT(AcctID || ' ' || TxnAmount) FROM CSH_tInstLdgrHdr"), FnIlBal("SB0002")})
    End Sub

    <Theory, InlineData(strT), InlineData(strC)>
    Public Sub SavedGroupsShowTheCashOfEveryOperationAndTheABBGrid(ByVal strCls As String)
        ' Three items: the first and last with Option TTRF, and the middle 700 with the default
        ' TCSH.
        FnIlSet(strCls, "HM4", "NC", "U01", "SB0001:11:100:SB01:001:TTRF,SB0001:11:700,RD0001:13:40:RD01:001:TTRF")
        Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "V", "U01", "")
        ' Only the 700 TCSH item reaches the cash summary.
        Assert.Equal("<DenomDet>" & vbLf & vbTab & "<ITEMDET CyID=""INR"" Amount=""700"" DenAmt=""700"" TxnType=""TCSH""/>" & vbLf & "</DenomDet>",
            FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet").ToString())
        ' A one-item BOXML template. Two filled copies, joined by "|", make up this draft's BOXML.
        Dim strItem As String = "<NewDataSet><ITEMDET OprID=""{0}"" AcctID=""{1}"" BrID=""001"" PrdID=""SB01"" CyID=""INR"" TxnAmount=""{2}"" Option=""TCSH"" InsGrpSlNo=""{3}"" OprtnName=""op""/></NewDataSet>|"
        FnIlSet(strCls, "HM4", "NF", "U01", "", "C.BOXML=" & String.Format(strItem, 11, "SB0002", 400, 1) & String.Format(strItem, 13, "RD0001", 40, 2))
        arrRet = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "G", "U01", "", "D.HDU_PK_ID=1", "H.CshrID=")
        ' Fetching the draft by HDU_PK_ID 1 with no cashier shows both TCSH items: 400 + 40 = 440.
        Assert.Contains("Amount=""440""", FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet").ToString())
        FnIlSet(strCls, "HM5_ABB", "NC", "U01", "SB2001:24:700:SB01:002", "H.BrID=002")
        arrRet = FnIlRun(strCls, "FnFetchFrmDB", "HM5_ABB", "M", "U01", "", "H.BrID=002", "H.InsGrpID=2")
        ' The modify fetch for group 2 at branch 002 finds the single ABB item.
        Assert.Equal({"-1", "1"}, {arrRet(0), FnDetail(arrRet(1)).Tables("TBLCONTROL").Rows(0)("OprtnDet_GridRecCnt").ToString()})
    End Sub

    <Fact>
    Public Sub DraftIsSavedThenConfirmed()
        ' NF saves a draft (P005), GF updates draft 1 (P005 again), and draft 9 does not exist
        ' (P026).
        Assert.Equal("P005", FnIlMsgs(FnIlSet(strT, "HM4", "NF", "U01", "SB0002:11:400")))
        Assert.Equal("P005", FnIlMsgs(FnIlSet(strC, "HM4", "GF", "U01", "SB0002:11:450", "D.HDU_PK_ID=1")))
        Assert.Equal("P026", FnIlMsgs(FnIlSet(strT, "HM4", "GF", "U01", "SB0002:11:450", "D.HDU_PK_ID=9")))
        ' GC confirms draft 1 with 450: the drafts table empties and SB0002 goes from 3000 to
        ' 3450.
        Assert.Equal("P020,P023", FnIlMsgs(FnIlSet(strT, "HM4", "GC", "U01", "SB0002:11:450", "D.HDU_PK_ID=1")))
        Assert.Equal({"0", 3450.0}, {FnIlSql("SELECT COUNT(*) FROM FRW_tDraft"), FnIlBal("SB0002")})
        ' Draft 1 is gone, so confirming it again gets P027.
        Assert.Equal("P027", FnIlMsgs(FnIlSet(strC, "HM4", "GC", "U01", "SB0002:11:450", "D.HDU_PK_ID=1")))
        ' ZC with denominations and no items answers P020, leaves the balance alone and stores one
        ' denomination row.
        Assert.Equal("P020", FnIlMsgs(FnIlSet(strC, "HM4", "ZC", "U01", "", "C.CSHDenmDetl_DenomXml=" & strDen)))
        Assert.Equal({3450.0, 1.0}, {FnIlBal("SB0002"), CDbl(FnIlSql("SELECT COUNT(*) FROM FRW_tDenomDetl"))})
    End Sub
End Class
