' A browser session against the site that run/test started (TRAVEL_URL, by default on loopback)
Public Class Browser
    ''' <summary>
    ''' Each page path is appended directly to this base, so a value set in the environment needs
    ''' its trailing slash, as the default has.
    ''' </summary>
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("TRAVEL_URL"), "http://127.0.0.1:8080/Admin/")
    Private ReadOnly Client As HttpClient

    Public Sub New()
        ' Redirects are not followed, so tests can assert on 302 Found and its Location header.
        ' The cookie container keeps the session cookie across every request made through this
        ' instance.
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
    End Sub

    ''' <summary>
    ''' Sign-in counts as successful only when login.aspx answers with a redirect. Any other status
    ''' fails the calling test right here.
    ''' </summary>
    Public Shared Function SignedIn(ByVal UserName As String, ByVal Password As String) As Browser
        Dim b As New Browser
        Dim res As HttpResponseMessage = b.Post("login.aspx", "username=" & UserName & "&password=" & Password)
        Assert.Equal(HttpStatusCode.Found, res.StatusCode)
        Return b
    End Function

    Public Function GetResponse(ByVal Url As String) As HttpResponseMessage
        Return Client.GetAsync(BaseUrl & Url).Result
    End Function

    Public Function Post(ByVal Url As String, ByVal Form As String) As HttpResponseMessage
        Return Client.PostAsync(BaseUrl & Url, New StringContent(Form, Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result
    End Function

    ''' <summary>
    ''' Fails the test unless the answer is 200 OK, so a redirect to sign-in is caught here and is
    ''' not read as page text.
    ''' </summary>
    Public Function Page(ByVal Url As String) As String
        Dim res As HttpResponseMessage = GetResponse(Url)
        Assert.Equal(HttpStatusCode.OK, res.StatusCode)
        Return res.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Reads the body without checking the status, for responses from Post or GetResponse whose
    ''' status a test checks itself or expects to be other than OK.
    ''' </summary>
    Public Shared Function Body(ByVal res As HttpResponseMessage) As String
        Return res.Content.ReadAsStringAsync().Result
    End Function
End Class
