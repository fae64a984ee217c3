<%@ Page Language="VB" AutoEventWireup="false" CodeFile="FlightCompanyDictionarygrid.aspx.vb" Inherits="FlightCompanyDictionarygrid" CodePage="65001" %>
<% If ew_Empty(FlightCompanyDictionary.Export) Then %>
<script type="text/javascript" src="ew.js"></script>
<script type="text/javascript">
var FlightCompanyDictionary_grid = new ew_Page("FlightCompanyDictionary_grid");

// extend page with ValidateForm function
FlightCompanyDictionary_grid.ValidateForm = function(fobj) {
	var infix = ""; // rows are named x<n>_ in add and edit alike
	var rowcnt = (fobj.key_count && !isNaN(fobj.key_count.value)) ? fobj.key_count.value : 1;
	for (var i=1; i<=rowcnt; i++) {
		if (ew_HasValue(fobj, infix + i, "FORM")) {
		var elm = fobj.elements["x" + infix + i + "_LanguageID"];
		if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(FlightCompanyDictionary.LanguageID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_LanguageID"];
		if (elm && elm.type != "hidden" && !ew_CheckInteger(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(FlightCompanyDictionary.LanguageID.FldErrMsg) %>");
		}
	}
	return true;
}

// extend page with Form_CustomValidate function
FlightCompanyDictionary_grid.Form_CustomValidate =
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid.
 	return true;
 }

FlightCompanyDictionary_grid.ValidateRequired = true; // uses JavaScript validation


// search highlight properties
FlightCompanyDictionary_grid.ShowHighlightText = ewLanguage.Phrase("ShowHighlight");
FlightCompanyDictionary_grid.HideHighlightText = ewLanguage.Phrase("HideHighlight");
</script>
<% End If %>
<%
If FlightCompanyDictionary.CurrentAction = "gridadd" Then
	If FlightCompanyDictionary.CurrentMode = "copy" Then
		FlightCompanyDictionary_grid.Recordset = FlightCompanyDictionary_grid.LoadRecordset()
		FlightCompanyDictionary_grid.StartRec = 1
		FlightCompanyDictionary_grid.DisplayRecs = FlightCompanyDictionary_grid.TotalRecs
	Else
		FlightCompanyDictionary.CurrentFilter = "0=1"
		FlightCompanyDictionary_grid.StartRec = 1
		FlightCompanyDictionary_grid.DisplayRecs = FlightCompanyDictionary.GridAddRowCount
	End If
	FlightCompanyDictionary_grid.TotalRecs = FlightCompanyDictionary_grid.DisplayRecs
	FlightCompanyDictionary_grid.StopRec = FlightCompanyDictionary_grid.DisplayRecs
Else
	FlightCompanyDictionary_grid.Recordset = FlightCompanyDictionary_grid.LoadRecordset()
	FlightCompanyDictionary_grid.StartRec = 1
	FlightCompanyDictionary_grid.DisplayRecs = FlightCompanyDictionary_grid.TotalRecs
End If
%>
<p class="aspnetmaker ewTitle" style="white-space: nowrap;"><% If FlightCompanyDictionary.CurrentMode = "add" OrElse FlightCompanyDictionary.CurrentMode = "copy" Then %><%= Language.Phrase("Add") %><% ElseIf FlightCompanyDictionary.CurrentMode = "edit" Then %><%= Language.Phrase("Edit") %><% End If %>&nbsp;<%= Language.Phrase("TblTypeTABLE") %><%= FlightCompanyDictionary.TableCaption %>
</p>
<%
FlightCompanyDictionary_grid.ShowPageHeader()
FlightCompanyDictionary_grid.ShowMessage()
%>
<br />
<table cellspacing="0" class="ewGrid"><tr><td class="ewGridContent">
<%
If FlightCompanyDictionary.CurrentMode = "add" OrElse FlightCompanyDictionary.CurrentMode = "copy" OrElse FlightCompanyDictionary.CurrentMode = "edit" Then
	If FlightCompanyDictionary.CurrentAction <> "F" Then ' Not form error, show add/delete row(s)
%>
<div class="ewGridUpperPanel">
<%
	If FlightCompanyDictionary.AllowAddDeleteRow Then
		If Security.CanAdd Then
%>
<span class="aspnetmaker">
<a href="javascript:void(0);" onclick="ew_AddGridRow(this);"><%= Language.Phrase("AddBlankRow") %></a>&nbsp;&nbsp;
</span>
<%
		End If
	End If
%>
</div>
<% End If %>
<% End If %>
<div id="gmp_FlightCompanyDictionary" class="ewGridMiddlePanel">
<table cellspacing="0" data-rowhighlightclass="ewTableHighlightRow" data-rowselectclass="ewTableSelectRow" data-roweditclass="ewTableEditRow" class="ewTable ewTableSeparate">
<%=FlightCompanyDictionary.TableCustomInnerHtml%>
<thead><!-- Table header -->
	<tr class="ewTableHeader">
<%

' Render list options
FlightCompanyDictionary_grid.RenderListOptions()

' Render list options (header, left)
FlightCompanyDictionary_grid.ListOptions.Render("header", "left")
%>
<%
If FlightCompanyDictionary.FlightCompanyID.Visible Then ' FlightCompanyID
	If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.FlightCompanyID) = "" Then
%>
		<td><%= FlightCompanyDictionary.FlightCompanyID.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.FlightCompanyID.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.FlightCompanyID.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.FlightCompanyID.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If FlightCompanyDictionary.LanguageID.Visible Then ' LanguageID %>
<% If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.LanguageID) = "" Then %>
		<td><%= FlightCompanyDictionary.LanguageID.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.LanguageID.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.LanguageID.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.LanguageID.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If FlightCompanyDictionary.zName.Visible Then ' Name %>
<% If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.zName) = "" Then %>
		<td><%= FlightCompanyDictionary.zName.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.zName.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.zName.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.zName.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If FlightCompanyDictionary.UserID_Add.Visible Then ' UserID_Add %>
<% If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.UserID_Add) = "" Then %>
		<td><%= FlightCompanyDictionary.UserID_Add.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.UserID_Add.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.UserID_Add.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.UserID_Add.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If FlightCompanyDictionary.Date_Add.Visible Then ' Date_Add %>
<% If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.Date_Add) = "" Then %>
		<td><%= FlightCompanyDictionary.Date_Add.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.Date_Add.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.Date_Add.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.Date_Add.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If FlightCompanyDictionary.UserID_Edit.Visible Then ' UserID_Edit %>
<% If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.UserID_Edit) = "" Then %>
		<td><%= FlightCompanyDictionary.UserID_Edit.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.UserID_Edit.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.UserID_Edit.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.UserID_Edit.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<% If FlightCompanyDictionary.Date_Edit.Visible Then ' Date_Edit %>
<% If FlightCompanyDictionary.SortUrl(FlightCompanyDictionary.Date_Edit) = "" Then %>
		<td><%= FlightCompanyDictionary.Date_Edit.FldCaption %></td>
	<% Else %>
		<td><div>
			<table cellspacing="0" class="ewTableHeaderBtn"><thead><tr><td><%= FlightCompanyDictionary.Date_Edit.FldCaption %></td><td style="width: 10px;"><% If FlightCompanyDictionary.Date_Edit.Sort = "ASC" Then %><img src="aspximages/sortup.gif" width="10" height="9" border="0"><% ElseIf FlightCompanyDictionary.Date_Edit.Sort = "DESC" Then %><img src="aspximages/sortdown.gif" width="10" height="9" border="0"><% End If %></td></tr></thead></table>
		</div></td>
	<% End If %>
<% End If %>
<%
' Render list options (header, right)
FlightCompanyDictionary_grid.ListOptions.Render("header", "right")
%>
	</tr>
</thead>
<tbody><!-- Table body -->
<%
FlightCompanyDictionary_grid.StartRec = 1
FlightCompanyDictionary_grid.StopRec = FlightCompanyDictionary_grid.TotalRecs ' Show all records

If ObjForm IsNot Nothing Then
	ObjForm.Index = 0
	If ObjForm.HasValue("key_count") AndAlso (FlightCompanyDictionary.CurrentAction = "gridadd" OrElse _
		FlightCompanyDictionary.CurrentAction = "gridedit" OrElse FlightCompanyDictionary.CurrentAction = "F") Then
		FlightCompanyDictionary_grid.KeyCount = ew_ConvertToInt(ObjForm.GetValue("key_count"))
		FlightCompanyDictionary_grid.StopRec = FlightCompanyDictionary_grid.KeyCount
	End If
End If
If FlightCompanyDictionary_grid.Recordset IsNot Nothing AndAlso FlightCompanyDictionary_grid.Recordset.HasRows Then
	Dim i As Integer
	For i = 1 To FlightCompanyDictionary_grid.StartRec - 1
		If FlightCompanyDictionary_grid.Recordset.Read() Then
			FlightCompanyDictionary_grid.RecCnt += 1
		End If
	Next i
ElseIf Not FlightCompanyDictionary.AllowAddDeleteRow AndAlso FlightCompanyDictionary_grid.StopRec = 0 Then
	FlightCompanyDictionary_grid.StopRec = FlightCompanyDictionary.GridAddRowCount
End If

' Initialize aggregate
FlightCompanyDictionary.RowType = EW_ROWTYPE_AGGREGATEINIT
FlightCompanyDictionary.ResetAttrs()
FlightCompanyDictionary_grid.RenderRow()
FlightCompanyDictionary_grid.RowCnt = 0
If FlightCompanyDictionary.CurrentAction = "gridadd" Then
	FlightCompanyDictionary_grid.RowIndex = 0
End If
If FlightCompanyDictionary.CurrentAction = "gridedit" Then
	FlightCompanyDictionary_grid.RowIndex = 0
End If
Dim nStopLimit As Boolean = False
While FlightCompanyDictionary_grid.RecCnt < FlightCompanyDictionary_grid.StopRec
	If Not(FlightCompanyDictionary.CurrentAction = "gridadd" AndAlso FlightCompanyDictionary.CurrentMode <> "copy") Then
		If Not nStopLimit Then
			nStopLimit = (Not FlightCompanyDictionary_grid.Recordset.Read())
		End If
	End If
	FlightCompanyDictionary_grid.RecCnt += 1
	If FlightCompanyDictionary_grid.RecCnt >= FlightCompanyDictionary_grid.StartRec Then
		FlightCompanyDictionary_grid.RowCnt += 1
		If FlightCompanyDictionary.CurrentAction = "gridadd" OrElse FlightCompanyDictionary.CurrentAction = "gridedit" OrElse FlightCompanyDictionary.CurrentAction = "F" Then
			FlightCompanyDictionary_grid.RowIndex = ew_ConvertToInt(FlightCompanyDictionary_grid.RowIndex) + 1
			ObjForm.Index = ew_ConvertToInt(FlightCompanyDictionary_grid.RowIndex)
			If ObjForm.HasValue("k_action") Then
				FlightCompanyDictionary_grid.RowAction = ObjForm.GetValue("k_action")
			ElseIf FlightCompanyDictionary.CurrentAction = "gridadd" Then
				FlightCompanyDictionary_grid.RowAction = "insert"
			Else
				FlightCompanyDictionary_grid.RowAction = ""
			End If
		End If

		' Set up key count
		FlightCompanyDictionary_grid.KeyCount = ew_ConvertToInt(FlightCompanyDictionary_grid.RowIndex)

		' Init row class and style
		FlightCompanyDictionary.ResetAttrs()
		FlightCompanyDictionary.CssClass = ""
		If FlightCompanyDictionary.CurrentAction = "gridadd" Then
			If FlightCompanyDictionary.CurrentMode = "copy" AndAlso Not nStopLimit Then
				FlightCompanyDictionary_grid.LoadRowValues(FlightCompanyDictionary_grid.Recordset) ' Load row values
				FlightCompanyDictionary_grid.SetRecordKey(FlightCompanyDictionary_grid.RowOldKey, FlightCompanyDictionary_grid.Recordset) ' Set old record key
			Else
				FlightCompanyDictionary_grid.LoadDefaultValues() ' Load default values
				FlightCompanyDictionary_grid.RowOldKey = ""
			End If
		ElseIf FlightCompanyDictionary.CurrentAction <> "F" Then ' View and edit rows
			FlightCompanyDictionary_grid.LoadRowValues(FlightCompanyDictionary_grid.Recordset) ' Load row values
		End If
		FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW ' Render view
		If FlightCompanyDictionary.CurrentAction = "gridadd" Then ' Grid add
			FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD ' Render add
		End If
		If FlightCompanyDictionary.CurrentAction = "gridadd" AndAlso FlightCompanyDictionary.EventCancelled AndAlso Not ObjForm.HasValue("k_blankrow") Then ' Insert failed
			FlightCompanyDictionary_grid.RestoreCurrentRowFormValues(FlightCompanyDictionary_grid.RowIndex) ' Restore form values
		End If
		If FlightCompanyDictionary.CurrentAction = "gridedit" Then ' Grid edit
			If FlightCompanyDictionary.EventCancelled Then
				FlightCompanyDictionary_grid.RestoreCurrentRowFormValues(FlightCompanyDictionary_grid.RowIndex) ' Restore form values
			End If
			If FlightCompanyDictionary_grid.RowAction = "insert" Then ' Empty row
				FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD ' Render add
			Else
				FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT ' Render edit
			End If
		End If
		If FlightCompanyDictionary.CurrentAction = "gridedit" AndAlso (FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT OrElse FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD) AndAlso FlightCompanyDictionary.EventCancelled Then ' Update failed
			FlightCompanyDictionary_grid.RestoreCurrentRowFormValues(FlightCompanyDictionary_grid.RowIndex) ' Restore form values
		End If
		If FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit row
			FlightCompanyDictionary_grid.EditRowCnt += 1
		End If
		If FlightCompanyDictionary.CurrentAction = "F" Then ' Confirm row
			FlightCompanyDictionary_grid.RestoreCurrentRowFormValues(FlightCompanyDictionary_grid.RowIndex) ' Restore form values
		End If
		If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD OrElse FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Add / Edit row
			If FlightCompanyDictionary.CurrentAction = "edit" Then
				ew_SetAttr(FlightCompanyDictionary.RowAttrs, Nothing)
				FlightCompanyDictionary.CssClass = "ewTableEditRow"
			Else
				ew_SetAttr(FlightCompanyDictionary.RowAttrs, Nothing)
			End If
			If ew_NotEmpty(FlightCompanyDictionary_grid.RowIndex) Then
				FlightCompanyDictionary.RowAttrs("data-rowindex") = FlightCompanyDictionary_grid.RowIndex
				FlightCompanyDictionary.RowAttrs("id") = "r" & FlightCompanyDictionary_grid.RowIndex & "_FlightCompanyDictionary"
			End If
		Else
			ew_SetAttr(FlightCompanyDictionary.RowAttrs, Nothing)
		End If

		' Render row
		FlightCompanyDictionary_grid.RenderRow()

		' Render list options
		FlightCompanyDictionary_grid.RenderListOptions()
		If FlightCompanyDictionary_grid.RowAction <> "delete" AndAlso FlightCompanyDictionary_grid.RowAction <> "insertdelete" _
				AndAlso Not(FlightCompanyDictionary_grid.RowAction = "insert" AndAlso FlightCompanyDictionary.CurrentAction = "F" AndAlso FlightCompanyDictionary_grid.EmptyRow()) Then
%>
	<tr<%= FlightCompanyDictionary.RowAttributes %>>
<%

		' Render list options (body, left)
		FlightCompanyDictionary_grid.ListOptions.Render("body", "left")
%>
	<% If FlightCompanyDictionary.FlightCompanyID.Visible Then ' FlightCompanyID %>
		<td<%= FlightCompanyDictionary.FlightCompanyID.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<% If ew_NotEmpty(FlightCompanyDictionary.FlightCompanyID.SessionValue) Then %>
<input type="hidden" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.CurrentValue) %>">
<% Else %>
<input type="text" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" size="30" value="<%= FlightCompanyDictionary.FlightCompanyID.EditValue %>"<%= FlightCompanyDictionary.FlightCompanyID.EditAttributes %> />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit record %>
<% If ew_NotEmpty(FlightCompanyDictionary.FlightCompanyID.SessionValue) Then %>
<input type="hidden" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.CurrentValue) %>">
<% Else %>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.CurrentValue) %>" />
<% End If %>
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.FlightCompanyID.ViewAttributes %>><%= FlightCompanyDictionary.FlightCompanyID.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.OldValue) %>" />
<% End If %>
<a name="<%= FlightCompanyDictionary_grid.PageObjName & "_row_" & CStr(FlightCompanyDictionary_grid.RowCnt) %>" id="<%= FlightCompanyDictionary_grid.PageObjName & "_row_" & CStr(FlightCompanyDictionary_grid.RowCnt) %>"></a>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_DictionaryID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_DictionaryID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.DictionaryID.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit record %>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_DictionaryID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_DictionaryID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.DictionaryID.CurrentValue) %>" />
<% End If %>
</td>
	<% End If %>
	<% If FlightCompanyDictionary.LanguageID.Visible Then ' LanguageID %>
		<td<%= FlightCompanyDictionary.LanguageID.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<input type="text" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" size="30" value="<%= FlightCompanyDictionary.LanguageID.EditValue %>"<%= FlightCompanyDictionary.LanguageID.EditAttributes %> />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.LanguageID.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit record %>
<input type="text" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" size="30" value="<%= FlightCompanyDictionary.LanguageID.EditValue %>"<%= FlightCompanyDictionary.LanguageID.EditAttributes %> />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.LanguageID.ViewAttributes %>><%= FlightCompanyDictionary.LanguageID.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.LanguageID.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.LanguageID.OldValue) %>" />
<% End If %>
</td>
	<% End If %>
	<% If FlightCompanyDictionary.zName.Visible Then ' Name %>
		<td<%= FlightCompanyDictionary.zName.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<textarea name="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" cols="35" rows="4"<%= FlightCompanyDictionary.zName.EditAttributes %>><%= FlightCompanyDictionary.zName.EditValue %></textarea>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_zName" value="<%= ew_HtmlEncode(FlightCompanyDictionary.zName.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_EDIT Then ' Edit record %>
<textarea name="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" cols="35" rows="4"<%= FlightCompanyDictionary.zName.EditAttributes %>><%= FlightCompanyDictionary.zName.EditValue %></textarea>
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.zName.ViewAttributes %>><%= FlightCompanyDictionary.zName.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" value="<%= ew_HtmlEncode(FlightCompanyDictionary.zName.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_zName" value="<%= ew_HtmlEncode(FlightCompanyDictionary.zName.OldValue) %>" />
<% End If %>
</td>
	<% End If %>
	<% If FlightCompanyDictionary.UserID_Add.Visible Then ' UserID_Add %>
		<td<%= FlightCompanyDictionary.UserID_Add.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Add.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.UserID_Add.ViewAttributes %>><%= FlightCompanyDictionary.UserID_Add.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Add.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Add.OldValue) %>" />
<% End If %>
</td>
	<% End If %>
	<% If FlightCompanyDictionary.Date_Add.Visible Then ' Date_Add %>
		<td<%= FlightCompanyDictionary.Date_Add.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<input type="hidden" name="fo<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" id="fo<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" value="<%= ew_HtmlEncode(ew_FormatDateTime(FlightCompanyDictionary.Date_Add.OldValue, 11)) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Add.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.Date_Add.ViewAttributes %>><%= FlightCompanyDictionary.Date_Add.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Add.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Add.OldValue) %>" />
<% End If %>
</td>
	<% End If %>
	<% If FlightCompanyDictionary.UserID_Edit.Visible Then ' UserID_Edit %>
		<td<%= FlightCompanyDictionary.UserID_Edit.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Edit.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.UserID_Edit.ViewAttributes %>><%= FlightCompanyDictionary.UserID_Edit.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Edit.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Edit.OldValue) %>" />
<% End If %>
</td>
	<% End If %>
	<% If FlightCompanyDictionary.Date_Edit.Visible Then ' Date_Edit %>
		<td<%= FlightCompanyDictionary.Date_Edit.CellAttributes %>>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD Then ' Add record %>
<input type="hidden" name="fo<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" id="fo<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" value="<%= ew_HtmlEncode(ew_FormatDateTime(FlightCompanyDictionary.Date_Edit.OldValue, 11)) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Edit.OldValue) %>" />
<% End If %>
<% If FlightCompanyDictionary.RowType = EW_ROWTYPE_VIEW Then ' View record %>
<div<%= FlightCompanyDictionary.Date_Edit.ViewAttributes %>><%= FlightCompanyDictionary.Date_Edit.ListViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Edit.CurrentValue) %>" />
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Edit.OldValue) %>" />
<% End If %>
</td>
	<% End If %>
<%

		' Render list options (body, right)
		FlightCompanyDictionary_grid.ListOptions.Render("body", "right")
%>
	</tr>
<%
		End If
	End If
End While
%>
<%
If FlightCompanyDictionary.CurrentMode = "add" OrElse FlightCompanyDictionary.CurrentMode = "copy" OrElse FlightCompanyDictionary.CurrentMode = "edit" Then
	FlightCompanyDictionary_grid.RowIndex = "$rowindex$"
	FlightCompanyDictionary_grid.LoadDefaultValues()

	' Set row properties
	FlightCompanyDictionary.ResetAttrs()
	ew_SetAttr(FlightCompanyDictionary.RowAttrs, Nothing)
	FlightCompanyDictionary.CssStyle = ""
	ew_SetAttr(FlightCompanyDictionary.RowAttrs, Nothing)
	If ew_NotEmpty(FlightCompanyDictionary_grid.RowIndex) Then
		FlightCompanyDictionary.RowAttrs("data-rowindex") = FlightCompanyDictionary_grid.RowIndex
		FlightCompanyDictionary.RowAttrs("id") = "r" & FlightCompanyDictionary_grid.RowIndex & "_FlightCompanyDictionary"
	End If
	FlightCompanyDictionary.RowType = EW_ROWTYPE_ADD

	' Render row
	FlightCompanyDictionary_grid.RenderRow()

	' Render list options
	FlightCompanyDictionary_grid.RenderListOptions()
	FlightCompanyDictionary.RowAttrs("id") = "r0_FlightCompanyDictionary"
	FlightCompanyDictionary.RowAttrs("class") = ew_AppendClass(Convert.ToString(FlightCompanyDictionary.RowAttrs("class")), "ewTemplate")
%>
	<tr<%= FlightCompanyDictionary.RowAttributes %>>
<%

	' Render list options (body, left)
	FlightCompanyDictionary_grid.ListOptions.Render("body", "left")
%>
	<% If FlightCompanyDictionary.FlightCompanyID.Visible Then ' FlightCompanyID %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<% If ew_NotEmpty(FlightCompanyDictionary.FlightCompanyID.SessionValue) Then %>
<input type="hidden" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.CurrentValue) %>">
<% Else %>
<input type="text" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" size="30" value="<%= FlightCompanyDictionary.FlightCompanyID.EditValue %>"<%= FlightCompanyDictionary.FlightCompanyID.EditAttributes %> />
<% End If %>
<% Else %>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.CurrentValue) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_FlightCompanyID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.FlightCompanyID.OldValue) %>" />
</td>
	<% End If %>
	<% If FlightCompanyDictionary.LanguageID.Visible Then ' LanguageID %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<input type="text" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" size="30" value="<%= FlightCompanyDictionary.LanguageID.EditValue %>"<%= FlightCompanyDictionary.LanguageID.EditAttributes %> />
<% Else %>
<div<%= FlightCompanyDictionary.LanguageID.ViewAttributes %>><%= FlightCompanyDictionary.LanguageID.ViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.LanguageID.CurrentValue) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_LanguageID" value="<%= ew_HtmlEncode(FlightCompanyDictionary.LanguageID.OldValue) %>" />
</td>
	<% End If %>
	<% If FlightCompanyDictionary.zName.Visible Then ' Name %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<textarea name="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" cols="35" rows="4"<%= FlightCompanyDictionary.zName.EditAttributes %>><%= FlightCompanyDictionary.zName.EditValue %></textarea>
<% Else %>
<div<%= FlightCompanyDictionary.zName.ViewAttributes %>><%= FlightCompanyDictionary.zName.ViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_zName" value="<%= ew_HtmlEncode(FlightCompanyDictionary.zName.CurrentValue) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_zName" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_zName" value="<%= ew_HtmlEncode(FlightCompanyDictionary.zName.OldValue) %>" />
</td>
	<% End If %>
	<% If FlightCompanyDictionary.UserID_Add.Visible Then ' UserID_Add %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<% Else %>
<div<%= FlightCompanyDictionary.UserID_Add.ViewAttributes %>><%= FlightCompanyDictionary.UserID_Add.ViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Add.CurrentValue) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Add.OldValue) %>" />
</td>
	<% End If %>
	<% If FlightCompanyDictionary.Date_Add.Visible Then ' Date_Add %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<% Else %>
<div<%= FlightCompanyDictionary.Date_Add.ViewAttributes %>><%= FlightCompanyDictionary.Date_Add.ViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" value="<%= ew_HtmlEncode(ew_FormatDateTime(FlightCompanyDictionary.Date_Add.CurrentValue, 11)) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Add" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Add.OldValue) %>" />
</td>
	<% End If %>
	<% If FlightCompanyDictionary.UserID_Edit.Visible Then ' UserID_Edit %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<% Else %>
<div<%= FlightCompanyDictionary.UserID_Edit.ViewAttributes %>><%= FlightCompanyDictionary.UserID_Edit.ViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Edit.CurrentValue) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_UserID_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.UserID_Edit.OldValue) %>" />
</td>
	<% End If %>
	<% If FlightCompanyDictionary.Date_Edit.Visible Then ' Date_Edit %>
		<td>
<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Do not render values if confirm %>
<% Else %>
<div<%= FlightCompanyDictionary.Date_Edit.ViewAttributes %>><%= FlightCompanyDictionary.Date_Edit.ViewValue %></div>
<input type="hidden" name="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" id="x<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" value="<%= ew_HtmlEncode(ew_FormatDateTime(FlightCompanyDictionary.Date_Edit.CurrentValue, 11)) %>" />
<% End If %>
<input type="hidden" name="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" id="o<%= FlightCompanyDictionary_grid.RowIndex %>_Date_Edit" value="<%= ew_HtmlEncode(FlightCompanyDictionary.Date_Edit.OldValue) %>" />
</td>
	<% End If %>
<%

	' Render list options (body, right)
	FlightCompanyDictionary_grid.ListOptions.Render("body", "right")
%>
	</tr>
<% End If %>
</tbody>
</table>
<% If FlightCompanyDictionary.CurrentMode = "add" OrElse FlightCompanyDictionary.CurrentMode = "copy" Then %>
<input type="hidden" name="a_list" id="a_list" value="gridinsert" />
<input type="hidden" name="key_count" id="key_count" value="<%= FlightCompanyDictionary_grid.KeyCount %>" />
<%= FlightCompanyDictionary_grid.MultiSelectKey %>
<% End If %>
<% If FlightCompanyDictionary.CurrentMode = "edit" Then %>
<input type="hidden" name="a_list" id="a_list" value="gridupdate" />
<input type="hidden" name="key_count" id="key_count" value="<%= FlightCompanyDictionary_grid.KeyCount %>" />
<%= FlightCompanyDictionary_grid.MultiSelectKey %>
<% End If %>
<input type="hidden" name="detailpage" id="detailpage" value="FlightCompanyDictionary_grid">
</div>
<%

' Close recordset
If FlightCompanyDictionary_grid.Recordset IsNot Nothing Then
	FlightCompanyDictionary_grid.Recordset.Close()
	FlightCompanyDictionary_grid.Recordset.Dispose()
End If
%>
<% If FlightCompanyDictionary.CurrentMode = "add" OrElse FlightCompanyDictionary.CurrentMode = "copy" OrElse FlightCompanyDictionary.CurrentMode = "edit" _
  Then %>
	<% If FlightCompanyDictionary.CurrentAction <> "F" Then ' Not form error, show add/delete row(s)%>
<div class="ewGridLowerPanel">
<%
	If FlightCompanyDictionary.AllowAddDeleteRow Then
		If Security.CanAdd Then
%>
<span class="aspnetmaker">
<a href="javascript:void(0);" onclick="ew_AddGridRow(this);"><%= Language.Phrase("AddBlankRow") %></a>&nbsp;&nbsp;
</span>
<%
		End If
	End If
%>
</div>
	<% End If %>
<% End If %>
</td></tr></table>
<%
FlightCompanyDictionary_grid.ShowPageFooter()
%>
