' Handles the vault-closing screen: each public method takes a screen XML message, parses it into
' the shared ds and ColnEntVar, reads session values from the entity collection, and returns a
' string array whose first slot is a status code and whose second is the screen XML rebuilt from
' ds along with any messages. FnInitPage loads the denomination flag and the vault denomination
' details into TBLCONTROL through FnGetDenomDet. FnSetToDB, in edit mode "E", checks and updates
' the vault through BL and DAL inside one read-committed transaction, then commits or rolls back.
' Connections in objtxn are keyed by struniqueid, so that value must be set before any connection
' is opened.
Imports WELNONO.CASHIERS.BL
Imports WELNONO.CASHIERS.DAL
Imports WELNONOGEN = WELNONO.WELNONOGEN


Partial Public Class OM_VaultClose


#Region "FN: Initiate Page FnInitPage()"

    ''' <summary>
    ''' Initiate Page. 
    ''' </summary>
    Public Function FnInitPage(ByVal strXml As String) As String()
        Try
            Dim Strpassval(2) As String
            ds.DataSetName = "DETAIL"
            ' Replaces ds with a freshly parsed DataSet and sets struniqueid, stroprBrID and
            ' strBusnsDt. The connection call and FnGetDenomDet below both depend on these, so
            ' this call must come first.
            FnAsgnXMLToStrVar(strXml, ColnEntVar, ds)

            strconn = objBConfg.GetCnStr
            objtxn.FuncCreateConnection(struniqueid, strconn)
            ' Writes the flag returned for argument "1" into the control row so the screen
            ' receives it. The incoming XML must already give TBLCONTROL a row 0, or indexing
            ' Rows(0) throws.
            strIsDenmReq = objDAL.Fn_CSH_sISDenmReq(struniqueid, "1")
            ds.Tables("TBLCONTROL").Rows(0)("IsDenmReq") = strIsDenmReq
            strBrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            strBusnsDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strBrName = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrName")
            ' Copies the branch and business date into the first cashier-detail row so they travel
            ' back in the screen XML.
            ds.Tables("CSH_tCashierDetls").Rows(0)("BrID") = strBrId
            ds.Tables("CSH_tCashierDetls").Rows(0)("BusnsDt") = strBusnsDt
            ' Mode "V" is set before FnGetDenomDet, which opens and closes its own connection
            ' under the same struniqueid.
            ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode") = "V"
            FnGetDenomDet()


            ' Slot 0 is always "-1" here. Failures reach the caller as exceptions, after Finally
            ' has closed the connection.
            Strpassval(0) = "-1"
            Strpassval(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return Strpassval
        Catch
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try
    End Function

#End Region

#Region "FN: Set TO Db FnSetToDB()"

    ''' <summary>
    ''' check whether the vault is closed or not if closed it will say saying amount debited to ur till account,you can check in the balance register 
    '''  if it is already open it will update with the new amount you have given.
    ''' </summary>
    Public Function FnSetToDB(ByVal strXml As String, ByVal allowoverride As String) As String()
        Try

            ' Parses straight into ds and ColnEntVar without going through FnAsgnXMLToStrVar, so
            ' each session field below is read one by one.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, ScrXmlSchema)

            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strBrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            strBusnsDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strBrName = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrName")
            strMnuid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            ' HDU_PK_ID must exist in the first TBLCONTROLDEF row, or this throws before any
            ' connection is opened.
            strPKID = ds.Tables("TBLCONTROLDEF").Rows(0)("HDU_PK_ID")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Connection key, for example user "U1", screen "SCR" and time "T9" give "U1SCRT9".
            struniqueid = strCrtdBy & strScreen & strDateTime
            strscreenxml = objTDll.FnDSToXML(ds)
            ' Only edit mode "E" does any work. For any other mode, or for a first-cell value
            ' other than "0" or "-1" below, control leaves the Try without a Return and the
            ' function yields Nothing.
            If mode = "E" Then
                strconn = objBConfg.GetCnStr
                blnConnOpened = objtxn.FuncCreateConnection(struniqueid, strconn)
                ' strtxnflg is set right after the transaction begins so that the Catch knows a
                ' rollback is needed.
                blnTxnBegun = objtxn.FuncBeginTransaction(struniqueid, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflg = "Y"
                objDAL.ScrXmlSchema = XMLSchema
                ' The BL call returns XML whose first-table first cell picks the branch. "0"
                ' appends validation message V053 and returns status "-1" without touching the
                ' vault, while "-1" goes on to the status check.
                StrLclRet(0) = ObjBL.FuncSelectDetails(struniqueid, strBrId, strBrName, strBusnsDt)
                dsreturn = objTDll.FnXMLToDS(StrLclRet(0), "")
                If dsreturn.Tables("Table").Rows(0)(0) = "0" Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V053", "VALIDATION", objTDll.FNReadResource("V053", strlang, "MSG"), "")
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    StrLclRet(0) = "-1"
                    Return StrLclRet
                ElseIf dsreturn.Tables("Table").Rows(0)(0) = "-1" Then
                    ' A vault status of "0" appends P018 and skips the update. Any other value
                    ' runs FuncVaultUpdate with the raw request XML, the mode and the menu id.
                    StrLclRet = objDAL.FuncChkVaultstatus(struniqueid, strBrId, strBusnsDt)
                    If StrLclRet(0) = "0" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P018", "PROCESS", objTDll.FNReadResource("P018", strlang, "MSG"), "")
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Else
                        StrLclRet = objDAL.FuncVaultUpdate(struniqueid, strBrId, strBusnsDt, strXml, strlang, mode, strMnuid)
                        ' When the update returns "-1", P017 is appended; otherwise the update's
                        ' second slot is used as the message text.
                        If StrLclRet(0) = "-1" Then
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P017", "PROCESS", objTDll.FNReadResource("P017", strlang, "MSG"), "")
                            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        Else
                            strerrmsg = StrLclRet(1)
                            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        End If
                    End If
                    ' Commits only when slot 0 is "-1". Anything else is rolled back and then
                    ' forced to "-1", so the caller always sees "-1" from this branch; for
                    ' example, the P018 path leaves "0" and rolls back.
                    If StrLclRet(0) = "-1" Then
                        objtxn.FuncCommitTransaction(struniqueid)
                        objtxn.FuncCloseConnection(struniqueid)
                    Else
                        objtxn.FuncRollbackTransaction(struniqueid)
                        StrLclRet(0) = "-1"
                        objtxn.FuncCloseConnection(struniqueid)
                    End If
                    Return StrLclRet
                End If
            End If
        Catch
            ' Rolls back only when strtxnflg is "Y", then rethrows the original exception
            ' unchanged.
            If strtxnflg = "Y" Then
                objtxn.FuncRollbackTransaction(struniqueid)
                objtxn.FuncCloseConnection(struniqueid)
            End If

            Throw
        Finally
            ' Runs on every exit, so the close is reached even after the commit and rollback paths
            ' have already closed the connection.
            objtxn.FuncCloseConnection(struniqueid)
        End Try
    End Function

#End Region

#Region "FN:Fetch Data From DB FnFetchFrmDB()"

    ''' <summary>
    ''' To fetch anything or to show any data in the screens we use this function 
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal strXml As String) As String()

        Try
            Dim objcolActnPrvlg As New Collection
            Dim strvalue As String
            Dim dstbl As New DataTable
            ' Both this call and the next line parse the same XML. The second parse targets the
            ' fresh DataSet that this call assigns to ds.
            FnAsgnXMLToStrVar(strXml, ColnEntVar, ds)
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, XMLSchema)
            strvalue = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strPKID = ds.Tables("TBLCONTROLDEF").Rows(0)("HDU_PK_ID")
            strMnuid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnsDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strDateTime = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' Rebuilds struniqueid the same way FnAsgnXMLToStrVar does. No connection is opened
            ' here, so nothing is read from the database.
            struniqueid = strCrtdBy & strScreen & strDateTime
            ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_GetDenMode") = "V"
            ' The third slot is always empty, and a new array is returned each time rather than a
            ' shared field.
            Return New String() {"-1", objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg), ""}

        Catch
            Throw
        End Try

    End Function

#End Region

#Region "Delete From DB"
    Public Function FnDeleteFrmDB(ByVal strXml As String) As String()
        Try


        Catch
            Throw
        End Try

    End Function
#End Region

#Region "Return Listitem"
    Public Function FnRtnListItem(ByVal strPurpose As String) As String
        Try

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "FnCallFrmUIEvent()"

    Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String) As Object
        ' There is no Try here, so a missing IsParent column or an empty first table throws
        ' straight to the caller.
        objXMLMsg.FuncGetXMLString(xmlstr, ColnEntVar, ds, strerrmsg, XMLSchema)
        If ds.Tables(0).Rows(0)("IsParent") = True Then
            ' evTASKNAME becomes "TopLevel D" for parent rows and "TopLevelEn" otherwise. ctrlname
            ' and Eventname are not consulted.
            objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evTASKNAME", "TopLevel D")

        Else
            objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evTASKNAME", "TopLevelEn")

        End If
        ' Reuses the StrRet field, so every call on this instance returns the same array object.
        StrRet(0) = "-1"
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
        Return StrRet
    End Function


#End Region

#Region "FN:AsignToDS "
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try

            ' Adds a string column to the first table and writes ItmVal into its first row. A
            ' column of the same name makes Add throw, and the table needs at least one row.
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "FN:XML co FnAssignXMLToStrVar()"
    Private Function FnAsgnXMLToStrVar(ByRef strXML As String, ByRef Coln() As Collection, ByRef DSet As DataSet)
        Try
            ' Because DSet and strXML are ByRef, the caller's DataSet is replaced and its XML
            ' string is rewritten from the parsed data.
            DSet = New DataSet()
            objXMLMsg.FuncGetXMLString(strXML, Coln, DSet, strerrmsg, XMLSchema)
            'set xml from Ds
            strXML = objXMLMsg.FuncSetXMLString(Coln, DSet, strerrmsg)

            With objWELNONOGEN
                ' stroprBrID, read here, is the branch that FnGetDenomDet passes to its DAL
                ' lookups.
                stroprBrID = .FnRtnEntColValue(Coln, "EVBRID")
                strUserID = .FnRtnEntColValue(Coln, "evUsrId")
                strOperation = .FnRtnEntColValue(Coln, "evOprtnTag")
                strMnuid = .FnRtnEntColValue(Coln, "evMnuId")
                strScrID = .FnRtnEntColValue(Coln, "evScrId")
                strLogDt = .FnRtnEntColValue(Coln, "evLogDt")
                strCyID = .FnRtnEntColValue(Coln, "EVBRCYID")
                strBusnsDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                strlang = .FnRtnEntColValue(Coln, "evUsrBrwLang")
                ' Same key format as in FnSetToDB: user id, screen id and evDateTime joined
                ' together.
                struniqueid = strUserID & strScrID & .FnRtnEntColValue(Coln, "evDateTime")
            End With

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Fn:Get Denom Details"
    Private Function FnGetDenomDet() As String
        Try
            Dim strDenomIDs As String
            Dim strVltGrpID As String
            Dim arrDenom(2) As String
            strconn = objBConfg.GetCnStr
            objtxn.FuncCreateConnection(struniqueid, strconn)
            ' The group lookup uses branch stroprBrID, code "000" and the business date. A result
            ' of "0" leaves strVltGrpID as Nothing.
            arrDenom(1) = objDAL.Fn_CSH_sSelVaultInsGrpID(struniqueid, stroprBrID, "000", strBusnsDt)
            arrDenom(0) = objDAL.Fn_CSH_sSelGenVaultAC(struniqueid, "VLT")

            If Not arrDenom(1) = "0" Then
                strVltGrpID = arrDenom(1)
            End If

            'get denom details
            If Not arrDenom(0) = "0" Then
                ' For example, account "A" and group "G" give "A,G". With group "0" the list is
                ' "A,", and with account "0" it is just the group id.
                strDenomIDs = arrDenom(0) & "," & strVltGrpID
            Else
                strDenomIDs = strVltGrpID
            End If

            ' The two DAL lookups below receive the combined list: the vault account and the
            ' vault's instrument group.
            If Not strDenomIDs = "0" Then
                arrDenom = objDAL.Fn_CSH_sSelVaultDenmDetls(struniqueid, "VLT", strDenomIDs, stroprBrID, strBusnsDt)
                ' Only on "-1" is the detail XML stored and the per-currency sums fetched;
                ' otherwise DenomXml is cleared.
                If arrDenom(0) = "-1" Then
                    ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = arrDenom(1)
                    'Getting Details as Sum
                    arrDenom = objDAL.Fn_CSH_sSelVaultDenomSum(struniqueid, "VLT", strDenomIDs, stroprBrID, strBusnsDt)
                    If arrDenom(0) = "-1" Then
                        Dim dsCySum As DataSet
                        Dim dsnewtbl As New DataSet
                        Dim dsrowins As DataRow
                        Dim dsColn As DataColumnCollection
                        dsnewtbl.Tables.Add("Table")
                        dsColn = dsnewtbl.Tables(0).Columns
                        dsnewtbl.Tables(0).TableName = "ITEMDET"
                        Dim i As Integer
                        dsnewtbl.DataSetName = "DenomDet"
                        With dsColn
                            .Add("CyID", System.Type.GetType("System.String"))
                            .Add("Amount", System.Type.GetType("System.String"))
                            .Add("DenAmt", System.Type.GetType("System.String"))
                        End With
                        dsCySum = objTDll.FnXMLToDS(arrDenom(1), "")
                        ' One empty row is added up front, so ITEMDET always has at least one row
                        ' and stays blank if there are no sums. The loop fills row i and adds a
                        ' row only for i > 0, so two sum rows give exactly two rows.
                        dsrowins = dsnewtbl.Tables(0).NewRow
                        dsnewtbl.Tables(0).Rows.Add(dsrowins)
                        If dsCySum.Tables.Count <> 0 AndAlso dsCySum.Tables(0).Rows.Count <> 0 Then
                            With dsnewtbl.Tables(0)
                                For i = 0 To dsCySum.Tables(0).Rows.Count - 1
                                    If i > 0 Then .Rows.Add(.NewRow())
                                    With .Rows(i)
                                        ' Amount and DenAmt both take the sum row's Total value.
                                        .Item("CyID") = dsCySum.Tables(0).Rows(i).Item("CyID")
                                        .Item("Amount") = dsCySum.Tables(0).Rows(i).Item("Total")
                                        .Item("DenAmt") = dsCySum.Tables(0).Rows(i).Item("Total")
                                    End With
                                Next
                            End With
                        End If
                        ' DenomDet is set only when the sum call returns "-1", while DenomXml was
                        ' already set before that call.
                        ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomDet") = objTDll.FnXMLInAttrFrmt(dsnewtbl)
                    End If
                    arrDenom(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                Else
                    arrDenom(0) = "-1"
                    ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""

                End If
            Else
                arrDenom(0) = "-1"
                ds.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml") = ""
            End If
            ' Returns "-1" on both cleared paths. On the detail path it returns whatever status
            ' the sum call gave.
            Return arrDenom(0)
        Catch
            Throw
        Finally
            ' Closes the connection opened at the top under struniqueid on every exit, including
            ' when an exception is thrown.
            objtxn.FuncCloseConnection(struniqueid)
        End Try
    End Function
#End Region

#Region "FN: Set & Get the Property"

    ''' <summary>
    ''' Backs onto XMLSchema, which every parse in the class uses and FnSetToDB hands to objDAL.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            ' Set this before calling the public methods that parse, since each parse reads
            ' XMLSchema at the time of the call.
            XMLSchema = value
        End Set
    End Property


    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

#End Region

End Class
