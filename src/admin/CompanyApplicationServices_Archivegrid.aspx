<%@ Page Language="VB" AutoEventWireup="true" CodeBehind="CompanyApplicationServices_Archivegrid.aspx.vb" Inherits="CompanyApplicationServices_Archivegrid" CodePage="65001" %>
<% If CompanyApplicationServices_Archive_grid.Rows.Count > 0 Then %>
<p class="aspnetmaker"><%= CompanyApplicationServices_Archive.TableCaption %></p>
<table cellspacing="0" class="ewGrid"><tr><td class="ewGridContent">
<table id="tbl_CompanyApplicationServices_Archivegrid" cellspacing="0" class="ewTable">
	<tr class="ewTableHeader">
		<td><%= CompanyApplicationServices_Archive.FromDate.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td><%= CompanyApplicationServices_Archive.ToDate.FldCaption %><%= Language.Phrase("FieldRequiredIndicator") %></td>
		<td><%= CompanyApplicationServices_Archive.Price.FldCaption %></td>
		<td><%= CompanyApplicationServices_Archive.IsPaid.FldCaption %></td>
		<td><%= CompanyApplicationServices_Archive.PayDate.FldCaption %></td>
	</tr>
<% For rowcntwrk As Integer = 1 To CompanyApplicationServices_Archive_grid.Rows.Count
	CompanyApplicationServices_Archive_grid.LoadRow(rowcntwrk)
	selwrk = IIf(ew_SameStr(CompanyApplicationServices_Archive.IsPaid.CurrentValue, "1"), " checked=""checked""", "") %>
	<tr id="r<%= rowcntwrk %>_CompanyApplicationServices_Archive"<%= CompanyApplicationServices_Archive.RowAttributes %>>
		<td><input type="hidden" name="x<%= rowcntwrk %>_ArchiveID" id="x<%= rowcntwrk %>_ArchiveID" value="<%= ew_HtmlEncode(CompanyApplicationServices_Archive.ArchiveID.CurrentValue) %>" />
		<input type="text" name="x<%= rowcntwrk %>_FromDate" id="x<%= rowcntwrk %>_FromDate" value="<%= CompanyApplicationServices_Archive.FromDate.EditValue %>"<%= CompanyApplicationServices_Archive.FromDate.EditAttributes %> /></td>
		<td><input type="text" name="x<%= rowcntwrk %>_ToDate" id="x<%= rowcntwrk %>_ToDate" value="<%= CompanyApplicationServices_Archive.ToDate.EditValue %>"<%= CompanyApplicationServices_Archive.ToDate.EditAttributes %> /></td>
		<td><input type="text" name="x<%= rowcntwrk %>_Price" id="x<%= rowcntwrk %>_Price" size="30" value="<%= CompanyApplicationServices_Archive.Price.EditValue %>"<%= CompanyApplicationServices_Archive.Price.EditAttributes %> /></td>
		<td><input type="checkbox" name="x<%= rowcntwrk %>_IsPaid" id="x<%= rowcntwrk %>_IsPaid" value="1"<%= selwrk %><%= CompanyApplicationServices_Archive.IsPaid.EditAttributes %> /></td>
		<td><input type="text" name="x<%= rowcntwrk %>_PayDate" id="x<%= rowcntwrk %>_PayDate" value="<%= CompanyApplicationServices_Archive.PayDate.EditValue %>"<%= CompanyApplicationServices_Archive.PayDate.EditAttributes %> /></td>
	</tr>
<% Next %>
</table>
</td></tr></table>
<input type="hidden" name="key_count" id="key_count" value="<%= CompanyApplicationServices_Archive_grid.Rows.Count %>" />
<% End If %>
