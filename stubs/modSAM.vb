' Stand-in for the security and account module's (SAM) shared functions that the instrument-ledger
' OMs call unqualified: where a product's excess interest is reversed (SAM_tXsIntRev).
Imports TTDataAccess.FRW.TTDataAccess

Namespace WELNONO
    Public Module modSAM
        ''' <summary>{"-1", XML of the reversal's posting fields} where the product and option have one, else {"0", ""}.</summary>
        Public Function Fn_SAM_sGetXsIntRev(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strOptnTypeID As String, ByVal strPrdID As String) As String()
            Dim dsRev As DataSet = New DAComCon().FuncExecuteDataSet(strUniqueID, "SELECT AOprtnID, TxnProduct, TxnACNo, SetlmntID, HeadName, GLHeadGrp, VchType, GLType, GLHead, AutoCr, IDHID " &
                "FROM SAM_tXsIntRev WHERE PrdID = @p0 AND OptnTypeID = @p1", strPrdID, strOptnTypeID)
            If dsRev.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
            Return New String() {"-1", dsRev.GetXml(), ""}
        End Function
    End Module
End Namespace
