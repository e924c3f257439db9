' Helpers of this partial class that move data between XML strings and DataSets. FnAsgnXMLToStrVar
' parses the request XML and fills class-level string fields from both the request and dsCsh.
' FnReturnDenomString and FnRtnXMLForApprvl read those fields (strIsIDH, strMnuId, strOprBrID,
' strInsGrp, strBusnDt, strLogDt, strUserID), so it must run before them. FnReturnDenomString
' groups transaction rows by currency into dsCsh's TBLCONTROL row. SetTagValue and GetTagValue
' write or read the first element with a given tag name in an XML string.
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW
Imports WELNONO.WELNONOGEN
Partial Public Class OM_CSHInstLdgr
    ''' <summary>
    ''' Builds one ITEMDET row per distinct CyID and sums TxnAmount into it. The result is stored in
    ''' TBLCONTROL.CSHDenmDetl_DenomDet rather than returned. Example: rows (A,100),(B,50),(A,25)
    ''' give A=125 and B=50. When strIsIDH is "Y", DenAmt stays 0 for both rows.
    ''' </summary>
    Private Function FnReturnDenomString(ByVal strxml As String)
        Dim dsTemp, DsDenom As New DataSet
        Try
            DsDenom.Tables.Add("Table")
            Dim dcCol As DataColumnCollection = DsDenom.Tables(0).Columns
            DsDenom.Tables(0).TableName = "ITEMDET"
            Dim j = 0
            DsDenom.DataSetName = "DenomDet"
            ' The first table of the input is expected to have CyID, TxnAmount and Option columns.
            dsTemp = objTdll.FnXMLToDS(strxml, "")
            With dcCol
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With
            Dim dr As DataRow
            ' With no table at all, the control column is left as it was. With a table but no
            ' rows, the column is cleared.
            If dsTemp.Tables.Count = 0 Then
                Exit Function
            End If
            If dsTemp.Tables(0).Rows.Count = 0 Then
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = ""
                Exit Function
            End If
            For inti = 0 To dsTemp.Tables(0).Rows.Count - 1
                ' If a match is found, dblTxnAmount is not used afterwards. If no match is found,
                ' each pass sets it to this row's TxnAmount, so a new row starts with that amount.
                If DsDenom.Tables(0).Rows.Count > 0 Then
                    blnStatus = False
                    For intj = 0 To DsDenom.Tables(0).Rows.Count - 1
                        If dsTemp.Tables(0).Rows(inti).Item("CyID") = DsDenom.Tables(0).Rows(intj).Item("CyID") Then
                            dblTxnAmount = CDbl(dsTemp.Tables(0).Rows(inti).Item("TxnAmount")) + dblTxnAmount
                            blnStatus = True
                            Exit For
                        Else
                            dblTxnAmount = dsTemp.Tables(0).Rows(inti).Item("TxnAmount")
                        End If
                    Next
                Else
                    blnStatus = False
                    dblTxnAmount = dsTemp.Tables(0).Rows(inti).Item("TxnAmount")
                End If
                If Not blnStatus Then
                    ' TxnType comes from the first input row seen for each currency. Later rows
                    ' for the same currency only add to the amounts.
                    dr = DsDenom.Tables(0).NewRow
                    DsDenom.Tables(0).Rows.Add(dr)
                    ' Rows are only ever added here, so j always equals the index of the row just
                    ' added.
                    With DsDenom.Tables(0).Rows(j)
                        .Item("CyID") = dsTemp.Tables(0).Rows(inti).Item("CyID")
                        .Item("Amount") = dblTxnAmount
                        If strIsIDH = "Y" Then
                            .Item("DenAmt") = 0
                        Else
                            .Item("DenAmt") = dblTxnAmount
                        End If
                        .Item("TxnType") = dsTemp.Tables(0).Rows(inti).Item("Option")
                    End With
                    j = j + 1
                Else
                    ' CyID is unique in DsDenom because a row is added only when no match exists.
                    ' This loop therefore updates at most one row, even without Exit For.
                    For intj = 0 To DsDenom.Tables(0).Rows.Count - 1
                        If dsTemp.Tables(0).Rows(inti).Item("CyID") = DsDenom.Tables(0).Rows(intj).Item("CyID") Then
                            DsDenom.Tables(0).Rows(intj).Item("Amount") = CDbl(DsDenom.Tables(0).Rows(intj).Item("Amount")) + CDbl(dsTemp.Tables(0).Rows(inti).Item("TxnAmount"))
                            If strIsIDH <> "Y" Then DsDenom.Tables(0).Rows(intj).Item("DenAmt") = CDbl(DsDenom.Tables(0).Rows(intj).Item("DenAmt")) + CDbl(dsTemp.Tables(0).Rows(inti).Item("TxnAmount"))
                        End If
                    Next
                End If
            Next
            ' The grouped set is serialised by objTdll and written back to the first TBLCONTROL
            ' row of dsCsh.
            dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = objTdll.FnXMLInAttrFrmt(DsDenom)
            Exit Function
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds a one-row HeaderDetail table from the fields set by FnAsgnXMLToStrVar and returns it
    ''' as XML. It also leaves the set in the dsApproval field.
    ''' </summary>
    Private Function FnRtnXMLForApprvl(ByVal strOprID As String) As String
        Try
            dsApproval = New DataSet
            Dim drApproval As DataRow, dcApproval As DataColumnCollection
            With dsApproval
                .DataSetName = "DETAIL"
                .Tables.Add("Table")
                dcApproval = .Tables(0).Columns
                .Tables(0).TableName = "HeaderDetail"
            End With
            With dcApproval
                .Add("ScrID", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("UIMapID", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.String"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))

            End With
            drApproval = dsApproval.Tables(0).NewRow            'Adding a row in the table
            dsApproval.Tables(0).Rows.Add(drApproval)
            ' This replaces the earlier name "DETAIL", so the serialised XML uses "NewDataSet".
            dsApproval.DataSetName = "NewDataSet"
            With dsApproval.Tables(0).Rows(0)
                .Item("ScrID") = strMnuId
                .Item("OprtnID") = strOprID
                .Item("SetlmntID") = ""
                .Item("BrID") = strOprBrID
                .Item("UIMapID") = ""
                .Item("InsGrpID") = strInsGrp
                .Item("BusnDt") = strBusnDt
                .Item("TxnSrc") = "CASHIER"
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
            End With
            FnRtnXMLForApprvl = objTdll.FnDSToXML(dsApproval)
        Catch Ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' strXML and DS are both replaced for the caller. DS is refilled from the request, and strXML
    ''' is rebuilt with TxnSrc forced to "M". The remaining fields then come from the entity
    ''' collection, dsCsh and DS.
    ''' </summary>
    Private Function FnAsgnXMLToStrVar(ByRef strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet)
        Try
            With objBnkSysGen
                DS = New DataSet
                objXMLMsg.FuncGetXMLString(strXML, Coln, DS, StrErrMsg, XMLSchema)
                ' Setting TxnSrc before re-serialising makes the caller's strXML carry "M".
                DS.Tables("TBLCONTROL").Rows(0).Item("TxnSrc") = "M"
                strXML = objXMLMsg.FuncSetXMLString(Coln, DS, StrErrMsg)

                strOprBrID = .FnRtnEntColValue(Coln, "EVBRID")
                strUserID = .FnRtnEntColValue(Coln, "evUsrId")
                strOperation = .FnRtnEntColValue(Coln, "evOprtnTag")
                strMnuId = .FnRtnEntColValue(Coln, "evMnuId")
                strScrID = .FnRtnEntColValue(Coln, "evScrId")
                strLogDt = .FnRtnEntColValue(Coln, "evLogDt")
                strCyID = .FnRtnEntColValue(Coln, "EVBRCYID")
                strBusnDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                strLang = .FnRtnEntColValue(Coln, "evUsrBrwLang")
                strDateTime = .FnRtnEntColValue(Coln, "evDateTime")
            End With
            strScrKeyVal = "BusnDt|CshrID"
            Dim strval() As String
            ' For menu HM4, CVType holds "menu,screen". The override happens only when the value
            ' splits into at least two parts.
            If strMnuId = "HM4" Then
                strval = CStr(dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CVType")).Split(",")
                If strval.Length > 1 Then
                    strMnuId = strval(0)
                    strScrID = strval(1)
                End If

            End If
            strPKID = DS.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
            ' This value follows the "BusnDt|CshrID" key layout set in strScrKeyVal just above.
            strScrMnVal = DS.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BusnDt") + "|" + DS.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
            ' The business XML from dsCsh is used for every operation except "U", which gets an
            ' empty string.
            If strOperation <> "U" Then
                strBsnsXML = dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            Else
                strBsnsXML = ""
            End If
            ' The identifier is a plain concatenation of user, menu and request time, with no
            ' separators.
            strUniqueID = strUserID + strMnuId + strDateTime

            stroprID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID")
            strInsGrp = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID")
            strCshrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
            strIsIDH = dsCsh.Tables("TBLCONTROL").Rows(0).Item("ChkForIDH")
            strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID")
            strAcctID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")
            strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID")
            ' strIDHFetch is read from the request set DS. strIsIDH, read above, comes from dsCsh.
            strIDHFetch = DS.Tables("TBLCONTROL").Rows(0).Item("CHKForIDH")
            strIsHis = FnIsHisReq(Coln)

            ' When the request asks for an IDH fetch, operation "M" is handled as "N".
            If strIDHFetch = "Y" And strOperation = "M" Then
                strOperation = "N"
            End If
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the fourteenth comma-separated access-rights entry, or an empty string when no
    ''' rights are present. A list with fewer than fourteen entries throws, and the exception is
    ''' rethrown.
    ''' </summary>
    Private Function FnIsHisReq(ByVal Coln() As Collection) As String
        Try
            Dim strAccessRights As String = "", strArr() As String
            strAccessRights = objBnkSysGen.FnRtnEntColValue(Coln, "EVACCESSRIGHTS")
            If strAccessRights <> "" Then
                strArr = strAccessRights.Split(",")
                Return strArr(13)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces the inner XML of the first element named TagName, so value is parsed as markup. The
    ''' tag must exist, otherwise myXmlNode is Nothing when assigned.
    ''' </summary>
    Private Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xDoc As New Xml.XmlDocument
        ' With no resolver, no external resources are fetched while loading.
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml(XMLStr)
        Dim myXmlNode As Xml.XmlElement
        myXmlNode = xDoc.GetElementsByTagName(TagName).Item(0)
        myXmlNode.InnerXml = value
        Return xDoc.InnerXml
    End Function
    ''' <summary>
    ''' Returns the inner XML of the first element named TagName, or an empty string when no such
    ''' element exists.
    ''' </summary>
    Private Function GetTagValue(ByVal XMLStr As String, ByVal TagName As String) As String
        Dim xDoc As New Xml.XmlDocument
        xDoc.XmlResolver = Nothing
        xDoc.LoadXml(XMLStr)
        Dim objNodes As Xml.XmlNodeList
        objNodes = xDoc.GetElementsByTagName(TagName)
        If objNodes.Count > 0 Then
            Return objNodes(0).InnerXml
        Else
            Return ""
        End If
    End Function
End Class
