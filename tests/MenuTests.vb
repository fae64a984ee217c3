' The main menu on the login page
Public Class MenuTests
    Private Shared Function Links(ByVal page As String) As String()
        ' Cuts the page down to the text between the two main menu markers. If the begin marker is
        ' missing, IndexOf gives -1 and Substring throws.
        Dim menu As String = page.Substring(page.IndexOf("<!-- Begin Main Menu -->"))
        menu = menu.Substring(0, menu.IndexOf("<!-- End Main Menu -->"))
        ' Returns the href values in document order, so the array comparisons below also check the
        ' order.
        Return Text.RegularExpressions.Regex.Matches(menu, "href=""([^""]+)""").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub MenuShowsWhatEachUserMayList()
        ' A visitor who has not signed in sees only the country list.
        Assert.Equal({"Countrylist.aspx"}, Links(New Browser().Page("login.aspx")))
        Dim admin As String = Browser.SignedIn("admin", "master").Page("login.aspx")
        Assert.Equal(43 + 1, Links(admin).Length)
        Assert.Contains("UserLevelslist.aspx", Links(admin))
        Assert.Contains("logout.aspx", Links(admin))
        Assert.DoesNotContain("changepwd.aspx", Links(admin))
        ' The branch link must sit in a nested list directly under the Company link.
        Assert.Matches("Companylist.aspx"">Company</a><ul>\s*<li><a href=""CompanyBranchlist.aspx"">", admin)
        Dim agent As String = Browser.SignedIn("agent", "agent1").Page("login.aspx")
        Assert.Equal({"Applicationlist.aspx", "Companylist.aspx", "changepwd.aspx", "logout.aspx"}, Links(agent))
    End Sub

    <Fact>
    Public Sub HiddenItemsHideTheirSubItems()
        ' In this menu, Company and City are added with the first flag False, and Branch and
        ' Country with it True. Only Country renders: Branch disappears along with its parent
        ' Company, and City drops out even though its parent Country is shown.
        Dim m As New AspNetMaker9_Travel_System_Centralized.cMenu("RootMenu", True)
        m.AddMenuItem(48, "Company", "Companylist.aspx", -1, "", False, False)
        m.AddMenuItem(49, "Branch", "CompanyBranchlist.aspx", 48, "", True, False)
        m.AddMenuItem(52, "Country", "Countrylist.aspx", -1, "", True, False)
        m.AddMenuItem(53, "City", "Citylist.aspx", 52, "", False, False)
        Assert.Equal("<ul id=""RootMenu"" class=""ewMenu"">" & vbCrLf & "<li><a href=""Countrylist.aspx"">Country</a></li>" & vbCrLf & "</ul>" & vbCrLf, m.ToHtml())
    End Sub
End Class
