Namespace Global.WELNONO.CASHIERS.DAL
    Partial Public Class DAL_CSHInstLdgr

        Public Function FnUpdateUnauthTxn(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sCSelCSHRID(ByVal strUniqueID As String, ByVal strBusnDt As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strOprID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sCSelOprtnIDVInsGID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strOperation As String, ByVal strIsIDH As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sCSelUNAuthorisedRec(ByVal strUniqueID As String, ByVal strPKID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sChkCshAcctAmt(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strCshrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sDenomDetail_DEL(ByVal strUniqueID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sFetchRecdStat(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String, ByVal strIsIDH As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sInsCshDetl(ByVal strUniqueID As String, ByVal strXml As String, ByVal strLogDt As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sInstLdgr_His(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sInstLdgr_RJT(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String, ByVal AllowOverride As Boolean) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sInstLdgr_SEL(ByVal strUniqueID As String, ByVal strMnuID As String, ByVal strBrID As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strIsIDH As String, ByVal strInsGrpID As String, ByVal strIsHis As String, ByVal strParam1 As String, ByVal strParam2 As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelChkForInsGrpID(ByVal strUniqueID As String, ByVal strEditOrAuth As String, ByVal strBusnDt As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strIsIDH As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelHdrCntForInsGrpID(ByVal strUniqueID As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strIsIDH As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sSelInstLdgrKeyFlds(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strBrID As String, ByVal strInsGrpID As String, ByVal strBusnDt As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_sUpdCshDetlStatus(ByVal strUniqueID As String, ByVal strXml As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_CSH_svaldnInsGrpID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnDt As String, ByVal strInsGrpID As String) As String()
            Throw New NotImplementedException()
        End Function

        Public Function Fn_SAM_sSelOprsOptions(ByVal strUniqueID As String, ByVal strOprID As String, ByVal strMnuID As String, ByVal strBrID As String) As String()
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
