' Serves one cashier-entity maintenance screen on the server side. Each public entry point takes
' the screen's XML and splits it into entity variables (colnEntVar) and a DataSet (ds). It copies
' session and key values from them into class fields, then branches on the operation tag held in
' strmode. Saves run key and account validation in BL_CashierEntity, then write the cashier record
' through DAL_CashierEntity and write pending or draft entries through TTUnAuthorized or
' DAL_Draft, all inside one ReadCommitted transaction that objtxn holds under the struniqueid key.
' Replies are string arrays: element 0 is the status, "-1" for success and "0" or a passed-through
' code otherwise, and element 1 is the rebuilt screen XML with appended messages. All working
' values live in instance fields shared by the methods, so every call overwrites what the previous
' call left.
Option Strict Off
Option Explicit On

Imports WELNONO.CASHIERS.OM
Imports System.Data
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDraft
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports TTDataAccess.FRW.TTDataAccess
Imports DAL_WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN


Namespace Global.WELNONO.Cashier_OM

''' <summary>
''' Holds one request's working state in instance fields rather than locals. The methods read and
''' write the same DataSets, arrays and key strings, so two calls running at once on the same
''' instance would overwrite each other's values.
''' </summary>
Public Class OM_CashierEntity

    ''' <summary>
    ''' Filled by FnAsgnXMLToStrVar from the request's AcctID column. Together with strBusnDt, the
    ''' session business date, it is passed to Fn_CSH_sBaln_INS when an approval succeeds.
    ''' </summary>
    Private strAcctID As String
    Private strBusnDt As String

    ''' <summary>
    ''' Caption text handed to BL_CashierEntity before key validation in the M, V and N fetch modes;
    ''' the save path in FnSetToDB does not pass it on.
    ''' </summary>
    Private _ScrXmlCaption As String


    	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' Property Procedure - Get method
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
	' Returns [READ]
	''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Message XML built up by FuncAppendMessage and written into each reply by FuncSetXMLString.
    ''' In some failure branches it is replaced outright by the message text a BL or DAL call
    ''' returned.
    ''' </summary>
    Private strerrmsg As String
    ''' <summary>
    ''' Schema handed to every FuncGetXMLString parse and copied into objbl and objdal before they
    ''' receive XML.
    ''' </summary>
    Private _ScrXmlSchema As String
    Property ScrXmlSchema() As String
        Get
            Return (_ScrXmlSchema)
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Dim dsUnAuth As DataSet
    Dim dt As New DataTable
    Dim strscreenxml As String
    Dim strconn As String
    Dim strunqid As String
    ''' <summary>
    ''' StrRet and StrLclRet are declared with upper bound 2, so each has three elements; element 0
    ''' is read as the status and element 1 as XML. Results from BL, DAL, draft and unauthorized
    ''' calls replace the whole array rather than filling it.
    ''' </summary>
    Dim StrRet(2) As String
    Dim strdraft As String
    Dim strstatus As String
    Dim StrLclRet(2) As String
    Dim strchanges As String
    Dim strcashname As String
    Dim struniqueid As String
    ''' <summary>
    ''' Operation tag read from evOprtnTag. FnSetToDB acts on NC, GC, MC, NF, GF, A, R and D;
    ''' FnFetchFrmDB acts on U, M, V, N, G and H.
    ''' </summary>
    Dim strmode As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    ''' <summary>
    ''' Snapshot of ds taken after a successful pending-path insert in NC/GC; it becomes the XML
    ''' stored with the unauthorized entry.
    ''' </summary>
    Dim strScrChangXML As String
    ''' <summary>
    ''' Record key built by FnAsgnXMLToStrVar as BrID|CashierID|CyID; it identifies the record to
    ''' the unauthorized and draft stores.
    ''' </summary>
    Dim strScrMnVal As String
    Dim strscreen As String
    Dim strKeyFld As String
    ''' <summary>
    ''' HDU_PK_ID from TBLCONTROLDEF; it selects the draft or stored entry used by the G, GF, GC, U
    ''' and H modes.
    ''' </summary>
    Dim strPKID As String
    Dim strTblName As String
    Dim strid As String
    Dim strMsgID As String
    Dim strlinkid As String
    Dim strprid As String, strproductid As String
    ''' <summary>
    ''' Set to "Y" right after a transaction begins, so the Catch blocks know that a rollback is
    ''' due.
    ''' </summary>
    Dim strtxnflag As String
    Dim strcashid As String
    Dim strLang As String
    Dim strDatetime As String
    Dim strBrID As String, strCyID As String
    ''' <summary>
    ''' Entity variables filled by FuncGetXMLString, holding session values such as evMnuId,
    ''' evUsrId, evBrId and evOprtnTag. They are read through FnRtnEntColValue and written back into
    ''' every reply by FuncSetXMLString.
    ''' </summary>
    Dim colnEntVar() As Collection
    ''' <summary>
    ''' Key values for FuncCSHSelCashMasDet, added in the order BrID then CashierID. FnRtnListItem
    ''' also passes this field along as it stands.
    ''' </summary>
    Dim colparam As Collection
    Dim colln As Collection
    Dim DsMst As New DataSet
    Dim objds As New DataSet
    Dim dsnew As New DataSet
    Dim dsobj As New DataSet
    Dim objds1 As New DataSet
    Dim dsapp As New DataSet
    ''' <summary>
    ''' Copy of ds that receives the extra audit columns before an insert or update. Because it is a
    ''' copy, ds keeps its original columns for the reply XML.
    ''' </summary>
    Dim dsby As New DataSet
    Dim dsdraft As New DataSet
    ''' <summary>
    ''' Request data: CSH_tCashierEntity holds the cashier row, TBLCONTROL carries OprBrId, and
    ''' TBLCONTROLDEF carries the draft or pending key HDU_PK_ID.
    ''' </summary>
    Dim ds As New DataSet
    Dim dscashname As New DataSet
    Dim dsHis As New DataSet
    Dim dssel As New DataSet
    Dim ds1 As New DataSet
    Dim dssupd As New DataSet
    Dim tranmode1 As Boolean
    Dim tranmode2 As Boolean
    Dim _ParentMnuId As String
    ''' <summary>
    ''' When set to a non-empty menu id, saves that need approval also register ParentXML under that
    ''' menu id before the cashier's own entry, unless the parent already has a pending entry.
    ''' </summary>
    Public Property ParentMnuId() As String
        Get
            Return (_ParentMnuId)
        End Get
        Set(ByVal Value As String)
            _ParentMnuId = Value
        End Set
    End Property

    Dim _ParentScrId As String
    Public Property ParentScrId() As String
        Get
            Return (_ParentScrId)
        End Get
        Set(ByVal Value As String)
            _ParentScrId = Value
        End Set
    End Property
    Dim _ParentXML As String
    Public Property ParentXML() As String
        Get
            Return (_ParentXML)
        End Get
        Set(ByVal Value As String)
            _ParentXML = Value
        End Set
    End Property

    Dim objBLBusnVal As New clsBLBusnValidation

    Dim objdal As New DAL_CashierEntity
    Dim objbl As New BL_CashierEntity


    Dim objxml As New clsXMLMessage
    Dim objsys As New DAL_WELNONO.clsWELNONO
    Dim objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Dim objdraft As New DAL_Draft
    Dim objuna As New TTUnAuthorized
    ''' <summary>
    ''' Connection and transaction manager addressed by struniqueid. Each public method that opens a
    ''' connection here closes it in its Finally block.
    ''' </summary>
    Dim objtxn As New DAComCon

    Dim objtll As New StrManip
    Dim objconfig As New CBS_Config
    ''' <summary>
    ''' Writes a new record, modification, draft, approval, rejection or delete, chosen by strmode.
    ''' Every write runs in one transaction that is committed only when the final status is "-1" and
    ''' rolled back otherwise. AllowOverride is passed unchanged to the DAL insert and update calls.
    ''' A strmode outside the handled tags reaches End Function without a Return, and the caller
    ''' receives Nothing.
    ''' </summary>
    Public Function FnSetToDB(ByVal strXml As String, ByVal AllowOverride As String) As String()
        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-0.4" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            '<DECLARATION>
            colparam = New Collection
            ' Starts from empty DataSets instead of those left by an earlier call on this
            ' instance.
            dsby = New DataSet
            ds = New DataSet
            '</DECLARATION>

            '<INITIALISATION>
            objxml.FuncGetXMLString(strXml, colnEntVar, ds, strerrmsg, ScrXmlSchema)
            ' Parses the XML again to fill the key and session fields. This must run before the
            ' next lines, because it sets struniqueid, and the connection is created under that
            ' key.
            FnAsgnXMLToStrVar(strXml, colnEntVar, ds)
            strconn = objconfig.GetCnStr
            ' Opens the connection under struniqueid. Every later objtxn, BL, DAL, draft and
            ' unauthorized call in this method passes that same key.
            tranmode1 = objtxn.FuncCreateConnection(struniqueid, strconn)


            '</INITIALISATION>

            '<AUTHORISATION>
            If strmode = "NC" Or strmode = "GC" Then
                ' A new record (NC) and a save started from a draft (GC) share this path; only GC
                ' also removes the draft at the end.
                objbl.ScrXmlSchema = _ScrXmlSchema
                ' Key validation runs first. A "0" result returns at once with its messages; no
                ' transaction has begun yet, so there is nothing to roll back.
                StrLclRet = objbl.FnKeyvaldtn(struniqueid, objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg))
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    ' OprBrId is rewritten from the session's evBrId before each reply is
                    ' serialized, here and in every other reply branch.
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If
                ' Account validation checks the current ds. On success, its returned XML is parsed
                ' back into colnEntVar and ds, so any values it sets are the ones inserted.
                StrLclRet = objbl.FnAccvald(struniqueid, objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg))
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If
                objxml.FuncGetXMLString(StrLclRet(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)
                objdal.ScrXmlSchema = _ScrXmlSchema
                Dim strApprove, strcashid As String
                strcashid = ds.Tables(0).Rows(0).Item("CashierID")

                ' CODE TO CHECK SI ACCT ID ASSOCIATED WITH SOMEOTHER CASHIER -- START
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                ' A "-1" from the account check is the rejection case here. V098 is appended and
                ' status "0" is returned, still before any transaction begins.
                If objdal.Fn_CSH_tChkCshAcctID(struniqueid, ds.Tables("CSH_tCashierEntity").Rows(0).Item("BrID"), ds.Tables("CSH_tCashierEntity").Rows(0).Item("AcctID")) = "-1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V098", "Validation", objtll.FNReadResource("V098", strLang, "MSG"))
                    StrLclRet(0) = "0"
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If

                ' A FnChkApprv result of "0" means the screen has no approval step, so the record
                ' is written as approved at once. Any other result sends the record down the
                ' pending path.
                StrLclRet = objuna.FnChkApprv(struniqueid, strscreen)

                ' The transaction begins only after all validation, so the early returns above
                ' need no rollback. Setting strtxnflag then arms the rollback in Catch.
                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                If StrLclRet(0) = "0" Then
                    ' Auto-approval: the audit columns mark the row as approved, with LstApprvdBy
                    ' set to AUTO and the approval date equal to the creation date.
                    dsby = ds.Copy
                    FnAssignToDS(dsby, "SendToEdit", "N")
                    FnAssignToDS(dsby, "Approve", "Y")
                    FnAssignToDS(dsby, "CrtdDt", strCrtdDt)
                    FnAssignToDS(dsby, "CrtdBy", strCrtdBy)
                    FnAssignToDS(dsby, "Reject", "N")
                    FnAssignToDS(dsby, "LstApprvdDt", strCrtdDt)
                    FnAssignToDS(dsby, "LstApprvdBy", "AUTO")
                    strApprove = "Y"
                    'Inserting into Approved table
                    StrLclRet = objdal.FuncsCSHInsCashMasDet(struniqueid, objxml.FuncSetXMLString(colnEntVar, dsby, strerrmsg), strApprove, AllowOverride)
                Else
                    'Inserting into Draft table
                    dsby = ds.Copy
                    ' Pending path: the row is inserted with Approve N and SendToEdit Y and
                    ' without the approval-date columns. The XML comes from FnDSToXML, while the
                    ' approved insert above uses FuncSetXMLString, which is also given colnEntVar.
                    strApprove = "N"
                    FnAssignToDS(dsby, "SendToEdit", "Y")
                    FnAssignToDS(dsby, "Approve", "N")
                    FnAssignToDS(dsby, "CrtdDt", strCrtdDt)
                    FnAssignToDS(dsby, "CrtdBy", strCrtdBy)
                    FnAssignToDS(dsby, "Reject", "N")
                    StrLclRet = objdal.FuncsCSHInsCashMasDet(struniqueid, objtll.FnDSToXML(dsby), strApprove, AllowOverride)
                    ' On a successful insert, the screen XML is kept for the pending entry.
                    ' strApprove is "N" in this branch, so P006 is the message appended. Any other
                    ' insert result is turned into "0", which skips the pending-entry steps that
                    ' follow.
                    If StrLclRet(0) = "-1" Then
                        strScrChangXML = objtll.FnDSToXML(ds)
                        If strApprove = "Y" Then
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P020", "PROCESS", objtll.FNReadResource("P020", strLang, "MSG"))
                        Else
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P006", "PROCESS", objtll.FNReadResource("P006", strLang, "MSG"))
                        End If
                    Else
                        StrLclRet(0) = "0"
                    End If
                    ' With a parent menu id: if the parent has no pending entry (fetch "0"),
                    ' ParentXML is registered first and the cashier entry only if that insert
                    ' returns "-1". If the parent already has an entry, only the cashier entry is
                    ' added. Any result other than "-1" becomes "0". Example: parent fetch "0",
                    ' parent insert "-1", cashier insert "5" gives status "0", and the transaction
                    ' rolls back.
                    If _ParentMnuId <> "" And StrLclRet(0) = "-1" Then
                        StrLclRet = objuna.FnFetchFrmUnAuth(struniqueid, _ParentMnuId, strScrMnVal, strBrID)
                        If StrLclRet(0) = "0" Then
                            StrLclRet = objuna.FnInsertUnAuth(struniqueid, _ParentMnuId, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, _ParentXML)
                            If StrLclRet(0) = "-1" Then
                                StrLclRet = objuna.FnInsertUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, strScrChangXML)
                                If StrLclRet(0) <> "-1" Then
                                    StrLclRet(0) = "0"
                                End If
                            Else
                                StrLclRet(0) = "0"
                            End If
                        Else
                            StrLclRet = objuna.FnInsertUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, strScrChangXML)
                            If StrLclRet(0) <> "-1" Then
                                StrLclRet(0) = "0"
                            End If
                        End If
                    ElseIf StrLclRet(0) = "-1" Then
                        StrLclRet = objuna.FnInsertUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, strScrChangXML)
                        If StrLclRet(0) <> "-1" Then
                            StrLclRet(0) = "0"
                        End If
                    End If
                End If
                ' A GC save also deletes the draft named by strPKID. A delete result of "0"
                ' appends P027 and sets status "0", which leads to the rollback below; any other
                ' delete result leaves "-1".
                If strmode = "GC" And StrLclRet(0) = "-1" Then
                    StrRet = objdraft.FnDeleteDraft(struniqueid, strPKID)
                    If StrRet(0) = "0" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P027", "PROCESS", objtll.FNReadResource("P027", strLang, "MSG"))
                        StrLclRet(0) = "0"
                    Else
                        StrLclRet(0) = "-1"
                    End If
                End If
                ' P020 is added only for an auto-approved save; a pending save already carries
                ' P006 from the insert step.
                If StrLclRet(0) = "-1" Then
                    If strApprove = "Y" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P020", "PROCESS", objtll.FNReadResource("P020", strLang, "MSG"))
                    End If
                    objtxn.FuncCommitTransaction(struniqueid)
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "E001", "ERROR", objtll.FNReadResource("E001", strLang, "MSG"))
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                ' Commit or rollback has already been decided by this point. The status tells the
                ' caller which: "-1" when committed, "0" when rolled back.
                If StrLclRet(0) <> "-1" Then
                    StrLclRet(0) = "0"
                End If
                Return StrLclRet

                '</AUTHORISATION>
            ElseIf strmode = "MC" Then
                '<CONCURRENCY_CHECK>
                objbl.ScrXmlSchema = _ScrXmlSchema
                ' Modification: key validation, then the account check, then either a direct
                ' update or an update plus a pending entry. As in NC/GC, the transaction begins
                ' only after both checks pass.
                StrLclRet = objbl.FnKeyvaldtn(struniqueid, objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg))
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    ' As in the NC/GC branch, a failed key check returns status "0" with its
                    ' messages in the XML.
                    StrLclRet(0) = "0"
                    Return StrLclRet
                End If
                If objdal.Fn_CSH_tChkCshAcctID(struniqueid, ds.Tables("CSH_tCashierEntity").Rows(0).Item("BrID"), ds.Tables("CSH_tCashierEntity").Rows(0).Item("AcctID")) = "-1" Then
                    ' Clears the account field and moves focus back to it by overwriting the last
                    ' TBLOMTASK row, because IsNewDataRow is False.
                    FnTaskGroup(ds, "TXTAcctID", , , , , "Y", "TXTAcctID", False)
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V098", "Validation", objtll.FNReadResource("V098", strLang, "MSG"))
                    StrLclRet(0) = "0"
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If
                '</CONCURRENCY_CHECK>

                StrLclRet = objuna.FnChkApprv(struniqueid, strscreen)

                '<BEGIN_TXN_PROCESS>

                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                ' No approval step: the update runs with UpdMode N, and the last-modified date and
                ' user are added as audit columns.
                If StrLclRet(0) = "0" Then
                    Dim strUpdMode, strAppVal As String
                    strUpdMode = "N"
                    strAppVal = "N"
                    dsby = ds.Copy
                    FnAssignToDS(dsby, "LSTMODDT", strCrtdDt)
                    FnAssignToDS(dsby, "LSTMODBY", strCrtdBy)
                    StrLclRet = objdal.FuncsCSHUpdCashMasDet(struniqueid, objtll.FnDSToXML(dsby), AllowOverride, strUpdMode, strAppVal)
                Else
                    ' Snapshot of ds taken before any audit columns are added; it becomes the XML
                    ' stored for the pending entry.
                    strscreenxml = objtll.FnDSToXML(ds)
                    ' A fetch result of "0" means this record has no pending entry yet. The record
                    ' is updated with UpdMode Y, and when that result is not "0" a pending entry
                    ' is registered, following the same parent-menu rule as new records.
                    StrRet = objuna.FnFetchFrmUnAuth(struniqueid, strscreen, strScrMnVal, strBrID)
                    If StrRet(0) = "0" Then
                        Dim strAppVal, strUpdMode As String
                        strUpdMode = "Y"
                        strAppVal = "N"
                        dsby = ds.Copy
                        FnAssignToDS(dsby, "LSTMODDT", strCrtdDt)
                        FnAssignToDS(dsby, "LSTMODBY", strCrtdBy)
                        StrLclRet = objdal.FuncsCSHUpdCashMasDet(struniqueid, objtll.FnDSToXML(dsby), AllowOverride, strUpdMode, strAppVal)
                        If StrLclRet(0) <> "0" Then
                            If _ParentMnuId <> "" Then
                                StrLclRet = objuna.FnFetchFrmUnAuth(struniqueid, _ParentMnuId, strScrMnVal, strBrID)
                                If StrLclRet(0) = "0" Then
                                    StrLclRet = objuna.FnInsertUnAuth(struniqueid, _ParentMnuId, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, _ParentXML)
                                    If StrLclRet(0) = "-1" Then
                                        StrLclRet = objuna.FnInsertUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, strscreenxml)
                                        If StrLclRet(0) <> "-1" Then
                                            StrLclRet(0) = "0"
                                        End If
                                    Else
                                        StrLclRet(0) = "0"
                                    End If
                                Else
                                    StrLclRet = objuna.FnInsertUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, strscreenxml)
                                    If StrLclRet(0) <> "-1" Then
                                        StrLclRet(0) = "0"
                                    End If
                                End If
                            Else
                                StrLclRet = objuna.FnInsertUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strCrtdBy, strCrtdDt, strscreenxml)
                                If StrLclRet(0) <> "-1" Then
                                    StrLclRet(0) = "0"
                                End If
                            End If
                        End If
                    Else
                        ' A pending entry already exists. The update runs without the
                        ' last-modified columns, and if its result is not "0", the stored pending
                        ' XML is replaced through FnUpdateUnAuth.
                        Dim strUpdMode, strAppVal As String
                        strUpdMode = "Y"
                        strAppVal = "N"
                        dsby = ds.Copy
                        StrLclRet = objdal.FuncsCSHUpdCashMasDet(struniqueid, objtll.FnDSToXML(dsby), AllowOverride, strUpdMode, strAppVal)
                        If StrLclRet(0) <> "0" Then
                            StrLclRet = objuna.FnUpdateUnAuth(struniqueid, strscreen, strScrMnVal, strBrID, "", strscreenxml, strCrtdBy, strCrtdDt)
                        End If
                    End If
                End If
                '</BEGIN_TXN_PROCESS>
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                ' Unlike the NC/GC path, the status is not normalized here. A result other than
                ' "-1" or "0" reaches the caller as it was returned, with E001 appended and the
                ' transaction rolled back.
                If StrLclRet(0) = "-1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P001", "Process", objtll.FNReadResource("P001", strLang, "MSG"))
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "E001", "ERROR", objtll.FNReadResource("E001", strLang, "MSG"))
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                End If
                If StrLclRet(0) = "-1" Then
                    objtxn.FuncCommitTransaction(struniqueid)

                Else
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                Return StrLclRet
                '</SAVE_DRAFT>
            ElseIf strmode = "NF" Then

                '<DRAFT_MODULE>
                strscreenxml = objtll.FnDSToXML(ds)
                ' Save as draft: stores the whole screen XML under the screen id and record key
                ' without touching the cashier table, and reports P005 on success.
                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                StrLclRet = objdraft.FnInsertDraft(struniqueid, strscreen, strScrMnVal, strBrID, "", strscreenxml, strCrtdBy, strCrtdDt)

                If StrLclRet(0) = "-1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P005", "PROCESS", objtll.FNReadResource("P005", strLang, "MSG"))
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "E001", "ERROR", objtll.FNReadResource("E001", strLang, "MSG"))
                End If
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                If StrLclRet(0) = "-1" Then
                    objtxn.FuncCommitTransaction(struniqueid)
                Else
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                Return StrLclRet
                '</DRAFT_MODULE>
                '</SAVE_DRAFT>

            ElseIf strmode = "GF" Then
                '<NEW_MODULE>
                strPKID = ds.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
                strscreenxml = objtll.FnDSToXML(ds)
                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                StrLclRet = objdraft.FnUpdateDraft(struniqueid, strPKID, strScrMnVal, strscreenxml, strCrtdBy, strCrtdDt)

                If StrLclRet(0) = "-1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P005", "PROCESS", objtll.FNReadResource("P005", strLang, "MSG"))
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "E001", "ERROR", objtll.FNReadResource("E001", strLang, "MSG"))
                End If
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                If StrLclRet(0) = "-1" Then
                    objtxn.FuncCommitTransaction(struniqueid)

                Else
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                Return StrLclRet
                '</NEW_MODULE>

            ElseIf strmode = "A" Then
                '<APPROVE_MODULE>
                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                ' FnApprove result codes: "1" returns the pending entry to apply. Codes "2" to "5"
                ' are reported as P014, P007, P010 and P008 with status "-1", so the transaction
                ' commits and the user only sees the message. Example: "3" gives P007 and a
                ' commit.
                StrLclRet = objuna.FnApprove(struniqueid, strscreen, strScrMnVal, strBrID, strCrtdBy, strCrtdDt)
                If StrLclRet(0) = "1" Then
                    Dim i As Integer, strUpdApprove As String
                    ' The entry's first cell holds the stored screen XML, which becomes ds. Every
                    ' later column of the entry is then added to ds as an extra string column; the
                    ' loop starts at index 1 to skip the XML cell itself.
                    dssupd = objtll.FnXMLToDS(StrLclRet(1))
                    ds1 = objtll.FnXMLToDS(dssupd.Tables(0).Rows(0).Item(0))
                    ds = ds1.Copy()
                    For i = 1 To dssupd.Tables(0).Columns.Count - 1
                        FnAssignToDS(ds, dssupd.Tables(0).Columns(i).ToString, dssupd.Tables(0).Rows(0).Item(i))
                    Next
                    objdal.ScrXmlSchema = _ScrXmlSchema
                    strUpdApprove = "Y"
                    ' Updates with mode A and approve Y, then creates the balance row, then
                    ' removes the pending entry. Each step runs only if the step before it
                    ' returned "-1".
                    StrLclRet = objdal.FuncsCSHUpdCashMasDet(struniqueid, objtll.FnDSToXML(ds), AllowOverride, strmode, strUpdApprove)
                    If StrLclRet(0) = "-1" Then
                        ' Branch, product, account and business date come from the fields filled
                        ' from the request, not from the approved entry now held in ds.
                        StrLclRet = objdal.Fn_CSH_sBaln_INS(struniqueid, strBrID, strproductid, strAcctID, strBusnDt, strCrtdBy)
                    End If
                    If StrLclRet(0) = "-1" Then
                        StrLclRet = objuna.FnDeleteUnAuth(struniqueid, strscreen, strScrMnVal, strBrID)
                    End If
                    If StrLclRet(0) = "-1" Then
                        strMsgID = "P003"
                    Else
                        strMsgID = "E001"
                    End If

                ElseIf StrLclRet(0) = "2" Then
                    strMsgID = "P014"
                    StrLclRet(0) = "-1"
                ElseIf StrLclRet(0) = "3" Then
                    strMsgID = "P007"
                    StrLclRet(0) = "-1"
                ElseIf StrLclRet(0) = "4" Then
                    strMsgID = "P010"
                    StrLclRet(0) = "-1"
                ElseIf StrLclRet(0) = "5" Then
                    strMsgID = "P008"
                    StrLclRet(0) = "-1"
                End If
                ' For a FnApprove code other than "1" to "5", strMsgID keeps whatever value the
                ' field already holds, and the status passes through unchanged.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, strMsgID, "Process", objtll.FNReadResource(strMsgID, strLang, "MSG"))
                If StrLclRet(0) = "-1" Then
                    objtxn.FuncCommitTransaction(struniqueid)
                Else
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                ' At this point ds may hold the approved entry's data, so the TBLCONTROL written
                ' here is the one from the stored XML.
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                Return StrLclRet
                '</APPROVE_MODULE>
            ElseIf strmode = "R" Then
                '<REJECT_MODULE>
                Dim strUpdMode, strAppVal As String
                strUpdMode = "R"
                strAppVal = "N"
                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                StrLclRet = objuna.FnReject(struniqueid, strscreen, strScrMnVal, strBrID)
                ' The record is updated only when a waiting entry was rejected; commit or rollback
                ' is decided by the last result.
                If StrLclRet(0) = "-1" Then
                    StrLclRet = objdal.FuncsCSHUpdCashMasDet(struniqueid, objtll.FnDSToXML(ds), AllowOverride, strUpdMode, strAppVal)
                End If
                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                If StrLclRet(0) = "-1" Then
                    ' The reply is built from ds as the client sent it, with P004 on success or
                    ' E001 otherwise.
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P004", "Process", objtll.FNReadResource("P004", strLang, "MSG"))
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "E001", "ERROR", objtll.FNReadResource("E001", strLang, "MSG"))
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)

                End If
                If StrLclRet(0) = "-1" Then
                    objtxn.FuncCommitTransaction(struniqueid)
                Else
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                Return StrLclRet

                '</REJECT_MODULE>

            ElseIf strmode = "D" Then
                '<DELETE_MODULE>
                Dim strUpdMode, strAppVal As String
                ' Delete in this method is an update with mode D and no approval step;
                ' FnDeleteFrmDB is the path that calls the DAL delete routine.
                strUpdMode = "D"
                strAppVal = "N"
                tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
                strtxnflag = "Y"
                StrLclRet = objdal.FuncsCSHUpdCashMasDet(struniqueid, objtll.FnDSToXML(ds), AllowOverride, strUpdMode, strAppVal)

                ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                If StrLclRet(0) = "-1" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P002", "Process", objtll.FNReadResource("P002", strLang, "MSG"))
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "E001", "ERROR", objtll.FNReadResource("E001", strLang, "MSG"))
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)


                End If
                If StrLclRet(0) = "-1" Then
                    objtxn.FuncCommitTransaction(struniqueid)
                Else
                    objtxn.FuncRollbackTransaction(struniqueid)
                End If
                Return StrLclRet
            End If

            '</DELETE_MODULE>
        Catch ex As Exception
            ' Rolls back only when a transaction was begun, then rethrows the exception; the
            ' Finally block still closes the connection.
            If strtxnflag = "Y" Then
                objtxn.FuncRollbackTransaction(struniqueid)
            End If
            Throw
        Finally
            ' Runs on every exit, including the early validation returns, so the connection opened
            ' under struniqueid is released.
            objtxn.FuncCloseConnection(struniqueid)
        End Try

        '</EC_BLOCK>


    End Function

    ''' <summary>
    ''' Reads a cashier record for display according to strmode. It opens a connection but never
    ''' begins a transaction, so nothing here is committed or rolled back. A mode with no matching
    ''' branch falls through without a Return.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal strxml As String, ByVal blnAllowOverride As Boolean) As String()
            '<EC_ADD_LOCAL_VAR>
            '</EC_ADD_LOCAL_VAR>
            '<EC_BLOCK ID="CBS-FW-METHOD-ID-0.5" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            '<DECLARATION>
            colparam = New Collection
            '</DECLARATION>

            '<INITIALISATION>
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            FnAsgnXMLToStrVar(strxml, colnEntVar, ds)

            ' BrID first, then CashierID: the order in which FuncCSHSelCashMasDet receives its
            ' keys.
            colparam.Add(ds.Tables(0).Rows(0).Item("BrID"))
            colparam.Add(ds.Tables(0).Rows(0).Item("CashierID"))
            strconn = objconfig.GetCnStr
            tranmode1 = objtxn.FuncCreateConnection(struniqueid, strconn)
            '</INITIALISATION>

            'This part is to handle the Long Synopsis part for Concurrency Control functionality
            If strmode = "U" Or strmode = "M" Or strmode = "V" Then
                dsnew = New DataSet
                ' Looks up the record status by branch, cashier and currency. Any status other
                ' than "0" carries a row whose SendToEdit, LstModBy and LstModDt are copied into
                ' the entity variables the screen uses to show modification state.
                StrLclRet = objdal.Fn_CSH_sSelRecStatEnt(struniqueid, strBrID, strcashid, strCyID)
                If StrLclRet(0) <> "0" Then
                    dsnew = objtll.FnXMLToDS(StrLclRet(1))
                    objWELNONOGEN.FnChngEntColValues(colnEntVar, "evRecModifiedStatus", dsnew.Tables(0).Rows(0).Item("SendToEdit"))
                    objWELNONOGEN.FnChngEntColValues(colnEntVar, "evModifiedBy", dsnew.Tables(0).Rows(0).Item("LstModBy"))
                    objWELNONOGEN.FnChngEntColValues(colnEntVar, "evModifiedDate", dsnew.Tables(0).Rows(0).Item("LstModDt"))
                End If
            End If
            ' Fetch for modification. After key validation, a FnChkApprv result of "0" loads the
            ' approved record directly. Otherwise a pending entry for the record, if there is one,
            ' is shown instead of the approved data.
            If strmode = "M" Then
                '<CONCURRENCY_CHECK>

                objbl.ScrXmlSchema = _ScrXmlSchema
                objbl.ScrXmlCaption = _ScrXmlCaption
                StrLclRet = objbl.FnKeyvaldtn(struniqueid, objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg))
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If
                objxml.FuncGetXMLString(StrLclRet(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)

                dsUnAuth = New DataSet
                Dim DsUnAuthMst As New DataSet
                StrLclRet = objuna.FnChkApprv(struniqueid, strscreen)
                objsys.FnReturnRecStatusEnt(struniqueid, strLang, strscreen, strScrMnVal, colnEntVar, strmode, strBrID, "Y", "N")
                If StrLclRet(0) = "0" Then
                    StrRet = objdal.FuncCSHSelCashMasDet(struniqueid, colparam, strLang)
                    dssel = objtll.FnXMLToDS(StrRet(1))
                    ' Adds the request's display values DBrID, DCashierID, DAcctID and CyID as new
                    ' columns. This relies on the select result not already having those columns,
                    ' because FnAssignToDS creates each one.
                    FnAssignToDS(dssel, "DBrID", ds.Tables(0).Rows(0).Item("DBrID"))
                    FnAssignToDS(dssel, "DCashierID", ds.Tables(0).Rows(0).Item("DCashierID"))
                    FnAssignToDS(dssel, "DAcctID", ds.Tables(0).Rows(0).Item("DAcctID"))
                    FnAssignToDS(dssel, "CyID", ds.Tables(0).Rows(0).Item("CyID"))

                    ' Copies are added because a DataTable that already belongs to ds cannot be
                    ' added to a second DataSet.
                    dt = ds.Tables("TBLCONTROLDEF").Copy()
                    dssel.Tables.Add(dt)
                    dt = ds.Tables("TBLCONTROL").Copy()
                    dssel.Tables.Add(dt)

                    dssel.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dssel, strerrmsg)
                    StrLclRet(0) = "-1"
                    Return StrLclRet
                End If

                StrLclRet = objuna.FnFetchFrmUnAuth(struniqueid, strscreen, strScrMnVal, strBrID)
                ' A fetch result of "0" means there is no pending entry, so the approved record is
                ' shown. An empty result gives V017 with status "0". Only TBLCONTROLDEF is
                ' appended on this path.
                If StrLclRet(0) = "0" Then

                    StrRet = objdal.FuncCSHSelCashMasDet(struniqueid, colparam, strLang)
                    dssel = objtll.FnXMLToDS(StrRet(1))
                    If dssel.Tables.Count > 0 Then
                        If dssel.Tables(0).Rows.Count > 0 Then
                            FnAssignToDS(dssel, "DBrID", ds.Tables(0).Rows(0).Item("DBrID"))
                            FnAssignToDS(dssel, "DCashierID", ds.Tables(0).Rows(0).Item("DCashierID"))
                            FnAssignToDS(dssel, "DAcctID", ds.Tables(0).Rows(0).Item("DAcctID"))
                            FnAssignToDS(dssel, "CyID", ds.Tables(0).Rows(0).Item("CyID"))

                            dt = ds.Tables("TBLCONTROLDEF").Copy()
                            dssel.Tables.Add(dt)
                            ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                            StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dssel, strerrmsg)
                            StrLclRet(0) = "-1"

                        Else
                            ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                            strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "Validation", objtll.FNReadResource("V017", strLang, "MSG"))
                            StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                            StrLclRet(0) = "0"
                        End If
                    Else
                        ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V017", "Validation", objtll.FNReadResource("V017", strLang, "MSG"))
                        StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                        StrLclRet(0) = "0"
                    End If

                    Return StrLclRet
                ElseIf StrLclRet(0) = "6" Then
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P009", "Process", objtll.FNReadResource("P009", strLang, "MSG"))
                    StrLclRet(1) = strerrmsg
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)

                ElseIf StrLclRet(0) <> "0" Then
                    ' A pending entry exists. Its stored screen XML overwrites the request row
                    ' column by column, by position, so its first table needs at least as many
                    ' columns, in the same order, as ds.Tables(0). The fetch status is returned
                    ' unchanged.
                    dsUnAuth = objtll.FnXMLToDS(StrLclRet(1))
                    DsUnAuthMst = objtll.FnXMLToDS(dsUnAuth.Tables(0).Rows(0).Item(0))
                    For i As Integer = 0 To ds.Tables(0).Columns.Count - 1
                        ds.Tables(0).Rows(0).Item(i) = DsUnAuthMst.Tables(0).Rows(0).Item(i)
                    Next
                    If ds.Tables(0).Rows.Count > 0 Then
                        StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    End If

                Else
                    StrRet = objdal.FuncCSHSelCashMasDet(struniqueid, colparam, strLang)
                    dssel = objtll.FnXMLToDS(StrRet(1))

                    FnAssignToDS(dssel, "DBrID", ds.Tables(0).Rows(0).Item("DBrID"))
                    FnAssignToDS(dssel, "DCashierID", ds.Tables(0).Rows(0).Item("DCashierID"))
                    FnAssignToDS(dssel, "DAcctID", ds.Tables(0).Rows(0).Item("DAcctID"))
                    FnAssignToDS(dssel, "CyID", ds.Tables(0).Rows(0).Item("CyID"))

                    dt = ds.Tables("TBLCONTROLDEF").Copy()
                    dssel.Tables.Add(dt)

                    dssel.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dssel, strerrmsg)
                    StrLclRet(0) = "-1"
                End If

                Return StrLclRet

                '</CONCURRENCY_CHECK>
            ElseIf strmode = "V" Then
                '<VIEW_CONTROL>
                objbl.ScrXmlSchema = _ScrXmlSchema
                objbl.ScrXmlCaption = _ScrXmlCaption
                ' View: the same key validation, then the approved record. A missing or empty
                ' result gives P019 with status "0"; a failed select replaces the messages with
                ' the DAL's own returned text.
                StrLclRet = objbl.FnKeyvaldtn(struniqueid, objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg))
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If
                objxml.FuncGetXMLString(StrLclRet(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)

                StrRet = objdal.FuncCSHSelCashMasDet(struniqueid, colparam, strLang)

                If StrRet(0) = "-1" Then
                    dssel = objtll.FnXMLToDS(StrRet(1))
                    ' Tables.Count is compared with the string "0"; under Option Strict Off the
                    ' string is converted to a number for the comparison.
                    If dssel.Tables.Count = "0" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P019", "Validation", objtll.FNReadResource("P019", strLang, "MSG"))
                        StrLclRet(1) = strerrmsg
                        ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                        StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                        StrLclRet(0) = "0"
                        Return StrLclRet
                    End If
                    If dssel.Tables(0).Rows.Count = "0" Then
                        strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P019", "Validation", objtll.FNReadResource("P019", strLang, "MSG"))
                        StrLclRet(1) = strerrmsg
                        ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                        StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                        StrLclRet(0) = "0"
                        Return StrLclRet
                    End If
                    FnAssignToDS(dssel, "DBrID", ds.Tables(0).Rows(0).Item("DBrID"))
                    FnAssignToDS(dssel, "DCashierID", ds.Tables(0).Rows(0).Item("DCashierID"))
                    FnAssignToDS(dssel, "DAcctID", ds.Tables(0).Rows(0).Item("DAcctID"))
                    FnAssignToDS(dssel, "CyID", ds.Tables(0).Rows(0).Item("CyID"))

                    dt = ds.Tables("TBLCONTROLDEF").Copy()
                    dssel.Tables.Add(dt)
                    dt = ds.Tables("TBLCONTROL").Copy()
                    dssel.Tables.Add(dt)

                    ' Record status for the view is filled in just before serialization, so the
                    ' reply carries it.
                    objsys.FnReturnRecStatusEnt(struniqueid, strLang, strscreen, strScrMnVal, colnEntVar, strmode, strBrID, "Y", "N")
                    dssel.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dssel, strerrmsg)
                    StrLclRet(0) = "-1"
                    Return StrLclRet
                Else
                    ' strerrmsg is replaced here, not appended to, by the select's returned text.
                    strerrmsg = StrRet(1)
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    StrLclRet(0) = "0"
                    Return StrLclRet
                End If
                '</VIEW_CONTROL>
            ElseIf strmode = "N" Then
                '<NEXT..PREVIOUS>
                objbl.ScrXmlSchema = _ScrXmlSchema
                objbl.ScrXmlCaption = _ScrXmlCaption
                ' Next/previous navigation validates the raw request XML rather than rebuilt XML.
                ' On success, the BL result is returned untouched, both status and XML.
                StrLclRet = objbl.FnKeyvaldtn(struniqueid, strxml)
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                End If
                Return StrLclRet
                '</NEXT..PREVIOUS>

                '<GET_DRAFT_VIEW>
            ElseIf strmode = "G" Then

                ' If the draft has no rows, P019 is returned with status "0". A mode that none
                ' of the branches match leaves the If without a Return, and the caller receives
                ' Nothing.
                StrLclRet = objdraft.FnGetDraft(struniqueid, strPKID)
                ' The draft row's first cell holds the saved screen XML; it is parsed and copied
                ' into ds by column position, so the same column-order rule as for pending entries
                ' applies.
                dsdraft = objtll.FnXMLToDS(StrLclRet(1))
                If dsdraft.Tables.Count > 0 AndAlso dsdraft.Tables(0).Rows.Count > 0 Then
                    dsdraft = objtll.FnXMLToDS(dsdraft.Tables(0).Rows(0).Item(0))
                    For i As Integer = 0 To ds.Tables(0).Columns.Count - 1
                        ds.Tables(0).Rows(0).Item(i) = dsdraft.Tables(0).Rows(0).Item(i)
                    Next
                    ' HDU_PK_ID is put back so that a following GF or GC save targets the same
                    ' draft.
                    ds.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = strPKID
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    Return StrLclRet
                Else
                    strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P019", "Validation", objtll.FNReadResource("P019", strLang, "MSG"))
                    ds.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                    StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
                    StrLclRet(0) = "0"
                    Return StrLclRet
                End If
                '</GET_DRAFT_VIEW>

                '<GET_UNAUTH_VIEW_DATA>
            ElseIf strmode = "U" Then

                ' Shows a pending entry exactly as stored. The XML in its first cell becomes the
                ' reply DataSet, without merging with the request. An entry with no rows raises
                ' IndexOutOfRangeException, which is rethrown.
                StrLclRet = objuna.FnGETUnAuth(struniqueid, strPKID)
                dsUnAuth = objtll.FnXMLToDS(StrLclRet(1))
                dsnew = objtll.FnXMLToDS(dsUnAuth.Tables(0).Rows(0).Item(0))
                objsys.FnReturnRecStatusEnt(struniqueid, strLang, strscreen, strScrMnVal, colnEntVar, strmode, strBrID, "N", "N")
                dsnew.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dsnew, strerrmsg)
                Return StrLclRet
                '</GET_UNAUTH_VIEW_DATA>
            ElseIf strmode = "H" Then
                ' Loads the record selected only by strPKID through FuncCSHSelGetCashMasDet. The
                ' display columns are added empty instead of being copied from the request, and
                ' the status is set to "-1".
                dsobj = New DataSet
                Dim cols As New Collection
                cols.Add(strPKID)
                StrRet = objdal.FuncCSHSelGetCashMasDet(struniqueid, cols)
                dsobj = objtll.FnXMLToDS(StrRet(1))
                FnAssignToDS(dsobj, "DBrID", "")
                FnAssignToDS(dsobj, "DCashierID", "")
                FnAssignToDS(dsobj, "DAcctID", "")
                dt = ds.Tables("TBLCONTROLDEF").Copy()
                dsobj.Tables.Add(dt)
                dt = ds.Tables("TBLCONTROL").Copy()
                dsobj.Tables.Add(dt)
                objsys.FnReturnRecStatusEnt(struniqueid, strLang, strscreen, strScrMnVal, colnEntVar, strmode, strBrID, "N", "N")
                dsobj.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
                StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dsobj, strerrmsg)
                StrLclRet(0) = "-1"
                Return StrLclRet
            End If

        Catch ex As Exception
            ' Rethrows unchanged; no transaction was begun in this method, so there is nothing to
            ' roll back.
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try
        '</EC_BLOCK>
    End Function


    ''' <summary>
    ''' Deletes the cashier record keyed by strBrID and strcashid through FuncsCSHDelCashMasDet, in
    ''' its own transaction committed only on "-1". With no As clause, the three-element String
    ''' array is returned as Object.
    ''' </summary>
    Public Function FnDeleteFrmDB(ByVal strxml As String, ByVal blnAllowOverride As Boolean)
        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-0.6" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            '<DECLARATION>
            Dim strRetArr(2) As String
            '</DECLARATION>

            '<INITIALISATION>
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            FnAsgnXMLToStrVar(strxml, colnEntVar, ds)
            strconn = objconfig.GetCnStr
            tranmode1 = objtxn.FuncCreateConnection(struniqueid, strconn)
            tranmode2 = objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
            strtxnflag = "Y"

            '</INITIALISATION>
            objdal.ScrXmlSchema = _ScrXmlSchema
            StrLclRet = objdal.FuncsCSHDelCashMasDet(struniqueid, strBrID, strcashid)
            If StrLclRet(0) = "-1" Then
                ' P004 is appended for both outcomes; only the category, PROCESS or ERROR,
                ' differs. Element 1 is then overwritten with the full reply XML before the method
                ' returns.
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P004", "PROCESS", objtll.FNReadResource("P004", strLang, "MSG"))
                StrLclRet(1) = strerrmsg
            Else
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "P004", "ERROR", objtll.FNReadResource("P004", strLang, "MSG"))
                StrLclRet(1) = strerrmsg
            End If
            If StrLclRet(0) = "-1" Then

                objtxn.FuncCommitTransaction(struniqueid)
            Else
                objtxn.FuncRollbackTransaction(struniqueid)
            End If
            '</MULTIPLE_DELETE_MODULE>
            StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrLclRet


        Catch ex As Exception
            If strtxnflag = "Y" Then
                objtxn.FuncRollbackTransaction(struniqueid)
            End If
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try
        '</EC_BLOCK>
    End Function


    ''' <summary>
    ''' Builds a list for strpurpose through objsys.FnRtnListItem and returns its XML as a plain
    ''' String, not the usual array. It derives struniqueid itself instead of calling
    ''' FnAsgnXMLToStrVar, so strmode and the key fields keep their previous values.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strpurpose As String, ByVal strxml As String)
        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-0.7" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            '<DECLARATION>
            ds = New DataSet
            '</DECLARATION>
            '<INITIALISATION>
            objsys.FuncInitComp()
            objxml.FuncGetXMLString(strxml, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evLogDt")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            struniqueid = strscreen & strCrtdBy & strDatetime
            ' colparam is passed as it stands: Nothing on a fresh instance, otherwise the
            ' collection left by the last FnSetToDB or FnFetchFrmDB call.
            ds = objsys.FnRtnListItem(struniqueid, strpurpose, colparam, Nothing)
            Return objtll.FnDSToXML(ds)
        Catch ex As Exception
            Throw
        End Try
        '</EC_BLOCK>
    End Function


    ''' <summary>
    ''' Prepares a blank entry screen. The branch comes from the session, its name is looked up for
    ''' display, the currency comes from the session's EVBRCYID, and the status is "-1".
    ''' </summary>
    Public Function FnInitPage(ByVal strxml As String, ByVal blnAllowOverride As Boolean) As String()

        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-0.8" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            '<DECLARATION>
            Dim dsDraft As New DataSet
            ' This local array shadows the class field of the same name, so the field keeps its
            ' previous contents.
            Dim StrLclRet(2) As String
            '</DECLARATION>
            '<INITIALISATION>
            dsDraft.DataSetName = "DETAIL"
            objxml.FuncGetXMLString(strxml, colnEntVar, dsDraft, strerrmsg, _ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            dsDraft.Tables("CSH_tCashierEntity").Rows(0).Item("BrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
            strconn = objconfig.GetCnStr
            struniqueid = strscreen & strCrtdBy & strDatetime
            objtxn.FuncCreateConnection(struniqueid, strconn)
            ' Element 0 holds the branch lookup result for a moment. A non-empty result is parsed
            ' as XML, and its BrName fills the display column DBrId; an empty result leaves DBrId
            ' as sent. Element 0 is then overwritten with "-1".
            StrLclRet(0) = objBLBusnVal.Fn_sSelBrName(struniqueid, dsDraft.Tables(0).Rows(0).Item("BrId"))
            If StrLclRet(0) <> "" Then
                ds1 = objtll.FnXMLToDS(StrLclRet(0))
                dsDraft.Tables("CSH_tCashierEntity").Rows(0).Item("DBrId") = ds1.Tables(0).Rows(0).Item("BrName")
            End If

            dsDraft.Tables("TBLCONTROL").Rows(0).Item("OprBrId") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrId")
            dsDraft.Tables("CSH_tCashierEntity").Rows(0).Item("CyID") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "EVBRCYID")

            '</INITIALISATION>

            StrLclRet(0) = "-1"
            StrLclRet(1) = objxml.FuncSetXMLString(colnEntVar, dsDraft, strerrmsg)
            Return StrLclRet

        Catch ex As Exception
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try

        '</EC_BLOCK>
    End Function


    ''' <summary>
    ''' Writes one UI instruction row into TBLOMTASK: the control id, its enable, visible,
    ''' read-only, row-hide and clear flags, and the control that receives focus. Example: the MC
    ''' call passes only CLEARCTL "Y" and focus TXTAcctID, so the other four flags are written as
    ''' empty strings.
    ''' </summary>
    Public Function FnTaskGroup(ByRef dsTask As DataSet, ByVal CtlID As String, Optional ByVal yRnEnable As Char = Nothing, Optional ByVal yRnVisible As Char = Nothing, Optional ByVal yRnReadOnly As Char = Nothing, Optional ByVal yRnRowHide As Char = Nothing, Optional ByVal yRnClearCtl As Char = Nothing, Optional ByVal FocusToCtlID As String = Nothing, Optional ByVal IsNewDataRow As Boolean = False)
        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-0.9" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            '<DECLARATION>
            Dim iCnt As Integer = -1
            '</DECLARATION>

            '<INITIALISATION>
            iCnt = dsTask.Tables("TBLOMTASK").Rows.Count - 1
            ' With IsNewDataRow, iCnt becomes Rows.Count, so the check below is true and a new row
            ' is appended. Example: 2 rows give iCnt 1, then 2, and the new row sits at index 2.
            ' Without it, the last existing row is overwritten; on an empty table iCnt is -1 and
            ' Rows(-1) throws.
            If IsNewDataRow = True Then
                iCnt = iCnt + 1
                If dsTask.Tables("TBLOMTASK").Rows.Count <= iCnt Then
                    Dim dr As DataRow
                    dr = dsTask.Tables("TBLOMTASK").NewRow
                    dsTask.Tables("TBLOMTASK").Rows.Add(dr)
                End If
            End If
            dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("CTLID") = CtlID
            ' A Char optional defaults to Nothing, which is ChrW(0). A flag that is left out is
            ' therefore written as an empty string rather than a character.
            If yRnEnable <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("ENABLE") = ""
            End If
            If yRnVisible <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("VISIBLE") = ""
            End If
            If yRnReadOnly <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("READONLY") = yRnReadOnly
            Else
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("READONLY") = ""
            End If
            If yRnRowHide <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("ROWHIDE") = yRnRowHide
            Else
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("ROWHIDE") = ""
            End If
            If yRnClearCtl <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("CLEARCTL") = yRnClearCtl
            Else
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("CLEARCTL") = ""
            End If
            ' For strings, <> Nothing treats Nothing as "", so an empty FocusToCtlID also ends up
            ' written as "".
            If FocusToCtlID <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("FOCUSTOCTRL") = FocusToCtlID
            Else
                dsTask.Tables("TBLOMTASK").Rows(iCnt).Item("FOCUSTOCTRL") = ""
            End If
        Catch ex As Exception
            Throw
        End Try
        '</EC_BLOCK>
    End Function

    ''' <summary>
    ''' Echoes the screen back without any control- or event-specific work: the XML is parsed and
    ''' rebuilt, with status "-1". The returned array is the class field StrRet.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String, ByVal blnAllowOverride As Boolean)
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-2.0" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            objxml.FuncGetXMLString(xmlstr, colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            StrRet(0) = "-1"
            StrRet(1) = objxml.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return StrRet
        '</EC_BLOCK>    
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the request and copies session values and record keys into fields. Results go into
    ''' the colnEntVar field and the passed DataSet. Every public method that reads strmode,
    ''' struniqueid or the key fields relies on this running first.
    ''' </summary>
    Private Function FnAsgnXMLToStrVar(ByRef strXML As String, ByRef Coln() As Collection, ByRef DS As DataSet)
        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-3.0" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            objxml.FuncGetXMLString(strXML, colnEntVar, DS, strerrmsg, ScrXmlSchema)
            strscreen = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evMnuId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evLogDt")
            strLang = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strDatetime = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evDateTime")
            strmode = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evOprtnTag")
            strBusnDt = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBusnsDt")
            strPKID = DS.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
            ' With string columns, BrID 10, CashierID 25 and CyID 3 give the key "10|25|3".
            strScrMnVal = DS.Tables("CSH_tCashierEntity").Rows(0).Item("BrID") + "|" + DS.Tables("CSH_tCashierEntity").Rows(0).Item("CashierID") + "|" + DS.Tables("CSH_tCashierEntity").Rows(0).Item("CyID")
            strAcctID = DS.Tables("CSH_tCashierEntity").Rows(0).Item("AcctID")
            strBrID = DS.Tables("CSH_tCashierEntity").Rows(0).Item("BrID")
            strproductid = DS.Tables("CSH_tCashierEntity").Rows(0).Item("PrdID")
            strTblName = DS.Tables(0).TableName
            strPKID = DS.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
            strCyID = DS.Tables("CSH_tCashierEntity").Rows(0).Item("CyID")

            DS.Tables("TBLCONTROL").Rows(0).Item("OprBrID") = objWELNONOGEN.FnRtnEntColValue(colnEntVar, "evBrID")
            strcashid = DS.Tables("CSH_tCashierEntity").Rows(0).Item("CashierID")
            ' struniqueid joins the menu id, user id and request datetime. Example: "M1", "U2" and
            ' "T3" give "M1U2T3". Calls that share this key share one connection and transaction
            ' in objtxn.
            struniqueid = strscreen & strCrtdBy & strDatetime
        Catch ex As Exception
            Throw
        End Try

        '</EC_BLOCK>
    End Function
    ''' <summary>
    ''' Adds ItmName as a new String column to the first table and sets it on row 0 only. Adding a
    ''' name the table already has raises DuplicateNameException, so each name can be assigned once
    ''' per DataSet. This is why the audit columns go onto copies of ds.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)

        '<EC_ADD_LOCAL_VAR>
        '</EC_ADD_LOCAL_VAR>
        '<EC_BLOCK ID="CBS-FW-METHOD-ID-3.1" SHARED="FALSE" CATEGORY="METHODS" PROJECT="">
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            ' A Nothing ItmVal throws NullReferenceException at ToString. A DBNull argument fails
            ' its conversion to String before the call begins.
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
        '</EC_BLOCK>
    End Function
End Class
End Namespace

'<CODE_MODIFICATION_LOG> 
'</CODE_MODIFICATION_LOG>
