Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Requests as the host sends them, each test on a database of its own.</summary>
Public Module TestHelpers

    ''' <summary>Points WELNONO_DB at a new, empty database file.</summary>
    Public Sub FnFreshDb()
        Environment.SetEnvironmentVariable("WELNONO_DB", "Data Source=" & Path.Combine(Path.GetTempPath(), "welnono-" & Guid.NewGuid().ToString("N") & ".db"))
    End Sub

    ''' <summary>The host's entity variables for a user, menu, operation tag, branch and business date.</summary>
    Public Function FnEnt(ByVal strMnuID As String, ByVal strTag As String, Optional ByVal strUsrID As String = "U01", Optional ByVal strBrID As String = "001", Optional ByVal strBusnsDt As String = "2026-12-15") As String
        Return "<evUsrId>" & strUsrID & "</evUsrId><evScrId>" & strMnuID & "</evScrId><evMnuId>" & strMnuID & "</evMnuId><evOprtnTag>" & strTag &
            "</evOprtnTag><evBrId>" & strBrID & "</evBrId><evBrName>Main Branch</evBrName><EVBRCYID>INR</EVBRCYID><evBusnsDt>" & strBusnsDt &
            "</evBusnsDt><evLogDt>" & strBusnsDt & "</evLogDt><evDateTime>" & strBusnsDt & "T10:00:00</evDateTime><evUsrBrwLang>en-US</evUsrBrwLang>" &
            "<EVACCESSRIGHTS>Y,Y,Y,Y,Y,Y,Y,Y,Y,Y,Y,Y,Y,N</EVACCESSRIGHTS><EVRECSTATUS></EVRECSTATUS>"
    End Function

    ''' <summary>Runs the host on a request file made of the entity variables and the screen DataSet.</summary>
    Public Function FnRun(ByVal strClass As String, ByVal strMethod As String, ByVal strEnt As String, ByVal strDetail As String, ByVal ParamArray arrExtra() As String) As String()
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllText(strFile, "<SCREEN><ENTITYVARS>" & strEnt & "</ENTITYVARS><DETAIL>" & strDetail & "</DETAIL><ERRMSG></ERRMSG></SCREEN>")
        Return WELNONOExample.Host.FnRun(New String() {strClass, strMethod, strFile}.Concat(arrExtra).ToArray())
    End Function

    ''' <summary>The screen DataSet of a reply.</summary>
    Public Function FnDetail(ByVal strReply As String) As DataSet
        Dim ds As DataSet = Nothing
        Dim Coln() As Collection = Nothing
        Dim strErrMsg As String = Nothing
        Call New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage().FuncGetXMLString(strReply, Coln, ds, strErrMsg)
        Return ds
    End Function

    ''' <summary>The value of an entity variable in a reply.</summary>
    Public Function FnEntVal(ByVal strReply As String, ByVal strName As String) As String
        Dim ds As DataSet = Nothing
        Dim Coln() As Collection = Nothing
        Dim strErrMsg As String = Nothing
        Call New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage().FuncGetXMLString(strReply, Coln, ds, strErrMsg)
        Return New WELNONO.WELNONOGEN.clsWELNONOGEN().FnRtnEntColValue(Coln, strName)
    End Function
End Module
