<%@ Page Language="VB" MasterPageFile="masterpage.master" AutoEventWireup="true" CodeBehind="MailingList_add.aspx.vb" Inherits="MailingListadd" CodePage="65001" %>
<asp:Content ID="content" ContentPlaceHolderID="Content" Runat="Server">
<script type="text/javascript">
var MailingList_add = new ew_Page("MailingList_add");

// extend page with ValidateForm function
MailingList_add.ValidateForm = function(fobj) {
	var elm = fobj.elements["x_RegisterDate"];
	if (elm && !ew_HasValue(elm))
		return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(MailingList.RegisterDate.FldCaption) %>");
	if (elm && !ew_CheckEuroDate(elm.value))
		return ew_OnError(this, elm, "<%= ew_JsEncode2(MailingList.RegisterDate.FldErrMsg) %>");
	elm = fobj.elements["x_zEmail"];
	if (elm && !ew_CheckEmail(elm.value))
		return ew_OnError(this, elm, "<%= ew_JsEncode2(MailingList.zEmail.FldErrMsg) %>");

	// Fire Form_CustomValidate event
	return this.Form_CustomValidate(fobj);
}

// extend page with Form_CustomValidate function
MailingList_add.Form_CustomValidate =
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid.
 	return true;
 }
<% If EW_CLIENT_VALIDATE Then %>
MailingList_add.ValidateRequired = true; // uses JavaScript validation
<% Else %>
MailingList_add.ValidateRequired = false; // no JavaScript validation
<% End If %>
</script>
<p class="aspnetmaker ewTitle"><%= Language.Phrase("Add") %>&nbsp;<%= Language.Phrase("TblTypeTABLE") %><%= MailingList.TableCaption %></p>
<p class="aspnetmaker"><a href="<%= MailingList.ReturnUrl %>"><%= Language.Phrase("GoBack") %></a></p>
<% MailingList_add.ShowPageHeader() %><% MailingList_add.ShowMessage() %>
<form name="fMailingListadd" id="fMailingListadd" action="MailingListadd.aspx" method="post" onsubmit="return MailingList_add.SubmitForm(this);">
<p>
<input type="hidden" name="a_add" id="a_add" value="A" />
</p>
<table cellspacing="0" class="ewGrid"><tr><td class="ewGridContent">
<div style="width:100%;overflow:auto;">
<table id="tbl_MailingListadd" cellspacing="0" class="ewTable">
<% If MailingList.RegisterDate.Visible Then %>
	<tr id="r_RegisterDate"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.RegisterDate.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=MailingList.RegisterDate.CellAttributes%>><span id="el_RegisterDate">
<input type="text" name="x_RegisterDate" id="x_RegisterDate" value="<%=MailingList.RegisterDate.EditValue%>"<%= MailingList.RegisterDate.EditAttributes %> />
&nbsp;<img src="aspximages/calendar.png" id="cal_x_RegisterDate" name="cal_x_RegisterDate" alt="<%= Language.Phrase("PickDate") %>" title="<%= Language.Phrase("PickDate") %>" style="cursor:pointer;cursor:hand;" />
<script type="text/javascript">
Calendar.setup({
	inputField: "x_RegisterDate", // input field id
	ifFormat: "%d/%m/%Y", // date format
	button: "cal_x_RegisterDate" // button id
});
</script>
</span><%=MailingList.RegisterDate.CustomMsg%></td>
	</tr>
<% End If %>
<% If MailingList.zName.Visible Then %>
	<tr id="r_zName"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.zName.FldCaption%></td>
		<td<%=MailingList.zName.CellAttributes%>><span id="el_zName">
<input type="text" name="x_zName" id="x_zName" size="30" maxlength="255" value="<%=MailingList.zName.EditValue%>"<%= MailingList.zName.EditAttributes %> />
</span><%=MailingList.zName.CustomMsg%></td>
	</tr>
<% End If %>
<% If MailingList.CompanyName.Visible Then %>
	<tr id="r_CompanyName"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.CompanyName.FldCaption%></td>
		<td<%=MailingList.CompanyName.CellAttributes%>><span id="el_CompanyName">
<input type="text" name="x_CompanyName" id="x_CompanyName" size="30" maxlength="255" value="<%=MailingList.CompanyName.EditValue%>"<%= MailingList.CompanyName.EditAttributes %> />
</span><%=MailingList.CompanyName.CustomMsg%></td>
	</tr>
<% End If %>
<% If MailingList.MobileNo.Visible Then %>
	<tr id="r_MobileNo"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.MobileNo.FldCaption%></td>
		<td<%=MailingList.MobileNo.CellAttributes%>><span id="el_MobileNo">
<input type="text" name="x_MobileNo" id="x_MobileNo" size="30" maxlength="50" value="<%=MailingList.MobileNo.EditValue%>"<%= MailingList.MobileNo.EditAttributes %> />
</span><%=MailingList.MobileNo.CustomMsg%></td>
	</tr>
<% End If %>
<% If MailingList.zEmail.Visible Then %>
	<tr id="r_zEmail"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.zEmail.FldCaption%></td>
		<td<%=MailingList.zEmail.CellAttributes%>><span id="el_zEmail">
<input type="text" name="x_zEmail" id="x_zEmail" size="30" maxlength="255" value="<%=MailingList.zEmail.EditValue%>"<%= MailingList.zEmail.EditAttributes %> />
</span><%=MailingList.zEmail.CustomMsg%></td>
	</tr>
<% End If %>
<% If MailingList.Active.Visible Then %>
	<tr id="r_Active"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.Active.FldCaption%></td>
		<td<%=MailingList.Active.CellAttributes%>><span id="el_Active">
<%
If ew_IsArrayList(MailingList.Active.EditValue) Then
	alwrk = DirectCast(MailingList.Active.EditValue, ArrayList)
	For rowcntwrk As Integer = 0 To alwrk.Count - 1
		odwrk = DirectCast(alwrk.Item(rowcntwrk), System.Collections.Specialized.OrderedDictionary)
		selwrk = IIf(ew_SameStr(odwrk.Item(0), MailingList.Active.CurrentValue), " checked=""checked""", "")
%>
<label><input type="radio" name="x_Active" id="x_Active" value="<%= ew_HtmlEncode(odwrk.Item(0)) %>"<%= selwrk %><%= MailingList.Active.EditAttributes %> /><%= odwrk.Item(1) %></label>
<%
	Next
End If
%>
</span><%=MailingList.Active.CustomMsg%></td>
	</tr>
<% End If %>
<% If MailingList.Remove.Visible Then %>
	<tr id="r_Remove"<%=MailingList.RowAttributes%>>
		<td class="ewTableHeader"><%=MailingList.Remove.FldCaption%></td>
		<td<%=MailingList.Remove.CellAttributes%>><span id="el_Remove">
<%
If ew_IsArrayList(MailingList.Remove.EditValue) Then
	alwrk = DirectCast(MailingList.Remove.EditValue, ArrayList)
	For rowcntwrk As Integer = 0 To alwrk.Count - 1
		odwrk = DirectCast(alwrk.Item(rowcntwrk), System.Collections.Specialized.OrderedDictionary)
		selwrk = IIf(ew_SameStr(odwrk.Item(0), MailingList.Remove.CurrentValue), " checked=""checked""", "")
%>
<label><input type="radio" name="x_Remove" id="x_Remove" value="<%= ew_HtmlEncode(odwrk.Item(0)) %>"<%= selwrk %><%= MailingList.Remove.EditAttributes %> /><%= odwrk.Item(1) %></label>
<%
	Next
End If
%>
</span><%=MailingList.Remove.CustomMsg%></td>
	</tr>
<% End If %>
</table>
</div>
</td></tr></table>
<input type="hidden" name="x_MailingID" id="x_MailingID" value="<%= ew_HtmlEncode(MailingList.MailingID.CurrentValue) %>" />
<p />
<input type="submit" name="btnAction" id="btnAction" value="<%= ew_BtnCaption(Language.Phrase("AddBtn")) %>" />
</form>
<% MailingList_add.ShowPageFooter() %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
</asp:Content>
