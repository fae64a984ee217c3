'
' Fields and tables: the base that every table class builds on
'
Partial Public Class AspNetMaker9_Travel_System_Centralized

    ''' <summary>
    ''' Holds one column's description plus the values a page moves through it: CurrentValue from a
    ''' row or form, OldValue as loaded, and ViewValue and EditValue as set by cTable.RenderFields.
    ''' </summary>
    Public Class cField
        ''' <summary>
        ''' TblVar is used together with FldVar to look up phrases and to build the session key in
        ''' SessionValue.
        ''' </summary>
        Public TblVar As String
        Public FldName As String ' Column name
        Public FldVar As String ' Name in forms and phrases
        Public FldDataType As Integer
        Public IsKey As Boolean
        Public Visible As Boolean = True
        Public Sort As String = ""
        Public CurrentValue As Object
        Public OldValue As Object
        Public ViewValue As Object
        Public EditValue As Object
        ''' <summary>
        ''' Attribute sets rendered by the CellAttributes, ViewAttributes and EditAttributes
        ''' properties; they are ordered, so output keeps insertion order, and ResetAttrs empties
        ''' them between rows.
        ''' </summary>
        Public CellAttrs As New Specialized.OrderedDictionary
        Public ViewAttrs As New Specialized.OrderedDictionary
        Public EditAttrs As New Specialized.OrderedDictionary

        Public Sub New(ByVal TblVar As String, ByVal FldVar As String, ByVal FldName As String, ByVal FldDataType As Integer)
            Me.TblVar = TblVar
            Me.FldVar = FldVar
            Me.FldName = FldName
            Me.FldDataType = FldDataType
        End Sub

        Public ReadOnly Property FldCaption() As String
            Get
                Return Language.FieldPhrase(TblVar, FldVar, "FldCaption")
            End Get
        End Property

        Public ReadOnly Property FldErrMsg() As String
            Get
                Return Language.FieldPhrase(TblVar, FldVar, "FldErrMsg")
            End Get
        End Property

        Public ReadOnly Property CellAttributes() As String
            Get
                Return ew_AttributesToString(CellAttrs)
            End Get
        End Property

        Public ReadOnly Property ViewAttributes() As String
            Get
                Return ew_AttributesToString(ViewAttrs)
            End Get
        End Property

        Public ReadOnly Property EditAttributes() As String
            Get
                Return ew_AttributesToString(EditAttrs)
            End Get
        End Property

        ' View value in a list: a blank cell when empty
        Public ReadOnly Property ListViewValue() As String
            Get
                ' The &nbsp; entity is returned as markup; other values are returned unencoded.
                If ew_Empty(ViewValue) Then Return "&nbsp;"
                Return Convert.ToString(ViewValue)
            End Get
        End Property

        ' A value from the query string becomes the current value
        Public WriteOnly Property QueryStringValue() As String
            Set(ByVal v As String)
                ' The raw string is kept; ParamValue converts it when it is used in a filter.
                CurrentValue = v
            End Set
        End Property

        ' A value kept in session, such as a master record's key
        Public Property SessionValue() As Object
            Get
                ' The key joins the prefix, table and field; for example, table Users and field
                ' UserID give the prefix followed by "Users_UserID_SessionValue", so same-named
                ' fields in different tables do not collide.
                Return ew_Session(EW_SESSION_PREFIX & TblVar & "_" & FldVar & "_SessionValue")
            End Get
            Set(ByVal v As Object)
                ew_Session(EW_SESSION_PREFIX & TblVar & "_" & FldVar & "_SessionValue") = v
            End Set
        End Property

        ' The value as a query parameter: numbers that are not numbers match no row
        Public Function ParamValue(ByVal value As Object) As Object
            ' An empty value is bound as DBNull, and "[X] = @X" with a NULL parameter matches no
            ' row under standard NULL comparison.
            If ew_Empty(value) Then Return DBNull.Value
            If FldDataType = EW_DATATYPE_NUMBER Then
                Dim n As Long
                ' Text that does not parse as a whole number, such as "12a" or "1.5", also becomes
                ' DBNull; "42" becomes the Long 42.
                If Not Long.TryParse(Convert.ToString(value), n) Then Return DBNull.Value
                Return n
            End If
            Return value
        End Function

        Public Sub ResetAttrs()
            CellAttrs.Clear()
            ViewAttrs.Clear()
            EditAttrs.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Base class for tables: AddField registers fields, filters put their values in Params under
    ''' each field's column name, and SQL builds the SELECT from CurrentFilter, so Params must
    ''' travel with that SQL.
    ''' </summary>
    Public Class cTable
        Implements IDisposable
        Public TableVar As String
        Public TableName As String
        ''' <summary>
        ''' Keyed by FldVar; OrderedDictionary.Add throws on a duplicate key, so each field name can
        ''' be added only once.
        ''' </summary>
        Public Fields As New Specialized.OrderedDictionary
        Public CurrentFilter As String = ""
        Public Params As New Hashtable ' Values of the parameters that the filters name
        Public Export As String = ""
        Public CurrentAction As String = ""
        Public CurrentMode As String = ""
        Public EventCancelled As Boolean
        Public AllowAddDeleteRow As Boolean = True
        Public GridAddRowCount As Integer = 5
        Public TableCustomInnerHtml As String = ""
        Public RowType As Integer
        Public RowAttrs As New Specialized.OrderedDictionary
        Public CssClass As String = ""
        Public CssStyle As String = ""

        Public Sub New(ByVal TableVar As String, ByVal TableName As String)
            Me.TableVar = TableVar
            Me.TableName = TableName
        End Sub

        Protected Function AddField(ByVal FldVar As String, ByVal FldName As String, ByVal FldDataType As Integer, Optional ByVal IsKey As Boolean = False) As cField
            Dim fld As New cField(TableVar, FldVar, FldName, FldDataType)
            fld.IsKey = IsKey
            ' Insertion order is kept, so LoadRowValues, RenderFields and KeyFilter visit fields
            ' in the order the subclass added them.
            Fields.Add(FldVar, fld)
            Return fld
        End Function

        Public ReadOnly Property TableCaption() As String
            Get
                Return Language.TablePhrase(TableVar, "TblCaption")
            End Get
        End Property

        ' The filter on one field; its value goes to Params
        Public Function FieldFilter(ByVal fld As cField, ByVal value As Object) As String
            ' The parameter is named after the column, so two filters on one field in the same
            ' query share one parameter, and the value from the later call is the one bound.
            Params(fld.FldName) = fld.ParamValue(value)
            ' Only the value is passed as a parameter; the column name is written into the SQL
            ' text as it stands.
            Return "[" & fld.FldName & "] = @" & fld.FldName
        End Function

        ' The filter on the key fields' current values
        Public ReadOnly Property KeyFilter() As String
            Get
                Dim parts As New List(Of String)
                For Each fld As cField In Fields.Values
                    ' Each key field adds one filter; for example, keys A=1 and B=2 give "[A] = @A
                    ' AND [B] = @B" with Params A and B set. With no key field the result is an
                    ' empty string.
                    If fld.IsKey Then parts.Add(FieldFilter(fld, fld.CurrentValue))
                Next
                Return String.Join(" AND ", parts.ToArray())
            End Get
        End Property

        Public ReadOnly Property SQL() As String
            Get
                ' An empty CurrentFilter selects the whole table.
                Return "SELECT * FROM [" & TableName & "]" & If(ew_NotEmpty(CurrentFilter), " WHERE " & CurrentFilter, "")
            End Get
        End Property

        ' Grids here are not sorted by a click on a header
        Public Function SortUrl(ByVal fld As cField) As String
            Return ""
        End Function

        ' Current and old values from the reader's current row
        Public Sub LoadRowValues(ByVal rs As IDataRecord)
            For Each fld As cField In Fields.Values
                ' Indexing the record by name throws when the query lacks that column, so every
                ' added field must be among the selected columns.
                Dim value As Object = rs(fld.FldName)
                ' DBNull becomes Nothing, and OldValue starts equal to CurrentValue so that a
                ' later change can be seen by comparing the two.
                fld.CurrentValue = If(IsDBNull(value), Nothing, value)
                fld.OldValue = fld.CurrentValue
            Next
        End Sub

        ' View values for every row type, edit values for add and edit rows
        Public Sub RenderFields()
            For Each fld As cField In Fields.Values
                ' Date fields are formatted by ew_FormatDateTime; every other type shows its raw
                ' value.
                If fld.FldDataType = EW_DATATYPE_DATE Then
                    fld.ViewValue = ew_FormatDateTime(fld.CurrentValue, 11)
                Else
                    fld.ViewValue = fld.CurrentValue
                End If
                ' EditValue is HTML-encoded for use in form inputs; on other row types it keeps
                ' whatever it held before.
                If RowType = EW_ROWTYPE_ADD OrElse RowType = EW_ROWTYPE_EDIT Then fld.EditValue = ew_HtmlEncode(fld.CurrentValue)
            Next
        End Sub

        Public Sub ResetAttrs()
            ' Called between rows so that attributes set for one row do not carry over to the
            ' next.
            RowAttrs.Clear()
            CssClass = ""
            CssStyle = ""
            For Each fld As cField In Fields.Values
                fld.ResetAttrs()
            Next
        End Sub

        ' Row attributes with the row's class and style
        Public ReadOnly Property RowAttributes() As String
            Get
                Dim attrs As New Specialized.OrderedDictionary
                ew_SetAttr(attrs, RowAttrs)
                attrs("class") = ew_AppendClass(Convert.ToString(attrs("class")), CssClass)
                ' Style is set only when CssStyle is not empty, and then it replaces any style
                ' that came from RowAttrs.
                If ew_NotEmpty(CssStyle) Then attrs("style") = CssStyle
                Return ew_AttributesToString(attrs)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only Params is emptied; the fields and their values stay as they are.
            Params.Clear()
        End Sub
    End Class

End Class
