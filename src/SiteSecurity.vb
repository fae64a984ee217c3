'
' Sign-in and rights: users in the Users table or the system administrator of web.config;
' each user level's rights per table in UserLevelPermissions (level -1 administrator,
' -2 anonymous)
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Sign-in state lives in session keys, and per-table rights are a bit mask; callers run
    ''' LoadCurrentUserLevel for a table before reading CanList, CanAdd or CanDelete, which test
    ''' bits of the mask it stores.
    ''' </summary>
    Public Class cAdvancedSecurity
        ''' <summary>
        ''' Rights are bit flags: a stored Permission of 9 means add (1) plus list (8), so CanAdd
        ''' and CanList are true and CanDelete is false; EW_ALLOW_ALL is the sum of all four flags.
        ''' </summary>
        Public Const EW_ALLOW_ADD As Integer = 1
        Public Const EW_ALLOW_DELETE As Integer = 2
        Public Const EW_ALLOW_EDIT As Integer = 4
        Public Const EW_ALLOW_LIST As Integer = 8
        Public Const EW_ALLOW_ALL As Integer = 15
        ''' <summary>
        ''' ValidateUser writes the user name and token under this cookie name, and AutoLogin reads
        ''' them back from it.
        ''' </summary>
        Public Const EW_COOKIE_NAME As String = "Travel_System_Centralized"

        ''' <summary>
        ''' Filled once per instance, on the first TablePermission call by a non-admin, and keyed
        ''' case-insensitively by table name; SetUpLogin sets it back to Nothing so the next call
        ''' reloads it for the new level.
        ''' </summary>
        Private Permissions As Dictionary(Of String, Integer) ' Rights of the user's level per table
        ''' <summary>
        ''' Stays 0 until LoadCurrentUserLevel runs, so every Can property is False before then.
        ''' </summary>
        Private CurrentUserLevel As Integer ' Rights on the current table
        Public CurrentUserID As Object

        Public Sub New(ByVal APage As AspNetMakerPage)
        End Sub

        Public Function IsLoggedIn() As Boolean
            Return AspNetMaker9_Travel_System_Centralized.IsLoggedIn()
        End Function

        Public ReadOnly Property CurrentUserLevelID() As Integer
            Get
                ' A visitor who is not signed in counts as level -2, the anonymous level in
                ' UserLevelPermissions.
                If Not IsLoggedIn() Then Return -2
                Return ew_ConvertToInt(ew_Session(EW_SESSION_USER_LEVEL_ID))
            End Get
        End Property

        Public Function IsAdmin() As Boolean
            ' Admin means either IsSysAdmin holds or a signed-in user has level -1;
            ' TablePermission then grants EW_ALLOW_ALL without reading the database.
            Return IsSysAdmin() OrElse (IsLoggedIn() AndAlso CurrentUserLevelID = -1)
        End Function

        ' Rights of the current user on a table
        Public Function TablePermission(ByVal TableName As String) As Integer
            If IsAdmin() Then Return EW_ALLOW_ALL
            ' One query loads every table's rights for the level; later calls for other tables
            ' answer from the dictionary.
            If Permissions Is Nothing Then
                Permissions = New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
                Dim p As New Hashtable
                p("UserLevelID") = CurrentUserLevelID
                If Conn Is Nothing Then Conn = New cConnection()
                Using rs As SqlDataReader = Conn.GetDataReader("SELECT [TableName], [Permission] FROM [UserLevelPermissions] WHERE [UserLevelID] = @UserLevelID", p)
                    While rs.Read()
                        ' If the same level has two rows for one table, the later row read
                        ' overwrites the earlier one.
                        Permissions(Convert.ToString(rs("TableName"))) = ew_ConvertToInt(rs("Permission"))
                    End While
                End Using
            End If
            If Permissions.ContainsKey(TableName) Then Return Permissions(TableName)
            ' A table with no row for the level gets 0, so list, add and delete are all denied.
            Return 0
        End Function

        Public Sub LoadCurrentUserLevel(ByVal TableName As String)
            ' Example: a level whose row for this table holds 8 makes CanList true and CanAdd and
            ' CanDelete false.
            CurrentUserLevel = TablePermission(TableName)
        End Sub

        Public ReadOnly Property CanList() As Boolean
            Get
                Return (CurrentUserLevel And EW_ALLOW_LIST) <> 0
            End Get
        End Property

        Public ReadOnly Property CanAdd() As Boolean
            Get
                Return (CurrentUserLevel And EW_ALLOW_ADD) <> 0
            End Get
        End Property

        Public ReadOnly Property CanDelete() As Boolean
            Get
                Return (CurrentUserLevel And EW_ALLOW_DELETE) <> 0
            End Get
        End Property

        Public Sub LoadUserID()
            ' Reads the id that SetUpLogin stored in session at sign-in.
            CurrentUserID = ew_Session(EW_SESSION_USER_ID)
        End Sub

        ' The URL to come back to after signing in
        Public Sub SaveLastUrl()
            ' RawUrl keeps both path and query string, so the user comes back to the same record;
            ' the login page reads this value and then clears it.
            ew_Session(EW_SESSION_LAST_URL) = HttpContext.Current.Request.RawUrl
        End Sub

        Public ReadOnly Property LastUrl() As String
            Get
                Return Convert.ToString(ew_Session(EW_SESSION_LAST_URL))
            End Get
        End Property

        ' The user's id, password as stored, level and whether it is the system administrator;
        ' Nothing for an unknown user
        Private Function FindUser(ByVal UserName As String) As Object()
            Dim settings As Specialized.NameValueCollection = Configuration.ConfigurationManager.AppSettings
            ' The web.config administrator is checked first, so it wins over a Users row with the
            ' same name; the check is skipped when AdminUserName is empty.
            If ew_NotEmpty(settings("AdminUserName")) AndAlso UserName = settings("AdminUserName") Then Return New Object() {-1, settings("AdminPassword"), -1, True}
            Dim p As New Hashtable
            p("UserName") = UserName
            If Conn Is Nothing Then Conn = New cConnection()
            Using rs As SqlDataReader = Conn.GetDataReader("SELECT [UserID], [Password], [UserLevel] FROM [Users] WHERE [UserName] = @UserName", p)
                ' Only the first matching row is used; the password is read as text for the
                ' comparison in ValidateUser.
                If rs.Read() Then Return New Object() {rs("UserID"), Convert.ToString(rs("Password")), rs("UserLevel"), False}
            End Using
            Return Nothing
        End Function

        ' The remember-me token: a keyed hash of user name and password, never the password
        Private Shared Function AutoLoginToken(ByVal UserName As String, ByVal Password As String) As String
            ' The key comes from the RandomKey app setting, so changing that setting makes every
            ' cookie already issued fail in AutoLogin.
            Dim key As Byte() = Text.Encoding.UTF8.GetBytes(Configuration.ConfigurationManager.AppSettings("RandomKey"))
            Using hmac As New System.Security.Cryptography.HMACSHA256(key)
                ' The null character keeps the joined text unambiguous: "ab" with "c" and "a" with
                ' "bc" hash differently; changing the password changes the token too.
                Return Convert.ToBase64String(hmac.ComputeHash(Text.Encoding.UTF8.GetBytes(UserName & vbNullChar & Password)))
            End Using
        End Function

        ' Sign in with user name and password; RememberMe keeps the sign-in in a cookie
        Public Function ValidateUser(ByVal UserName As String, ByVal Password As String, ByVal RememberMe As Boolean) As Boolean
            Dim user() As Object = FindUser(UserName)
            ' An unknown user and a wrong password both return False, with nothing written to
            ' session.
            If user Is Nothing OrElse user(1) <> Password Then Return False
            SetUpLogin(UserName, user)
            If RememberMe Then
                Dim cookie As New HttpCookie(EW_COOKIE_NAME)
                cookie("username") = UserName
                cookie("token") = AutoLoginToken(UserName, Password)
                ' The cookie lasts a year, while the sign-in that SetUpLogin stores lasts only as
                ' long as the session.
                cookie.Expires = DateTime.Now.AddDays(365)
                cookie.HttpOnly = True
                HttpContext.Current.Response.Cookies.Add(cookie)
            End If
            Return True
        End Function

        ' Sign in from the remember-me cookie
        Public Function AutoLogin() As Boolean
            Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies(EW_COOKIE_NAME)
            If cookie Is Nothing OrElse ew_Empty(cookie("username")) Then Return False
            Dim user() As Object = FindUser(cookie("username"))
            ' The token is recomputed from the password stored now, so a cookie issued before a
            ' password change no longer matches.
            If user Is Nothing OrElse cookie("token") <> AutoLoginToken(cookie("username"), user(1)) Then Return False
            SetUpLogin(cookie("username"), user)
            Return True
        End Function

        Private Sub SetUpLogin(ByVal UserName As String, ByVal user() As Object)
            ew_Session(EW_SESSION_STATUS) = "login"
            ew_Session(EW_SESSION_USER_ID) = user(0)
            ew_Session(EW_SESSION_USER_NAME) = UserName
            ew_Session(EW_SESSION_USER_LEVEL_ID) = ew_ConvertToInt(user(2))
            ' The sys-admin flag is kept in session as the text "1" or "0".
            ew_Session(EW_SESSION_SYS_ADMIN) = If(user(3), "1", "0")
            ' The cached rights belong to the previous level, so they are dropped and
            ' TablePermission reloads them.
            Permissions = Nothing
        End Sub

        ' TablePermission Loading event
        Public Sub TablePermission_Loading()
        End Sub

        ' TablePermission Loaded event
        Public Sub TablePermission_Loaded()
        End Sub

        ' UserID Loading event
        Public Sub UserID_Loading()
        End Sub

        ' UserID Loaded event
        Public Sub UserID_Loaded()
        End Sub
    End Class

End Class
