' Stand-in for the bank's charge calculation module (clsDmdChrgCalc): a product's charge
' (SAM_tPrdChrg) on an amount, a yearly percentage for the days run, or a flat amount.
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO
    Public Class clsDmdChrgCalc
        ''' <summary>One row: ChrgAmt and the OptnTypeID the charge is due under.</summary>
        Public Function FnChrgRoutine(ByVal strUniqueID As String, ByVal strPrdID As String, ByVal strPrdChrgID As String, ByVal strAmt As String, ByVal strYrs As String, ByVal strMnths As String, ByVal strDays As String, ByVal strCalcDays As String) As DataSet
            Return New DAComCon().FuncExecuteDataSet(strUniqueID, "SELECT ROUND(CASE CalcType WHEN 'F' THEN Rate ELSE @p2 * Rate / 100 * @p3 / 365 END, 2) AS ChrgAmt, OptnTypeID " &
                "FROM SAM_tPrdChrg WHERE PrdID = @p0 AND PrdChrgID = @p1", strPrdID, strPrdChrgID, CDbl(strAmt), CDbl(strCalcDays))
        End Function
    End Class
End Namespace
