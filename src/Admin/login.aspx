<%@ Page Language="VB" AutoEventWireup="true" Inherits="login" CodePage="65001" %>
<!DOCTYPE html>
<html>
<head><title><%= Language.Phrase("LoginPage") %></title></head>
<body>
<ew:ewmenu runat="server" />
<p class="aspnetmaker ewTitle"><%= Language.Phrase("LoginPage") %></p>
<% login_page.ShowMessage() %>
<form method="post" action="login.aspx">
<table class="ewTable">
	<tr><td><%= Language.Phrase("Username") %></td><td><input type="text" name="username" id="username" value="<%= ew_HtmlEncode(login_page.Username) %>" /></td></tr>
	<tr><td><%= Language.Phrase("Password") %></td><td><input type="password" name="password" id="password" /></td></tr>
	<tr><td></td><td><label><input type="checkbox" name="rememberme" id="rememberme" value="1" /><%= Language.Phrase("RememberMe") %></label></td></tr>
	<tr><td></td><td><input type="submit" value="<%= Language.Phrase("Login") %>" /></td></tr>
</table>
</form>
</body>
</html>
