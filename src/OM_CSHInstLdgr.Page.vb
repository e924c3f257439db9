' Loads a request XML message into the shared DataSet dsCsh and the entity variable collection
' ColnEntVar, changes rows in tables CSH_tInstLdgrHdr and TBLCONTROL, and returns the DataSet as
' XML. FnInitPage fills header defaults when the page opens, reading a denomination flag over a
' connection keyed by strUniqueID. FnCallFrmUIEvent rebuilds the same shared state for each UI
' event, runs checks that depend on the menu id, and passes the event to FnOnEvntRaise. In modify
' mode it then copies the account ID into nested XML strings. Both return a string array: element
' 0 is a status code and element 1 is the response XML.
Imports System.Globalization
Imports WELNONO.CASHIERS.DAL
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTDraft
Imports WELNONO.FAS
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTDenomination
Imports WELNONO.BRValidation
Imports System.Data.SqlClient
Imports WELNONO.DALAppropriation


Partial Public Class OM_CSHInstLdgr

    Private objDalTxn As DAL_CSHInstLdgr = New DAL_CSHInstLdgr
    Private objXMLMsg As clsXMLMessage = New clsXMLMessage
    Private objTdll As StrManip = New StrManip
    Private objBnkSysGen As WELNONOGEN.clsWELNONOGEN = New WELNONOGEN.clsWELNONOGEN
    Private objBnkSys As clsWELNONO = New clsWELNONO
    Private objDraft As DAL_Draft = New DAL_Draft
    Private objVchEntry As clsDAL_VoucherEntry = New clsDAL_VoucherEntry
    Private objBsnscmp As clsBusnsOprtnComp = New clsBusnsOprtnComp
    Private objseq As DAComCon_SeqCreator = New DAComCon_SeqCreator
    Private objTxn As DAComCon = New DAComCon
    Private objBConfg As CBS_Config = New CBS_Config
    Private objApprval As TTUnAuthorized = New TTUnAuthorized

    Private InstLdgr As clsInstLdgrPosting = New clsInstLdgrPosting
    Private ObjApprptn As clsDALAppropriation = New clsDALAppropriation
    Private objDenom As clsDenomination = New clsDenomination
    Private objBLCom As clsBLBusnValidation = New clsBLBusnValidation
    Private objDALCom As clsDALBusnValidation = New clsDALBusnValidation
    Private objBrVald As ClsBRValidation = New ClsBRValidation
    Private ObjChrgCal As clsDmdChrgCalc = New clsDmdChrgCalc

    ''' <summary>
    ''' The True argument lets user overrides of the culture's settings apply.
    ''' </summary>
    Private cul As CultureInfo = New CultureInfo("hi-IN", True)


    ''' <summary>
    ''' VB arrays declared with an upper bound of 2 hold three elements; index 0 is the status and
    ''' index 1 the response XML.
    ''' </summary>
    Private StrRtn(2) As String

    ''' <summary>
    ''' Fn_CSH_sCSelCSHRID replaces this field with the DAL's result and returns it, so the caller
    ''' gets the same array the field holds.
    ''' </summary>
    Private StrLclRet(2) As String
    Private DsOprDet As New DataSet
    Private strPenAmt(2) As String

    ''' <summary>
    ''' Builds the opening state: it parses the message, sets defaults on row 0 of each table, and
    ''' serialises the result with status "-1".
    ''' </summary>
    Public Function FnInitPage(ByVal strXmlMsg As String) As String()
        Try

            Dim strRet(2) As String
            dsCsh = New DataSet
            ' Each later step indexes Rows(0) of these tables, so the message must supply at least
            ' one row in each.
            FnAsgnXMLToStrVar(strXmlMsg, ColnEntVar, dsCsh)

            objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")
            objBnkSysGen.FnChngEntColValues(ColnEntVar, "evOMSplValue", "0")
            ' For HM6 and HM7, cash-open initialisation runs in place of the cashier default.
            If strMnuId = "HM6" Or strMnuId = "HM7" Then
                FnInitCashOpen()
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideIDHCHK")
            Else

                ' The cashier is set to the current user only when the operation is not "U", so a
                ' record that is being updated keeps its stored cashier.
                If strOperation <> "U" Then
                    dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CshrID") = strUserID

                End If
            End If

            ' The connection is registered under strUniqueID and closed in Finally, so it is
            ' released even when a step throws.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)

            ' The lookup uses OprID from the loaded header, so it must run after the message is
            ' parsed.
            strIsDenmReq = objDalTxn.Fn_CSH_sISDenmReq(strUniqueID, dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID"))

            dsCsh.Tables("TBLCONTROL").Rows(0).Item("IsDenmReq") = strIsDenmReq
            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BusnDt") = strBusnDt
            ' On an "U" operation tag the header keeps its own branch, while TBLCONTROL.OprBrID
            ' always gets the operating branch.
            If objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag") <> "U" Then

                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = strOprBrID
            End If
            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprBrID") = strOprBrID
            dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CyID") = strCyID
            
            If strMnuId = "HM5" Or strMnuId = "HM4" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                ' Stores a comma-separated pair of codes as one string.
                dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("CVType") = "HM4,HS4"
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")
                FnTaskGroup(dsCsh, "TTNInsGrpID", Nothing, Nothing, Nothing, Nothing, Nothing, "TTNInsGrpID", False)
            End If
           
            strRet(0) = "-1"
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
            FnInitPage = strRet
        Catch
            Throw
        Finally

            objTxn.FuncCloseConnection(strUniqueID)
        End Try


    End Function
    ''' <summary>
    ''' Processes one control event: it reparses the message, validates, delegates, patches nested
    ''' XML, and returns status plus response XML.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal strXmlMsg As String, ByVal CtlID As String, ByVal EventName As String) As String()
        Try

            Dim strRet(2) As String

            dsCsh = New DataSet
            dsDum = New DataSet
            Dim dsdummy As New DataSet
            ' The message is parsed twice, first with XMLSchema and then into ColnEntVar and
            ' dsCsh, and both calls write to dsCsh.
            objXMLMsg.FuncGetXMLString(strXmlMsg, ColnEntVar, dsCsh, StrErrMsg, XMLSchema)
            FnAsgnXMLToStrVar(strXmlMsg, ColnEntVar, dsCsh)
            strLang = objBnkSysGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprTag") = strOperation
            If CtlID = "TXTAcctID" And EventName = "TextChanged" Then
                If strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                    ' Example: BrID "001" and OprBrID "001" on an ABB menu append V002 and return
                    ' status "0" before FnOnEvntRaise runs.
                    If dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID") = dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprBrID") Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V002", "VALIDATION", "Same Branch ID does not allow for ABB", "")
                        strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)
                        strRet(0) = "0"
                        Return strRet
                    End If
                End If
            End If
            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                ' These shared values are captured before FnOnEvntRaise runs; the modify block
                ' below writes this captured strAcctID.
                strAcctID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID")
                strBrID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("BrID")
                strPrdID = dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("PrdID")

            End If
            If strOperation = "N" Then
                objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "HideKeyFlds")
            End If
            strConn = objBConfg.GetCnStr
            objBnkSysGen.FnChngEntColValues(ColnEntVar, "EVRECSTATUS", "")


            ' FnOnEvntRaise supplies the status and may replace the whole array; only element 1 is
            ' always overwritten afterwards.
            strRet = FnOnEvntRaise(CtlID, EventName)
            If strMnuId = "HM4" Or strMnuId = "HM5" Or strMnuId = "HM4_ABB" Or strMnuId = "HM5_ABB" Then
                ' OprTag is restored to strOperation after the event for these menus, so the "M"
                ' check below sees the request's operation.
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprTag") = strOperation
            End If

            ' After an account change, a blank account or operation ID forces status "-1" whatever
            ' the event handler returned.
            If (CtlID = "TXTAcctID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("AcctID") = "") Or (CtlID = "TXTAcctID" And dsCsh.Tables("CSH_tInstLdgrHdr").Rows(0).Item("OprID") = "") Then
                strRet(0) = "-1"

            End If

            ' In modify mode on HM4, the account ID is written into every XML copy of the detail
            ' so that they agree with the header.
            If dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprTag") = "M" And strMnuId = "HM4" Then
                Dim dsMod As New DataSet
                Dim dsBO As DataSet
                ' BOXML is one level deep: parse, set AcctID on the first row, and serialise back.
                dsBO = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML"), "")
                dsBO.Tables(0).Rows(0).Item("AcctID") = strAcctID
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("BOXML") = objTdll.FnDSToXML(dsBO)

                ' OprtnDet_GrdXml is two levels deep: the ITEMDET row's XMLStr holds another XML
                ' document, and both levels get the account ID.
                dsdummy = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml"), "")
                dsdummy.Tables("ITEMDET").Rows(0).Item("AcctID") = strAcctID
                dsMod = objTdll.FnXMLToDS(dsdummy.Tables("ITEMDET").Rows(0).Item("XMLStr"), "")
                dsMod.Tables(0).Rows(0).Item("AcctID") = strAcctID
                dsdummy.Tables("ITEMDET").Rows(0).Item("XMLStr") = objTdll.FnDSToXML(dsMod)
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDet_GrdXml") = objTdll.FnDSToXML(dsdummy)


                ' Same two-level update for OprtnDetl, except the outer AcctID goes to the first
                ' table rather than ITEMDET by name.
                dsdummy = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDetl"), "")
                dsdummy.Tables(0).Rows(0).Item("AcctID") = strAcctID
                dsMod = objTdll.FnXMLToDS(dsdummy.Tables("ITEMDET").Rows(0).Item("XMLStr"), "")
                dsMod.Tables(0).Rows(0).Item("AcctID") = strAcctID
                dsdummy.Tables("ITEMDET").Rows(0).Item("XMLStr") = objTdll.FnDSToXML(dsMod)
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("OprtnDetl") = objTdll.FnDSToXML(dsdummy)



                dsMod = New DataSet
                ' ActualApp is single-level, like BOXML.
                dsdummy = objTdll.FnXMLToDS(dsCsh.Tables("TBLCONTROL").Rows(0).Item("ActualApp"), "")
                dsdummy.Tables(0).Rows(0).Item("AcctID") = strAcctID
                dsCsh.Tables("TBLCONTROL").Rows(0).Item("ActualApp") = objTdll.FnDSToXML(dsdummy)

                dsMod.Dispose()
                dsdummy.Dispose()

            End If
            ' The response is built only after every change above, so it carries the patched XML.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsCsh, StrErrMsg)

            Return strRet
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Runs the DAL lookup on a connection opened for this call and closed in Finally, and returns
    ''' the DAL's array unchanged.
    ''' </summary>
    Public Function Fn_CSH_sCSelCSHRID(ByVal strBusnDt As String, ByVal strInsGrpID As String, ByVal strBrID As String, ByVal strOprID As String) As String()
        Try


            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            StrLclRet = objDalTxn.Fn_CSH_sCSelCSHRID(strUniqueID, strBusnDt, strInsGrpID, strBrID, strOprID)

            Return StrLclRet

        Catch ex As Exception
            Throw
        Finally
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
    ''' Backed by XMLSchema, the schema FnCallFrmUIEvent passes when it parses the incoming message,
    ''' so setting it changes how later events are read.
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
