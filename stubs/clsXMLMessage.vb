' Stand-in for the framework's message class (WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage): it reads
' and writes the host's message <SCREEN><ENTITYVARS/><DETAIL/><ERRMSG/></SCREEN>, appends messages
' and reads message texts and screen captions.
Imports System.IO
Imports System.Xml

Namespace WELNONOFRW.FRW.TTXMLMessage
    Public Class clsXMLMessage

        ''' <summary>
        ''' Fills the entity variables (one Collection of {name, value} pairs keyed by name), a new
        ''' screen DataSet (the schema first where one is given, then the data) and the messages.
        ''' </summary>
        Public Function FuncGetXMLString(ByVal strXml As String, ByRef Coln() As Collection, ByRef ds As DataSet, ByRef strErrMsg As String, Optional ByVal strSchema As String = Nothing) As String
            Dim objDoc As XmlDocument = FnLoad(strXml)
            Dim colEnt As New Collection
            For Each objNode As XmlNode In objDoc.SelectNodes("/SCREEN/ENTITYVARS/*")
                colEnt.Add(New String() {objNode.Name, objNode.InnerText}, objNode.Name)
            Next
            Coln = New Collection() {colEnt}
            ds = New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            Dim objDetail As XmlNode = objDoc.SelectSingleNode("/SCREEN/DETAIL/*")
            If objDetail IsNot Nothing Then ds.ReadXml(New StringReader(objDetail.OuterXml), XmlReadMode.InferSchema)
            strErrMsg = FnErrMsg(objDoc)
            Return "-1"
        End Function

        ''' <summary>The same message with the entity variables as the columns of one row; a screen DataSet already given is kept.</summary>
        Public Function FuncGetXMLString(ByVal strXml As String, ByRef dsEnt As DataSet, ByRef ds As DataSet, ByRef strErrMsg As String) As String
            Dim Coln() As Collection = Nothing
            Dim dsScreen As DataSet = Nothing
            FuncGetXMLString(strXml, Coln, dsScreen, strErrMsg)
            If ds Is Nothing Then ds = dsScreen
            dsEnt = New DataSet
            Dim dt As DataTable = dsEnt.Tables.Add("ENTITYVARS")
            Dim dr As DataRow = dt.NewRow()
            For Each arrVar As String() In Coln(0)
                dt.Columns.Add(arrVar(0), GetType(String))
                dr(arrVar(0)) = arrVar(1)
            Next
            dt.Rows.Add(dr)
            Return "-1"
        End Function

        Public Function FuncSetXMLString(ByVal Coln() As Collection, ByVal ds As DataSet, ByVal strErrMsg As String) As String
            Dim objSb As New Text.StringBuilder("<SCREEN><ENTITYVARS>")
            If Coln IsNot Nothing Then
                For Each arrVar As String() In Coln(0)
                    objSb.Append("<" & arrVar(0) & ">" & Security.SecurityElement.Escape(arrVar(1)) & "</" & arrVar(0) & ">")
                Next
            End If
            objSb.Append("</ENTITYVARS><DETAIL>")
            If ds IsNot Nothing Then objSb.Append(ds.GetXml())
            objSb.Append("</DETAIL>")
            If String.IsNullOrEmpty(strErrMsg) Then strErrMsg = "<ERRMSG></ERRMSG>"
            objSb.Append(strErrMsg & "</SCREEN>")
            Return objSb.ToString()
        End Function

        ''' <summary>Returns strErrMsg with one more MSG; Nothing or "" starts a new list.</summary>
        Public Function FuncAppendMessage(ByVal strErrMsg As String, ByVal strMsgID As String, ByVal strType As String, ByVal strText As String, Optional ByVal strParam As String = "") As String
            Dim objDoc As New XmlDocument
            objDoc.LoadXml(If(String.IsNullOrEmpty(strErrMsg), "<ERRMSG></ERRMSG>", strErrMsg))
            Dim objMsg As XmlElement = objDoc.CreateElement("MSG")
            objMsg.SetAttribute("ID", strMsgID)
            objMsg.SetAttribute("TYPE", strType)
            objMsg.InnerText = strText
            objDoc.DocumentElement.AppendChild(objMsg)
            Return objDoc.OuterXml
        End Function

        ''' <summary>The message text with the caption of the control in place of {0}.</summary>
        Public Function FnGetMsg(ByVal strMsgID As String, ByVal strLang As String, ByVal strCtrl As String, ByVal strTable As String, ByVal strCaption As String) As String
            Return FnAssgnMsgParam(FnReadCaption(strCaption, strTable, strCtrl), New TTDeveloper.StrManip().FNReadResource(strMsgID, strLang, "MSG"))
        End Function

        Public Shared Function FnAssgnMsgParam(ByVal strParam As String, ByVal strMsg As String) As String
            Return Replace(strMsg, "{0}", strParam)
        End Function

        ''' <summary>The caption of a column in the captions file's text; the column's name where there is none.</summary>
        Public Shared Function FnReadCaption(ByVal strCaption As String, ByVal strTable As String, ByVal strColumn As String) As String
            If String.IsNullOrEmpty(strCaption) OrElse String.IsNullOrEmpty(strTable) OrElse String.IsNullOrEmpty(strColumn) Then Return strColumn
            Dim objDoc As XmlDocument = FnLoad(strCaption)
            Dim objNode As XmlNode = objDoc.SelectSingleNode("/CAPTIONS/" & strTable & "/" & strColumn)
            If objNode Is Nothing Then Return strColumn
            Return objNode.InnerText
        End Function

        ''' <summary>The text of the first element of that name in the message (its inner XML where it holds elements), "" where there is none.</summary>
        Public Shared Function GetTagValue(ByVal strXml As String, ByVal strTag As String) As String
            Dim objNode As XmlNode = FnLoad(strXml).SelectSingleNode("//" & strTag)
            If objNode Is Nothing Then Return ""
            If objNode.SelectSingleNode("*") IsNot Nothing Then Return objNode.InnerXml
            Return objNode.InnerText
        End Function

        Private Shared Function FnLoad(ByVal strXml As String) As XmlDocument
            Dim objDoc As New XmlDocument
            objDoc.LoadXml(strXml)
            Return objDoc
        End Function

        Private Shared Function FnErrMsg(ByVal objDoc As XmlDocument) As String
            Dim objNode As XmlNode = objDoc.SelectSingleNode("/SCREEN/ERRMSG")
            If objNode Is Nothing OrElse Not objNode.HasChildNodes Then Return ""
            Return objNode.OuterXml
        End Function
    End Class
End Namespace
