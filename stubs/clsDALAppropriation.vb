' Stand-in for the bank's appropriation module (WELNONO.DALAppropriation.clsDALAppropriation): the
' dues of an account by option (APP_tDues).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO.DALAppropriation
    Public Class clsDALAppropriation
        ''' <summary>The account's dues as &lt;Apprptn&gt;&lt;ApprRec …/&gt;&lt;/Apprptn&gt;; an empty Apprptn where it has none.</summary>
        Public Function FnGetODAmt(ByVal strUniqueID As String, ByVal strAcctID As String, ByVal strPrdID As String, ByVal strBrID As String, ByVal strOprID As String, ByVal strFrmDt As String, ByVal strToDt As String, ByVal strOprtnType As String) As String
            Dim dsApp As DataSet = New DAComCon().FuncExecuteDataSet(strUniqueID, "SELECT AcctID, PrdID, BrID, OptnTypeID, OverDueAmt, PendAmt, CurrDueAmt, CurrPendingAmt, PrevDueAmt, " &
                "PrevPendingAmt, 0 AS OptnAmt, GLHeadName, MainHead FROM APP_tDues WHERE AcctID = @p0 AND PrdID = @p1 AND BrID = @p2 ORDER BY OptnTypeID", strAcctID, strPrdID, strBrID)
            If dsApp.Tables(0).Rows.Count = 0 Then Return "<Apprptn></Apprptn>"
            dsApp.DataSetName = "Apprptn"
            dsApp.Tables(0).TableName = "ApprRec"
            Return New WELNONOFRW.FRW.TTDeveloper.StrManip().FnXMLInAttrFrmt(dsApp)
        End Function
    End Class
End Namespace
