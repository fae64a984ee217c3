' Signing in: the checks the other pages rest on
Public Class LoginTests
    <Fact>
    Public Sub WrongOrMissingCredentialsStayOnThePageWithTheReason()
        Dim b As New Browser
        ' Each case holds a user name, a password and the expected message. A failed sign-in
        ' answers 200 and shows the page again with the reason, rather than redirecting.
        For Each c As String() In {New String() {"agent", "wrong", "Incorrect user name or password"}, New String() {"", "agent1", "Please enter user name"}, New String() {"agent", "", "Please enter password"}}
            Dim res As HttpResponseMessage = b.Post("login.aspx", "username=" & c(0) & "&password=" & c(1))
            Assert.Equal(HttpStatusCode.OK, res.StatusCode)
            Assert.Contains("<p class=""ewErrorMessage"">" & c(2) & "</p>", Browser.Body(res))
        Next
        ' After the three failures, the same cookie session is still redirected away from a
        ' protected page.
        Assert.Equal(HttpStatusCode.Found, b.GetResponse("Application_Logo_bv.aspx?ApplicationID=1").StatusCode)
    End Sub

    <Fact>
    Public Sub RememberMeSignsInANewSession()
        Dim b As New Browser
        Dim res As HttpResponseMessage = b.Post("login.aspx", "username=agent&password=agent1&rememberme=1")
        ' Remember-me sets this cookie, and the next check requires that the password text does
        ' not appear in it.
        Dim cookie As String = res.Headers.GetValues("Set-Cookie").First(Function(c) c.StartsWith("Travel_System_Centralized="))
        Assert.DoesNotContain("agent1", cookie)
        ' This client handles no cookies and sends only the copied name=value pair, so any sign-in
        ' on this request can come only from that cookie.
        Dim fresh As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .UseCookies = False})
        Dim req As New HttpRequestMessage(HttpMethod.Get, Browser.BaseUrl & "Application_Logo_bv.aspx?ApplicationID=1")
        req.Headers.Add("Cookie", cookie.Split(";"c)(0))
        res = fresh.SendAsync(req).Result
        ' An image content type shows the logo was served rather than a redirect to sign-in.
        Assert.Equal("image/bmp", res.Content.Headers.ContentType.MediaType)
        req = New HttpRequestMessage(HttpMethod.Get, Browser.BaseUrl & "Application_Logo_bv.aspx?ApplicationID=1")
        ' Prefixing the token value with one character must make the cookie useless, giving the
        ' sign-in redirect.
        req.Headers.Add("Cookie", cookie.Split(";"c)(0).Replace("token=", "token=x"))
        Assert.Equal(HttpStatusCode.Found, fresh.SendAsync(req).Result.StatusCode)
    End Sub
End Class
