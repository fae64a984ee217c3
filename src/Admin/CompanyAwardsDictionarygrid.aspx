<%@ Page Language="VB" AutoEventWireup="true" Inherits="CompanyAwardsDictionarygrid" CodePage="65001" %>
<% If CompanyAwards IsNot Nothing Then %>
<ew:CompanyAwardsmaster runat="server" />
<% End If %>
<p class="aspnetmaker ewTitle"><%= Language.Phrase("TblTypeTABLE") %><%= CompanyAwardsDictionary.TableCaption %></p>
<% CompanyAwardsDictionary_grid.ShowMessage() %>
<table cellspacing="0" class="ewTable ewTableSeparate">
<thead><tr class="ewTableHeader">
<% For Each fld As cField In CompanyAwardsDictionary.Fields.Values
	If fld.Visible Then %><td><%= fld.FldCaption %></td><% End If
Next %>
</tr></thead>
<tbody>
<% While CompanyAwardsDictionary_grid.Recordset.Read()
	CompanyAwardsDictionary_grid.LoadRowValues(CompanyAwardsDictionary_grid.Recordset)
	CompanyAwardsDictionary.RowType = EW_ROWTYPE_VIEW
	CompanyAwardsDictionary_grid.RenderRow() %>
<tr>
<% For Each fld As cField In CompanyAwardsDictionary.Fields.Values
	If fld.Visible Then %><td<%= fld.CellAttributes %>><div<%= fld.ViewAttributes %>><%= fld.ListViewValue %></div></td><% End If
Next %>
</tr>
<% End While %>
</tbody>
</table>
