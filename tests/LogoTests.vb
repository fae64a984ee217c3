' The application logo page, behind sign-in
Public Class LogoTests
    Private Const LogoUrl As String = "Application_Logo_bv.aspx?ApplicationID=1"

    ' The logo's bytes as tests/data.sql stores them
    Private Shared Function StoredLogo() As Byte()
        ' data.sql is looked up three folders above the directory the test binaries run from.
        Dim sql As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data.sql"))
        ' Takes the first X'...' hex literal in the file. For example, X'0A1B' gives hex "0A1B",
        ' which the next line turns into the bytes 10 and 27.
        Dim hex As String = Text.RegularExpressions.Regex.Match(sql, "X'([0-9A-F]+)'").Groups(1).Value
        Return Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray()
    End Function

    <Fact>
    Public Sub SignedInUserGetsTheStoredLogo()
        Dim res As HttpResponseMessage = Browser.SignedIn("agent", "agent1").GetResponse(LogoUrl)
        Assert.Equal("image/bmp", res.Content.Headers.ContentType.MediaType)
        Assert.Equal("inline; filename=""Logo1.bmp""", res.Content.Headers.ContentDisposition.ToString())
        ' The served body must equal the stored bytes exactly.
        Assert.Equal(StoredLogo(), res.Content.ReadAsByteArrayAsync().Result)
    End Sub

    <Fact>
    Public Sub VisitorIsSentToLoginAndBackToTheLogo()
        Dim b As New Browser
        Dim res As HttpResponseMessage = b.GetResponse(LogoUrl)
        Assert.Equal(HttpStatusCode.Found, res.StatusCode)
        ' A visitor is redirected to sign-in. Posting credentials in the same cookie session then
        ' redirects back to the logo, so the return target was kept between the two requests.
        Assert.EndsWith("/Admin/login.aspx", res.Headers.Location.OriginalString)
        res = b.Post("login.aspx", "username=agent&password=agent1")
        Assert.EndsWith("/Admin/" & LogoUrl, res.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub ThumbnailKeepsTheAspectRatio()
        ' Asks for a thumbnail 20 pixels wide. An expected size of 20 by 10 means the height is
        ' scaled by the same factor as the width.
        Dim bytes As Byte() = Browser.SignedIn("agent", "agent1").GetResponse(LogoUrl & "&showthumbnail=1&thumbnailwidth=20&interpolation=0").Content.ReadAsByteArrayAsync().Result
        Using img As Drawing.Image = Drawing.Image.FromStream(New IO.MemoryStream(bytes))
            Assert.Equal(New Drawing.Size(20, 10), img.Size)
            Assert.Equal(Drawing.Imaging.ImageFormat.Bmp, img.RawFormat)
        End Using
    End Sub

    <Fact>
    Public Sub NoImageWithoutListRightKeyOrRow()
        ' A signed-in user without list rights gets 200 with an empty body, not a redirect.
        Dim res As HttpResponseMessage = Browser.SignedIn("clerk", "clerk1").GetResponse(LogoUrl)
        Assert.Equal(HttpStatusCode.OK, res.StatusCode)
        Assert.Empty(res.Content.ReadAsByteArrayAsync().Result)
        Dim agent As Browser = Browser.SignedIn("agent", "agent1")
        ' A missing key, an unknown key, a non-numeric key and ID 12 must all give the same empty
        ' 200 response.
        For Each url As String In {"Application_Logo_bv.aspx", "Application_Logo_bv.aspx?ApplicationID=99", "Application_Logo_bv.aspx?ApplicationID=x", "Application_Logo_bv.aspx?ApplicationID=12"}
            res = agent.GetResponse(url)
            Assert.Equal(HttpStatusCode.OK, res.StatusCode)
            Assert.Empty(res.Content.ReadAsByteArrayAsync().Result)
        Next
    End Sub
End Class
