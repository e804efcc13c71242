<%@ Page Language="VB" MasterPageFile="masterpage.master" AutoEventWireup="true" Codepage="65001" CodeBehind="Main_Sliderdelete.aspx.vb" Inherits="Main_Sliderdelete" %>
<%@ Import Namespace="System.Web.UI.WebControls" %>
<%@ Register Src="ewmenu.ascx" TagName="menu" TagPrefix="ew" %>
<asp:Content ContentPlaceHolderID="Content" runat="server">
<!-- Begin Main Content -->
<script type="text/javascript">
// <!--
var Main_Slider_delete = new ew_Page("Main_Slider_delete");

// extend page with ValidateForm function
Main_Slider_delete.ValidateForm = function(fobj) {
	return true;
}

// extend page with Form_CustomValidate function
Main_Slider_delete.Form_CustomValidate =
 function(fobj) { // DO NOT CHANGE THIS LINE!

 	// Your custom validation code here, return false if invalid.
 	return true;
 }

// === client event handlers here ===

Main_Slider_delete.ValidateRequired = true; // uses JavaScript validation
// -->

</script>
<%
	Main_Slider_delete.Recordset = Main_Slider_delete.LoadRecordset()
	If Main_Slider_delete.TotalRecs <= 0 Then ' No record found, exit
		If Not Main_Slider_delete.Recordset Is Nothing Then
			Main_Slider_delete.Recordset.Close()
			Main_Slider_delete.Recordset.Dispose()
		End If
		Main_Slider_delete.Page_Terminate("Main_Sliderlist.aspx") ' Return to list.
	End If
%>
<p class="aspnetmaker ewTitle"><%=Language.Phrase("Delete")%>&nbsp;<%=Language.Phrase("TblTypeTABLE")%><%=Main_Slider.TableCaption%></p>
<p class="aspnetmaker"><a href="<%=Main_Slider.ReturnUrl%>"><%=Language.Phrase("GoBack")%></a></p>
<% Main_Slider_delete.ShowPageHeader() %>
<% Main_Slider_delete.ShowMessage() %>
<form method="post">
<p />
<input type="hidden" name="t" id="t" value="Main_Slider" />
<input type="hidden" name="a_delete" id="a_delete" value="D" />
<%
Dim aKey As Object
Dim sKey As String

For Each aKey In Main_Slider_delete.RecKeys
	If IsArray(aKey) Then
		sKey = String.Join(",", CType(aKey, String()))
	Else
		sKey = Convert.ToString(aKey)
	End If
%>
<input type="hidden" name="key_m" id="key_m" value="<%=ew_HtmlEncode(sKey)%>" />
<% Next %>
<table class="ewGrid"><tr><td class="ewGridContent">
<div class="ewGridMiddlePanel">
<table cellspacing="0" class="ewTable ewTableSeparate">
<%=Main_Slider.TableCustomInnerHtml%>
	<thead>
	<tr class="ewTableHeader">
		<td valign="top"><%=Main_Slider.TitleAR.FldCaption%></td>
		<td valign="top"><%=Main_Slider.TitleEN.FldCaption%></td>
		<td valign="top"><%=Main_Slider.EndDate.FldCaption%></td>
		<td valign="top"><%=Main_Slider.SortAR.FldCaption%></td>
		<td valign="top"><%=Main_Slider.SortEN.FldCaption%></td>
		<td valign="top"><%=Main_Slider.ShowEN.FldCaption%></td>
		<td valign="top"><%=Main_Slider.ShowAR.FldCaption%></td>
	</tr>
	</thead>
	<tbody>
<%
Main_Slider_delete.RecCnt = 0
Do While Main_Slider_delete.Recordset.Read
	Main_Slider_delete.RecCnt += 1

	' Set row properties
	Main_Slider.ResetAttrs()
	Main_Slider.RowType = EW_ROWTYPE_VIEW

	' Get the field contents
	Main_Slider_delete.LoadRowValues(Main_Slider_delete.Recordset)

	' Render row value
	Main_Slider_delete.RenderRow()
%>
	<tr<%=Main_Slider.RowAttributes%>>
		<td<%=Main_Slider.TitleAR.CellAttributes%>>
<div<%=Main_Slider.TitleAR.ViewAttributes%>>
<% If ew_NotEmpty(Main_Slider.TitleAR.LinkAttributes) Then %>
<a<%=Main_Slider.TitleAR.LinkAttributes%>><%=Main_Slider.TitleAR.ListViewValue%></a>
<% Else %><%=Main_Slider.TitleAR.ListViewValue%>
<% End If %>
</div>
</td>
		<td<%=Main_Slider.TitleEN.CellAttributes%>>
<div<%=Main_Slider.TitleEN.ViewAttributes%>>
<% If ew_NotEmpty(Main_Slider.TitleEN.LinkAttributes) Then %>
<a<%=Main_Slider.TitleEN.LinkAttributes%>><%=Main_Slider.TitleEN.ListViewValue%></a>
<% Else %><%=Main_Slider.TitleEN.ListViewValue%>
<% End If %>
</div>
</td>
		<td<%=Main_Slider.EndDate.CellAttributes%>>
<div<%=Main_Slider.EndDate.ViewAttributes%>><%=Main_Slider.EndDate.ListViewValue%></div>
</td>
		<td<%=Main_Slider.SortAR.CellAttributes%>>
<div<%=Main_Slider.SortAR.ViewAttributes%>><%=Main_Slider.SortAR.ListViewValue%></div>
</td>
		<td<%=Main_Slider.SortEN.CellAttributes%>>
<div<%=Main_Slider.SortEN.ViewAttributes%>><%=Main_Slider.SortEN.ListViewValue%></div>
</td>
		<td<%=Main_Slider.ShowEN.CellAttributes%>>
<% If Convert.ToString(Main_Slider.ShowEN.CurrentValue) = "1" Then %>
<input type="checkbox" value="<%=Main_Slider.ShowEN.ListViewValue%>" checked onclick="this.form.reset();" disabled="disabled" />
<% Else %>
<input type="checkbox" value="<%=Main_Slider.ShowEN.ListViewValue%>" onclick="this.form.reset();" disabled="disabled" />
<% End If %></td>
		<td<%=Main_Slider.ShowAR.CellAttributes%>>
<% If Convert.ToString(Main_Slider.ShowAR.CurrentValue) = "1" Then %>
<input type="checkbox" value="<%=Main_Slider.ShowAR.ListViewValue%>" checked onclick="this.form.reset();" disabled="disabled" />
<% Else %>
<input type="checkbox" value="<%=Main_Slider.ShowAR.ListViewValue%>" onclick="this.form.reset();" disabled="disabled" />
<% End If %></td>
	</tr>
<%
Loop
Main_Slider_delete.Recordset.Close()
Main_Slider_delete.Recordset.Dispose()
%>
	</tbody>
</table>
</div>
</td></tr></table>
<p />
<input type="submit" name="Action" id="Action" value="<%=ew_BtnCaption(Language.Phrase("DeleteBtn"))%>" />
</form>
<% Main_Slider_delete.ShowPageFooter() %>
<script language="JavaScript" type="text/javascript">
<!--
// Write your table-specific startup script here
// document.write("page loaded");
//-->
</script>
</asp:Content>
