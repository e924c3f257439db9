' Stand-in for the framework's developer utilities (WELNONOFRW.FRW.TTDeveloper.StrManip): DataSets to
' and from XML, the attribute format, and the message texts of Resources\*.xml.
Imports System.IO
Imports System.Xml

Namespace WELNONOFRW.FRW.TTDeveloper
    Public Class StrManip

        ''' <summary>Reads XML into a DataSet; attributes and child elements both become columns.</summary>
        Public Function FnXMLToDS(ByVal strXml As String, Optional ByVal strSchema As String = "") As DataSet
            Dim ds As New DataSet
            If Not String.IsNullOrEmpty(strSchema) Then ds.ReadXmlSchema(New StringReader(strSchema))
            If Not String.IsNullOrEmpty(strXml) Then ds.ReadXml(New StringReader(strXml), XmlReadMode.InferSchema)
            Return ds
        End Function

        Public Function FnDSToXML(ByVal ds As DataSet) As String
            Return ds.GetXml()
        End Function

        ''' <summary>Each row as &lt;TABLE col="…"/&gt;, each on its own line after a line feed and a tab.</summary>
        Public Function FnXMLInAttrFrmt(ByVal ds As DataSet) As String
            Dim objSb As New Text.StringBuilder("<" & ds.DataSetName & ">")
            For Each dt As DataTable In ds.Tables
                For Each dr As DataRow In dt.Rows
                    objSb.Append(vbLf & vbTab & "<" & dt.TableName)
                    For Each dc As DataColumn In dt.Columns
                        If Not IsDBNull(dr(dc)) Then objSb.Append(" " & dc.ColumnName & "=""" & Security.SecurityElement.Escape(Convert.ToString(dr(dc), Globalization.CultureInfo.InvariantCulture)) & """")
                    Next
                    objSb.Append("/>")
                Next
            Next
            Return objSb.Append(vbLf & "</" & ds.DataSetName & ">").ToString()
        End Function

        ''' <summary>The text of a message by id and language (en-US where the language has none), or the id.</summary>
        Public Function FNReadResource(ByVal strMsgID As String, ByVal strLang As String, ByVal strKind As String) As String
            For Each strTry As String In {strLang, "en-US"}
                For Each strFile As String In Directory.GetFiles(Path.Combine(AppContext.BaseDirectory, "Resources"), "*.xml")
                    Dim objDoc As New XmlDocument
                    objDoc.Load(strFile)
                    Dim objNode As XmlNode = objDoc.SelectSingleNode("/MESSAGES/" & strKind & "[@ID='" & strMsgID & "' and @LANG='" & strTry & "']")
                    If objNode IsNot Nothing Then Return objNode.InnerText
                Next
            Next
            Return strMsgID
        End Function
    End Class
End Namespace
