' The test harness: a copy of the site started through serve.sh on free ports, and the calls a
' browser makes to it. Every test shares the one site, so they all sit in one collection and run
' one at a time, each on a fresh copy of the shipped config file.
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

' Each test starts from the shipped config file, with a client logged in as admin.
Public MustInherit Class SiteTest
    Protected ReadOnly Site As Site
    Protected ReadOnly Client As HttpClient

    Protected Sub New(ByVal site As Site)
        Me.Site = site
        ' The config is reset before the login, so each test begins from the shipped settings and
        ' the shipped admin pair, whatever an earlier test changed.
        site.ResetConfig()
        Client = site.LoggedIn()
    End Sub
End Class

''' <summary>
''' xUnit creates one Site for the "site" collection and disposes it after that collection's last
''' test. The constructor copies the site into a temp folder and starts the server; Dispose stops
''' the server and deletes the folder.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Repo is the folder that holds serve.sh. The shipped config.aspx is only ever read from here;
    ''' tests write to the copy under Root.
    ''' </summary>
    Public ReadOnly Repo As String
    Public ReadOnly Root As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly Server As Process

    Public Sub New()
        Repo = AppContext.BaseDirectory
        ' Walks up one parent per pass. The trailing slash is trimmed first because
        ' GetDirectoryName of a path ending in / returns that same folder.
        Do Until File.Exists(Path.Combine(Repo, "serve.sh"))
            Repo = Path.GetDirectoryName(Repo.TrimEnd("/"c))
        Loop
        Root = Directory.CreateTempSubdirectory("ewebeditor-site").FullName
        ' nginx's workers, which serve the plain files, run as another user.
        File.SetUnixFileMode(Root, CType(&O755, UnixFileMode))
        ' Only src, aspx and stubs are copied.
        For Each folder In {"src", "aspx", "stubs"}
            CopyFolder(Path.Combine(Repo, folder), Path.Combine(Root, folder))
        Next
        ' The HTTP port reaches serve.sh as an argument, and the FastCGI port reaches it through
        ' FCGI_PORT in its environment.
        Dim port = FreePort(), fcgiPort = FreePort()
        BaseUrl = "http://127.0.0.1:" & port & "/"
        Dim start As New ProcessStartInfo("bash", {Path.Combine(Repo, "serve.sh"), CStr(port), Root})
        start.Environment("FCGI_PORT") = CStr(fcgiPort)
        Server = Process.Start(start)
        Using client As New HttpClient()
            ' Polls the login page every 500 ms until it answers with a success status. It gives
            ' up once the server process exits or five minutes pass.
            Dim deadline = DateTime.Now.AddMinutes(5)
            Do
                Try
                    ' A refused connection comes out of .Result as an AggregateException, which is
                    ' swallowed so the poll tries again.
                    If client.GetAsync(BaseUrl & "src/login.aspx").Result.IsSuccessStatusCode Then Exit Do
                Catch ex As AggregateException
                End Try
                If Server.HasExited OrElse DateTime.Now > deadline Then Throw New Exception("the site did not start")
                Threading.Thread.Sleep(500)
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Copies recursively and skips every folder named obj at any depth. File.Copy throws if a
    ''' target file already exists, which a freshly created folder rules out.
    ''' </summary>
    Private Shared Sub CopyFolder(ByVal from As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(from)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(from)
            If Path.GetFileName(d) <> "obj" Then CopyFolder(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Listening on port 0 makes the OS choose an unused loopback port, which is read back and then
    ''' released for the server to take.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Public ReadOnly Property ConfigPath As String
        Get
            Return Path.Combine(Root, "aspx", "config.aspx")
        End Get
    End Property

    ' Puts the shipped config file back, or the given text in its place.
    Public Sub ResetConfig(Optional ByVal text As String = Nothing)
        ' Nothing means the shipped file. Any other text, even an empty one, replaces the config
        ' as it is; UpgradeTests passes an edited copy.
        If text Is Nothing Then text = File.ReadAllText(Path.Combine(Repo, "aspx", "config.aspx"))
        File.WriteAllText(ConfigPath, text)
    End Sub

    ' The values stored under a key ("Style", "Toolbar"), in the file's order.
    Public Function Stored(ByVal key As String) As List(Of String)
        Stored = New List(Of String)
        ' Each setting is a line 'Key = "value"'. Because . does not match a newline, the greedy
        ' (.*) runs to the last quote on that line, so a value holding quotes comes back whole.
        For Each m As Match In Regex.Matches(File.ReadAllText(ConfigPath), "'" & key & " = ""(.*)""")
            Stored.Add(m.Groups(1).Value)
        Next
    End Function

    Public Function NewClient() As HttpClient
        ' Every client has its own cookie container and so its own server session. Relative URLs
        ' resolve under src/.
        Return New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl & "src/")}
    End Function

    Public Function LoggedIn(Optional ByVal user As String = "admin", Optional ByVal password As String = "admin") As HttpClient
        LoggedIn = NewClient()
        ' The success text must appear, so a refused login fails the calling test at once rather
        ' than handing back a logged-out client.
        Assert.Contains("登录成功", Post(LoggedIn, "login.aspx?action=login", New Dictionary(Of String, String) From {{"usr", user}, {"pwd", password}}))
    End Function

    Public Shared Function GetPage(ByVal client As HttpClient, ByVal url As String) As String
        Dim answer = client.GetAsync(url).Result
        ' Any non-success status fails the test, with the URL in the message. A 200 that carries
        ' an alert or redirect script is still returned as a page.
        Assert.True(answer.IsSuccessStatusCode, url & ": " & answer.StatusCode.ToString())
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    Public Shared Function Post(ByVal client As HttpClient, ByVal url As String, ByVal fields As IEnumerable(Of KeyValuePair(Of String, String))) As String
        ' FormUrlEncodedContent encodes the fields as a browser's form post would, in the order
        ' given.
        Dim answer = client.PostAsync(url, New FormUrlEncodedContent(fields)).Result
        Assert.True(answer.IsSuccessStatusCode, url & ": " & answer.StatusCode.ToString())
        Return answer.Content.ReadAsStringAsync().Result
    End Function

    ' The fields that a browser posts from the page's form named myform: text, password and
    ' hidden inputs, checked checkboxes, and each named select's selected (or first) option.
    Public Shared Function FormFields(ByVal html As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        ' Only the first form named myform counts. The lazy .*? stops at its first </form>, and
        ' Singleline lets the match span lines; with no such form the string is empty and no
        ' fields come back.
        Dim form = Regex.Match(html, "<form[^>]*name=myform.*?</form>", RegexOptions.Singleline).Value
        For Each m As Match In Regex.Matches(form, "<input\b([^>]*)>")
            Dim a = Attributes(m.Groups(1).Value)
            Dim type = If(a.ContainsKey("type"), a("type").ToLower(), "text")
            ' An input with no type counts as text. Radio buttons, buttons and unchecked
            ' checkboxes are left out, as a browser would leave them out.
            If a.ContainsKey("name") AndAlso (type = "text" OrElse type = "password" OrElse type = "hidden" OrElse (type = "checkbox" AndAlso a.ContainsKey("checked"))) Then
                ' A later input with the same name overwrites an earlier one.
                fields(a("name")) = If(a.ContainsKey("value"), a("value"), "")
            End If
        Next
        For Each m As Match In Regex.Matches(form, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim a = Attributes(m.Groups(1).Value)
            If Not a.ContainsKey("name") Then Continue For
            Dim options = Regex.Matches(m.Groups(2).Value, "<option\b([^>]*)>").Select(Function(o) Attributes(o.Groups(1).Value)).ToList()
            ' With no option marked selected, the first option wins, as in a browser's single
            ' select.
            Dim chosen = If(options.FirstOrDefault(Function(o) o.ContainsKey("selected")), options(0))
            fields(a("name")) = chosen("value")
        Next
        Return fields
    End Function

    Private Shared Function Attributes(ByVal text As String) As Dictionary(Of String, String)
        Dim found As New Dictionary(Of String, String)
        ' Matches name, name="v", name='v' and name=v. Only one value group can match, so joining
        ' the three gives the value, and a bare attribute such as checked maps to "". For example,
        ' type=text name=d_width value="550" gives type→text, name→d_width, value→550, with names
        ' lowercased and entities such as &quot; decoded.
        For Each m As Match In Regex.Matches(text, "(\w+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?")
            found(m.Groups(1).Value.ToLower()) = WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
        Next
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SIGTERM goes first to the bash process running serve.sh, which gets 20 seconds to stop.
        ' Only then is the whole process tree killed, and Root is deleted only after that.
        Process.Start("kill", {"-TERM", CStr(Server.Id)}).WaitForExit()
        If Not Server.WaitForExit(20000) Then Server.Kill(True)
        Directory.Delete(Root, True)
    End Sub

End Class
