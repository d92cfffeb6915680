' Headless Chromium driven over its DevTools protocol, for the jobs that run through the pages'
' scripts: it opens pages, runs script in them and submits their forms as a user would.
Public Class Browser
    Implements IDisposable

    Private ReadOnly Chromium As Process
    Private ReadOnly Profile As String
    Private ReadOnly Socket As New WebSockets.ClientWebSocket()
    Private LastId As Integer

    Public Sub New()
        Profile = Directory.CreateTempSubdirectory("ewebeditor-chromium").FullName
        Dim port = Site.FreePort()
        Chromium = Process.Start(New ProcessStartInfo("chromium", {"--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync", "--user-data-dir=" & Profile, "--remote-debugging-port=" & port, "about:blank"}) With {.RedirectStandardError = True})
        Chromium.BeginErrorReadLine()
        Using client As New HttpClient()
            Dim deadline = DateTime.Now.AddMinutes(1)
            Do
                Try
                    Dim targets = JsonDocument.Parse(client.GetStringAsync("http://127.0.0.1:" & port & "/json/list").Result).RootElement
                    Dim page = targets.EnumerateArray().First(Function(t) t.GetProperty("type").GetString() = "page")
                    Socket.ConnectAsync(New Uri(page.GetProperty("webSocketDebuggerUrl").GetString()), Threading.CancellationToken.None).Wait()
                    Exit Do
                Catch ex As Exception When DateTime.Now < deadline
                    Threading.Thread.Sleep(300)
                End Try
            Loop
        End Using
    End Sub

    ' Sends one command and returns its result, passing over the events that come between.
    Private Function Send(ByVal method As String, ByVal params As Object) As JsonElement
        LastId += 1
        Dim message = JsonSerializer.SerializeToUtf8Bytes(New With {.id = LastId, method, params})
        Socket.SendAsync(message, WebSockets.WebSocketMessageType.Text, True, Threading.CancellationToken.None).Wait()
        Do
            Dim received As New MemoryStream()
            Dim buffer(65535) As Byte
            Dim part As WebSockets.WebSocketReceiveResult
            Do
                part = Socket.ReceiveAsync(New ArraySegment(Of Byte)(buffer), Threading.CancellationToken.None).Result
                received.Write(buffer, 0, part.Count)
            Loop Until part.EndOfMessage
            Dim answer = JsonDocument.Parse(received.ToArray()).RootElement
            Dim id As JsonElement
            If answer.TryGetProperty("id", id) AndAlso id.GetInt32() = LastId Then Return answer.GetProperty("result")
        Loop
    End Function

    ' Runs script in the page and returns its value: a string as it is, anything else as JSON.
    Public Function Run(ByVal script As String) As String
        Dim result = Send("Runtime.evaluate", New With {.expression = script, .returnByValue = True, .awaitPromise = True})
        Dim thrown As JsonElement
        If result.TryGetProperty("exceptionDetails", thrown) Then Throw New Exception(thrown.ToString())
        Dim value As JsonElement
        If Not result.GetProperty("result").TryGetProperty("value", value) Then Return "undefined"
        Return If(value.ValueKind = JsonValueKind.String, value.GetString(), value.GetRawText())
    End Function

    Public Sub Open(ByVal url As String)
        Send("Page.navigate", New With {url})
        WaitForLoad()
    End Sub

    ' Submits the page's form myform through its submit button, as a click does.
    Public Sub Submit()
        Run("window.leaving = 1; document.myform.requestSubmit()")
        WaitForLoad()
    End Sub

    ' Alerts are kept in window.alerts instead of being shown.
    Private Sub WaitForLoad()
        Dim deadline = DateTime.Now.AddSeconds(30)
        Do Until Run("typeof window.leaving == 'undefined' && document.readyState == 'complete'") = "true"
            If DateTime.Now > deadline Then Throw New TimeoutException("the page did not load")
            Threading.Thread.Sleep(100)
        Loop
        Run("window.alerts = []; window.alert = function (m) { alerts.push(m); }")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Socket.Dispose()
        Chromium.Kill(True)
        Chromium.WaitForExit()
        Directory.Delete(Profile, True)
    End Sub
End Class
