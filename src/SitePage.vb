'
' Page objects: the base of every page object, and the posted form that grids read row by row
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Page objects release the request's shared Conn through Page_Terminate and keep messages in
    ''' session until ShowMessage writes them.
    ''' </summary>
    Public Class AspNetMakerPage
        Implements IDisposable
        Protected m_ParentPage As AspNetMaker9_Travel_System_Centralized
        Protected m_Page As AspNetMakerPage
        Protected m_PageID As String
        Protected m_PageObjName As String
        Protected m_PageObjTypeName As String
        Protected m_TableName As String
        Protected m_Table As cTable

        Public ReadOnly Property ParentPage() As AspNetMaker9_Travel_System_Centralized
            Get
                Return m_ParentPage
            End Get
        End Property

        Public ReadOnly Property PageID() As String
            Get
                Return m_PageID
            End Get
        End Property

        Public ReadOnly Property PageObjName() As String
            Get
                Return m_PageObjName
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property

        ' Messages kept in session until they are shown
        Public Property Message() As String
            Get
                ' Reads Nothing until a message has been added.
                Return ew_Session(EW_SESSION_PREFIX & "Message")
            End Get
            Set(ByVal v As String)
                ' Setting appends rather than replaces: setting "A" and then "B" reads "A<br />B".
                AddSessionMessage("Message", v)
            End Set
        End Property

        Public Property FailureMessage() As String
            Get
                Return ew_Session(EW_SESSION_PREFIX & "Failure_Message")
            End Get
            Set(ByVal v As String)
                AddSessionMessage("Failure_Message", v)
            End Set
        End Property

        Private Sub AddSessionMessage(ByVal key As String, ByVal v As String)
            ' A missing session value converts to "", so the first message gets no separator.
            Dim sMessage As String = Convert.ToString(ew_Session(EW_SESSION_PREFIX & key))
            ew_AddMessage(sMessage, v)
            ew_Session(EW_SESSION_PREFIX & key) = sMessage
        End Sub

        ' Write each kept message once, then clear it
        Public Sub ShowMessage()
            ' Each row pairs a session key suffix with the CSS class of its paragraph;
            ' Success_Message has no setter here.
            Dim kinds(,) As String = {{"Message", "ewMessage"}, {"Success_Message", "ewSuccessMessage"}, {"Failure_Message", "ewErrorMessage"}}
            For i As Integer = 0 To kinds.GetUpperBound(0)
                Dim sMessage As String = Convert.ToString(ew_Session(EW_SESSION_PREFIX & kinds(i, 0)))
                If ew_NotEmpty(sMessage) Then
                    ew_Write("<p class=""" & kinds(i, 1) & """>" & sMessage & "</p>")
                    ' Cleared after writing, so each message is shown once.
                    ew_Session(EW_SESSION_PREFIX & kinds(i, 0)) = ""
                End If
            Next
        End Sub

        ' Page header and footer: the Page_DataRendering and Page_DataRendered events may set them
        Public Sub ShowPageHeader()
            Dim sHeader As String = ""
            ' The base events do nothing; an override fills the ByRef text, and empty text writes
            ' nothing.
            Page_DataRendering(sHeader)
            If ew_NotEmpty(sHeader) Then ew_Write("<p class=""aspnetmaker"">" & sHeader & "</p>")
        End Sub

        Public Sub ShowPageFooter()
            Dim sFooter As String = ""
            Page_DataRendered(sFooter)
            If ew_NotEmpty(sFooter) Then ew_Write("<p class=""aspnetmaker"">" & sFooter & "</p>")
        End Sub

        ' Release the connection and the table, then go to url if one is given
        Public Overridable Sub Page_Terminate(ByVal url As String)
            ' Disposes the request's shared connection and the table, so no query can run through
            ' them after this.
            If Conn IsNot Nothing Then Conn.Dispose()
            If m_Table IsNot Nothing Then m_Table.Dispose()
            If ew_NotEmpty(url) Then
                ' Clear drops any buffered output before the redirect, and the redirect ends the
                ' request.
                HttpContext.Current.Response.Clear()
                HttpContext.Current.Response.Redirect(url)
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Dispose never redirects.
            Page_Terminate("")
        End Sub

        ' Page Data Rendering event
        Public Overridable Sub Page_DataRendering(ByRef header As String)
        End Sub

        ' Page Data Rendered event
        Public Overridable Sub Page_DataRendered(ByRef footer As String)
        End Sub
    End Class

    '
    ' The posted form; Index selects the row: with Index 2, "x_LanguageID" reads "x2_LanguageID"
    '
    Public Class cFormObj
        ''' <summary>
        ''' An index of 0 or less leaves names unindexed.
        ''' </summary>
        Public Index As Integer = 0
        Private Form As Specialized.NameValueCollection

        Public Sub New()
            Me.New(HttpContext.Current.Request.Form)
        End Sub

        Public Sub New(ByVal Form As Specialized.NameValueCollection)
            Me.Form = Form
        End Sub

        Public Function GetIndexedName(ByVal name As String) As String
            Dim pos As Integer = name.IndexOf("_")
            If Index <= 0 OrElse pos < 0 Then Return name
            ' The index goes before the first underscore: "o_zName" with Index 3 gives "o3_zName",
            ' and a name without an underscore is kept as it is.
            Return name.Substring(0, pos) & Index & name.Substring(pos)
        End Function

        Public Function HasValue(ByVal name As String) As Boolean
            ' A field missing from the post reads Nothing, so HasValue is False.
            Return Form(GetIndexedName(name)) IsNot Nothing
        End Function

        Public Function GetValue(ByVal name As String) As String
            Return Form(GetIndexedName(name))
        End Function
    End Class

End Class
