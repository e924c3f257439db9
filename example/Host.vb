' The screen host's part: creates an OM class by its name, sets ScrXmlSchema and ScrXmlCaption from
' Screens\, calls one method with a request and gives back what the method returns.
'   dotnet run --project example -- <OM class> <method> <request file> [<control> <event>] [override]
Imports System.IO
Imports System.Reflection

Public Module Host

    ''' <summary>
    ''' Fills each parameter by its type and name rather than by position, so the request text and
    ''' the override flag reach whichever parameters the method declares, in any order.
    ''' </summary>
    Public Function FnRun(ByVal args() As String) As String()
        Dim strClass As String = args(0)
        Dim strXml As String = File.ReadAllText(args(2))
        Dim lstExtra As New List(Of String)(args.Skip(3))
        ' Remove takes out only the first "override" and returns whether it found one, so the flag
        ' is True only when that word was passed, and it is never used as a positional extra.
        Dim blnOverride As Boolean = lstExtra.Remove("override")
        Dim objType As Type = GetType(WELNONO.CASHIERS.OM.OM_CSHDenmView).Assembly.GetTypes().First(Function(t) t.Name = strClass)
        Dim objOM As Object = Activator.CreateInstance(objType)
        Dim strScreens As String = Path.Combine(AppContext.BaseDirectory, "Screens")
        If File.Exists(Path.Combine(strScreens, strClass & ".xsd")) Then objType.GetProperty("ScrXmlSchema").SetValue(objOM, File.ReadAllText(Path.Combine(strScreens, strClass & ".xsd")))
        If File.Exists(Path.Combine(strScreens, strClass & ".Captions.xml")) Then objType.GetProperty("ScrXmlCaption").SetValue(objOM, File.ReadAllText(Path.Combine(strScreens, strClass & ".Captions.xml")))
        Dim objMethod As MethodInfo = objType.GetMethod(args(1))
        Dim lstArgs As New List(Of Object)
        For Each objParam As ParameterInfo In objMethod.GetParameters()
            If objParam.ParameterType Is GetType(Boolean) Then
                lstArgs.Add(blnOverride)
            ElseIf objParam.Name.ToLower().Contains("override") Then
                lstArgs.Add(CStr(blnOverride))
            ElseIf objParam.Name.ToLower().Contains("xml") Then
                lstArgs.Add(strXml)
            ElseIf lstExtra.Count > 0 Then
                lstArgs.Add(lstExtra(0))
                lstExtra.RemoveAt(0)
            Else
                ' Once the extras run out, Type.Missing makes Invoke use the parameter's default
                ' value; a parameter without a default makes Invoke fail.
                lstArgs.Add(Type.Missing)
            End If
        Next
        Dim objResult As Object = objMethod.Invoke(objOM, lstArgs.ToArray())
        ' A String() result is returned whole; any other result, Nothing included, becomes a
        ' single string, so Main always has at least one slot.
        If TypeOf objResult Is String() Then Return DirectCast(objResult, String())
        Return New String() {Convert.ToString(objResult)}
    End Function

    Public Sub Main(ByVal args() As String)
        ' Only the first two slots are printed; for example, {"-1", xml, ""} prints the status and
        ' then the XML.
        For Each strSlot As String In FnRun(args).Take(2)
            Console.WriteLine(strSlot)
        Next
    End Sub
End Module
