''' <summary>
''' Serves the sign-in page. Page_Load builds a clogin, makes it the current page and runs
''' Page_Main, and Page_Unload disposes it. On a POST, Page_Main checks that a user name and a
''' password were given, then calls cAdvancedSecurity.ValidateUser, passing whether the rememberme
''' field was posted. On success it clears the saved return URL and ends the page towards that URL,
''' or towards login.aspx when none was saved; on failure it sets a phrase as FailureMessage.
''' </summary>
Public Class login
    Inherits AspNetMaker9_Travel_System_Centralized
    Implements System.Web.SessionState.IRequiresSessionState

    Public login_page As clogin

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        login_page = New clogin(Me)
        CurrentPage = login_page
        Response.Buffer = True
        login_page.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not login_page Is Nothing Then login_page.Dispose()
    End Sub

    '
    ' Page class for login
    '
    Public Class clogin
        Inherits AspNetMakerPage

        Public Username As String = ""

        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "login"
            m_PageObjName = "login_page"
            m_PageObjTypeName = "clogin"
            If Language Is Nothing Then Language = New cLanguage(Me)
            If ParentPage.Users Is Nothing Then ParentPage.Users = New cUsers(Me)
            m_TableName = "Users"
            m_Table = ParentPage.Users
            If Conn Is Nothing Then Conn = New cConnection()
            Security = New cAdvancedSecurity(Me)
        End Sub

        ' Sign in from the posted form, then go back to the page that sent the user here
        Public Sub Page_Main()
            Dim Request As HttpRequest = HttpContext.Current.Request
            ' A GET only shows the form, with no check and no message.
            If Request.HttpMethod <> "POST" Then Return
            ' The user name is trimmed, while the password is used exactly as typed.
            Username = Convert.ToString(Request.Form("username")).Trim()
            Dim sPassword As String = Convert.ToString(Request.Form("password"))
            If ew_Empty(Username) Then
                FailureMessage = Language.Phrase("EnterUid")
            ElseIf ew_Empty(sPassword) Then
                FailureMessage = Language.Phrase("EnterPwd")
            ElseIf Security.ValidateUser(Username, sPassword, Request.Form("rememberme") IsNot Nothing) Then
                Dim sLastUrl As String = Security.LastUrl
                ' The URL is cleared before redirecting so that a later sign-in does not go back
                ' to it.
                ew_Session(EW_SESSION_LAST_URL) = ""
                Page_Terminate(If(ew_NotEmpty(sLastUrl), sLastUrl, "login.aspx"))
            Else
                FailureMessage = Language.Phrase("InvalidUidPwd")
            End If
        End Sub
    End Class

End Class
