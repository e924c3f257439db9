Imports WELNONO.CASHIERS.OM
Imports System.Data
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONO.CSH_DAL
Imports WELNONO.CSH_BL


Namespace Global.WELNONO.CSH_OM
''' <summary>
''' Screen object for vault opening. Each public entry point takes the screen XML and rebuilds the
''' caller state through FnAssgnEvToStr. It then opens a connection keyed by strunqid, uses
''' BL_VaultOpening for status checks and DAL_VaultOpening for reads and writes, and serializes the
''' dataset back with FuncSetXMLString. The returned arrays carry a status code in slot 0 and screen
''' XML in slot 1. "-1" accompanies a populated screen, while "1" or "0" accompanies a message.
''' </summary>
Public Class OM_Vaultopening

    ''' <summary>
    ''' Message accumulator passed to every FuncSetXMLString call. Several branches overwrite it
    ''' with messages from the business and data layers. Because it is a field, its content carries
    ''' into later calls on the same instance.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String

    Private strscreenxml As String
    Private strLang As String
    Private strconn As String
    ''' <summary>
    ''' Key built in FnAssgnEvToStr from user, menu and event time. Every connection, transaction
    ''' and data-layer call in this class is addressed by it.
    ''' </summary>
    Private strunqid As String
    Private StrRet() As String = New String(2) {}
    Private strdraft As String
    Private strstatus As String
    Private StrLclRet() As String = New String(2) {}
    Private strmode As String
    Private strCrtdBy As String
    Private strCrtdDt As String
    Private strScrMVal As String
    Private strScrID As String
    Private strUsrID As String
    Private strKyFlds As String
    Private strPKID As String
    Private strTblName As String
    Private strMnuID As String
    Private strbrid As String
    Private strdatetime As String
    Private strbusndt As String
    Private strcshid As String
    ''' <summary>
    ''' Entity variables filled when the request XML is parsed and written back into every response,
    ''' so they must be populated before any FuncSetXMLString call.
    ''' </summary>
    Private colnEntVar() As Collection
    ''' <summary>
    ''' Working dataset for the fetch, save and UI-event calls; FnInitPage works on ds instead.
    ''' </summary>
    Private dsobj As DataSet = New DataSet
    ''' <summary>
    ''' Set to "Y" once FnSetToDB begins a transaction, so that its Catch block knows a rollback is
    ''' needed.
    ''' </summary>
    Private strTxnFlg As String

    Dim objDenom As New FRW.TTDenomination.clsDenomination
    Dim objdal As New DAL_VaultOpening

    Dim objxmlmsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONO As New DAL_WELNONO.clsWELNONO
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objdraft As New FRW.TTDraft.DAL_Draft
    Dim objuna As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objDATxn As New TTDataAccess.FRW.TTDataAccess.DAComCon

    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objconfig As New FRW.CBS_Config.CBS_Config
    Dim objbl As New BL_VaultOpening
    Dim ds As New DataSet

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Looks up the branch vault account and fills two TBLCONTROL columns of dsDen:
    ''' CSHDenmDetl_DenomXml with the vault's denomination detail, and CSHDenmDetl_DenomDet with a
    ''' per-currency summary. dsDen must already hold TBLCONTROL with one row. The function opens
    ''' its own connection under strunqid and closes it in Finally, which also closes any connection
    ''' a caller opened with the same key.
    ''' </summary>
    Private Function FnGetDenomDet(ByVal dsDen As DataSet) As String

        Dim strVLTAC As String
        Dim strRes As String = "0"
        Try
            Dim strArr() As String = New String(2) {}
            strconn = objconfig.GetCnStr
            objDATxn.FuncCreateConnection(strunqid, strconn)
            ' "0" means no vault account was found. strArr(0) then stays "0" and is the value
            ' returned, and neither column is touched.
            strArr(0) = objdal.Fn_CSH_sSelGenVaultAC(strunqid, "VLT")
            If strArr(0) <> "0" Then
                strVLTAC = strArr(0)
                strRes = strVLTAC
            End If

            'do the denomination part
            If strRes <> "0" Then
                strArr = objdal.Fn_CSH_sSelVaultDenmDetls(strunqid, "VLT", strVLTAC, strbrid, strbusndt)
                ' The DAL signals success with "-1" here.
                If strArr(0) = "-1" Then
                    dsDen.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = strArr(1)

                    strArr = objdal.Fn_CSH_sSelVaultDenomSum(strunqid, "VLT", strVLTAC, strbrid, strbusndt)
                    If strArr(0) = "-1" Then
                        Dim colDenom As DataColumnCollection
                        Dim Row As DataRow
                        Dim dsDenom As DataSet
                        Dim dsCySum As DataSet
                        dsDenom = New DataSet
                        dsDenom.Tables.Add("Table")
                        colDenom = dsDenom.Tables(0).Columns
                        dsDenom.Tables(0).TableName = "ITEMDET"
                        dsDenom.DataSetName = "DenomDet"
                        Dim i As Integer
                        With colDenom
                            .Add("CyID", Type.GetType("System.String"))
                            .Add("Amount", Type.GetType("System.String"))
                            .Add("DenAmt", Type.GetType("System.String"))
                        End With
                        ' Each summary row supplies CyID and Total, and Total fills both Amount
                        ' and DenAmt, so the denominated amount starts equal to the total.
                        dsCySum = objthedll.FnXMLToDS(strArr(1), "")
                        ' One row is added before the loop, and the loop adds rows only for i > 0,
                        ' so rows line up with indexes. With 2 summary rows, i = 0 fills the
                        ' pre-added row and i = 1 adds a second one. With no summary rows, one
                        ' empty row remains.
                        Row = dsDenom.Tables(0).NewRow()
                        dsDenom.Tables(0).Rows.Add(Row)
                        For i = 0 To dsCySum.Tables(0).Rows.Count - 1
                            If i > 0 Then dsDenom.Tables(0).Rows.Add(dsDenom.Tables(0).NewRow())
                            With dsDenom.Tables(0).Rows(i)
                                .Item("CyID") = dsCySum.Tables(0).Rows(i).Item("CyID")
                                .Item("Amount") = dsCySum.Tables(0).Rows(i).Item("Total")
                                .Item("DenAmt") = dsCySum.Tables(0).Rows(i).Item("Total")
                            End With
                        Next
                        dsDen.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet") = objthedll.FnXMLInAttrFrmt(dsDenom)
                        strArr(1) = objxmlmsg.FuncSetXMLString(colnEntVar, ds, StrErrMsg)
                    Else
                        ' When either the detail or the summary query fails, the detail column is
                        ' set to an empty string and DenomDet is not written.
                        strArr(0) = "-1"
                        dsDen.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""
                    End If
                Else
                    strArr(0) = "-1"
                    dsDen.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""
                End If
            End If
            Return strArr(0)

        Catch ex As Exception
            Throw

        Finally
            objDATxn.FuncCloseConnection(strunqid)
        End Try

    End Function

    ''' <summary>
    ''' Builds the initial screen. It parses the request, stamps branch and business date from the
    ''' event header into CSH_tVaultDetls, loads vault denominations with mode "V", and copies the
    ''' current status when one exists. It always returns "-1" with the screen XML unless an
    ''' exception is rethrown.
    ''' </summary>
    Public Function FnInitPage(ByVal strxml As String) As String()

        Try
            Dim dsStat As DataSet
            Dim StrLclRet(2) As String
            Dim arrStat(2) As String
            'Adding the filters in collections and xml to dataset
            'convert the xml into dataset
            ds.DataSetName = "DETAIL"
            ' Must run first: it sets strbrid, strbusndt, strunqid and strconn, which every
            ' following line depends on, and it replaces ds with a freshly parsed dataset.
            FnAssgnEvToStr(strxml, colnEntVar, ds)
            'set the screen values

            ds.Tables("CSH_tVaultDetls").Rows(0)("BrId") = strbrid
            ds.Tables("CSH_tVaultDetls").Rows(0)("BusnsDt") = strbusndt
            ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode") = "V"
            FnGetDenomDet(ds)
            'get the status
            objDATxn.FuncCreateConnection(strunqid, strconn)
            arrStat = objdal.FnCsh_sSelStatView(strunqid, strbrid, strbusndt)
            ' For this query "1" signals data returned. The status is copied only when the result
            ' has at least one table with at least one row; otherwise the parsed value stays.
            If arrStat(0) = "1" Then
                dsStat = objthedll.FnXMLToDS(arrStat(1), "")
                If dsStat.Tables.Count <> 0 AndAlso dsStat.Tables(0).Rows.Count <> 0 Then
                    ds.Tables("CSH_tVaultDetls").Rows(0)("Status") = dsStat.Tables(0).Rows(0)("Status")
                End If
            End If
            'return the dataset as a xml
            StrLclRet(0) = "-1"
            StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, ds, StrErrMsg)
            FnInitPage = StrLclRet

            Exit Function
        Catch
            Throw
        Finally
            objDATxn.FuncCloseConnection(strunqid)
        End Try

    End Function

    ''' <summary>
    ''' Parses the posted XML into colnEntVar and dsobj against the screen schema and serializes it
    ''' straight back with "-1". ctrlname and Eventname do not affect the result.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String) As Object
        Try

            objxmlmsg.FuncGetXMLString(xmlstr, colnEntVar, dsobj, StrErrMsg, _ScrXmlSchema)

            ''''call function and assign resultant values err into StrRet
            StrRet(0) = "-1"
            StrRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)

            Return StrRet

        Catch ex As Exception
            Throw
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Loads a record for display according to the operation tag. "H" shows a history record by its
    ''' primary key, and "V" shows the current status for branch and business date plus vault
    ''' denominations. Any other tag leaves the Select without a Return, so the function yields
    ''' Nothing.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal XMLStr As String) As String()
        Try
            Dim dsStat As DataSet
            dsStat = New DataSet

            FnAssgnEvToStr(XMLStr, colnEntVar, dsobj)
            objDATxn.FuncCreateConnection(strunqid, strconn)

            Select Case strmode
                Case "H" '' History
                    objbl.ScrXmlSchema = _ScrXmlSchema
                    objbl.ScrXmlCaption = _ScrXmlCaption
                    XMLStr = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)
                    ' In history mode, a "-1" from FnchkStat carries a message, which is returned
                    ' with code "1" and the unchanged screen.
                    StrLclRet = objbl.FnchkStat(strunqid, XMLStr)
                    If StrLclRet(0) = "-1" Then '' Changed on 20050301 to show and cancel view mode messages
                        StrErrMsg = StrLclRet(1)
                        StrLclRet(0) = "1"
                        StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)
                        Return StrLclRet
                    End If
                    'Call the SELECT SP AND STORE THE RESULTS ALREADY IN TBLCONTROL
                    strPKID = dsobj.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
                    '' Changes Ends here
                    StrRet = objdal.FnCsh_sSelStatHis(strunqid, strPKID)
                    ' Here any code other than "-1" means the history row was found.
                    If StrRet(0) <> "-1" Then
                        'get dataset
                        dsStat = objthedll.FnXMLToDS(StrRet(1), "")
                        ' The stored code "O" is shown as "Open", and other codes pass through.
                        ' The dataset is then renamed DETAIL/CSH_tVaultDetls, the same names the
                        ' other responses of this screen use.
                        If dsStat.Tables(0).Rows(0)("Status") = "O" Then
                            dsStat.Tables(0).Rows(0)("Status") = "Open"
                        End If
                        dsStat.DataSetName = "DETAIL"
                        dsStat.Tables(0).TableName = "CSH_tVaultDetls"
                        StrLclRet(0) = "-1"
                        objWELNONO.FnReturnRecStatusEnt(strunqid, strLang, strMnuID, strScrMVal, colnEntVar, strmode, strbrid, "N", "N")
                        StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsStat, StrErrMsg)
                    Else
                        StrLclRet(0) = "1"
                        ' When no history row is found, message V017 is read in the user's
                        ' language and appended to StrErrMsg.
                        StrErrMsg = objxmlmsg.FuncAppendMessage(StrErrMsg, "V017", "VALIDATION", objthedll.FNReadResource("V017", strLang, "MSG"), "")
                        StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsStat, StrErrMsg)
                        Return StrLclRet


                    End If
                    Return StrLclRet
                Case "V" ' View

                    objbl.ScrXmlCaption = _ScrXmlCaption
                    objbl.ScrXmlSchema = _ScrXmlSchema
                    XMLStr = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)
                    ' View mode uses the opposite test: only "1" from FnchkStat lets the fetch
                    ' continue, and any other code returns its message.
                    StrLclRet = objbl.FnchkStat(strunqid, XMLStr)
                    If StrLclRet(0) <> "1" Then
                        StrErrMsg = StrLclRet(1)
                        StrLclRet(0) = "1"
                        StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)
                        Return StrLclRet
                    End If
                    StrRet = objdal.FnCsh_sSelStatView(strunqid, strbrid, strbusndt)
                    dsStat = objthedll.FnXMLToDS(StrRet(1), "")
                    ' Requires the status query to return at least one row.
                    If dsStat.Tables(0).Rows(0)("Status") = "O" Then
                        dsobj.Tables("CSH_tVaultDetls").Rows(0)("Status") = "Open"
                    End If
                    dsobj.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode") = "V"
                    'Call function to fetch denominations of the vault
                    FnGetDenomDet(dsobj)
                    StrLclRet(0) = "-1"
                    objWELNONO.FnReturnRecStatusEnt(strunqid, strLang, strMnuID, strScrMVal, colnEntVar, strmode, "Y", "N", "N")
                    StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)
                    Return StrLclRet
            End Select

        Catch ex As Exception
            Throw
        Finally
            objDATxn.FuncCloseConnection(strunqid)

        End Try

    End Function

    Public Function FnDeleteFrmDB(ByVal XMLStr As String) As String()
        Try

        Catch ex As Exception
            'nothing required
        End Try
    End Function

    ''' <summary>
    ''' Saves a vault opening in edit mode "E" inside a ReadCommitted transaction. The status check
    ''' must pass, or AllowOverride skips it. Approval fields are then set from the menu's approval
    ''' rule, status becomes "O", and the row is inserted, or updated when AllowOverride is set.
    ''' Other modes return Nothing.
    ''' </summary>
    Public Function FnSetToDB(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()

        Try

            FnAssgnEvToStr(XMLStr, colnEntVar, dsobj)

            objDATxn.FuncCreateConnection(strunqid, strconn)

            Select Case strmode

                Case "E"
                    Dim strArr(2) As String

                    objbl.ScrXmlSchema = _ScrXmlSchema

                    objbl.ScrXmlCaption = _ScrXmlCaption

                    objDATxn.FuncBeginTransaction(strunqid, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadCommitted)
                    strTxnFlg = "Y"

                    StrLclRet = objbl.FnchkStat(strunqid, XMLStr)

                    ' AllowOverride forces the check result to "-1", so a failing status check
                    ' cannot block an override save.
                    If AllowOverride Then
                        StrLclRet(0) = "-1"
                    End If

                    ' A "0" from FnchkStat stops the save, and its message is returned with code
                    ' "0".
                    If StrLclRet(0) <> "0" Then

                        strArr = objuna.FnChkApprv(strunqid, strMnuID)

                        ' "0" from FnChkApprv means no separate approval is needed, so the record
                        ' is marked approved by "Auto" at the log date. Otherwise it is left
                        ' unapproved and flagged SENDTOEDIT.
                        If strArr(0) = "0" Then
                            FnAssignToDS(dsobj, "LSTAPPRVDBY", "Auto")
                            FnAssignToDS(dsobj, "LSTAPPRVDDT", strCrtdDt)

                            FnAssignToDS(dsobj, "APPROVE", "Y")
                            FnAssignToDS(dsobj, "REJECT", "N")
                            FnAssignToDS(dsobj, "SENDTOEDIT", "N")

                        Else
                            ' Empty values leave these new columns null, since FnAssignToDS writes
                            ' only non-empty values.
                            FnAssignToDS(dsobj, "LSTAPPRVDBY", "")
                            FnAssignToDS(dsobj, "LSTAPPRVDDT", "")

                            FnAssignToDS(dsobj, "APPROVE", "N")
                            FnAssignToDS(dsobj, "REJECT", "")
                            FnAssignToDS(dsobj, "SENDTOEDIT", "Y")
                        End If

                        FnAssignToDS(dsobj, "CRTDBY", strUsrID)
                        FnAssignToDS(dsobj, "CRTDDT", strCrtdDt)

                        ' Every save forces status "O" and empties the denomination XML column
                        ' before serialization.
                        dsobj.Tables("CSH_tVaultDetls").Rows(0)("Status") = "O"
                        dsobj.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""
                        ''added on 18 Sep 2006 BSY_4.1
                        Dim strFinalXml As String
                        strFinalXml = objthedll.FnDSToXML(dsobj)

                        If AllowOverride Then
                            FnAssignToDS(dsobj, "LSTMODBY", strUsrID)
                            FnAssignToDS(dsobj, "LSTMODDT", strCrtdDt)
                            strFinalXml = objthedll.FnDSToXML(dsobj)
                            ' These replacements turn escaped angle brackets back into markup
                            ' before the update call, including double-escaped ones; for example,
                            ' "&amp;gt;" becomes ">".
                            strFinalXml = strFinalXml.Replace("&lt;", "<")
                            strFinalXml = strFinalXml.Replace("&gt;", ">")
                            strFinalXml = strFinalXml.Replace("&amp;gt;", ">")
                            strFinalXml = strFinalXml.Replace("&amp;lt;", "<")
                            StrLclRet = objdal.Fn_CSH_tVaultDetls_UPD(strunqid, strMnuID, strFinalXml, AllowOverride)
                            StrErrMsg = StrLclRet(1)

                        Else
                            StrLclRet = objdal.FNCSH_sStatus_INS(strunqid, objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg), AllowOverride)
                            StrErrMsg = StrLclRet(1)

                        End If
                        ' A "-1" from either DAL call commits, and any other code rolls back. The
                        ' returned array keeps the DAL code, with StrErrMsg taken from the DAL
                        ' message.
                        If StrLclRet(0) = "-1" Then
                            objDATxn.FuncCommitTransaction(strunqid)

                        Else
                            objDATxn.FuncRollbackTransaction(strunqid)

                        End If

                    Else
                        StrErrMsg = StrLclRet(1)
                        StrLclRet(0) = "0"
                        StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)

                        Return StrLclRet


                    End If
                    StrLclRet(1) = objxmlmsg.FuncSetXMLString(colnEntVar, dsobj, StrErrMsg)
                    Return StrLclRet

            End Select


        Catch ex As Exception
            ' Rolls back only when a transaction was begun; Finally then closes the connection as
            ' well.
            If strTxnFlg = "Y" Then
                objDATxn.FuncRollbackTransaction(strunqid)
                objDATxn.FuncCloseConnection(strunqid)
            End If
            Throw

        Finally
            'closing the Connection
            objDATxn.FuncCloseConnection(strunqid)

        End Try


    End Function


    ''' <summary>
    ''' Parses the request XML twice: once with the screen schema into DS and colnEntVar, and once
    ''' more to read the event header into dsEnt. The header sets user, mode, menu, language, branch
    ''' and business date, and derives strunqid and strScrMVal for all later calls. DS is ByRef and
    ''' replaced, so the caller's variable ends up pointing at the new dataset.
    ''' </summary>
    Private Function FnAssgnEvToStr(ByVal strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet)

        DS = New DataSet

        Dim dsEnt As DataSet
        dsEnt = New DataSet


        objxmlmsg.FuncGetXMLString(strXML, colnEntVar, DS, StrErrMsg, _ScrXmlSchema)

        objxmlmsg.FuncGetXMLString(strXML, dsEnt, DS, StrErrMsg)

        strScrID = dsEnt.Tables(0).Rows(0)("evScrId")
        strUsrID = dsEnt.Tables(0).Rows(0)("evUsrId")
        strmode = dsEnt.Tables(0).Rows(0)("evOprtnTag")
        strMnuID = dsEnt.Tables(0).Rows(0)("evMnuId")
        strCrtdDt = dsEnt.Tables(0).Rows(0)("evLogDt")
        strLang = dsEnt.Tables(0).Rows(0)("evUsrBrwLang")
        strdatetime = dsEnt.Tables(0).Rows(0)("evDateTime")
        strTblName = DS.Tables(0).TableName
        ' Example: user "U1", menu "M7" and time "T" give "U1M7T", so two requests by the same
        ' user on the same menu differ only by event time.
        strunqid = strUsrID & strMnuID & strdatetime
        strconn = objconfig.GetCnStr
        strbrid = dsEnt.Tables(0).Rows(0)("evBrId")
        strbusndt = dsEnt.Tables(0).Rows(0)("evBusnsDt")
        ' Branch and business date joined by "|", e.g. "01" and "D" give "01|D".
        strScrMVal = strbrid & "|" & strbusndt

        'Store the handoff para to xml
        strscreenxml = objthedll.FnDSToXML(DS)
        ' Requires a TBLCONTROLDEF table with an HDU_PK_ID column; without it this line throws.
        strPKID = DS.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")

    End Function

    ''' <summary>
    ''' Adds ItmName as a string column to the first table and writes ItmVal into each of its rows;
    ''' an empty ItmVal leaves the column null. Adding a name that already exists raises
    ''' DuplicateNameException, so each name can be assigned once per parsed dataset.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            Dim i As Integer
            For i = 0 To DSet.Tables(0).Rows.Count - 1
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(i)(ItmName) = ItmVal.ToString
                End If
            Next

        Catch
            Throw

        End Try


    End Function
End Class
End Namespace
