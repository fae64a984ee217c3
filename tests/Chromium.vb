' Headless Chromium (Debian's chromium and chromium-driver) driven through chromedriver's WebDriver protocol
Public Class Chromium
    Implements IDisposable
    ''' <summary>
    ''' The port must match the --port argument passed when the driver process is started below.
    ''' </summary>
    Private Const Driver As String = "http://127.0.0.1:9515/"
    Private ReadOnly DriverProcess As Diagnostics.Process
    Private ReadOnly Client As New HttpClient
    Private ReadOnly Json As New JavaScriptSerializer
    Private ReadOnly Session As String

    Public Sub New()
        DriverProcess = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("chromedriver", "--port=9515") With {.UseShellExecute = False})
        ' Polls the status endpoint up to 50 times, 200 ms apart (about 10 seconds), until the
        ' driver reports ready. While the driver is starting, refused connections surface from
        ' .Result as AggregateException and are ignored. If it never becomes ready, the loop just
        ' ends and the session request below is where the failure shows.
        For i As Integer = 1 To 50
            Try
                If Client.GetStringAsync(Driver & "status").Result.Contains("""ready"":true") Then Exit For
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(200)
        Next
        Dim args() As String = {"--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync"}
        Dim options As New Dictionary(Of String, Object) From {{"binary", "/usr/bin/chromium"}, {"args", args}}
        ' Logging all browser-level messages is what lets Errors read script errors from the
        ' console later.
        Dim capabilities As New Dictionary(Of String, Object) From {{"goog:chromeOptions", options}, {"goog:loggingPrefs", New Dictionary(Of String, String) From {{"browser", "ALL"}}}}
        ' The session id is stored with its "session/" prefix, so commands append paths such as
        ' "/url" to it, and Dispose deletes the session by this same path.
        Session = "session/" & Send("session", New Dictionary(Of String, Object) From {{"capabilities", New Dictionary(Of String, Object) From {{"alwaysMatch", capabilities}}}})("sessionId")
    End Sub

    ' Posts a command and gives its value
    Private Function Send(ByVal Command As String, ByVal Body As Object) As Object
        Dim res As String = Client.PostAsync(Driver & Command, New StringContent(Json.Serialize(Body), Text.Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result
        ' WebDriver wraps every reply in a "value" member, and error replies put their error
        ' object there too.
        Return Json.Deserialize(Of Dictionary(Of String, Object))(res)("value")
    End Function

    Public Sub Go(ByVal Url As String)
        Send(Session & "/url", New Dictionary(Of String, Object) From {{"url", Browser.BaseUrl & Url}})
    End Sub

    ' Runs a script in the page and gives what it returns, or the error
    Public Function Run(ByVal Script As String) As String
        Dim value As Object = Send(Session & "/execute/sync", New Dictionary(Of String, Object) From {{"script", Script}, {"args", New Object() {}}})
        ' A dictionary, such as an error object, is turned back into JSON text so the test can see
        ' it. Any other value goes through Convert.ToString, so scripts should return a string.
        Return If(TypeOf value Is Dictionary(Of String, Object), Json.Serialize(value), Convert.ToString(value))
    End Function

    ' The script errors that the console has shown since the last call
    Public Function Errors() As String()
        Dim log As Collections.IEnumerable = Send(Session & "/se/log", New Dictionary(Of String, Object) From {{"type", "browser"}})
        ' Keeps only entries whose source is "javascript" and returns just their message text.
        Return log.Cast(Of Dictionary(Of String, Object)).Where(Function(e) e("source") = "javascript").Select(Function(e) CStr(e("message"))).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The session is deleted before the driver process is killed, because that request goes
        ' through the driver.
        Client.DeleteAsync(Driver & Session).Wait()
        DriverProcess.Kill()
        Client.Dispose()
    End Sub
End Class
