' Serves a cashier denomination view screen. Each public entry point gets the screen's XML
' message, and FnAsgnXMLToStrVar parses it into ColnEntVar and dsCsh and copies session values
' into fields: user, menu, branch, business date and operation tag. FnInitPage opens a connection,
' records whether denominations are required and sets defaults in TBLCONTROL. FnSetToDB with
' operation "E" runs FnGetDenomDetl, which picks the cashier or vault account and loads
' denomination details and per-currency totals into TBLCONTROL. Results go back as a three-slot
' string array, normally "-1" first and the reserialized XML second, and connections are keyed by
' strUniqueID, so the parse must run first.
Imports System.Collections.ObjectModel
Imports WELNONOFRW.FRW.CBS_Config
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDenomination
Imports WELNONOFRW.FRW.TTUtils

Public Class OM_CSHDenmView

#Region "Declaration"
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Every call made through this object passes strUniqueID first, the same key used to open and
    ''' close the connection.
    ''' </summary>
    Dim objDALTxn As New WELNONO.CASHIERS.DAL.DAL_CSHDenmView
    Dim objDenom As New WELNONOFRW.FRW.TTDenomination.clsDenomination

    Private _ParentMnuId As String
    Private _ParentScrId As String
    Private _ParentXML As String

    ''--------------------------------------------
    Dim strCshrID As String '- Contains the Cashier ID of the current logged in user
    ''' <summary>
    ''' Schema passed to every parse of the incoming XML; it is set from outside through
    ''' ScrXmlSchema.
    ''' </summary>
    Dim XMLSchema As String

    Dim _ScrXmlCaption As String

    Dim strUserID As String 'UserID
    Dim strLogDt As String
    Dim strMnuID As String '- the screen id which is calling this procedure (if menu id)
    Dim strScrID As String '- the screen id which is calling this procedure (if another screen id if this screen id is invoked via another screen)
    Dim strLang As String
    Dim strScrKeyVal As String
    Dim strOperation As String 'Operation to perform (N/V/U/D/S/H/G/M)
    Dim strBrID As String 'The current Logon branch of the user or else a Select branch ID.
    Dim strBusnDt As String 'branch date
    Dim strErrMsg As String 'Holds the error message, if any
    ''' <summary>
    ''' Built as user ID, menu ID and log date joined together; it names the connection, so open,
    ''' query and close must all see the same value.
    ''' </summary>
    Dim strUniqueID As String
    Dim strAcctID As String
    Dim strDateTime As String
    Dim strConn As String

    ''' <summary>
    ''' Entity-variable collections filled by each parse and written back into the outgoing XML with
    ''' dsCsh.
    ''' </summary>
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' Replaced by a new DataSet on every parse; the methods read and write its TBLCONTROL and
    ''' CSH_tCashierEntity tables, which must each hold at least row 0.
    ''' </summary>
    Dim dsCsh As New DataSet
    Dim strIsDenmReq As String
#End Region

#Region "Page Specific Functions"
    'Used to assign the Default Task Permission thru Class
    Public Function FnTaskGroup(ByRef dsTask As DataSet, ByVal CtlID As String, Optional ByVal yRnEnable As Char = Nothing, Optional ByVal yRnVisible As Char = Nothing, Optional ByVal yRnReadOnly As Char = Nothing, Optional ByVal yRnRowHide As Char = Nothing, Optional ByVal yRnClearCtl As Char = Nothing, Optional ByVal FocusToCtlID As String = Nothing, Optional ByVal IsNewDataRow As Boolean = False)
        Try
            ' Starts at the last existing row, so without IsNewDataRow the call overwrites that
            ' row. An empty table then gives index -1, which throws.
            Dim i As Integer = dsTask.Tables("TBLOMTASK").Rows.Count - 1
            ' Appends one row and writes it. Example: with 3 rows, i goes from 2 to 3, 3 <= 3 adds
            ' a row, and row 3 is filled.
            If IsNewDataRow = True Then
                i = i + 1
                If dsTask.Tables("TBLOMTASK").Rows.Count <= i Then
                    Dim drTskAuth As DataRow = dsTask.Tables("TBLOMTASK").NewRow()
                    dsTask.Tables("TBLOMTASK").Rows.Add(drTskAuth)
                End If
            End If
            dsTask.Tables("TBLOMTASK").Rows(i).Item("CTLID") = CtlID

            ' Omitted Char arguments default to Nothing (Chr(0)), so an omitted flag writes an
            ' empty string instead of a character.
            If yRnEnable <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(i).Item("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(i).Item("ENABLE") = ""
            End If
            If yRnVisible <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(i).Item("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(i).Item("VISIBLE") = ""
            End If
            If yRnReadOnly <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(i).Item("READONLY") = yRnReadOnly
            Else
                dsTask.Tables("TBLOMTASK").Rows(i).Item("READONLY") = ""
            End If
            If yRnRowHide <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(i).Item("ROWHIDE") = yRnRowHide
            Else
                dsTask.Tables("TBLOMTASK").Rows(i).Item("ROWHIDE") = ""
            End If
            If yRnClearCtl <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(i).Item("CLEARCTL") = yRnClearCtl
            Else
                dsTask.Tables("TBLOMTASK").Rows(i).Item("CLEARCTL") = ""
            End If
            If FocusToCtlID <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(i).Item("FOCUSTOCTRL") = FocusToCtlID
            Else
                dsTask.Tables("TBLOMTASK").Rows(i).Item("FOCUSTOCTRL") = ""
            End If
        Catch
            Throw
        Finally
        End Try
    End Function

    'Called from IBS. Fetches the Required data records into the Root DataSet object from the database and returns the resultant XML to IBS.
    Public Function FnFetchFrmDB(ByVal strXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim arrMsg(2) As String

            dsCsh = New DataSet

            ' FnAsgnXMLToStrVar below parses strXml again into a fresh DataSet and sets the
            ' session fields, so dsCsh ends up holding that second parse.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, strErrMsg, XMLSchema)
            FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)

            ' Only "N" clears the record status. The other listed tags fall through to the common
            ' serialization, as does any unlisted tag.
            Select Case strOperation
                Case "N"
                    objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")
                    arrMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, strErrMsg)

                Case "V"
                Case "U"
                Case "M"
                Case "H"
                Case "G"

            End Select

            ' "-1" in the first slot is the status the callers and the data layer treat as
            ' success; the second slot carries the reserialized XML.
            arrMsg(0) = "-1"
            arrMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, strErrMsg)
            Return arrMsg
        Catch
            Throw
        End Try
    End Function

    Public Function FnSetToDB(ByVal strXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim arrMsg(2) As String
            ' Replaces dsCsh and refreshes strOperation, strBrID, strBusnDt and strUniqueID before
            ' FnGetDenomDetl reads them.
            FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)

            ' Only "E" does any work. For any other tag the array is returned with all three slots
            ' still Nothing.
            Select Case strOperation
                Case "E"
                    arrMsg = FnGetDenomDetl()
            End Select
            Return arrMsg
        Catch
            Throw
        End Try
    End Function

    'Called from IBS. Resets the data records corresponding to the Root DataSet object according to the specified condition on the database.
    Public Function FnDeleteFrmDB(ByVal strXml As String, ByVal AllowOverride As Boolean) As String()
        Try
        Catch
            Throw
        End Try
    End Function

    'Gets a specific column value from a specified collection depending on the command specified in strPurpose.
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strXml As String) As String
        Try
        Catch
            Throw
        End Try
    End Function

    Public Function FnInitPage(ByVal strXmlMsg As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim arrMsg(2) As String
            dsCsh = New DataSet

            FnAsgnXMLToStrVar(strXmlMsg, ColnEntVar, dsCsh)

            ' Opened under strUniqueID and closed in the Finally block, so the connection is
            ' released even when a step throws.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            ''Denomination required or not ?
            strIsDenmReq = objDALTxn.Fn_CSH_sISDenmReq(strUniqueID, "1")
            dsCsh.Tables("TBLCONTROL").Rows(0)("IsDenmReq") = strIsDenmReq

            objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")

            dsCsh.Tables("TBLCONTROL").Rows(0).Item("BusnDt") = strBusnDt

            ' Sets the screen's denomination mode to "V" and copies the session branch into the
            ' cashier entity before serializing.
            dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_GetDenMode") = "V"
            dsCsh.Tables("CSH_tCashierEntity").Rows(0).Item("BrID") = strBrID

            arrMsg(0) = "-1"
            arrMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, strErrMsg)
            Return arrMsg
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    Public Function FnCallFrmUIEvent(ByVal strXmlMsg As String, ByVal CtlID As String, ByVal EventName As String, ByVal AllowOverride As Boolean) As String()
        Try
        Catch
            Throw
        End Try
    End Function

    'This Function is used to Assign the XML Values to String Variables
    Private Function FnAsgnXMLToStrVar(ByRef strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet)
        Try
            ' The caller's DataSet variable is replaced because DS is passed ByRef. This is how
            ' dsCsh is reset on every entry point.
            DS = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, Coln, DS, strErrMsg, XMLSchema)
            ' Writes the reserialized message back through the ByRef parameter, so the caller's
            ' local copy holds the normalized XML.
            strXML = objXMLMsg.FuncSetXMLString(Coln, DS, strErrMsg)
            With objBnkSysGen
                strUserID = .FnRtnEntColValue(Coln, "evUsrId")
                strOperation = .FnRtnEntColValue(Coln, "evOprtnTag")
                strMnuID = .FnRtnEntColValue(Coln, "evMnuId")
                strScrID = .FnRtnEntColValue(Coln, "evScrId")
                strLogDt = .FnRtnEntColValue(Coln, "evLogDt")
                strDateTime = .FnRtnEntColValue(Coln, "evDateTime")
                strBusnDt = .FnRtnEntColValue(Coln, "EVBUSNSDT")
                strLang = .FnRtnEntColValue(Coln, "evUsrBrwLang")
                strBrID = .FnRtnEntColValue(Coln, "evBrID")
            End With
            ' Example: user "U1", menu "M2" and log date "L3" give the key "U1M2L3".
            strUniqueID = strUserID & strMnuID & strLogDt
            strScrKeyVal = "BrID|BusnDt|CashierID"

            ' Throws if CSH_tCashierEntity is missing or empty, so every message must carry at
            ' least one cashier row.
            strCshrID = DS.Tables("CSH_tCashierEntity").Rows(0).Item("CashierID")

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

    Private Function FnGetDenomDetl() As String()
        Try
            Dim i As Integer
            Dim strGrpID As String
            Dim arrMsg(2) As String
            Dim strVltAcctID As String

            ' FnSetToDB opens no connection before this point, so this method opens and closes its
            ' own.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            strAcctID = dsCsh.Tables("TBLCONTROL").Rows(0).Item("AcctID")

            ' An empty AcctID in TBLCONTROL is filled with the cashier's vault account for the
            ' branch. A result of "0" means none was found, and AcctID is then left empty.
            If strAcctID = "" Then
                arrMsg(0) = objDALTxn.Fn_CSH_sSelVaultAcctID(strUniqueID, strBrID, strCshrID)
                If arrMsg(0) <> "0" Then
                    strAcctID = arrMsg(0)
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("AcctID") = strAcctID
                End If
            End If

            ' Finds the general "VLT" account. If the call returns "0", strVltAcctID stays
            ' Nothing, which VB string comparison treats like "".
            arrMsg(0) = objDALTxn.Fn_CSH_sSelGenVaultAC(strUniqueID, "VLT")
            If arrMsg(0) <> "0" Then
                strVltAcctID = arrMsg(0)
            End If

            ' A matching account means the request is for the vault itself, and the vault account
            ' ID then serves as the group ID. Otherwise the cashier's group for the business date
            ' is looked up.
            If strAcctID <> strVltAcctID Then
                arrMsg(0) = objDALTxn.Fn_CSH_sSelCSHInsGrpID(strUniqueID, strBrID, strCshrID, strBusnDt, "")
            Else
                arrMsg(0) = strVltAcctID
            End If

            ' If no group is found ("0" or Nothing), nothing is loaded and the current XML is
            ' returned with status "-1".
            If arrMsg(0) <> "0" And arrMsg(0) <> Nothing Then
                strGrpID = arrMsg(0)

                If strGrpID <> "0" And strAcctID <> strVltAcctID Then
                    ' Example: AcctID "A1" and vault "V9" differ, so the "CSH" details for the
                    ' group are read. A failed call still yields "-1" with an empty DenomXml, so
                    ' the screen shows no details instead of an error.
                    arrMsg = objDALTxn.Fn_CSH_sSelCSHDenmDetls(strUniqueID, "CSH", strGrpID, strBrID, strBusnDt)
                    If arrMsg(0) = "-1" Then
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = arrMsg(1)
                        arrMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, strErrMsg)
                    Else
                        arrMsg(0) = "-1"
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = ""
                    End If
                ElseIf strGrpID <> "0" And strAcctID = strVltAcctID Then
                    ' Vault path: the details are read by the vault account ID with type "VLT"
                    ' instead of by the group ID.
                    arrMsg = objDALTxn.Fn_CSH_sSelVaultDenmDetls(strUniqueID, "VLT", strVltAcctID, strBrID, strBusnDt)
                    If arrMsg(0) = "-1" Then
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = arrMsg(1)
                    Else
                        arrMsg(0) = "-1"
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = ""
                    End If
                Else
                    arrMsg(0) = "-1"
                    dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomXml") = ""
                End If

                ' Totals follow the same choice of path. They replace arrMsg, so the details XML
                ' serialized above is not what is returned.
                If strAcctID <> strVltAcctID Then
                    arrMsg = objDALTxn.Fn_CSH_sSelCSHDenomSum(strUniqueID, "CSH", strGrpID, strBrID, strBusnDt)
                Else
                    arrMsg = objDALTxn.Fn_CSH_sSelVaultDenomSum(strUniqueID, "VLT", strVltAcctID, strBrID, strBusnDt)
                End If

                ' If the totals call does not return "-1", its array goes back to the caller
                ' unchanged.
                If arrMsg(0) = "-1" Then
                    Dim DrItemDet As DataRow
                    Dim DSCyDet As DataSet
                    Dim dsDenom As DataSet = New DataSet

                    ''Create a Dataset
                    Dim objColnDet As DataColumnCollection
                    dsDenom.Tables.Add("Table")
                    objColnDet = dsDenom.Tables(0).Columns
                    dsDenom.Tables(0).TableName = "ITEMDET"
                    dsDenom.DataSetName = "DenomDet"
                    With objColnDet
                        .Add("CyID", Type.GetType("System.String"))
                        .Add("Amount", Type.GetType("System.String"))
                        .Add("DenAmt", Type.GetType("System.String"))
                    End With

                    ' Turns the totals XML into a DataSet. Its first table is expected to have
                    ' CyID and Total columns.
                    DSCyDet = objTDll.FnXMLToDS(arrMsg(1), "")
                    ' The first currency's totals fill the row added here; each further currency
                    ' gets a row of its own.
                    DrItemDet = dsDenom.Tables(0).NewRow()
                    dsDenom.Tables(0).Rows.Add(DrItemDet)

                    If DSCyDet.Tables.Count <> 0 Then
                        If dsDenom.Tables(0).Rows.Count <> 0 Then
                            ' Builds one ITEMDET row per currency, with Total copied into both
                            ' Amount and DenAmt. Example: two currencies fill row 0 and add row 1.
                            ' With no currencies, the single blank row stays.
                            For i = 0 To DSCyDet.Tables(0).Rows.Count - 1
                                If i > 0 Then dsDenom.Tables(0).Rows.Add(dsDenom.Tables(0).NewRow())
                                With dsDenom.Tables(0).Rows(i)
                                    .Item("CyID") = DSCyDet.Tables(0).Rows(i).Item("CyID")
                                    .Item("Amount") = DSCyDet.Tables(0).Rows(i).Item("Total")
                                    .Item("DenAmt") = DSCyDet.Tables(0).Rows(i).Item("Total")
                                End With
                            Next
                            ' Stored in attribute-style XML so the screen gets the per-currency
                            ' totals alongside the details XML.
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = objTDll.FnXMLInAttrFrmt(dsDenom)
                        Else
                            dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = ""
                        End If
                    Else
                        dsCsh.Tables("TBLCONTROL").Rows(0).Item("CSHDenmDetl_DenomDet") = ""
                    End If
                    arrMsg(0) = "-1"
                    arrMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, strErrMsg)
                End If
            Else
                arrMsg(0) = "-1"
                arrMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, strErrMsg)
            End If
            Return arrMsg
        Catch
            Throw
        Finally

            ' Closes the connection opened at the start of this method, whichever branch was
            ' taken.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    Public Property ParentScrId() As String
        Get
            Return _ParentScrId
        End Get
        Set(ByVal value As String)
            _ParentScrId = value
        End Set
    End Property

    Public Property ParentMnuId() As String
        Get
            Return _ParentMnuId
        End Get
        Set(ByVal value As String)
            _ParentMnuId = value
        End Set
    End Property

    Public Property ParentXML() As String
        Get
            Return _ParentXML
        End Get
        Set(ByVal value As String)
            _ParentXML = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the schema used by every parse in this class, so it has to be set before any entry
    ''' point is called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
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

End Class
