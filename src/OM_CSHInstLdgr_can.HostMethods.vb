' Host-side handlers for a cashier instrument ledger screen. Each public method unpacks an XML
' message from the page into the shared dataset dsCsh and the entity collection ColnEntVar, does
' its work, and packs both back into XML for the reply. Most methods first call FnAsgnXMLToStrVar
' and then read class-level fields such as strOperation, strMnuId, strUniqueID and strOprBrID, so
' that call has to come before those fields are used. Results are three-element string arrays:
' element 0 is "-1" on success and "0" on failure, and element 1 carries the reply XML. Database
' calls use a connection keyed by strUniqueID, which Finally blocks close again.
Imports System.Math
Imports TTFunctions.FN
Imports TTDateFunctions.DTF
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONO.CASHIERS.DAL
Partial Public Class OM_CSHInstLdgr_can

    ''***Constructing XML Data to store in database
    ''Structure  : <DENM><RowArray><Denm>Denm1: Denm2</Denm><Denom3>Denom4</Denom4></RowArray></DENM>
    ''Description: Denm1 - Denom4 are Demonination Values
    Private Function FnBuildVaultDenomDetl() As String
        Try
            Dim dtRow As DataRow
            Dim dsDenDet As New DataSet
            ' The denomination grid comes in as XML in TBLCONTROL column CSHDenmDetl_DenomXml.
            ' Only the first table of the parsed dataset is read and rewritten.
            dsDenDet = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0)("CSHDenmDetl_DenomXml"), "")
            If dsDenDet.Tables(0).Rows.Count <> 0 Then
                For inti = 0 To dsDenDet.Tables(0).Rows.Count - 1
                    dtRow = dsDenDet.Tables(0).Rows(inti)
                    ' HM6 moves each non-zero received count into the issued columns, and HM7
                    ' moves each non-zero issued count into the received columns. For example,
                    ' under HM6 a row with RecdCnt 5 and RecdAmt 500 ends with IssdCnt 5, IssdAmt
                    ' 500, RecdCnt 0 and RecdAmt 0. Rows with zero counts, and every row under
                    ' other menus, keep their values.
                    If dtRow("RecdCnt") <> 0 And strMnuId = "HM6" Then
                        dtRow("IssdCnt") = dtRow("RecdCnt")
                        dtRow("IssdAmt") = dtRow("RecdAmt")
                        dtRow("RecdCnt") = "0"
                        dtRow("RecdAmt") = "0"
                    ElseIf dtRow("IssdCnt") <> 0 And strMnuId = "HM7" Then
                        dtRow("RecdCnt") = dtRow("IssdCnt")
                        dtRow("RecdAmt") = dtRow("IssdAmt")
                        dtRow("IssdCnt") = "0"
                        dtRow("IssdAmt") = "0"
                    End If

                    dtRow = Nothing
                Next
            End If
            ' The dataset is serialised again even when it had no rows, so an empty grid comes
            ' back as parsed.
            Return objTdll.FnDSToXML(dsDenDet)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one control-behaviour row into TBLOMTASK for the page to apply to control CtlID. By
    ''' default it overwrites the last existing row. With IsNewDataRow it appends a new row. Each
    ''' flag is stored as passed, or as an empty string when it is omitted.
    ''' </summary>
    Public Function FnTaskGroup(ByRef dsTask As DataSet, ByVal CtlID As String, Optional ByVal yRnEnable As Char = Nothing, Optional ByVal yRnVisible As Char = Nothing, Optional ByVal yRnReadOnly As Char = Nothing, Optional ByVal yRnRowHide As Char = Nothing, Optional ByVal yRnClearCtl As Char = Nothing, Optional ByVal FocusToCtlID As String = Nothing, Optional ByVal IsNewDataRow As Boolean = False)
        Try
            ' rowNo starts at the last index. If the table is empty and IsNewDataRow is False,
            ' this is -1, so the table must already hold a row in that case.
            Dim rowNo As Integer = dsTask.Tables("TBLOMTASK").Rows.Count - 1
            Dim MoveRow As DataRow
            If IsNewDataRow = True Then
                rowNo = rowNo + 1
                ' After the increment rowNo equals Count, so this test holds and the new row lands
                ' exactly at rowNo.
                If dsTask.Tables("TBLOMTASK").Rows.Count <= rowNo Then
                    MoveRow = dsTask.Tables("TBLOMTASK").NewRow
                    dsTask.Tables("TBLOMTASK").Rows.Add(MoveRow)
                End If
            End If

            dsTask.Tables("TBLOMTASK").Rows(rowNo)("CTLID") = CtlID
            ' An omitted Char parameter is Nothing, which for Char is Chr(0). Passing Nothing
            ' explicitly therefore behaves like omitting the flag and writes "".
            If yRnEnable <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("ENABLE") = ""
            End If
            If yRnVisible <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("VISIBLE") = ""
            End If
            If yRnReadOnly <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("READONLY") = yRnReadOnly
            Else
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("READONLY") = ""
            End If
            If yRnRowHide <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("ROWHIDE") = yRnRowHide
            Else
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("ROWHIDE") = ""
            End If
            If yRnClearCtl <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("CLEARCTL") = yRnClearCtl
            Else
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("CLEARCTL") = ""
            End If
            ' In VB string comparison Nothing equals "", so an empty or omitted FocusToCtlID both
            ' store "".
            If FocusToCtlID <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("FOCUSTOCTRL") = FocusToCtlID
            Else
                dsTask.Tables("TBLOMTASK").Rows(rowNo)("FOCUSTOCTRL") = ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''<Summary>  
    ''This function calls other functions to fetch records from database
    ''</Summary> 
    ''<Params>
    ''strXML - Contains message to be passed
    ''AllowOverride - Checks if Overidde is made or not
    ''</Params>

    Public Function FnFetchFrmDB(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            Dim StrResult(2) As String
            dsCsh = New DataSet
            ' Parses the incoming message into ColnEntVar and a fresh dsCsh, using XMLSchema as
            ' the schema.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh) 'CBI-1219 
            ' A new IDH request opens its own connection, switches the operation to "M", and
            ' stamps the current user as cashier before running the new-business step.
            If strIsIDH = "Y" And strOperation = "N" Then
                strConn = objBConfg.GetCnStr
                objTxn.FuncCreateConnection(strUniqueID, strConn)
                strOperation = "M"
                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CshrID") = strUserID
                StrResult(0) = FnOnCashBusnActNew()
                ' The evTaskName flag is changed before the result is checked, so it is set
                ' whether or not FnOnCashBusnActNew succeeds.
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
                If StrResult(0) = "-1" Then
                    ' Only after the business step succeeds is the instrument group ID validated.
                    ' That result replaces the whole StrResult, including the message ID in
                    ' element 1.
                    StrResult = objDalTxn.Fn_CSH_svaldnInsGrpID(strUniqueID, strOprBrID, strBusnDt, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("InsGrpID"))
                End If
                ' The connection is closed here once the IDH work ends, and the Finally block
                ' closes it again on every exit path.
                objTxn.FuncCloseConnection(strUniqueID)
            Else
                ' Requests that are not new IDH requests skip the IDH validation and count as
                ' passed.
                StrResult(0) = "-1"
            End If
            ' Any result other than "0" continues to the fetch. "0" turns the message ID in
            ' StrResult(1) into a validation message read from resources in strLang.
            If StrResult(0) <> "0" Then
                If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                    dsCsh.Tables("TBLCONTROL").Rows(0)("OprTag") = strOperation
                End If
                Select Case strOperation
                    ' A new operation has nothing to fetch, so dsCsh goes back as parsed.
                    Case "N"
                    Case "V", "U", "M", "H", "G"
                        ' View, update, modify, H and G load the record, then its denomination
                        ' details. For G the result is forced back to "-1", so a denomination
                        ' failure does not fail that operation.
                        StrResult = FnSelect(strXml)
                        If StrResult(0) = "-1" Then
                            StrResult(0) = FnGetDenomDet()
                            If strOperation = "G" Then
                                StrResult(0) = "-1"
                            End If
                        End If
                End Select
            Else
                StrResult(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrResult(1), "Validation", objTdll.FNReadResource(StrResult(1), strLang, "MSG"), "")
            End If
            If strIsIDH = "Y" Then
                ' IDH requests always leave with evOprtnTag reset to "N", even after the switch to
                ' "M" above.
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOprtnTag", "N")
                If strMnuId = "HM4" Or strMnuId = "HM5" Then
                    ' Without IsNewDataRow this overwrites the last TBLOMTASK row. It sets the
                    ' amount control to enabled "N", visible "Y", read-only "N" and row-hide "N".
                    FnTaskGroup(dsCsh, "TTBCSHBusnsAct_TXTTxnAmount", "N", "Y", "N", "N")
                End If
            End If
            ' The reply XML overwrites element 1, so any message ID left there has already been
            ' moved into StrErrMsg.
            StrResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return StrResult
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
    ''<Summary>  
    ''This function calls other functions to save record in database
    ''</Summary> 
    ''<Params>
    ''strXML - Contains message to be passed
    ''AllowOverride - Checks if Overidde is made or not
    ''</Params>
    Public Function FnSetToDB(ByVal strXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim StrResult(2) As String
            ' StrHdrFlds names the header key fields, branch, product and account, for the save
            ' path.
            StrHdrFlds = "BrID,PrdID,AcctID"
            FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)
            ' Confirm-type operations go to FnConfirm with the override flag. "NF" and "GF" save a
            ' draft after copying dsCsh to strScrChangXML. Any other operation returns the array
            ' with all elements unset.
            Select Case strOperation
                Case "NC", "MC", "GC", "VA", "A", "R", "ZC"
                    StrResult = FnConfirm(strXml, AllowOverride)
                Case "NF", "GF"
                    strScrChangXML = objTdll.FnDSToXML(dsCsh)
                    StrResult = FnInsertDraft(strXml)
            End Select
            Return StrResult
        Catch
            Throw
        End Try
    End Function

    ''<Summary>  
    ''This function calls other function to purge record in the database
    ''</Summary> 
    ''<Params>
    ''strXML - Contains message to be passed
    ''</Params>
    Public Function FnDeleteFrmDB(ByVal strXml As String) As String()
        Try
            Dim StrResult(2) As String
            Dim StrLclResult(2) As String
            FnAsgnXMLToStrVar(strXml, ColnEntVar, dsCsh)
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            ' The ledger delete and the denomination delete share one ReadCommitted transaction,
            ' so either both persist or neither does.
            objTxn.FuncBeginTransaction(strUniqueID, DAComCon.UdtTransactionLevel.ReadCommitted)
            ' strTxnFlg tells the Catch block that a transaction is open and must be rolled back.
            strTxnFlg = "Y"
            ' The ledger entry is deleted first, and denomination details only after that
            ' succeeds.
            StrResult = InstLdgr.FnDeleteInstLdgrEntry(strUniqueID, strOprBrID, strBusnDt, strInsGrp, "CSH", "Y")
            If StrResult(0) = "-1" Then
                StrResult = objDalTxn.Fn_CSH_sDenomDetail_DEL(strUniqueID, strInsGrp, strBusnDt, strOprBrID)
                ' A failed denomination delete is reported as P031. A failed ledger delete reports
                ' the message ID it returned.
                If StrResult(0) = "0" Then
                    strMsgID = "P031"
                End If
            Else
                strMsgID = StrResult(1)
            End If
            ' "-1" commits and appends the success message P002. Anything else rolls back and
            ' appends strMsgID. The reply goes in the separate StrLclResult, so DAL message text
            ' never reaches the caller as element 1.
            If StrResult(0) = "-1" Then
                objTxn.FuncCommitTransaction(strUniqueID)
                StrLclResult(0) = "-1"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P002", "Process", objTdll.FNReadResource("P002", strLang, "MSG"), "")
            Else
                objTxn.FuncRollbackTransaction(strUniqueID)
                StrLclResult(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strMsgID, "Process", objTdll.FNReadResource(strMsgID, strLang, "MSG"), "")
            End If
            StrLclResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return StrLclResult
        Catch
            ' An exception before BeginTransaction leaves strTxnFlg unchanged, so rollback is
            ' attempted only when the flag is "Y".
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUniqueID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    ''<Summary>  
    ''This function returns a list value
    ''</Summary> 
    ''<Params>
    ''strPurpose - Purpose of the list value to be retrieved
    ''strXml - Filter values if necessary or required
    ''</Params>
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strXml As String) As String
        Try
            Dim aryValues As Collection
            Dim aryParams As Collection
            dsCsh = New DataSet
            aryValues = New Collection
            aryParams = New Collection

            ' The message is parsed and serialised again before the list call runs.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            strXml = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)

            With objBnkSysGen
                strUserID = .FnRtnEntColValue(ColnEntVar, "evUsrId")
                strMnuId = .FnRtnEntColValue(ColnEntVar, "evMnuId")
                strDateTime = .FnRtnEntColValue(ColnEntVar, "evDateTime")
            End With

            ' The connection key is built from user, menu and timestamp. Fields such as
            ' strUniqueID and strMnuId are reused by later calls on this object.
            strUniqueID = strUserID & strMnuId & strDateTime

            ' The values and parameter names are added in matching order, because positions in
            ' aryValues line up with positions in aryParams. A purpose other than BSOPR or CSHID
            ' sends both collections empty.
            If strPurpose = "BSOPR" Then
                With aryValues
                    .Add(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "EVMNUID"))
                    .Add(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "EVBRID"))
                End With
                With aryParams
                    .Add("@p_MnuID")
                    .Add("@p_BrID")
                End With

            ElseIf strPurpose = "CSHID" Then
                aryValues.Add(objBnkSysGen.FnRtnEntColValue(ColnEntVar, "EVBRID"))
                aryParams.Add("@p_OprBrID")

            End If
            objBnkSys.FuncInitComp()
            ' The list result replaces dsCsh, and only that list is returned as XML, not the
            ' screen state.
            dsCsh = objBnkSys.FnRtnListItem(strUniqueID, strPurpose, aryValues, aryParams)
            Return objTdll.FnDSToXML(dsCsh)
        Catch
            Throw
        End Try
    End Function

    ''<Summary>  
    ''This function initializes variables to be used throughout different fucntion
    ''</Summary> 
    ''<Params>
    ''strXmlMsg - Contains the variables initialized in javascript
    ''</Params>
    Public Function FnInitPage(ByVal strXmlMsg As String) As String()
        Try
            Dim StrResult(2) As String

            dsCsh = New DataSet

            FnAsgnXMLToStrVar(strXmlMsg, ColnEntVar, dsCsh)

            ' The record status and special value are reset on every page load before the
            ' menu-specific setup runs.
            objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")
            objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOMSplValue", "0")

            ' Cash opening and shifting get their own setup and hide the IDH check. Other menus
            ' stamp the current user as cashier, except in update mode, where the stored cashier
            ' stays.
            If strMnuId = "HM6" Or strMnuId = "HM7" Then  'Cash opening and Cash Shifting
                FnInitCashOpen()
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideIDHCHK")
            Else
                If strOperation <> "U" Then
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CshrID") = strUserID
                End If
            End If

            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            ' The operation ID in the header decides whether denominations are required, and the
            ' answer goes into TBLCONTROL for the page.
            strIsDenmReq = objDalTxn.Fn_CSH_sISDenmReq(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID"))


            dsCsh.Tables("TBLCONTROL").Rows(0)("IsDenmReq") = strIsDenmReq
            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BusnDt") = strBusnDt

            ' Except in update mode the header branch is forced to the operating branch, so an
            ' existing record keeps its own branch.
            If objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag") <> "U" Then 'JFRQ-2152
                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID") = strOprBrID
            End If

            dsCsh.Tables("TBLCONTROL").Rows(0)("OprBrID") = strOprBrID
            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CyID") = strCyID

            ' These menus load the HM4 and HS4 denomination types. They also overwrite the last
            ' task row so focus goes to the instrument group ID field.
            If strMnuId = "HM5" Or strMnuId = "HM4" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then


                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("CVType") = "HM4,HS4" 'to get other denomination 
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")
                FnTaskGroup(dsCsh, "TTNInsGrpID", Nothing, Nothing, Nothing, Nothing, Nothing, "TTNInsGrpID")
            End If

            ' Initialisation reports success whenever no exception is raised.
            StrResult(0) = "-1"

            StrResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return StrResult
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function

    ''<Summary>  
    ''This function is used to take necessary action of different field events
    ''</Summary> 
    ''<Params>
    ''strXmlMsg - Contains the variables initialized in javascript
    ''CtlID - Control ID of the page, control in on which event is called
    ''EventName - Event that has been raised
    ''</Params>
    Public Function FnCallFrmUIEvent(ByVal strXmlMsg As String, ByVal CtlID As String, ByVal EventName As String) As String()
        Try
            Dim StrResult(2) As String
            dsDum = New DataSet
            dsCsh = New DataSet

            objXMLMsg.FuncGetXMLString(strXmlMsg, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            FnAsgnXMLToStrVar(strXmlMsg, ColnEntVar, dsCsh)

            strLang = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' The current operation is copied into OprTag before event handling, so the page sees
            ' it even if the ABB check returns early.
            dsCsh.Tables("TBLCONTROL").Rows(0)("OprTag") = strOperation
            ' For ABB menus an account in the operating branch is rejected at once with "0", and
            ' the event handler never runs.
            If CtlID = "TXTAcctID" And EventName = "TextChanged" Then
                If strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                    If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID") = dsCsh.Tables("TBLCONTROL").Rows(0)("OprBrID") Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", "Same Branch ID does not allow for ABB", "")
                        StrResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                        StrResult(0) = "0"
                        Return StrResult
                    End If
                End If
            End If

            ' Account, branch and product are cached before the event handler runs. The HM4 modify
            ' block below uses this cached account.
            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                strAcctID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID")
                strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("BrID")
                strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("PrdID")
            End If

            If strOperation = "N" Then '<cbi-2101>
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
            End If

            strConn = objBConfg.GetCnStr
            objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")

            ' The event handler's result becomes the reply array, and later steps adjust it.
            StrResult = FnOnEvntRaise(CtlID, EventName)

            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                dsCsh.Tables("TBLCONTROL").Rows(0)("OprTag") = strOperation
            End If

            ' And binds tighter than Or in VB, so this reads as an account-ID event with a blank
            ' account, or an account-ID event with a blank operation. Both cases are forced to
            ' success so a cleared field raises no error.
            If CtlID = "TXTAcctID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("AcctID") = "" _
                Or CtlID = "TXTAcctID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0)("OprID") = "" Then
                StrResult(0) = "-1"
            End If

            ' In HM4 modify mode the cached account ID is written into every nested XML blob that
            ' carries it: BOXML, the grid XML, its inner ITEMDET XMLStr, OprtnDetl with its inner
            ' XMLStr, and ActualApp. Each blob is parsed, its first row updated, then serialised
            ' back.
            If dsCsh.Tables("TBLCONTROL").Rows(0)("OprTag") = "M" And strMnuId = "HM4" Then

                Dim dsLcl, dsLclDet As New DataSet
                dsLcl = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML"), "")
                dsLcl.Tables(0).Rows(0)("AcctID") = strAcctID
                dsCsh.Tables("TBLCONTROL").Rows(0)("BOXML") = objTdll.FnDSToXML(dsLcl)

                dsLcl = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnDet_GrdXml"), "")
                dsLcl.Tables("ITEMDET").Rows(0)("AcctID") = strAcctID
                ' ITEMDET's XMLStr is itself serialised XML, so it is parsed and rewritten as a
                ' second level.
                dsLclDet = objTdll.FnXMLToDS(dsLcl.Tables("ITEMDET").Rows(0)("XMLStr"), "")
                dsLclDet.Tables(0).Rows(0)("AcctID") = strAcctID
                dsLcl.Tables("ITEMDET").Rows(0)("XMLStr") = objTdll.FnDSToXML(dsLclDet)
                dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnDet_GrdXml") = objTdll.FnDSToXML(dsLcl)

                dsLclDet = New DataSet
                dsLcl = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnDetl"), "")
                dsLcl.Tables(0).Rows(0)("AcctID") = strAcctID
                dsLclDet = objTdll.FnXMLToDS(dsLcl.Tables("ITEMDET").Rows(0)("XMLStr"), "")
                dsLclDet.Tables(0).Rows(0)("AcctID") = strAcctID
                dsLcl.Tables("ITEMDET").Rows(0)("XMLStr") = objTdll.FnDSToXML(dsLclDet)
                dsCsh.Tables("TBLCONTROL").Rows(0)("OprtnDetl") = objTdll.FnDSToXML(dsLcl)

                dsLclDet = New DataSet
                dsLcl = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp"), "")
                dsLcl.Tables(0).Rows(0)("AcctID") = strAcctID
                dsCsh.Tables("TBLCONTROL").Rows(0)("ActualApp") = objTdll.FnDSToXML(dsLcl)

                dsLclDet.Dispose()
                dsLcl.Dispose()
            End If

            ' The reply is built from dsCsh after all adjustments, so the nested blob changes are
            ' included.
            StrResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            Return StrResult

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Written this method to initialise the list on to the screen
    ''' </summary>
    Public Function Fn_CSH_sCSelCSHRID(ByVal strBusnDt As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strOprID As String) As String()
        Try
            ' The connection uses the strUniqueID left by earlier calls. The strBusnDt parameter
            ' here hides the class field of the same name.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            ' The DAL result is returned unchanged, and the connection is closed in Finally.
            StrLclRet = objDalTxn.Fn_CSH_sCSelCSHRID(strUniqueID, strBusnDt, strInsGrpID, strBrID, strOprID)
            Return StrLclRet

        Catch ex As Exception
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function


    Public Property ParentScrId() As String
        'Written this method to retain parent form screen id
        Get
            Return _ParentScrId
        End Get
        Set(ByVal value As String)
            _ParentScrId = value
        End Set
    End Property

    Public Property ParentMnuId() As String
        'Written this method to retain parent form menu id
        Get
            Return _ParentMnuId
        End Get
        Set(ByVal value As String)
            _ParentMnuId = value
        End Set
    End Property

    Public Property ParentXML() As String
        'Written this method to retain parent form XML
        Get
            Return _ParentXML
        End Get
        Set(ByVal value As String)
            _ParentXML = value
        End Set
    End Property

    ''' <summary>
    ''' This property reads and writes the XMLSchema field, which is passed to FuncGetXMLString
    ''' whenever a message is parsed. Setting it therefore changes how later calls read their input.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        'Written this method to read and set the screen XML schema
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        'Written this method to read and set the screen XML caption
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
