' Serves the Logo column of one Application table row as an image in the HTTP response. On
' Page_Load the outer page builds the nested page object, makes it the current page and runs its
' Page_Init, which checks login, table permission and user ID and may redirect or end the
' response. Page_Main then reads ApplicationID from the query string, turns it into a key filter,
' reads one row and writes the logo bytes, shrinking them into a thumbnail when the query string
' asks for one. Page_Terminate releases the connection and table objects and redirects only when
' given a URL. It runs again at page unload through Dispose. The class in the ASP namespace hooks
' the page into the ASP.NET runtime and registers its source files as dependencies.
Imports System.Collections.Specialized
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web

Public Class Application_Logo_bv
    Inherits AspNetMaker9_Travel_System_Centralized
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set in Page_Load and disposed in Page_Unload; stays Nothing if Page_Load never ran.
    ''' </summary>
    Public Application_Logo_blobview As cApplication_Logo_blobview

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Page_Init must finish before Page_Main, because it can redirect to login.aspx or end the
        ' response before any image bytes are written.
        Application_Logo_blobview = New cApplication_Logo_blobview(Me)
        CurrentPage = Application_Logo_blobview
        Application_Logo_blobview.Page_Init()
        ' Buffering keeps output unsent, so the Response.Clear before a redirect in Page_Terminate
        ' can still throw it away.
        Response.Buffer = True
        ew_Header(False)
        Application_Logo_blobview.Page_Main()
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Dispose runs Page_Terminate with an empty URL, so this cleanup never redirects.
        If Not Application_Logo_blobview Is Nothing Then Application_Logo_blobview.Dispose()
    End Sub

    '
    ' Page class for blobview
    '
    Public Class cApplication_Logo_blobview
        Inherits AspNetMakerPage
        Implements IDisposable

        Private RsWrk As ArrayList
        Private drWrk As DbDataReader
        Private sSqlWrk As String
        Private sWhereWrk As String
        Private sFilterWrk As String
        Private arwrk() As String
        Private alwrk As ArrayList
        Private odwrk As OrderedDictionary
        Private armultiwrk() As String

        ' Shortcuts
        Public Property Message() As String
            Get
                ' Returns the text that has built up in session; the setter below appends rather
                ' than replaces.
                Return ew_Session("Travel_System_Centralized_Message")
            End Get
            Set(ByVal v As String)
                ' Convert.ToString turns a missing session value into an empty string before
                ' ew_AddMessage adds v to it.
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Message") = sMessage
            End Set
        End Property

        Public Property FailureMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Failure_Message")
            End Get
            Set(ByVal v As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Failure_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Failure_Message") = sMessage
            End Set
        End Property

        Public Property SuccessMessage() As String
            Get
                Return ew_Session("Travel_System_Centralized_Success_Message")
            End Get
            Set(ByVal v As String)
                Dim sMessage As String = Convert.ToString(ew_Session("Travel_System_Centralized_Success_Message"))
                ew_AddMessage(sMessage, v)
                ew_Session("Travel_System_Centralized_Success_Message") = sMessage
            End Set
        End Property

        ''' <summary>
        ''' Writes the general, success and failure messages in that order. Each passes through the
        ''' Message_Showing hook, which gets it ByRef and may change it. A session value is cleared
        ''' only after its text is written, so a message the hook blanks stays in session.
        ''' </summary>
        Public Sub ShowMessage()
            Dim sMessage As String
            sMessage = Message
            Message_Showing(sMessage, "")
            If ew_NotEmpty(sMessage) Then
                ew_Write("<p class=""ewMessage"">" & sMessage & "</p>")
                ew_Session("Travel_System_Centralized_Message") = "" ' Clear message
            End If
            Dim sSuccessMessage As String = SuccessMessage
            Message_Showing(sSuccessMessage, "success")
            If ew_NotEmpty(sSuccessMessage) Then
                ew_Write("<p class=""ewSuccessMessage"">" & sSuccessMessage & "</p>")
                ew_Session("Travel_System_Centralized_Success_Message") = "" ' Clear message
            End If
            Dim sErrorMessage As String = FailureMessage
            Message_Showing(sErrorMessage, "failure")
            If ew_NotEmpty(sErrorMessage) Then
                ew_Write("<p class=""ewErrorMessage"">" & sErrorMessage & "</p>")
                ew_Session("Travel_System_Centralized_Failure_Message") = "" ' Clear message
            End If
        End Sub

        Public ReadOnly Property PageUrl() As String
            Get
                ' The trailing "?" lets callers append query parameters directly.
                Return ew_CurrentPage() & "?"
            End Get
        End Property

        ' Get page object
        Public ReadOnly Property AspNetPage() As Application_Logo_bv
            Get
                Return m_ParentPage
            End Get
        End Property

        ' Table object (Application)
        Public Overloads Property Application() As cApplication
            Get
                ' The table object is kept on the parent page, so the outer page and this object
                ' share one instance.
                Return ParentPage.Application
            End Get
            Set(ByVal Value As cApplication)
                ParentPage.Application = Value
            End Set
        End Property

        ' Table object (Users)
        Public Overloads Property Users() As cUsers
            Get
                Return ParentPage.Users
            End Get
            Set(ByVal Value As cUsers)
                ParentPage.Users = Value
            End Set
        End Property

        '
        ' Page class constructor
        '
        Public Sub New(ByRef APage As AspNetMaker9_Travel_System_Centralized)
            ' The constructor creates the Language, table and connection objects only when
            ' missing, so any instance already set on the parent page is reused.
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "blobview"
            m_PageObjName = "Application_Logo_blobview"
            m_PageObjTypeName = "cApplication_Logo_blobview"

            ' Initialize Language object
            If Language Is Nothing Then Language = New cLanguage(Me)

            ' Initialize table object (Application)
            If Application Is Nothing Then Application = New cApplication(Me)

            ' Initialize table object (Users)
            If Users Is Nothing Then Users = New cUsers(Me)

            ' Initialize application object
            m_TableName = "Application"
            ' The Application table is both this page's table and the current table for shared
            ' helpers.
            m_Table = Application

            ' Set table object
            CurrentTable = Application

            ' Open connection
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        '
        ' Initialize Page
        '
        Public Sub Page_Init()

            ' Security
            Security = New cAdvancedSecurity(Me)
            ' AutoLogin is tried only when there is no session login. If that also fails, the URL
            ' is saved and the user is sent to login.aspx. Response.Redirect(url) ends the
            ' response, so the lines after it do not run.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If

            ' Check for Permission
            Security.TablePermission_Loading()
            ' Loads the current user's level for the Application table between the loading and
            ' loaded hooks. Login is then checked a second time.
            Security.LoadCurrentUserLevel("Application")
            Security.TablePermission_Loaded()
            If Not Security.IsLoggedIn() Then
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            ' Without list permission the page cleans up with no redirect and ends the response,
            ' so no image is sent.
            If Not Security.CanList Then Page_Terminate("") : ew_End() ' Cancel if false

            Security.UserID_Loading()
            ' The user ID is loaded only for a logged-in user, again between its two hooks.
            If Security.IsLoggedIn() Then Security.LoadUserID()
            Security.UserID_Loaded()
            ' The Page_Load event hook runs last, after every security step has passed.
            Page_Load()
        End Sub

        ' Page disposing
        Public Sub Dispose() Implements IDisposable.Dispose
            Page_Terminate("")
        End Sub

        '
        ' Page terminate
        '
        Public Sub Page_Terminate(ByVal url As String)
            ' Order matters: the unload hook runs first, then Page_Redirecting may rewrite the URL
            ' through ByRef, then the connection and table objects are disposed. The redirect
            ' comes last and only for a non-empty URL.
            Page_Unload()
            Page_Redirecting(url)

            ' Close connection
            Conn.Dispose()

            ' Clean up and return
            Application.Dispose()
            Users.Dispose()

            ' Go to url if specified
            If ew_NotEmpty(url) Then
                ' Clearing first drops any buffered output, so the redirect response carries no
                ' stray content.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        '
        ' Page main
        '
        Public Sub Page_Main()
            ' An ApplicationID is required; without it the page cleans up and ends the response
            ' with nothing written.
            If ew_Get("ApplicationID") <> "" Then
                Application.ApplicationID.QueryStringValue = ew_Get("ApplicationID")
            Else
                Page_Terminate("")
                ew_End()
            End If
            Dim width As Integer = 0
            Dim height As Integer = 0
            ' Only showthumbnail=1 exactly turns on resizing. The width and height below are
            ' parsed even when resizing is off.
            Dim resize As Boolean = (ew_Get("showthumbnail") = "1")
            Dim interpolation As Integer
            ' A dimension that is missing, negative or not a whole number becomes 0. For example, thumbnailwidth=120
            ' with no height gives width 120 and height 0.
            If (ew_Get("thumbnailwidth") = "") _
                AndAlso (ew_Get("thumbnailheight") = "") Then
                width = 0
                height = 0
            Else
                If ew_Get("thumbnailwidth") <> "" Then
                    width = ew_ConvertToInt(ew_Get("thumbnailwidth"))
                    If width < 0 Then
                        width = 0
                    End If
                End If
                If ew_Get("thumbnailheight") <> "" Then
                    height = ew_ConvertToInt(ew_Get("thumbnailheight"))
                    If height < 0 Then
                        height = 0
                    End If
                End If
            End If
            ' Interpolation must be 0 to 2. A missing, non-numeric or out-of-range value falls back to 1.
            If ew_Get("interpolation") <> "" Then
                interpolation = ew_ConvertToInt(ew_Get("interpolation"))
                ' For example, interpolation=2 is kept, while interpolation=3 or interpolation=abc
                ' becomes 1.
                If Not IsNumeric(ew_Get("interpolation")) OrElse interpolation < 0 OrElse interpolation > 2 Then
                    interpolation = 1 ' Use bilinear interpolation
                End If
            Else
                interpolation = 1 ' Use bilinear interpolation
            End If

            ' Get sql, can contain all filters, for backward compatibility
            Dim sKeyFilter As String
            ' The key filter is built from the ApplicationID assigned above, so that assignment
            ' must come first.
            sKeyFilter = Application.KeyFilter

            ' Set up filter in Session
            Application.CurrentFilter = sKeyFilter

            ' Set up SQL
            Dim sSql As String
            ' The filter is stored as CurrentFilter before the SQL text is fetched here.
            sSql = Application.SQL

            ' Load Recordset
            Dim rs As SqlDataReader
            rs = Conn.GetDataReader(sSql)
            ' Only the first row is used. If no row matches, nothing is written and the content
            ' type is left unset.
            If rs.Read() Then
                ' The content type is always image/bmp, whatever format the stored bytes are in.
                HttpContext.Current.Response.ContentType = "image/bmp"
                ' The inline header with a file name is added only when Logo is not empty.
                If ew_NotEmpty(rs("Logo")) Then
                    ' The file name is built from the key; for example, ApplicationID 7 gives
                    ' Logo7.bmp.
                    HttpContext.Current.Response.AddHeader("Content-Disposition", "inline; filename=""Logo" & rs("ApplicationID") & ".bmp""")
                End If
                ' Write binary content
                Dim content As Byte()
                content = New Byte() {}
                ' A NULL Logo leaves content as an empty array, so it is neither resized nor
                ' written.
                If Not IsDBNull(rs("Logo")) Then content = CType(rs("Logo"), Byte())
                If resize AndAlso content.Length > 0 Then
                    ' Resizing runs only when a thumbnail is asked for and there are bytes to
                    ' resize.
                    ew_ResizeBinary(content, width, height, interpolation)
                End If
                If content.Length > 0 Then HttpContext.Current.Response.BinaryWrite(content) ' Mono throws on an empty write
            End If
            ' The reader is closed only when the code reaches this point; the connection itself is
            ' disposed later in Page_Terminate.
            rs.Close()
            rs.Dispose()
        End Sub

        ' Page Load event
        Sub Page_Load()
        End Sub

        ' Page Unload event
        Sub Page_Unload()
        End Sub

        ' Page Redirecting event
        Sub Page_Redirecting(ByRef url As String)
        End Sub

        ' Message Showing event
        ' type: ""|"success"|"failure"|"warning"
        Sub Message_Showing(ByRef msg As String, ByVal type As String)
        End Sub

    End Class

End Class

Namespace ASP
    ''' <summary>
    ''' ASP.NET instantiates this class for the page request; it adds the runtime setup on top of
    ''' the code-behind class.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()> _
    Public Class Application_Logo_bv
        Inherits Global.Application_Logo_bv

        Private Shared initialized As Boolean
        Private Shared fileDependencies As Object

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/Admin/Application_Logo_bv.aspx"
            ' The shared flag means the dependency list is built once, by the first instance, and
            ' reused by later instances.
            If Not initialized Then
                Dim dependencies(1) As String
                dependencies(0) = "~/Admin/Application_Logo_bv.aspx"
                dependencies(1) = "~/Admin/Application_Logo_bv.aspx.vb"
                ' GetWrappedFileDependencies turns the .aspx and .vb paths into the form that
                ' AddWrappedFileDependencies accepts in FrameworkInitialize.
                fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                initialized = True
            End If
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Private Sub BuildControlTree(ByVal ctrl As Application_Logo_bv)
            ' Sets the response code page on the page object before culture initialization runs.
            ctrl.CodePage = 65001
            Me.InitializeCulture()
        End Sub

        ''' <summary>
        ''' The base framework initializes first, then the control tree is built and the shared file
        ''' dependencies are attached.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            Me.AddWrappedFileDependencies(fileDependencies)
        End Sub

        ''' <summary>
        ''' Returns a fixed value, so every instance of this page type reports the same hash.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 5381
        End Function

        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Processing passes straight to the base page, which raises Page_Load and Page_Unload
            ' on the code-behind.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
