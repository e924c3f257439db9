Imports WELNONO.CASHIERS.BL
Imports WELNONO.CASHIERS.DAL
Imports WELNONOFRW

''' <summary>
''' This holds the per-request state for the methods in OM_VaultClose.vb, and VB allows one
''' part of a partial class to omit Partial. Values such as struniqueid, strBrId and ds are kept
''' in fields, so two calls running on one instance overwrite each other's values.
''' </summary>
Public Class OM_VaultClose

    Private objDenom As New FRW.TTDenomination.clsDenomination
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private ObjBL As New BL.BL_VaultClose
    Private objuna As New FRW.TTUnAuthorized.TTUnAuthorized
    Private objDAL As New DAL.DAL_VaultClose
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objWELNONOGEN As New WELNONOGEN.clsWELNONOGEN
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private Dsparam As New DataSet
    Private strscreenxml As String
    Private dssupd As New DataSet
    Private objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private stroprBrID As String
    Private strOperation As String
    Private strScrID As String
    Private strLogDt As String
    Private strCyID As String
    Private strUserID As String
    Private strMsgID As String
    Private mode As String
    Private dsby As New DataSet
    Private strFetch As String
    Private strerrmsg As String

    Private XMLSchema As String
    Private _ScrXmlCaption As String

    Private strconn As String
    Private strDateTime As String
    ''' <summary>
    ''' StrRet(2) declares three slots, 0 to 2. Slot 0 carries the status and slot 1 the screen
    ''' XML.
    ''' </summary>
    Private StrRet(2) As String
    Private strScreen As String
    Private StrLclRet(2) As String
    Private strCrtdBy As String
    Private strMnuid As String
    Private objdraft As New FRW.TTDraft.DAL_Draft
    ''' <summary>
    ''' FnSetToDB sets this to "Y" once the transaction has begun, and its Catch rolls back only
    ''' when the value is "Y".
    ''' </summary>
    Private strtxnflg As String
    Private strCrtdDt As String
    Private strBusnsDt As String
    Private struniqueid As String
    Private strScrMnVal As String
    Private blnConnOpened As Boolean
    Private blnTxnBegun As Boolean
    Private strScrChangXML As String
    Private strPKID As String
    Private strlang As String
    Private strBrId As String
    Private strBrName As String
    Private DsSel As New DataSet
    Private ColnEntVar() As Collection
    Private dsreturn As DataSet
    Private dsdraft As DataSet
    Private ds As DataSet = New DataSet
    Private strIsDenmReq As String
    Private stroprID As String
End Class
