<%@ Page Language="VB" MasterPageFile="masterpage.master" AutoEventWireup="true" CodeBehind="login.aspx.vb" Inherits="login" CodePage="65001" %>
<asp:Content ID="content" ContentPlaceHolderID="Content" Runat="Server">
<p class="aspnetmaker ewTitle"><%= Language.Phrase("LoginPage") %></p>
<% If ew_NotEmpty(LoginMessage) Then %><p class="ewErrorMessage"><%= LoginMessage %></p><% End If %>
<form name="flogin" id="flogin" action="login.aspx" method="post">
<table class="ewTable">
	<tr><td><%= Language.Phrase("Username") %></td><td><input type="text" name="username" id="username" value="<%= ew_HtmlEncode(Request.Form("username")) %>" /></td></tr>
	<tr><td><%= Language.Phrase("Password") %></td><td><input type="password" name="password" id="password" /></td></tr>
	<tr><td>&nbsp;</td><td><label><input type="checkbox" name="rememberme" id="rememberme" value="1" /><%= Language.Phrase("RememberMe") %></label></td></tr>
</table>
<input type="submit" name="btnSubmit" id="btnSubmit" value="<%= ew_BtnCaption(Language.Phrase("Login")) %>" />
</form>
</asp:Content>
