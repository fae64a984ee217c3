''' <summary>
''' Builds the admin navigation menu and writes it into the page. Page_Load creates a cMenu named
''' RootMenu and fills it with one item per list page plus password, logout and login links, setting
''' each item's visibility from the host page's permission checks and the login state. The
''' ASP.ewmenu subclass routes rendering to RenderControl, which wraps the menu in a div, passes it
''' to the page's Menu_Rendering and then calls its Render. Items are only added when the control
''' sits on an AspNetMaker9_Travel_System_Centralized page, and RenderControl relies on that, since
''' it uses ParentPage and RootMenu without checking them.
''' </summary>
Public Class ewmenu
    Inherits System.Web.UI.UserControl
    Public ParentPage As AspNetMaker9_Travel_System_Centralized
    Public RootMenu As AspNetMaker9_Travel_System_Centralized.cMenu
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Guards the assignment from Page; on any other page type both fields stay Nothing.
        If TypeOf Page Is AspNetMaker9_Travel_System_Centralized Then
            ParentPage = Page
            ' A new menu is created on each load, so items added here are not shared with earlier
            ' requests.
            RootMenu = New AspNetMaker9_Travel_System_Centralized.cMenu("RootMenu", True)
            RootMenu.ParentPage = ParentPage
            'Set up your menu items here
            If ParentPage.Language Is Nothing Then ParentPage.Language = New AspNetMaker9_Travel_System_Centralized.cLanguage(New AspNetMaker9_Travel_System_Centralized.AspNetMakerPage)
            With ParentPage.Language
                ' Each call passes an item id, a caption looked up by that id as a string, the
                ' target list page, a fourth argument, an empty string, a visibility flag and
                ' False. Visibility comes from ParentPage.AllowList with a name matching the page,
                ' so a user sees only the entries that check allows.
                RootMenu.AddMenuItem(382, .MenuPhrase("382", "MenuText"), "SiteManagementlist.aspx", -1, "", ParentPage.AllowList("SiteManagement"), False)
                RootMenu.AddMenuItem(381, .MenuPhrase("381", "MenuText"), "Main_Sliderlist.aspx", -1, "", ParentPage.AllowList("Main_Slider"), False)
                RootMenu.AddMenuItem(380, .MenuPhrase("380", "MenuText"), "HomeSectionlist.aspx", -1, "", ParentPage.AllowList("HomeSection"), False)
                RootMenu.AddMenuItem(383, .MenuPhrase("383", "MenuText"), "WebsiteInfolist.aspx", -1, "", ParentPage.AllowList("WebsiteInfo"), False)
                RootMenu.AddMenuItem(384, .MenuPhrase("384", "MenuText"), "WebsiteInfoSocialNetworklist.aspx", -1, "", ParentPage.AllowList("WebsiteInfoSocialNetwork"), False)
                RootMenu.AddMenuItem(386, .MenuPhrase("386", "MenuText"), "MailingListlist.aspx", -1, "", ParentPage.AllowList("MailingList"), False)
                RootMenu.AddMenuItem(376, .MenuPhrase("376", "MenuText"), "ApplicationServicesTypelist.aspx", -1, "", ParentPage.AllowList("ApplicationServicesType"), False)
                RootMenu.AddMenuItem(352, .MenuPhrase("352", "MenuText"), "Applicationlist.aspx", -1, "", ParentPage.AllowList("Application"), False)
                RootMenu.AddMenuItem(353, .MenuPhrase("353", "MenuText"), "ApplicationServiceslist.aspx", -1, "", ParentPage.AllowList("ApplicationServices"), False)
                RootMenu.AddMenuItem(354, .MenuPhrase("354", "MenuText"), "BookingClientslist.aspx", -1, "", ParentPage.AllowList("BookingClients"), False)
                RootMenu.AddMenuItem(355, .MenuPhrase("355", "MenuText"), "BookingClientsContactslist.aspx", -1, "", ParentPage.AllowList("BookingClientsContacts"), False)
                RootMenu.AddMenuItem(356, .MenuPhrase("356", "MenuText"), "Clientlist.aspx", -1, "", ParentPage.AllowList("Client"), False)
                RootMenu.AddMenuItem(357, .MenuPhrase("357", "MenuText"), "ClientCompanylist.aspx", -1, "", ParentPage.AllowList("ClientCompany"), False)
                RootMenu.AddMenuItem(358, .MenuPhrase("358", "MenuText"), "ClientContactlist.aspx", -1, "", ParentPage.AllowList("ClientContact"), False)
                RootMenu.AddMenuItem(359, .MenuPhrase("359", "MenuText"), "ClientContactTypelist.aspx", -1, "", ParentPage.AllowList("ClientContactType"), False)
                RootMenu.AddMenuItem(360, .MenuPhrase("360", "MenuText"), "CompanyApplicationServiceslist.aspx", -1, "", ParentPage.AllowList("CompanyApplicationServices"), False)
                RootMenu.AddMenuItem(362, .MenuPhrase("362", "MenuText"), "CompanyRequestRegeisterlist.aspx", -1, "", ParentPage.AllowList("CompanyRequestRegeister"), False)
                RootMenu.AddMenuItem(365, .MenuPhrase("365", "MenuText"), "Agentslist.aspx", -1, "", ParentPage.AllowList("Agents"), False)
                RootMenu.AddMenuItem(371, .MenuPhrase("371", "MenuText"), "Currencylist.aspx", -1, "", ParentPage.AllowList("Currency"), False)
                ' The AllowList name here is "Language" while the page is zLanguagelist.aspx, so
                ' the permission key does not always follow the file name.
                RootMenu.AddMenuItem(372, .MenuPhrase("372", "MenuText"), "zLanguagelist.aspx", -1, "", ParentPage.AllowList("Language"), False)
                RootMenu.AddMenuItem(324, .MenuPhrase("324", "MenuText"), "CompanyVideosTypelist.aspx", -1, "", ParentPage.AllowList("CompanyVideosType"), False)
                RootMenu.AddMenuItem(312, .MenuPhrase("312", "MenuText"), "TransportCompanylist.aspx", -1, "", ParentPage.AllowList("TransportCompany"), False)
                RootMenu.AddMenuItem(252, .MenuPhrase("252", "MenuText"), "FlightCompanylist.aspx", -1, "", ParentPage.AllowList("FlightCompany"), False)
                RootMenu.AddMenuItem(225, .MenuPhrase("225", "MenuText"), "View_Cus_Country_Activationlist.aspx", -1, "", ParentPage.AllowList("View_Cus_Country_Activation"), False)
                RootMenu.AddMenuItem(46, .MenuPhrase("46", "MenuText"), "Citylist.aspx", -1, "", ParentPage.AllowList("City"), False)
                RootMenu.AddMenuItem(48, .MenuPhrase("48", "MenuText"), "Companylist.aspx", -1, "", ParentPage.AllowList("Company"), False)
                ' From here to the Cus_View_CompanyApplicationServices entry, the fourth argument
                ' is 48, the id of the Company item added just before, instead of the -1 used by
                ' the other items.
                RootMenu.AddMenuItem(49, .MenuPhrase("49", "MenuText"), "CompanyBranchlist.aspx", 48, "", ParentPage.AllowList("CompanyBranch"), False)
                RootMenu.AddMenuItem(53, .MenuPhrase("53", "MenuText"), "CompanySocialNetworklist.aspx", 48, "", ParentPage.AllowList("CompanySocialNetwork"), False)
                RootMenu.AddMenuItem(299, .MenuPhrase("299", "MenuText"), "Company_Aboutlist.aspx", 48, "", ParentPage.AllowList("Company_About"), False)
                RootMenu.AddMenuItem(363, .MenuPhrase("363", "MenuText"), "CompanyTermslist.aspx", 48, "", ParentPage.AllowList("CompanyTerms"), False)
                RootMenu.AddMenuItem(301, .MenuPhrase("301", "MenuText"), "CompanyAwardslist.aspx", 48, "", ParentPage.AllowList("CompanyAwards"), False)
                RootMenu.AddMenuItem(303, .MenuPhrase("303", "MenuText"), "CompanyFAQlist.aspx", 48, "", ParentPage.AllowList("CompanyFAQ"), False)
                RootMenu.AddMenuItem(305, .MenuPhrase("305", "MenuText"), "CompanyVideoslist.aspx", 48, "", ParentPage.AllowList("CompanyVideos"), False)
                RootMenu.AddMenuItem(375, .MenuPhrase("375", "MenuText"), "Cus_View_CompanyApplicationServiceslist.aspx", 48, "", ParentPage.AllowList("Cus_View_CompanyApplicationServices"), False)
                RootMenu.AddMenuItem(55, .MenuPhrase("55", "MenuText"), "Countrylist.aspx", -1, "", ParentPage.AllowList("Country"), False)
                RootMenu.AddMenuItem(67, .MenuPhrase("67", "MenuText"), "LogUserslist.aspx", -1, "", ParentPage.AllowList("LogUsers"), False)
                RootMenu.AddMenuItem(89, .MenuPhrase("89", "MenuText"), "SocialNetworklist.aspx", -1, "", ParentPage.AllowList("SocialNetwork"), False)
                RootMenu.AddMenuItem(90, .MenuPhrase("90", "MenuText"), "UserLanguagelist.aspx", -1, "", ParentPage.AllowList("UserLanguage"), False)
                ' The permissions page, and the UserLevels page two items below, are shown only to
                ' administrators through IsAdmin instead of AllowList.
                RootMenu.AddMenuItem(91, .MenuPhrase("91", "MenuText"), "UserLevelPermissionslist.aspx", -1, "", ParentPage.IsAdmin(), False)
                RootMenu.AddMenuItem(35, .MenuPhrase("35", "MenuText"), "UploadFileslist.aspx", -1, "", ParentPage.AllowList("UploadFiles"), False)
                RootMenu.AddMenuItem(14, .MenuPhrase("14", "MenuText"), "UserLevelslist.aspx", -1, "", ParentPage.IsAdmin(), False)
                RootMenu.AddMenuItem(15, .MenuPhrase("15", "MenuText"), "Userslist.aspx", -1, "", ParentPage.AllowList("Users"), False)
                RootMenu.AddMenuItem(323, .MenuPhrase("323", "MenuText"), "Cus_View_Userslist.aspx", -1, "", ParentPage.AllowList("Cus_View_Users"), False)
                ' The fixed links use negative ids and Phrase captions rather than MenuPhrase;
                ' change password needs a logged-in user who is not the system administrator.
                RootMenu.AddMenuItem(-2, .Phrase("ChangePwd"), "changepwd.aspx", -1, "", AspNetMaker9_Travel_System_Centralized.IsLoggedIn() AndAlso Not AspNetMaker9_Travel_System_Centralized.IsSysAdmin(), False)
                ' Logout and Login share the id -1, but their conditions exclude each other, since
                ' one needs IsLoggedIn and the other its negation.
                RootMenu.AddMenuItem(-1, .Phrase("Logout"), "logout.aspx", -1, "", AspNetMaker9_Travel_System_Centralized.IsLoggedIn(), False)
                ' Login is also hidden when the request URL already ends in /login.aspx, so the
                ' login page does not link to itself.
                RootMenu.AddMenuItem(-1, .Phrase("Login"), "login.aspx", -1, "", Not AspNetMaker9_Travel_System_Centralized.IsLoggedIn() AndAlso Not Request.ServerVariables("URL").EndsWith("/login.aspx"), False)
            End With
        End If
    End Sub
End Class

Namespace ASP
    Public Class ewmenu
        Inherits Global.ewmenu

        Public Sub New()
            ' Points the control at its markup path under the Admin folder.
            Me.AppRelativeVirtualPath = "~/Admin/ewmenu.ascx"
        End Sub

        Private Sub BuildControlTree(ByVal ctrl As ewmenu)
            ' Replaces default child rendering with RenderControl.
            ctrl.SetRenderMethodDelegate(New System.Web.UI.RenderMethod(AddressOf RenderControl))
        End Sub

        Private Sub RenderControl(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal container As System.Web.UI.Control)
            writer.Write(vbCrLf & "<!-- Begin Main Menu -->" & vbCrLf & "<div class=""aspnetmaker"">" & vbCrLf)
            ' Menu_Rendering receives the finished menu before Render is called, so anything it
            ' changes on RootMenu appears in the output.
            ParentPage.Menu_Rendering(RootMenu)
            RootMenu.Render()
            writer.Write(vbCrLf & "</div>" & vbCrLf & "<!-- End Main Menu -->" & vbCrLf)
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            ' The base setup runs before the render delegate is attached.
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
        End Sub
    End Class
End Namespace
