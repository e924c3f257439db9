' Stand-in for the bank's common data module (WELNONO.DAL_WELNONO.clsWELNONO): the settlement
' charges of an account (SAM_tAcctChrg), with the time each has run until the business date
' (yyyy-MM-dd or dd-MM-yyyy).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO.DAL_WELNONO
    Partial Public Class clsWELNONO
        ''' <summary>Rows PrdChrgID, Amt, Yrs, Mnths, Days, CalcDays; "" where the account has no charge.</summary>
        Public Function Fn_SAM_sGetChrgs(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strSetlmntID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String
            Dim dsChrg As DataSet = New DAComCon().FuncExecuteDataSet(strUniqueID, "SELECT PrdChrgID, Amt, FrmDt FROM SAM_tAcctChrg WHERE BrID = @p0 AND PrdID = @p1 AND AcctID = @p2 AND SetlmntID = @p3",
                strBrID, strPrdID, strAcctID, strSetlmntID)
            If dsChrg.Tables(0).Rows.Count = 0 Then Return ""
            Dim dtTo As Date = Date.ParseExact(strBusnDt, {"yyyy-MM-dd", "dd-MM-yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
            For Each strCol As String In {"Yrs", "Mnths", "Days", "CalcDays"}
                dsChrg.Tables(0).Columns.Add(strCol, GetType(String))
            Next
            For Each drChrg As DataRow In dsChrg.Tables(0).Rows
                Dim dtFrm As Date = Date.Parse(CStr(drChrg("FrmDt")), Globalization.CultureInfo.InvariantCulture)
                Dim intMnths As Integer = (dtTo.Year - dtFrm.Year) * 12 + dtTo.Month - dtFrm.Month - If(dtTo.Day < dtFrm.Day, 1, 0)
                drChrg("Yrs") = CStr(intMnths \ 12)
                drChrg("Mnths") = CStr(intMnths Mod 12)
                drChrg("Days") = CStr((dtTo - dtFrm.AddMonths(intMnths)).Days)
                drChrg("CalcDays") = CStr((dtTo - dtFrm).Days)
            Next
            Return dsChrg.GetXml()
        End Function
    End Class
End Namespace
