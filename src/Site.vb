'
' The site class: the base of every page, with the helpers and the per-request state that pages,
' page objects and controls share. Its nested classes stand in the other Site*.vb files.
'
Partial Public Class AspNetMaker9_Travel_System_Centralized
    Inherits System.Web.UI.Page

    ' Row types
    Public Const EW_ROWTYPE_VIEW As Integer = 1
    Public Const EW_ROWTYPE_ADD As Integer = 2
    Public Const EW_ROWTYPE_EDIT As Integer = 3
    ''' <summary>
    ''' RenderRow returns at once for this row type, without rendering any fields.
    ''' </summary>
    Public Const EW_ROWTYPE_AGGREGATEINIT As Integer = 6

    ' Field data types
    Public Const EW_DATATYPE_NUMBER As Integer = 1
    Public Const EW_DATATYPE_DATE As Integer = 2
    Public Const EW_DATATYPE_STRING As Integer = 3
    Public Const EW_DATATYPE_BLOB As Integer = 5

    ' Session keys
    Public Const EW_SESSION_PREFIX As String = "Travel_System_Centralized_"
    ''' <summary>
    ''' Every key starts with EW_SESSION_PREFIX, so this one is "Travel_System_Centralized_Status",
    ''' the value IsLoggedIn compares with "login".
    ''' </summary>
    Public Const EW_SESSION_STATUS As String = EW_SESSION_PREFIX & "Status"
    Public Const EW_SESSION_USER_ID As String = EW_SESSION_PREFIX & "UserID"
    Public Const EW_SESSION_USER_NAME As String = EW_SESSION_PREFIX & "UserName"
    Public Const EW_SESSION_USER_LEVEL_ID As String = EW_SESSION_PREFIX & "UserLevelID"
    Public Const EW_SESSION_SYS_ADMIN As String = EW_SESSION_PREFIX & "SysAdmin"
    Public Const EW_SESSION_LAST_URL As String = EW_SESSION_PREFIX & "LastUrl"

    ' Table objects of the page
    Public Shadows Application As cApplication
    ''' <summary>
    ''' Shadows hides Page.Application, so in this class and its page objects Application names this
    ''' table object rather than the application state.
    ''' </summary>
    Public Users As cUsers
    Public CompanyAwards As cCompanyAwards
    Public CompanyAwardsDictionary As cCompanyAwardsDictionary
    ''' <summary>
    ''' The grid page object's constructor reuses this table when it is set, and stores its own
    ''' table back here.
    ''' </summary>
    Public FlightCompanyDictionary As cFlightCompanyDictionary

    ' Page object of the FlightCompanyDictionary grid
    Public FlightCompanyDictionary_grid As cFlightCompanyDictionary_grid

    ' Values kept once per request, shared by the page, its page objects and its controls
    Private Shared Property RequestItem(ByVal name As String) As Object
        Get
            ' HttpContext.Items lasts for one request, so these Shared properties hold per-request
            ' values rather than values seen by all users; a name that was never set reads as
            ' Nothing.
            Return HttpContext.Current.Items(name)
        End Get
        Set(ByVal v As Object)
            HttpContext.Current.Items(name) = v
        End Set
    End Property

    ''' <summary>
    ''' The cGridPage constructor creates it only when the request has none yet.
    ''' </summary>
    Public Shared Property Language() As cLanguage
        Get
            Return RequestItem("Language")
        End Get
        Set(ByVal v As cLanguage)
            RequestItem("Language") = v
        End Set
    End Property

    ''' <summary>
    ''' cGridPage.Page_Init replaces it, and CurrentSecurity creates one when nothing has set it
    ''' yet.
    ''' </summary>
    Public Shared Property Security() As cAdvancedSecurity
        Get
            Return RequestItem("Security")
        End Get
        Set(ByVal v As cAdvancedSecurity)
            RequestItem("Security") = v
        End Set
    End Property

    ''' <summary>
    ''' The cGridPage constructor opens it when it is unset, and AspNetMakerPage.Page_Terminate
    ''' disposes it.
    ''' </summary>
    Public Shared Property Conn() As cConnection
        Get
            Return RequestItem("Conn")
        End Get
        Set(ByVal v As cConnection)
            RequestItem("Conn") = v
        End Set
    End Property

    ''' <summary>
    ''' Page_Load points this at the grid page object while MasterPage holds the previous value.
    ''' </summary>
    Public Shared Property CurrentPage() As AspNetMakerPage
        Get
            Return RequestItem("CurrentPage")
        End Get
        Set(ByVal v As AspNetMakerPage)
            RequestItem("CurrentPage") = v
        End Set
    End Property

    Public Shared Property MasterPage() As AspNetMakerPage
        Get
            Return RequestItem("MasterPage")
        End Get
        Set(ByVal v As AspNetMakerPage)
            RequestItem("MasterPage") = v
        End Set
    End Property

    ''' <summary>
    ''' When a query is run without its own parameters, cConnection.GetDataReader binds this table's
    ''' Params.
    ''' </summary>
    Public Shared Property CurrentTable() As cTable
        Get
            Return RequestItem("CurrentTable")
        End Get
        Set(ByVal v As cTable)
            RequestItem("CurrentTable") = v
        End Set
    End Property

    ''' <summary>
    ''' Set by cGridPage.Page_Main; RestoreCurrentRowFormValues and EmptyRow read the posted rows
    ''' through it.
    ''' </summary>
    Public Shared Property ObjForm() As cFormObj
        Get
            Return RequestItem("ObjForm")
        End Get
        Set(ByVal v As cFormObj)
            RequestItem("ObjForm") = v
        End Set
    End Property

    ' Rights of the current user (the menu asks for them)
    Public Function AllowList(ByVal TableName As String) As Boolean
        ' TablePermission is a bit mask, and the list right holds whenever the EW_ALLOW_LIST bit
        ' is set, whatever the other bits are.
        Return (CurrentSecurity().TablePermission(TableName) And cAdvancedSecurity.EW_ALLOW_LIST) <> 0
    End Function

    Public Function IsAdmin() As Boolean
        Return CurrentSecurity().IsAdmin()
    End Function

    Private Shared Function CurrentSecurity() As cAdvancedSecurity
        ' Stored back in the request items, so later calls in the same request reuse this object.
        If Security Is Nothing Then Security = New cAdvancedSecurity(CurrentPage)
        Return Security
    End Function

    Public Shared Function IsLoggedIn() As Boolean
        ' Convert.ToString turns a missing session value into "", so a session without the status
        ' counts as logged out.
        Return Convert.ToString(ew_Session(EW_SESSION_STATUS)) = "login"
    End Function

    Public Shared Function IsSysAdmin() As Boolean
        Return Convert.ToString(ew_Session(EW_SESSION_SYS_ADMIN)) = "1"
    End Function

    ' Menu Rendering event
    Public Sub Menu_Rendering(ByVal Menu As cMenu)
    End Sub

    '
    ' Shared helpers
    '
    Public Shared Property ew_Session(ByVal name As String) As Object
        Get
            Return HttpContext.Current.Session(name)
        End Get
        Set(ByVal v As Object)
            HttpContext.Current.Session(name) = v
        End Set
    End Property

    Public Shared Sub ew_AddMessage(ByRef msg As String, ByVal msgtoadd As String)
        If ew_Empty(msgtoadd) Then Return
        ' The separator goes only between messages. Adding "A" to "" gives "A", then adding "B"
        ' gives "A<br />B"; an empty msgtoadd leaves msg as it was.
        If ew_NotEmpty(msg) Then msg &= "<br />"
        msg &= msgtoadd
    End Sub

    Public Shared Function ew_Empty(ByVal value As Object) As Boolean
        ' Nothing, DBNull, a zero-length array and the text "" count as empty; " " and 0 do not,
        ' since 0 converts to "0".
        If value Is Nothing OrElse IsDBNull(value) Then Return True
        If TypeOf value Is Array Then Return CType(value, Array).Length = 0
        Return Convert.ToString(value) = ""
    End Function

    Public Shared Function ew_NotEmpty(ByVal value As Object) As Boolean
        Return Not ew_Empty(value)
    End Function

    Public Shared Sub ew_Write(ByVal value As Object)
        HttpContext.Current.Response.Write(value)
    End Sub

    ' File name of the page that serves this request
    Public Shared Function ew_CurrentPage() As String
        ' Takes only the last segment of the path: "/Admin/FlightCompanyDictionarygrid.aspx" gives
        ' "FlightCompanyDictionarygrid.aspx".
        Return IO.Path.GetFileName(HttpContext.Current.Request.Path)
    End Function

    Public Shared Function ew_Get(ByVal name As String) As String
        ' A missing key gives "" rather than Nothing.
        Return Convert.ToString(HttpContext.Current.Request.QueryString(name))
    End Function

    Public Shared Sub ew_End()
        HttpContext.Current.Response.End()
    End Sub

    Public Shared Function ew_ConvertToInt(ByVal value As Object) As Integer
        Dim i As Integer
        ' Anything Integer.TryParse rejects gives 0, such as "2.5", "", text beyond the Integer
        ' range, or "$rowindex$".
        If Integer.TryParse(Convert.ToString(value), i) Then Return i
        Return 0
    End Function

    ' Caching headers: with cache False the response is never cached
    Public Shared Sub ew_Header(ByVal cache As Boolean)
        Dim cachePolicy As HttpCachePolicy = HttpContext.Current.Response.Cache
        If cache Then
            cachePolicy.SetCacheability(HttpCacheability.Private)
        Else
            ' No-cache, no-store and an expiry one year back together keep browsers and proxies
            ' from reusing the response.
            cachePolicy.SetCacheability(HttpCacheability.NoCache)
            cachePolicy.SetNoStore()
            cachePolicy.SetExpires(DateTime.UtcNow.AddYears(-1))
        End If
    End Sub

    ' Encode a string for a JavaScript string literal
    Public Shared Function ew_JsEncode2(ByVal value As Object) As String
        ' Backslashes are doubled first so the backslashes added before quotes are not doubled
        ' again: a'b becomes a\'b, not a\\'b.
        Return Convert.ToString(value).Replace("\", "\\").Replace("'", "\'").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Public Shared Function ew_HtmlEncode(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ' Format a date: 11 is yyyy/MM/dd HH:mm:ss, any other format the general date and time
    Public Shared Function ew_FormatDateTime(ByVal value As Object, ByVal format As Integer) As String
        ' A value that is not a date comes back as its text, and Nothing comes back as "".
        If ew_Empty(value) OrElse Not IsDate(value) Then Return Convert.ToString(value)
        Dim dt As DateTime = Convert.ToDateTime(value)
        ' The escaped slashes stay literal instead of becoming the culture's date separator.
        If format = 11 Then Return dt.ToString("yyyy\/MM\/dd HH:mm:ss")
        Return dt.ToString()
    End Function

    ' Copy the attributes of NewAttrs into Attrs (creating Attrs if needed)
    Public Shared Sub ew_SetAttr(ByRef Attrs As Specialized.OrderedDictionary, ByVal NewAttrs As IDictionary)
        ' ByRef lets a dictionary created here reach the caller; a key that is already present
        ' gets the new value and keeps its place in the order.
        If Attrs Is Nothing Then Attrs = New Specialized.OrderedDictionary
        If NewAttrs Is Nothing Then Return
        For Each de As DictionaryEntry In NewAttrs
            Attrs(de.Key) = de.Value
        Next
    End Sub

    ' Render attributes as name="value" pairs, leaving out empty values
    Public Shared Function ew_AttributesToString(ByVal Attrs As IDictionary) As String
        Dim sb As New Text.StringBuilder
        For Each de As DictionaryEntry In Attrs
            ' Values are HTML-encoded but keys are not, and a value that ew_Empty calls empty
            ' drops the whole attribute.
            If ew_NotEmpty(de.Value) Then sb.Append(" " & de.Key & "=""" & ew_HtmlEncode(de.Value) & """")
        Next
        Return sb.ToString()
    End Function

    Public Shared Function ew_AppendClass(ByVal classes As String, ByVal name As String) As String
        ' Splitting drops repeated spaces and the name is added only once: ("a  b", "b") gives "a
        ' b", and ("a", "c") gives "a c".
        Dim list As New List(Of String)(Convert.ToString(classes).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
        If ew_NotEmpty(name) AndAlso Not list.Contains(name) Then list.Add(name)
        Return String.Join(" ", list.ToArray())
    End Function

    ' Resize an image: a side of 0 follows the other in proportion; interpolation 0 nearest
    ' neighbour, 1 bilinear, 2 bicubic; the result keeps the source's image format
    Public Shared Function ew_ResizeBinary(ByRef filedata As Byte(), ByVal width As Integer, ByVal height As Integer, ByVal interpolation As Integer) As Boolean
        ' With neither side given, filedata is left as it was and False is returned.
        If width <= 0 AndAlso height <= 0 Then Return False
        Using src As New IO.MemoryStream(filedata), img As Drawing.Image = Drawing.Image.FromStream(src)
            ' A missing side keeps the aspect ratio and is never less than 1: a 400 by 200 image
            ' with width 0 and height 100 gets width Round(400*100/200) = 200.
            If width <= 0 Then width = Math.Max(1, CInt(Math.Round(img.Width * height / img.Height)))
            If height <= 0 Then height = Math.Max(1, CInt(Math.Round(img.Height * width / img.Width)))
            Dim modes() As Drawing.Drawing2D.InterpolationMode = {Drawing.Drawing2D.InterpolationMode.NearestNeighbor, Drawing.Drawing2D.InterpolationMode.Bilinear, Drawing.Drawing2D.InterpolationMode.Bicubic}
            Using bmp As New Drawing.Bitmap(width, height), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp), dst As New IO.MemoryStream
                ' interpolation indexes modes, so only 0, 1 and 2 are accepted.
                g.InterpolationMode = modes(interpolation)
                g.DrawImage(img, 0, 0, width, height)
                ' RawFormat writes the result in the source's format, and filedata is replaced
                ' only after the save.
                bmp.Save(dst, img.RawFormat)
                filedata = dst.ToArray()
            End Using
        End Using
        Return True
    End Function

End Class
