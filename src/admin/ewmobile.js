// ewmobile.js: loaded by the client list page (admin/Clientlist.aspx). No page calls into it, so it holds no code.
