' Turns incoming XML into datasets and class fields, and builds outgoing XML from them.
' FnAsgnXMLToStrVar parses the request and stamps TxnSrc as "M". It then fills shared fields such
' as strUserID, strMnuId and strIsIDH from the context collection and from dsCsh, so dsCsh must
' already hold the CSH_tInstLdgrHdr and TBLCONTROL tables. FnRtnXMLForApprvl and
' FnReturnDenomString read those fields, so they depend on that call having run first.
' FnReturnDenomString merges denomination rows by currency and writes the result back into dsCsh.
' SetTagValue and GetTagValue write or read the first element with a given tag name in an XML
' string.
Imports System
Imports System.Data
Imports System.Math
Imports TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper.StrManip                 'Reference from Them Procs Framework
Imports WELNONOFRW.FRW.TTDatatable.DAADictionary
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.CommonAttributes.clsAuthAttributes
Imports WELNONO.WELNONOGEN
Imports System.Xml

'*********---Class Information----************
'Class			:	 OM_CSHInstLdgr_can
'Summary			:	 This Class contains all the User defined functions required for DAL
'************************************************************************************
Partial Public Class OM_CSHInstLdgr_can


    ' Denomination Details
    'Business data xml send to BL for UIITEMDET

    Private Function FnReturnDenomString(ByVal strxml As String)
        ' The Catch only rethrows, keeping the original stack trace; no error is handled here.
        Try
            'Variable Declaration
            Dim dsDenom As New DataSet
            Dim DSTxDenDet As New DataSet
            Dim dc As DataColumnCollection
            DSTxDenDet.Tables.Add("Table")
            dc = DSTxDenDet.Tables(0).Columns
            ' The table is added as "Table" and then renamed, so the serialized output uses
            ' ITEMDET for rows and DenomDet for the dataset.
            DSTxDenDet.Tables(0).TableName = "ITEMDET"
            Dim intctr As Integer
            ' intctr counts the rows added to ITEMDET, so it is always the index of the row just
            ' added inside the loop.
            intctr = 0
            DSTxDenDet.DataSetName = "DenomDet"
            ' Each input row is read for its CyID, TxnAmount and Option columns; a row without one
            ' of them throws.
            dsDenom = objTdll.FnXMLToDS(strxml, "")
            With dc
                .Add("CyID", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("DenAmt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With
            ' Comparing a count with Nothing compares it with zero. With no tables at all, dsCsh
            ' is left untouched; a first table with no rows writes an empty string instead.
            If dsDenom.Tables.Count <> Nothing Then
                If dsDenom.Tables(0).Rows.Count <> Nothing Then
                    For inti = 0 To dsDenom.Tables(0).Rows.Count - 1
                        ' The first input row always finds ITEMDET empty, so it always starts a
                        ' new currency row.
                        If DSTxDenDet.Tables(0).Rows.Count > 0 Then
                            blnStatus = False
                            ' The scan stops at the first row with the same CyID. blnStatus True
                            ' then sends this input row to the merge branch below, not to the
                            ' new-row branch.
                            For intj = 0 To DSTxDenDet.Tables(0).Rows.Count - 1
                                If dsDenom.Tables(0).Rows(inti).Item("CyID") = DSTxDenDet.Tables(0).Rows(intj).Item("CyID") Then
                                    dblTxnAmount = CDbl(dsDenom.Tables(0).Rows(inti).Item("TxnAmount")) + dblTxnAmount

                                    blnStatus = True
                                    Exit For
                                Else
                                    dblTxnAmount = dsDenom.Tables(0).Rows(inti).Item("TxnAmount")

                                End If
                            Next
                        Else
                            blnStatus = False
                            dblTxnAmount = dsDenom.Tables(0).Rows(inti).Item("TxnAmount")

                        End If
                        ' A new currency takes this row's TxnAmount as Amount. Example: a first
                        ' EUR row with TxnAmount 200 and Option "D" gives CyID EUR, Amount 200,
                        ' DenAmt 200 (0 when strIsIDH is "Y") and TxnType "D".
                        If blnStatus = False Then
                            Dim newrow As DataRow = DSTxDenDet.Tables(0).NewRow
                            DSTxDenDet.Tables(0).Rows.Add(newrow)
                            With DSTxDenDet.Tables(0).Rows(intctr)
                                .Item("CyID") = dsDenom.Tables(0).Rows(inti).Item("CyID")
                                .Item("Amount") = dblTxnAmount
                                ' strIsIDH comes from ChkForIDH in FnAsgnXMLToStrVar, so that
                                ' method must run before this one.
                                If strIsIDH = "Y" Then
                                    .Item("DenAmt") = 0 'STTABIN-8492
                                Else
                                    .Item("DenAmt") = dblTxnAmount
                                End If
                                .Item("TxnType") = dsDenom.Tables(0).Rows(inti).Item("Option")


                            End With
                            intctr = intctr + 1
                        Else

                            For intj = 0 To DSTxDenDet.Tables(0).Rows.Count - 1
                                If dsDenom.Tables(0).Rows(inti).Item("CyID") = DSTxDenDet.Tables(0).Rows(intj).Item("CyID") Then
                                    ' A repeat currency adds this row's TxnAmount to the stored
                                    ' Amount and DenAmt. TxnType keeps the value from that
                                    ' currency's first row. Example: USD with TxnAmount 100, then
                                    ' USD with TxnAmount 50, gives one USD row with Amount 150 and
                                    ' DenAmt 150 (0 when strIsIDH is "Y").
                                    DSTxDenDet.Tables(0).Rows(intj).Item("Amount") = CDbl(DSTxDenDet.Tables(0).Rows(intj).Item("Amount")) + CDbl(dsDenom.Tables(0).Rows(inti).Item("TxnAmount"))
                                    If strIsIDH <> "Y" Then DSTxDenDet.Tables(0).Rows(intj).Item("DenAmt") = CDbl(DSTxDenDet.Tables(0).Rows(intj).Item("DenAmt")) + CDbl(dsDenom.Tables(0).Rows(inti).Item("TxnAmount"))

                                End If
                            Next

                        End If
                    Next
                    ' Only the first TBLCONTROL row is updated, using the attribute-format XML of
                    ' the merged table.
                    dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet") = objTdll.FnXMLInAttrFrmt(DSTxDenDet)
                Else
                    dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet") = ""
                End If
            End If
        Catch e As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds a one-row HeaderDetail table and returns it as XML. TxnSrc is fixed to "CASHIER", and
    ''' the other values come from class fields that FnAsgnXMLToStrVar sets.
    ''' </summary>
    Private Function FnRtnXMLForApprvl(ByVal strOprID As String) As String
        Try

            ' dsApproval is a class field, so each call replaces it, and the built dataset stays
            ' reachable after return.
            dsApproval = New DataSet
            Dim dtHeader As DataTable
            Dim dcHeader As DataColumnCollection
            Dim drHeader As DataRow
            With dsApproval
                .DataSetName = "DETAIL"
                .Tables.Add("Table")
                dcHeader = .Tables(0).Columns
                .Tables(0).TableName = "HeaderDetail"
            End With
            dtHeader = dsApproval.Tables(0)
            With dcHeader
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
            drHeader = dtHeader.NewRow
            dtHeader.Rows.Add(drHeader)
            ' This replaces the "DETAIL" name set above, so the name in effect when the dataset is
            ' serialized is NewDataSet.
            dsApproval.DataSetName = "NewDataSet"
            With dtHeader.Rows(0)
                .Item("ScrID") = strMnuId
                .Item("OprtnID") = strOprID
                ' SetlmntID and UIMapID are always sent empty.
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

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' All three parameters are ByRef. strXML comes back rewritten, and Coln and DS are filled for
    ''' the caller.
    ''' </summary>
    Private Function FnAsgnXMLToStrVar(ByRef strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet)
        Try
            ' A new DataSet replaces whatever the caller passed in, before it is filled from
            ' strXML.
            DS = New DataSet
            'Converting into XML
            objXMLMsg.FuncGetXMLString(strXML, Coln, DS, StrErrMsg, XMLSchema)
            ' TxnSrc is overwritten with "M" and then serialized again, so the caller's strXML
            ' carries "M" whatever the request held.
            DS.Tables("TBLCONTROL").Rows(0)("TxnSrc") = "M"
            strXML = objXMLMsg.FuncSetXMLString(Coln, DS, StrErrMsg)

            With objBnkSysGen
                strOprBrID = .FnRtnEntColValue(Coln, "EVBRID") 'OPERATION BRANCH ID
                strUserID = .FnRtnEntColValue(Coln, "evUsrId")
                strOperation = .FnRtnEntColValue(Coln, "evOprtnTag")
                strMnuId = .FnRtnEntColValue(Coln, "evMnuId")
                strScrID = .FnRtnEntColValue(Coln, "evScrId")
                strLogDt = .FnRtnEntColValue(Coln, "evLogDt")
                strCyID = .FnRtnEntColValue(Coln, "EVBRCYID") 'OPERATION BRANCH BASE CURRENCY ID
                strBusnDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                strLang = .FnRtnEntColValue(Coln, "evUsrBrwLang")
                strDateTime = .FnRtnEntColValue(Coln, "evDateTime")
            End With
            strScrKeyVal = "BusnDt" & "|" & "CshrID"
            ' For menu HM4, CVType holds "menu,screen". Example: "A1,B2" sets strMnuId "A1" and
            ' strScrID "B2". A value without a comma leaves both unchanged.
            If strMnuId = "HM4" Then
                Dim ArrSplit(1) As String
                ' CVType is read from dsCsh, not from the DS parsed just above.
                ArrSplit = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CVType").Split(",")
                If ArrSplit.Length > 1 Then
                    strMnuId = ArrSplit(0)
                    strScrID = ArrSplit(1)
                End If
            End If
            strPKID = DS.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
            ' This pairs the BusnDt and CshrID values with the field names in strScrKeyVal.
            ' Example: BusnDt "X" and CshrID "Y" give "X|Y".
            strScrMnVal = DS.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BusnDt") + "|" + DS.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
            ' BOXML is taken for every operation except "U". The later switch from "M" to "N"
            ' happens after this, so a modification still loads BOXML.
            If strOperation <> "U" Then
                strBsnsXML = dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML")
            Else
                strBsnsXML = ""
            End If
            ' The three parts are joined without a separator.
            strUniqueID = strUserID + strMnuId + strDateTime
            'Variable Values
            stroprID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID")
            strInsGrp = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("InsGrpID")
            strCshrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID")
            strIsIDH = dsCsh.Tables("TBLCONTROL").Rows(0).Item("ChkForIDH")
            strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID")
            strAcctID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")
            strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID")
            strIsHis = FnIsHisReq(Coln)
            'recheck on IDH fetch for maker modification- In this case purposefully operator is setting as N
            If strIsIDH = "Y" And strOperation = "M" Then
                strOperation = "N"
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnIsHisReq(ByVal Coln() As Collection) As String
        Try
            Dim strAccessRights As String
            Dim arrstrData() As String
            ' Access rights arrive as one comma-separated string, and only one position in it is
            ' used.
            strAccessRights = objBnkSysGen.FnRtnEntColValue(Coln, "EVACCESSRIGHTS")
            If strAccessRights <> "" Then
                arrstrData = strAccessRights.Split(",")
                ' Index 13 is the fourteenth entry. A string with fewer than fourteen entries
                ' throws IndexOutOfRangeException, which is rethrown.
                FnIsHisReq = arrstrData(13)
            Else
                FnIsHisReq = ""
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function SetTagValue(XMLStr As String, TagName As String, value As String) As String
        Dim xmlDoc = New XmlDocument()
        ' With no resolver, LoadXml does not fetch external DTDs or entities that the XML refers
        ' to.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(XMLStr)
        ' GetElementsByTagName matches anywhere in the document in document order, so only the
        ' first element with this name is changed.
        Dim tagNode As System.Xml.XmlElement = xmlDoc.GetElementsByTagName(TagName).Item(0)
        ' The value is parsed as markup, so text containing < or & must already be escaped, or
        ' it throws or becomes child nodes. A missing tag leaves tagNode as Nothing and
        ' this line throws.
        tagNode.InnerXml = value
        ' The whole document is serialized again. XmlDocument drops whitespace-only nodes by
        ' default, so the layout can differ from the input.
        Return xmlDoc.InnerXml
    End Function

    Private Function GetTagValue(XMLStr As String, TagName As String) As String
        Dim xmlDoc = New XmlDocument()
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(XMLStr)
        Dim nodeList As XmlNodeList = xmlDoc.GetElementsByTagName(TagName)
        If nodeList.Count > 0 Then
            ' InnerXml returns the child markup, not plain text. Example: for tag a in
            ' <a><b>1</b></a> it returns "<b>1</b>", and an escaped "&amp;" stays escaped.
            Return nodeList(0).InnerXml

        End If
        ' A missing tag and an empty element both give "".
        Return ""
    End Function
End Class
