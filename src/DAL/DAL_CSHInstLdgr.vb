Namespace Global.WELNONO.CASHIERS.DAL
    Partial Public Class DAL_CSHInstLdgr
        Inherits DAL_CSHDenom

        Public Function FnDEP_sGetPenalAmt(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function FnGetDescFld(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sChkCshAcctCls(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strCshrID As String, ByVal strBrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sChkCshAcctForBO(ByVal strUniqueID As String, ByVal strCshrID As String, ByVal strBrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sChkCshAcctOpng(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strCshrID As String, ByVal strBrID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelCshAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strCyID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelEntryAllowed(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strMnuID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelImageCusID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelVaultStatus(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sValdnOnCSHOpen(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strCshrID As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_tSelVaultACID(ByVal strUniqueID As String, ByVal strAcType As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_DEP_sChkRDOprtn(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sGetCshExBOID(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sGetSetlmnt(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strOprID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sSelOperation(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sSelOprtnPrdID(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strMnuID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sSelOprtnType(ByVal strUniqueID As String, ByVal strOprID As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sValdAcctStat(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strMnuID As String, ByVal strOprBrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Func_sSelOprsOptions(ByVal strUniqueID As String, ByVal strOprID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
