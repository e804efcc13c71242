<%@ Page Language="VB" MasterPageFile="masterpage.master" AutoEventWireup="true" CodeBehind="CompanyApplicationServicesedit.aspx.vb" Inherits="CompanyApplicationServicesedit" CodePage="65001" %>
<asp:Content ID="content" ContentPlaceHolderID="Content" Runat="Server">
<script type="text/javascript">
var CompanyApplicationServices_edit = new Object();

function CompanyApplicationServices_edit_Validate(fobj) {
	if (fobj.a_confirm && fobj.a_confirm.value == "F")
		return true;
	var i, elm, aelm, infix;
	var rowcnt = (fobj.a_list && fobj.a_list.value == "gridinsert") ? fobj.key_count.value : 1;
	for (i=0; i<rowcnt; i++) {
		infix = (fobj.a_list && fobj.a_list.value == "gridinsert") ? "_" + i : "";
		elm = fobj.elements["x" + infix + "_CompanyID"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.CompanyID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_ApplicationID"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.ApplicationID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_ApplicationServiceID"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.ApplicationServiceID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_FromDate"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.FromDate.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_FromDate"];
		if (elm && elm.type != "hidden" && !ew_CheckEuroDate(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CompanyApplicationServices.FromDate.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_ToDate"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.ToDate.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_ToDate"];
		if (elm && elm.type != "hidden" && !ew_CheckEuroDate(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CompanyApplicationServices.ToDate.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_Price"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.Price.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_Price"];
		if (elm && elm.type != "hidden" && !ew_CheckNumber(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CompanyApplicationServices.Price.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_CurrencyID"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.CurrencyID.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_PayDate"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.PayDate.FldCaption) %>");
		elm = fobj.elements["x" + infix + "_PayDate"];
		if (elm && elm.type != "hidden" && !ew_CheckEuroDate(elm.value)) // skip hidden field
			return ew_OnError(this, elm, "<%= ew_JsEncode2(CompanyApplicationServices.PayDate.FldErrMsg) %>");
		elm = fobj.elements["x" + infix + "_zEmail"];
		if (elm && !ew_HasValue(elm))
			return ew_OnError(this, elm, ewLanguage.Phrase("EnterRequiredField") + " - <%= ew_JsEncode2(CompanyApplicationServices.zEmail.FldCaption) %>");

		// Set up row object
		ew_ElementsToRow(fobj, infix);

		// Fire Form_CustomValidate event
		if (!CompanyApplicationServices_edit.Form_CustomValidate(fobj))
			return false;
	}
	return true;
}

// Form_CustomValidate event
CompanyApplicationServices_edit.Form_CustomValidate = 
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid.
 	return true;
 }
<% If EW_CLIENT_VALIDATE Then %>
CompanyApplicationServices_edit.ValidateRequired = true; // uses JavaScript validation
<% Else %>
CompanyApplicationServices_edit.ValidateRequired = false; // no JavaScript validation
<% End If %>
</script>
<p class="aspnetmaker"><%= Language.Phrase("Edit") %>&nbsp;<%= Language.Phrase("TblTypeTABLE") %><%= CompanyApplicationServices.TableCaption %></p>
<p class="aspnetmaker"><a href="<%= CompanyApplicationServices.ReturnUrl %>"><%= Language.Phrase("GoBack") %></a></p>
<% CompanyApplicationServices_edit.ShowPageHeader() %><% CompanyApplicationServices_edit.ShowMessage() %>
<form name="CompanyApplicationServices_edit" id="CompanyApplicationServices_edit" action="CompanyApplicationServicesedit.aspx" method="post" enctype="multipart/form-data" onsubmit="return CompanyApplicationServices_edit_Validate(this);">
<p>
<input type="hidden" name="a_edit" id="a_edit" value="U" />
</p>
<table cellspacing="0" class="ewGrid"><tr><td class="ewGridContent">
<div style="width:100%;overflow:auto;">
<table id="tbl_CompanyApplicationServicesedit" cellspacing="0" class="ewTable">
<!-- TABLE_BGCOLOR = whitesmoke -->
<!-- TABLE_BORDERWIDTH = 0 -->
<% If CompanyApplicationServices.CompanyID.Visible Then %>
	<tr id="r_CompanyID"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.CompanyID.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.CompanyID.CellAttributes%>><span id="el_CompanyID">
<select id="x_CompanyID" name="x_CompanyID"<%= CompanyApplicationServices.CompanyID.EditAttributes %>>
<% 
emptywrk = True
If ew_IsArrayList(CompanyApplicationServices.CompanyID.EditValue) Then
	alwrk = DirectCast(CompanyApplicationServices.CompanyID.EditValue, ArrayList)
	For rowcntwrk As Integer = 0 to alwrk.Count - 1
		odwrk = DirectCast(alwrk.Item(rowcntwrk), System.Collections.Specialized.OrderedDictionary)
		If ew_SameStr(odwrk.Item(0), CompanyApplicationServices.CompanyID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If
%>
<option value="<%= ew_HtmlEncode(odwrk.Item(0)) %>"<%= selwrk%>>
<%= odwrk.Item(1)%>
</option>
<% 
	Next
End If
%>
</select>
</span><%=CompanyApplicationServices.CompanyID.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.ApplicationID.Visible Then %>
	<tr id="r_ApplicationID"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.ApplicationID.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.ApplicationID.CellAttributes%>><span id="el_ApplicationID">
<% CompanyApplicationServices.ApplicationID.EditAttrs("onchange") = "ew_UpdateOpt('x_ApplicationServiceID','x_ApplicationID',true);" %>
<select id="x_ApplicationID" name="x_ApplicationID"<%= CompanyApplicationServices.ApplicationID.EditAttributes %>>
<% 
emptywrk = True
If ew_IsArrayList(CompanyApplicationServices.ApplicationID.EditValue) Then
	alwrk = DirectCast(CompanyApplicationServices.ApplicationID.EditValue, ArrayList)
	For rowcntwrk As Integer = 0 to alwrk.Count - 1
		odwrk = DirectCast(alwrk.Item(rowcntwrk), System.Collections.Specialized.OrderedDictionary)
		If ew_SameStr(odwrk.Item(0), CompanyApplicationServices.ApplicationID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If
%>
<option value="<%= ew_HtmlEncode(odwrk.Item(0)) %>"<%= selwrk%>>
<%= odwrk.Item(1)%>
</option>
<% 
	Next
End If
%>
</select>
<% sSqlWrk = "SELECT [ApplicationID], [ApplicationName], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld] FROM [dbo].[Application]"
sWhereWrk = ""
If sWhereWrk <> "" Then sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
sSqlWrk = sSqlWrk & " ORDER BY [ApplicationName] Asc"
sSqlWrk = cTEA.Encrypt(sSqlWrk, "YOUR_RANDOM_KEY")
%>
<input type="hidden" name="s_x_ApplicationID" id="s_x_ApplicationID" value="<%=sSqlWrk%>">
<input type="hidden" name="lft_x_ApplicationID" id="lft_x_ApplicationID" value="">
</span><%=CompanyApplicationServices.ApplicationID.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.ApplicationServiceID.Visible Then %>
	<tr id="r_ApplicationServiceID"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.ApplicationServiceID.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.ApplicationServiceID.CellAttributes%>><span id="el_ApplicationServiceID">
<select id="x_ApplicationServiceID" name="x_ApplicationServiceID"<%= CompanyApplicationServices.ApplicationServiceID.EditAttributes %>>
<% 
emptywrk = True
If ew_IsArrayList(CompanyApplicationServices.ApplicationServiceID.EditValue) Then
	alwrk = DirectCast(CompanyApplicationServices.ApplicationServiceID.EditValue, ArrayList)
	For rowcntwrk As Integer = 0 to alwrk.Count - 1
		odwrk = DirectCast(alwrk.Item(rowcntwrk), System.Collections.Specialized.OrderedDictionary)
		If ew_SameStr(odwrk.Item(0), CompanyApplicationServices.ApplicationServiceID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If
%>
<option value="<%= ew_HtmlEncode(odwrk.Item(0)) %>"<%= selwrk%>>
<%= odwrk.Item(1)%>
</option>
<% 
	Next
End If
%>
</select>
<% sSqlWrk = "SELECT [ApplicationServiceID], [ServiceName], '' AS [Disp2Fld], '' AS [Disp3Fld], '' AS [Disp4Fld] FROM [dbo].[ApplicationServices]"
sWhereWrk = "[ApplicationID] IN ({filter_value})"
If sWhereWrk <> "" Then sSqlWrk = sSqlWrk & " WHERE " & sWhereWrk
sSqlWrk = cTEA.Encrypt(sSqlWrk, "YOUR_RANDOM_KEY")
%>
<input type="hidden" name="s_x_ApplicationServiceID" id="s_x_ApplicationServiceID" value="<%=sSqlWrk%>">
<input type="hidden" name="lft_x_ApplicationServiceID" id="lft_x_ApplicationServiceID" value="1">
</span><%=CompanyApplicationServices.ApplicationServiceID.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.FromDate.Visible Then %>
	<tr id="r_FromDate"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.FromDate.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.FromDate.CellAttributes%>><span id="el_FromDate">
<input type="text" name="x_FromDate" id="x_FromDate" value="<%=CompanyApplicationServices.FromDate.EditValue%>"<%= CompanyApplicationServices.FromDate.EditAttributes %> />
&nbsp;<img src="aspximages/calendar.png" id="cal_x_FromDate" name="cal_x_FromDate" alt="<%= Language.Phrase("PickDate") %>" title="<%= Language.Phrase("PickDate") %>" style="cursor:pointer;cursor:hand;" />
<script type="text/javascript">
Calendar.setup({
	inputField: "x_FromDate", // input field id
	ifFormat: "%d/%m/%Y", // date format
	button: "cal_x_FromDate" // button id
});
</script>
</span><%=CompanyApplicationServices.FromDate.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.ToDate.Visible Then %>
	<tr id="r_ToDate"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.ToDate.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.ToDate.CellAttributes%>><span id="el_ToDate">
<input type="text" name="x_ToDate" id="x_ToDate" value="<%=CompanyApplicationServices.ToDate.EditValue%>"<%= CompanyApplicationServices.ToDate.EditAttributes %> />
&nbsp;<img src="aspximages/calendar.png" id="cal_x_ToDate" name="cal_x_ToDate" alt="<%= Language.Phrase("PickDate") %>" title="<%= Language.Phrase("PickDate") %>" style="cursor:pointer;cursor:hand;" />
<script type="text/javascript">
Calendar.setup({
	inputField: "x_ToDate", // input field id
	ifFormat: "%d/%m/%Y", // date format
	button: "cal_x_ToDate" // button id
});
</script>
</span><%=CompanyApplicationServices.ToDate.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.IsActive.Visible Then %>
	<tr id="r_IsActive"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.IsActive.FldCaption%></td>
		<td<%=CompanyApplicationServices.IsActive.CellAttributes%>><span id="el_IsActive">
<% If ew_SameStr(CompanyApplicationServices.IsActive.CurrentValue, "1") Then
	selwrk = " checked=""checked"""
Else
	selwrk = ""
End If
%>
<input type="checkbox" name="x_IsActive" id="x_IsActive" value="1"<%=selwrk%><%= CompanyApplicationServices.IsActive.EditAttributes %> />
</span><%=CompanyApplicationServices.IsActive.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.Price.Visible Then %>
	<tr id="r_Price"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.Price.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.Price.CellAttributes%>><span id="el_Price">
<input type="text" name="x_Price" id="x_Price" size="30" value="<%=CompanyApplicationServices.Price.EditValue%>"<%= CompanyApplicationServices.Price.EditAttributes %> />
</span><%=CompanyApplicationServices.Price.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.CurrencyID.Visible Then %>
	<tr id="r_CurrencyID"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.CurrencyID.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.CurrencyID.CellAttributes%>><span id="el_CurrencyID">
<select id="x_CurrencyID" name="x_CurrencyID"<%= CompanyApplicationServices.CurrencyID.EditAttributes %>>
<% 
emptywrk = True
If ew_IsArrayList(CompanyApplicationServices.CurrencyID.EditValue) Then
	alwrk = DirectCast(CompanyApplicationServices.CurrencyID.EditValue, ArrayList)
	For rowcntwrk As Integer = 0 to alwrk.Count - 1
		odwrk = DirectCast(alwrk.Item(rowcntwrk), System.Collections.Specialized.OrderedDictionary)
		If ew_SameStr(odwrk.Item(0), CompanyApplicationServices.CurrencyID.CurrentValue) Then
			selwrk = " selected=""selected"""
			emptywrk = False
		Else
			selwrk = ""
		End If
%>
<option value="<%= ew_HtmlEncode(odwrk.Item(0)) %>"<%= selwrk%>>
<%= odwrk.Item(1)%>
</option>
<% 
	Next
End If
%>
</select>
</span><%=CompanyApplicationServices.CurrencyID.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.IsPaid.Visible Then %>
	<tr id="r_IsPaid"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.IsPaid.FldCaption%></td>
		<td<%=CompanyApplicationServices.IsPaid.CellAttributes%>><span id="el_IsPaid">
<% If ew_SameStr(CompanyApplicationServices.IsPaid.CurrentValue, "1") Then
	selwrk = " checked=""checked"""
Else
	selwrk = ""
End If
%>
<input type="checkbox" name="x_IsPaid" id="x_IsPaid" value="1"<%=selwrk%><%= CompanyApplicationServices.IsPaid.EditAttributes %> />
</span><%=CompanyApplicationServices.IsPaid.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.PayDate.Visible Then %>
	<tr id="r_PayDate"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.PayDate.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.PayDate.CellAttributes%>><span id="el_PayDate">
<input type="text" name="x_PayDate" id="x_PayDate" value="<%=CompanyApplicationServices.PayDate.EditValue%>"<%= CompanyApplicationServices.PayDate.EditAttributes %> />
&nbsp;<img src="aspximages/calendar.png" id="cal_x_PayDate" name="cal_x_PayDate" alt="<%= Language.Phrase("PickDate") %>" title="<%= Language.Phrase("PickDate") %>" style="cursor:pointer;cursor:hand;" />
<script type="text/javascript">
Calendar.setup({
	inputField: "x_PayDate", // input field id
	ifFormat: "%d/%m/%Y", // date format
	button: "cal_x_PayDate" // button id
});
</script>
</span><%=CompanyApplicationServices.PayDate.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.zEmail.Visible Then %>
	<tr id="r_zEmail"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.zEmail.FldCaption%><%=Language.Phrase("FieldRequiredIndicator")%></td>
		<td<%=CompanyApplicationServices.zEmail.CellAttributes%>><span id="el_zEmail">
<input type="text" name="x_zEmail" id="x_zEmail" size="30" maxlength="50" value="<%=CompanyApplicationServices.zEmail.EditValue%>"<%= CompanyApplicationServices.zEmail.EditAttributes %> />
</span><%=CompanyApplicationServices.zEmail.CustomMsg%></td>
	</tr>
<% End If %>
<% If CompanyApplicationServices.Notes.Visible Then %>
	<tr id="r_Notes"<%=CompanyApplicationServices.RowAttributes%>>
		<td class="ewTableHeader"><%=CompanyApplicationServices.Notes.FldCaption%></td>
		<td<%=CompanyApplicationServices.Notes.CellAttributes%>><span id="el_Notes">
<textarea name="x_Notes" id="x_Notes" cols="35" rows="4"<%= CompanyApplicationServices.Notes.EditAttributes %>><%=CompanyApplicationServices.Notes.EditValue%></textarea>
</span><%=CompanyApplicationServices.Notes.CustomMsg%></td>
	</tr>
<% End If %>
</table>
</div>
</td></tr></table>
<input type="hidden" name="x_ComAppServ_ID" id="x_ComAppServ_ID" value="<%= ew_HtmlEncode(CompanyApplicationServices.ComAppServ_ID.CurrentValue) %>" />
<p />
<% If CompanyApplicationServices.CurrentDetailTable = "CompanyApplicationServices_Archive" AndAlso CompanyApplicationServices_Archive.DetailEdit Then %>
<br />
<%
Dim DetailPages As String = CompanyApplicationServices_Archive.DetailParms
DetailPages &= "&ComAppServ_ID=" & ew_UrlEncode(CompanyApplicationServices_Archive.ComAppServ_ID.CurrentValue)
DetailPages &= "&mastereventcancelled=" & IIf(CompanyApplicationServices.EventCancelled, "1", "0")
Server.Execute("CompanyApplicationServices_Archivegrid.aspx?" & DetailPages)
%>
<br />
<% End If %>
<input type="submit" name="btnAction" id="btnAction" value="<%= ew_BtnCaption(Language.Phrase("EditBtn")) %>" />
</form>
<script language="JavaScript" type="text/javascript">
<!--
ew_UpdateOpts([['x_ApplicationServiceID','x_ApplicationID',false],['x_ApplicationID','x_ApplicationID',false]]);
//-->
</script>
<% CompanyApplicationServices_edit.ShowPageFooter()%>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
</asp:Content>
