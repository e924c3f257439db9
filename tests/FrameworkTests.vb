Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>
''' Exercises the framework pieces the screens rely on: entity variable collections, message lists,
''' DataSet and XML conversion, and keyed transactions, each on a fresh database.
''' </summary>
Public Class FrameworkTests

    Public Sub New()
        FnFreshDb()
    End Sub

    <Fact>
    Public Sub EntityVariablesAreFoundWhateverTheirCaseAndChangedOrAdded()
        Dim objMsg As New clsXMLMessage
        Dim objGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
        Dim Coln() As Collection = Nothing
        Dim ds As DataSet = Nothing
        Dim strErrMsg As String = Nothing
        ' The request is split into entity variables (one Collection array) and the screen
        ' DataSet, and the two helpers below read and edit that array.
        objMsg.FuncGetXMLString("<SCREEN><ENTITYVARS>" & FnEnt("HM4", "N") & "</ENTITYVARS><DETAIL/><ERRMSG/></SCREEN>", Coln, ds, strErrMsg)
        Assert.Equal("001", objGen.FnRtnEntColValue(Coln, "EVBRID"))
        ' The lookup ignores case, so "EVBRID" and "evBrID" both find the evBrId element that
        ' FnEnt writes.
        Assert.Equal("001", objGen.FnRtnEntColValue(Coln, "evBrID"))
        objGen.FnChngEntColValues(Coln, "evbrid", "002")
        ' FnEnt sends no task name, so this call must add a new variable rather than change an
        ' existing one.
        objGen.FnChngEntColValues(Coln, "evTASKNAME", "TopLevelEn")
        ' Writing back rebuilds the XML from the edited collections; the changed branch and the
        ' added task name must both appear, and no error message is produced.
        Dim strXml As String = objMsg.FuncSetXMLString(Coln, ds, strErrMsg)
        Assert.Equal("002", FnEntVal(strXml, "evBrId"))
        Assert.Equal("TopLevelEn", FnEntVal(strXml, "EVTASKNAME"))
        Assert.Equal("", strErrMsg)
    End Sub

    <Fact>
    Public Sub MessagesAreAppendedInOrderAndReadBack()
        Dim objMsg As New clsXMLMessage
        ' Starting from Nothing gives a one-message list. Each later call appends to it, so the
        ' read-back keeps V053 ahead of P017.
        Dim strErrMsg As String = objMsg.FuncAppendMessage(Nothing, "V053", "VALIDATION", "first")
        strErrMsg = objMsg.FuncAppendMessage(strErrMsg, "P017", "PROCESS", "second", "")
        Dim Coln() As Collection = Nothing
        Dim ds As DataSet = Nothing
        Dim strRead As String = Nothing
        ' The messages make a full round trip through a reply built with no entity variables and
        ' an empty DataSet.
        objMsg.FuncGetXMLString(objMsg.FuncSetXMLString(Nothing, New DataSet, strErrMsg), Coln, ds, strRead)
        Assert.Equal("<ERRMSG><MSG ID=""V053"" TYPE=""VALIDATION"">first</MSG><MSG ID=""P017"" TYPE=""PROCESS"">second</MSG></ERRMSG>", strRead)
        ' Asked for P019 under fr-FR, the resource lookup returns the English text.
        Assert.Equal("No record found.", New StrManip().FNReadResource("P019", "fr-FR", "MSG"))
    End Sub

    <Fact>
    Public Sub DataSetsGoThroughXmlAndTheAttributeFormat()
        Dim objTdll As New StrManip
        Dim ds As New DataSet("DenomDet")
        Dim dt As DataTable = ds.Tables.Add("ITEMDET")
        dt.Columns.Add("CyID")
        dt.Columns.Add("Amount")
        dt.Rows.Add("INR", "500")
        dt.Rows.Add("USD", "20")
        ' An XML round trip keeps row order, so the second row still reads USD.
        Dim dsBack As DataSet = objTdll.FnXMLToDS(objTdll.FnDSToXML(ds), "")
        Assert.Equal("USD", CStr(dsBack.Tables("ITEMDET").Rows(1)("CyID")))
        Dim strAttr As String = objTdll.FnXMLInAttrFrmt(ds)
        ' Attribute format: the DataSet name is the root, each row is one element with its columns
        ' as attributes in column order, and every row sits on its own tab-indented line between
        ' LF breaks.
        Assert.Equal("<DenomDet>" & vbLf & vbTab & "<ITEMDET CyID=""INR"" Amount=""500""/>" & vbLf & vbTab & "<ITEMDET CyID=""USD"" Amount=""20""/>" & vbLf & "</DenomDet>", strAttr)
        ' FnXMLToDS reads the attribute format back as well as plain DataSet XML.
        Assert.Equal("20", CStr(objTdll.FnXMLToDS(strAttr).Tables("ITEMDET").Rows(1)("Amount")))
        ' Nothing converts to a DataSet with no tables instead of failing.
        Assert.Equal(0, objTdll.FnXMLToDS(Nothing).Tables.Count)
    End Sub

    <Fact>
    Public Sub OnlyACommittedTransactionLeavesItsRowAndClosingTwiceIsHarmless()
        Dim objTxn As New DAComCon
        Dim strConn As String = New WELNONOFRW.FRW.CBS_Config.CBS_Config().GetCnStr()
        objTxn.FuncCreateConnection("K1", strConn)
        ' All calls under key K1 share one connection, so begin, insert, rollback and commit find
        ' it by that key alone.
        objTxn.FuncBeginTransaction("K1", DAComCon.UdtTransactionLevel.ReadCommitted)
        objTxn.FuncExecuteNonQuery("K1", "INSERT INTO FRW_tDraft (MnuID) VALUES (@p0)", "ROLLED")
        objTxn.FuncRollbackTransaction("K1")
        objTxn.FuncBeginTransaction("K1", DAComCon.UdtTransactionLevel.ReadCommitted)
        objTxn.FuncExecuteNonQuery("K1", "INSERT INTO FRW_tDraft (MnuID) VALUES (@p0)", "KEPT")
        objTxn.FuncCommitTransaction("K1")
        ' A second close, and a rollback after closing, must both pass without error.
        objTxn.FuncCloseConnection("K1")
        objTxn.FuncCloseConnection("K1")
        objTxn.FuncRollbackTransaction("K1")
        ' A query under another key sees only KEPT. The rolled-back insert left nothing, and the
        ' committed one stayed.
        Assert.Equal("KEPT", objTxn.FuncExecuteScalar("other", "SELECT group_concat(MnuID) FROM FRW_tDraft"))
    End Sub
End Class
