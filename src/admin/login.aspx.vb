''' <summary>
''' Log-in page: on success back to the address the security check saved, else the menu's first page.
''' </summary>
Public Class login
    Inherits AspNetMaker9_Travel_System_Centralized

    Public LoginMessage As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Language = New cLanguage(Me)
        Conn = New cConnection()
        Security = New cAdvancedSecurity(Me)
        ' Only a POST tries to sign in; other requests just show the form.
        If Request.HttpMethod <> "POST" Then Exit Sub
        If ew_Empty(Request.Form("username")) OrElse ew_Empty(Request.Form("password")) Then
            LoginMessage = Language.Phrase("EnterUidPwd")
        ElseIf Security.ValidateUser(Request.Form("username"), Request.Form("password"), ew_NotEmpty(Request.Form("rememberme"))) Then
            ' Disposed before Redirect, which ends the request.
            Conn.Dispose()
            ' Without a saved address, the user goes to Clientlist.aspx.
            Response.Redirect(If(ew_NotEmpty(Security.LastUrl), Security.LastUrl, "Clientlist.aspx"))
        Else
            LoginMessage = Language.Phrase("InvalidUidPwd")
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)
        ' A second Dispose after the one before Redirect does nothing, because Dispose clears its
        ' fields.
        Conn.Dispose()
    End Sub
End Class
