Public Class InstLdgrFetchTests
    Public Sub New()
        FnIlSetup()
    End Sub

    Private Function FnCol(ByVal arrRet() As String, ByVal strTable As String, ByVal strCol As String) As String
        Return CStr(FnDetail(arrRet(1)).Tables(strTable).Rows(0)(strCol))
    End Function

    <Fact>
    Public Sub FinalGroupIsViewedAndModifiedAsSaved()
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "NC", "U01", "SB0001:11:5000,LN0001:12:900:LN01", "TBLCONTROL.CSHDenmDetl_DenomXml=" & strDen)
        For Each strCls As String In {"OM_CSHInstLdgr", "OM_CSHInstLdgr_can"}
            For Each strTag As String In {"V", "M"}
                Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM4", strTag, "U01", "")
                Assert.Equal("-1", arrRet(0))
                Assert.Equal({"2", "2", "A"}, {FnCol(arrRet, "TBLCONTROL", "HdrCnt"), FnCol(arrRet, "TBLCONTROL", "OprtnDet_GridRecCnt"), FnEntVal(arrRet(1), "EVRECSTATUS")})
                Dim dsGrd As DataSet = New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(FnCol(arrRet, "TBLCONTROL", "OprtnDet_GrdXml"))
                Assert.Equal("SB0001 5000 LN0001 900", String.Join(" ", dsGrd.Tables(0).Rows.Cast(Of DataRow).Select(Function(dr) CStr(dr("AcctID")) & " " & CStr(dr("Amount")))))
                Assert.Contains("OptnAmt=""900"" GLHeadName=""Principal""", FnCol(arrRet, "TBLCONTROL", "ActualApp"))
                Assert.Contains("<RecdCnt>6</RecdCnt>", FnCol(arrRet, "TBLCONTROL", "CSHDenmDetl_DenomXml"))
            Next
        Next
        Assert.Equal("P019", FnIlMsgs(FnIlRun("OM_CSHInstLdgr", "FnFetchFrmDB", "HM4", "V", "U01", "", "CSH_tInstLdgrHdr.InsGrpID=9")))
        Assert.Equal("V038", FnIlMsgs(FnIlRun("OM_CSHInstLdgr_can", "FnFetchFrmDB", "HM4", "M", "U01", "", "CSH_tInstLdgrHdr.InsGrpID=9")))
    End Sub

    <Fact>
    Public Sub CashOpeningIsViewedWithItsSummaryPerCurrency()
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM6", "NC", "U01", "VLT001:31:1000:VLT01,VLT001:31:2000:VLT01", "CSH_tInstLdgrHdr.AcctID=VLT001", "TBLCONTROL.CSHDenmDetl_DenomXml=" & strDen)
        For Each strCls As String In {"OM_CSHInstLdgr", "OM_CSHInstLdgr_can"}
            Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM6", "V", "U01", "")
            Assert.Equal("-1", arrRet(0))
            Assert.Contains("CyID=""INR"" Amount=""3000""", FnCol(arrRet, "TBLCONTROL", "CSHDenmDetl_DenomDet"))
        Next
    End Sub

    <Fact>
    Public Sub CheckerOpensTheWaitingGroupAndHistoryAndDraftOpen()
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "NC", "U01", "SB0001:11:100")
        Dim arrRet() As String = FnIlRun("OM_CSHInstLdgr_can", "FnFetchFrmDB", "HM4", "U", "U02", "", "TBLCONTROLDEF.HDU_PK_ID=1", "CSH_tInstLdgrHdr.CshrID=", "CSH_tInstLdgrHdr.InsGrpID=")
        Assert.Equal("-1", arrRet(0))
        Assert.Equal({"1", "SB0001", "U01", "CUS01", "U"}, {FnCol(arrRet, "CSH_tInstLdgrHdr", "InsGrpID"), FnCol(arrRet, "CSH_tInstLdgrHdr", "AcctID"), FnCol(arrRet, "CSH_tInstLdgrHdr", "CshrID"),
            FnCol(arrRet, "TBLCONTROL", "CusID"), FnEntVal(arrRet(1), "EVRECSTATUS")})
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "A", "U02", "SB0001:11:100", "CSH_tInstLdgrHdr.CshrID=U01")
        arrRet = FnIlRun("OM_CSHInstLdgr", "FnFetchFrmDB", "HM4", "H", "U02", "")
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("TxnAmount=""100""", FnCol(arrRet, "TBLCONTROL", "BOXML"))
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "NF", "U01", "SB0002:11:400")
        arrRet = FnIlRun("OM_CSHInstLdgr_can", "FnFetchFrmDB", "HM4", "G", "U01", "", "TBLCONTROLDEF.HDU_PK_ID=1", "CSH_tInstLdgrHdr.CshrID=")
        Assert.Equal({"-1", "U01", "1"}, {arrRet(0), FnCol(arrRet, "CSH_tInstLdgrHdr", "CshrID"), FnCol(arrRet, "TBLCONTROL", "OprtnDet_GridRecCnt")})
    End Sub

    <Fact>
    Public Sub CashierTakesUpAWaitingGroupByItsNumber()
        FnIlSql("INSERT INTO CSH_tCashierDetls VALUES ('001', '2026-12-15', 'U01', 'INR', 'TILL01', 0, 'O', 'U01', '2026-12-15')")
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "NC", "U01", "SB0001:11:10")
        FnIlSql("UPDATE FRW_tApprvMnu SET ChkrReq = 'Y' WHERE MnuID = 'HM4'")
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "NC", "U03", "SB0001:11:300")
        For Each strCls As String In {"OM_CSHInstLdgr", "OM_CSHInstLdgr_can"}
            Dim arrRet() As String = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "N", "U01", "", "TBLCONTROL.ChkForIDH=Y", "CSH_tInstLdgrHdr.InsGrpID=2")
            Assert.Equal({"-1", "U01", "SB0001", "N"}, {arrRet(0), FnCol(arrRet, "CSH_tInstLdgrHdr", "CshrID"), FnCol(arrRet, "CSH_tInstLdgrHdr", "AcctID"), FnEntVal(arrRet(1), "evOprtnTag")})
            arrRet = FnIlRun(strCls, "FnFetchFrmDB", "HM4", "N", "U01", "", "TBLCONTROL.ChkForIDH=Y", "CSH_tInstLdgrHdr.InsGrpID=1")
            Assert.Equal({"0", "ILP005"}, {arrRet(0), FnIlMsgs(arrRet)})
        Next
    End Sub

    <Fact>
    Public Sub ListsAndTheCashierOfAGroup()
        FnIlRun("OM_CSHInstLdgr", "FnSetToDB", "HM4", "NC", "U03", "SB0001:11:10")
        Dim strFile As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(strFile, "<SCREEN><ENTITYVARS>" & FnEnt("HM4", "N") & "</ENTITYVARS><DETAIL></DETAIL><ERRMSG></ERRMSG></SCREEN>")
        Dim strOpr As String = WELNONOExample.Host.FnRun({"OM_CSHInstLdgr", "FnRtnListItem", strFile, "BSOPR"})(0)
        Assert.Equal("11 12 13", String.Join(" ", New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLToDS(strOpr).Tables(0).Rows.Cast(Of DataRow).Select(Function(dr) CStr(dr("OprID")))))
        Assert.Contains("<CashierID>U03</CashierID>", WELNONOExample.Host.FnRun({"OM_CSHInstLdgr_can", "FnRtnListItem", strFile, "CSHID"})(0))
        Dim arrRet() As String = WELNONOExample.Host.FnRun({"OM_CSHInstLdgr", "Fn_CSH_sCSelCSHRID", strFile, "2026-12-15", "1", "001", "11"})
        Assert.Equal("-1", arrRet(0))
        Assert.Contains("<CshrID>U03</CshrID>", arrRet(1))
        Assert.Equal("0", WELNONOExample.Host.FnRun({"OM_CSHInstLdgr_can", "Fn_CSH_sCSelCSHRID", strFile, "2026-12-15", "7", "001", ""})(0))
    End Sub
End Class
