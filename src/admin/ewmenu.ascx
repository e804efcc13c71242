<%@ Control Language="VB" CodeBehind="ewmenu.ascx.vb" Inherits="ewmenu" %>
<p class="ewMenu"><a href="Clientlist.aspx"><%= AspNetMaker9_Travel_System_Centralized.Language.TablePhrase("Client", "TblCaption") %></a>
&nbsp;|&nbsp;<a href="MailingListadd.aspx"><%= AspNetMaker9_Travel_System_Centralized.Language.TablePhrase("MailingList", "TblCaption") %></a></p>
