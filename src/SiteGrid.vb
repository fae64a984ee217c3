'
' Grids: the detail rows of one master record, for view, add, edit and confirm
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Page_Load calls these in a set order: the constructor, then Page_Init, then Page_Main.
    ''' LoadRecordset fills Recordset for rendering, and Page_Terminate releases it.
    ''' </summary>
    Public MustInherit Class cGridPage
        Inherits AspNetMakerPage

        ''' <summary>
        ''' Left open for rendering; Page_Terminate closes it.
        ''' </summary>
        Public Recordset As SqlDataReader
        Public StartRec As Integer
        Public StopRec As Integer
        Public DisplayRecs As Integer
        Public TotalRecs As Integer
        Public RecCnt As Integer
        Public RowCnt As Integer
        Public KeyCount As Integer
        Public EditRowCnt As Integer
        ''' <summary>
        ''' Used in the hidden input names k&lt;n&gt;_oldkey, k&lt;n&gt;_action and
        ''' k&lt;n&gt;_blankrow.
        ''' </summary>
        Public RowIndex As Object ' Row number in the form, "$rowindex$" for the template row
        Public RowAction As String = ""
        Public RowOldKey As String = ""
        Public ListOptions As New cListOptions
        ''' <summary>
        ''' Grows with each SetRecordKey call, so MultiSelectKey returns one hidden input for every
        ''' row keyed so far.
        ''' </summary>
        Private OldKeys As New Text.StringBuilder
        Private MasterTableVar As String

        Protected Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized, ByVal PageObjName As String, ByVal MasterTableVar As String, ByVal Table As cDictionaryTable)
            m_ParentPage = APage
            m_Page = Me
            m_PageID = "grid"
            m_PageObjName = PageObjName
            ' "FlightCompanyDictionary_grid", for example, gives "cFlightCompanyDictionary_grid".
            m_PageObjTypeName = "c" & PageObjName
            Me.MasterTableVar = MasterTableVar
            ' Language and Conn live in the request items, so a second page object in the same
            ' request reuses them.
            If Language Is Nothing Then Language = New cLanguage(Me)
            m_TableName = Table.TableName
            m_Table = Table
            ' Makes GetDataReader bind this table's Params when no parameters are passed.
            CurrentTable = Table
            If Conn Is Nothing Then Conn = New cConnection()
        End Sub

        Public ReadOnly Property Table() As cDictionaryTable
            Get
                Return m_Table
            End Get
        End Property

        ' Sign-in and the list right on the table
        Public Sub Page_Init()
            Security = New cAdvancedSecurity(Me)
            ' AutoLogin is tried only when the user is not signed in, and the sign-in state is
            ' read again after it.
            If Not Security.IsLoggedIn() Then Security.AutoLogin()
            If Not Security.IsLoggedIn() Then
                ' The requested url is saved before the redirect to login.aspx, and
                ' Response.Redirect ends the request.
                Security.SaveLastUrl()
                Page_Terminate("login.aspx")
            End If
            Security.TablePermission_Loading()
            ' The user level's rights on this table are loaded between the two permission events.
            Security.LoadCurrentUserLevel(m_TableName)
            Security.TablePermission_Loaded()
            If Not Security.CanList Then
                ' Without the list right, resources are released with no redirect and the response
                ' ends, so nothing of the grid is written.
                Page_Terminate("")
                ew_End()
            End If
            Security.UserID_Loading()
            Security.LoadUserID()
            Security.UserID_Loaded()
        End Sub

        ' Action, mode and the master record's key from the request
        Public Overridable Sub Page_Main()
            ' A new form reader over Request.Form for this request, starting at index 0.
            ObjForm = New cFormObj()
            Table.CurrentAction = RequestValue("a")
            Table.CurrentMode = RequestValue("mode")
            If ew_NotEmpty(ew_Get("showmaster")) Then
                ' When showmaster names this grid's master, the master key comes from the query
                ' field named after the key; any other showmaster clears it, and no showmaster
                ' keeps the previous SessionValue. For example, showmaster=FlightCompany with that
                ' field set to 5 gives "5".
                Table.MasterKey.SessionValue = If(ew_Get("showmaster") = MasterTableVar, ew_Get(Table.MasterKey.FldName), "")
            End If
        End Sub

        Private Shared Function RequestValue(ByVal name As String) As String
            Dim value As String = ew_Get(name)
            ' A query string value wins, and the form is read only when it is empty.
            If ew_Empty(value) Then value = Convert.ToString(HttpContext.Current.Request.Form(name))
            Return value
        End Function

        ' The rows of the current master record; TotalRecs counts them
        Public Function LoadRecordset() As SqlDataReader
            If ew_NotEmpty(Table.MasterKey.SessionValue) Then
                Dim sDetailFilter As String = Table.FieldFilter(Table.MasterKey, Table.MasterKey.SessionValue)
                ' An existing filter is bracketed before AND: filter A gives "(A) AND " followed
                ' by the master filter.
                Table.CurrentFilter = If(ew_NotEmpty(Table.CurrentFilter), "(" & Table.CurrentFilter & ") AND ", "") & sDetailFilter
            End If
            Dim sSql As String = Table.SQL
            ' Counts the rows of the same SQL used as a derived table. Read must come before
            ' rs(0), and the Using closes this reader before the row reader opens.
            Using rs As SqlDataReader = Conn.GetDataReader("SELECT COUNT(*) FROM (" & sSql & ") AS [Rows]", Table.Params)
                rs.Read()
                TotalRecs = Convert.ToInt32(rs(0))
            End Using
            ' The caller owns this reader; Page_Terminate closes it when it is the Recordset.
            Return Conn.GetDataReader(sSql, Table.Params)
        End Function

        Public Sub LoadRowValues(ByVal rs As SqlDataReader)
            Table.LoadRowValues(rs)
        End Sub

        ' The key of the reader's row; MultiSelectKey hands it on with the row
        Public Sub SetRecordKey(ByRef key As String, ByVal rs As SqlDataReader)
            ' The key comes from the DictionaryID column; with RowIndex 3 the input is named
            ' k3_oldkey.
            key = Convert.ToString(rs(Table.DictionaryID.FldName))
            OldKeys.Append("<input type=""hidden"" name=""k" & Convert.ToString(RowIndex) & "_oldkey"" id=""k" & Convert.ToString(RowIndex) & "_oldkey"" value=""" & ew_HtmlEncode(key) & """ />")
        End Sub

        Public ReadOnly Property MultiSelectKey() As String
            Get
                Return OldKeys.ToString()
            End Get
        End Property

        Public Sub LoadDefaultValues()
            For Each fld As cField In Table.Fields.Values
                ' Clearing both values makes a new row start blank.
                fld.CurrentValue = Nothing
                fld.OldValue = Nothing
            Next
        End Sub

        ' The row's posted values (x<n>_...) and old values (o<n>_...)
        Public Sub RestoreCurrentRowFormValues(ByVal idx As Object)
            ' "$rowindex$" converts to 0, so the template row reads unindexed names.
            ObjForm.Index = ew_ConvertToInt(idx)
            For Each fld As cField In Table.Fields.Values
                fld.CurrentValue = ObjForm.GetValue("x_" & fld.FldVar)
                fld.OldValue = ObjForm.GetValue("o_" & fld.FldVar)
            Next
        End Sub

        ' Whether the posted row's inputs are all empty
        Public Function EmptyRow() As Boolean
            Dim inputs As New List(Of cField) From {Table.LanguageID, Table.zName}
            ' The master key counts as an input only when no master is selected; otherwise
            ' RenderRow fills it from the session value.
            If ew_Empty(Table.MasterKey.SessionValue) Then inputs.Add(Table.MasterKey)
            For Each fld As cField In inputs
                If ew_NotEmpty(ObjForm.GetValue("x_" & fld.FldVar)) Then Return False
            Next
            Return True
        End Function

        Public Sub RenderRow()
            ' Aggregate-init rows render nothing.
            If Table.RowType = EW_ROWTYPE_AGGREGATEINIT Then Return
            If (Table.RowType = EW_ROWTYPE_ADD OrElse Table.RowType = EW_ROWTYPE_EDIT) AndAlso ew_NotEmpty(Table.MasterKey.SessionValue) Then
                ' Added and edited rows take the selected master's key, so they stay under that
                ' master.
                Table.MasterKey.CurrentValue = Table.MasterKey.SessionValue
            End If
            Table.RenderFields()
        End Sub

        ' In add and edit modes each row has the delete link and the hidden row action
        ' (k<n>_action, and k<n>_blankrow for a blank added row)
        Public Sub RenderListOptions()
            Dim mode As String = Table.CurrentMode
            ' The column shows only in add, copy and edit modes.
            ListOptions.Visible = (mode = "add" OrElse mode = "copy" OrElse mode = "edit")
            Dim sIndex As String = Convert.ToString(RowIndex)
            Dim action As String = RowAction
            ' The template row is always an insert, and an EDIT row with no action is an edit.
            If sIndex = "$rowindex$" Then
                action = "insert"
            ElseIf ew_Empty(action) AndAlso Table.RowType = EW_ROWTYPE_EDIT Then
                action = "edit"
            End If
            Dim body As String = ""
            ' No delete link is written for action "F" or when the user lacks the delete right.
            If Table.CurrentAction <> "F" AndAlso Security.CanDelete Then
                body = "<a href=""javascript:void(0);"" onclick=""ew_DeleteGridRow(this, " & m_PageObjName & ", '" & sIndex & "');"">" & Language.Phrase("DeleteLink") & "</a>"
            End If
            body &= "<input type=""hidden"" name=""k" & sIndex & "_action"" id=""k" & sIndex & "_action"" value=""" & action & """ />"
            ' Marks an inserted row that has no old key, except under action "F".
            If action = "insert" AndAlso ew_Empty(RowOldKey) AndAlso Table.CurrentAction <> "F" Then
                body &= "<input type=""hidden"" name=""k" & sIndex & "_blankrow"" id=""k" & sIndex & "_blankrow"" value=""1"" />"
            End If
            ListOptions.Body = body
        End Sub

        Public Overrides Sub Page_Terminate(ByVal url As String)
            ' The reader is closed before the base disposes the connection it reads from.
            If Recordset IsNot Nothing Then Recordset.Close()
            MyBase.Page_Terminate(url)
        End Sub
    End Class

    ' The options column of a grid: its cells sit at the left of each row
    Public Class cListOptions
        Public Visible As Boolean
        Public Body As String = ""

        Public Sub Render(ByVal Part As String, ByVal Pos As String)
            ' Only the left cell is written, and the header part gets a non-breaking space.
            If Not Visible OrElse Pos <> "left" Then Return
            ew_Write("<td style=""white-space: nowrap;"">" & If(Part = "header", "&nbsp;", Body) & "</td>")
        End Sub
    End Class

    Public Class cFlightCompanyDictionary_grid
        Inherits cGridPage

        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            ' Reuses the page's table when it is set; the next line stores the table in use, so
            ' page and grid share one table object.
            MyBase.New(APage, "FlightCompanyDictionary_grid", "FlightCompany", If(APage.FlightCompanyDictionary, New cFlightCompanyDictionary(Nothing)))
            APage.FlightCompanyDictionary = Table
        End Sub
    End Class

    Public Class cCompanyAwardsDictionary_grid
        Inherits cGridPage

        Public Sub New(ByVal APage As AspNetMaker9_Travel_System_Centralized)
            ' Shares the table with the page in the same way, with CompanyAwards as the master.
            MyBase.New(APage, "CompanyAwardsDictionary_grid", "CompanyAwards", If(APage.CompanyAwardsDictionary, New cCompanyAwardsDictionary(Nothing)))
            APage.CompanyAwardsDictionary = Table
        End Sub

        ' The master record for the master panel, then its detail rows
        Public Overrides Sub Page_Main()
            MyBase.Page_Main()
            ' With a master selected, its row is read by key and rendered for view;
            ' ParentPage.CompanyAwards is set only when that row exists.
            If ew_NotEmpty(Table.MasterKey.SessionValue) Then
                Dim master As New cCompanyAwards(Me)
                master.CompanyAwardsID.CurrentValue = Table.MasterKey.SessionValue
                master.CurrentFilter = master.KeyFilter
                Using rs As SqlDataReader = Conn.GetDataReader(master.SQL, master.Params)
                    If rs.Read() Then
                        master.LoadRowValues(rs)
                        master.RowType = EW_ROWTYPE_VIEW
                        master.RenderFields()
                        ParentPage.CompanyAwards = master
                    End If
                End Using
            End If
            ' The detail rows load after the master's reader is closed.
            Recordset = LoadRecordset()
        End Sub
    End Class

End Class
