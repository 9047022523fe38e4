Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Starts the host as the README does (stubs/start.sh) once for all tests, on a free port of
''' 127.0.0.1, with a portal data file of its own that each test writes before its requests.
''' </summary>
Public Class Host
    Implements IDisposable

    Public ReadOnly DataFile As String = Path.GetTempFileName()
    Public ReadOnly Client As HttpClient
    Private ReadOnly Server As Process

    Public Sub New()
        Dim root As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "HouseIndex.slnx"))
            root = Path.GetDirectoryName(root)
        Loop
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()

        Dim info As New ProcessStartInfo("bash", Path.Combine(root, "stubs", "start.sh"))
        info.Environment("PORT") = port.ToString()
        info.Environment("PORTAL_DATA") = DataFile
        Server = Process.Start(info)
        Client = New HttpClient With {.BaseAddress = New Uri($"http://127.0.0.1:{port}/")}

        WritePortal("Drasano", "")
        Dim started As DateTime = DateTime.Now
        Do
            Try
                If Client.GetAsync("Default.aspx").Result.IsSuccessStatusCode Then Exit Do
            Catch ex As AggregateException
            End Try
            If DateTime.Now - started > TimeSpan.FromSeconds(60) Then Throw New TimeoutException("the host did not start")
            Threading.Thread.Sleep(250)
        Loop
    End Sub

    ''' <summary>
    ''' Writes the portal: the visitor (a user element, or none for nobody signed in), the pages,
    ''' and the part's site index (module 9, with its settings) on the hidden page 100.
    ''' </summary>
    Public Sub WritePortal(part As String, tabs As String, Optional settings As String = "", Optional user As String = "")
        Dim folder As String = $"DesktopModules/{part}DNNModulesHouseIndex/"
        Dim names As String() = If(part = "Drasano", {"HouseIndex", "HouseIndexOptions"}, {"index", "options"})
        File.WriteAllText(DataFile, $"<portal adminTab='90'>{user}{tabs}<tab id='100' name='Index' visible='false'>" &
            $"<module id='9' title='Index' control='{folder}{names(0)}.ascx' settings='{folder}{names(1)}.ascx'>{settings}</module></tab></portal>")
    End Sub

    Public Function GetPage(Optional query As String = "") As String
        Dim response As HttpResponseMessage = Client.GetAsync("Default.aspx?tabid=100" & query).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>The lists' shape and the page names in them, such as "[Home [About] Contact]".</summary>
    Public Shared Function Outline(html As String) As String
        Dim words As New List(Of String)
        For Each token As Match In Regex.Matches(html, "<ul[^>]*>|</ul>|class=""[^""]*Name"">([^<]*)<")
            words.Add(If(token.Value.StartsWith("<ul"), "[", If(token.Value = "</ul>", "]", token.Groups(1).Value)))
        Next
        Return String.Join(" ", words).Replace("[ ", "[").Replace(" ]", "]")
    End Function

    ''' <summary>The form's fields as a browser posts them untouched: hidden and text inputs, and checked boxes as "on".</summary>
    Public Shared Function FormFields(html As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(html, "<input[^>]*>")
            Dim attributes As New Dictionary(Of String, String)
            For Each attribute As Match In Regex.Matches(input.Value, "(\w+)=""([^""]*)""")
                attributes(attribute.Groups(1).Value) = WebUtility.HtmlDecode(attribute.Groups(2).Value)
            Next
            If attributes("type") = "checkbox" Then
                If attributes.ContainsKey("checked") Then fields(attributes("name")) = "on"
            ElseIf attributes("type") <> "submit" Then
                fields(attributes("name")) = If(attributes.ContainsKey("value"), attributes("value"), "")
            End If
        Next
        Return fields
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SIGTERM lets start.sh stop nginx and the Mono server itself.
        Process.Start("kill", Server.Id.ToString()).WaitForExit()
        Server.WaitForExit(10000)
        File.Delete(DataFile)
    End Sub
End Class

<CollectionDefinition("Host")>
Public Class HostCollection
    Implements ICollectionFixture(Of Host)
End Class
