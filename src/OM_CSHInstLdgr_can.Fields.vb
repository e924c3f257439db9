' Declares the instance state of OM_CSHInstLdgr_can. Each helper object below is built by its
' field initializer whenever an instance is created, and none is shared between instances. A
' culture, three scratch string arrays and a DataSet are also kept here for the class's other
' members to share.
Imports WELNONO.CASHIERS.BL
Imports WELNONO.CASHIERS.DAL
Imports WELNONOFRW

Partial Public Class OM_CSHInstLdgr_can

    Private objDalTxn As New DAL.DAL_CSHInstLdgr
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTdll As New FRW.TTDeveloper.StrManip
    Private objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
    Private objBnkSys As New DAL_WELNONO.clsWELNONO
    Private objDraft As New FRW.TTDraft.DAL_Draft
    Private objVchEntry As New FAS.clsDAL_VoucherEntry
    Private objBsnscmp As New clsBusnsOprtnComp
    Private objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objApprval As New FRW.TTUnAuthorized.TTUnAuthorized
    Private InstLdgr As New clsInstLdgrPosting
    Private ObjApprptn As New DALAppropriation.clsDALAppropriation
    Private objDenom As New FRW.TTDenomination.clsDenomination
    Private objBLCom As New clsBLBusnValidation
    Private objDALCom As New clsDALBusnValidation
    Private objBrVald As New BRValidation.ClsBRValidation
    Private ObjChrgCal As New clsDmdChrgCalc
    ''' <summary>
    ''' The True argument lets the machine's user settings override the hi-IN defaults.
    ''' </summary>
    Dim cul As New System.Globalization.CultureInfo("hi-IN", True)
    ''' <summary>
    ''' String(2) gives three slots, indexes 0 to 2. At class level, Dim is private.
    ''' </summary>
    Dim StrRtn(2) As String
    Private StrLclRet(2) As String
    Private DsOprDet As New DataSet
    Private strPenAmt(2) As String

End Class
