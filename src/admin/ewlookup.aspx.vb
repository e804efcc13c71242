''' <summary>
''' Lookup page of the cascading lists: decrypts the list's SQL from s (cTEA, the key the markup
''' uses), puts the parent value f in place of {filter_value} as a parameter and answers the rows as
''' a JSON array of [value, text] pairs. A list filtered by its parent (lft_ "1") with no parent
''' value matches no rows.
''' </summary>
Public Class ewlookup
    Inherits AspNetMaker9_Travel_System_Centralized

#Region "Page Events"

    '
    ' Page_Load
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        Conn = New cConnection()
        Security = New cAdvancedSecurity(Me)
        If Not Security.IsLoggedIn() Then
            Response.StatusCode = 403
            Exit Sub
        End If
        Dim sSql As String = cTEA.Decrypt(ew_Get("s"), EW_TEA_KEY)
        Dim params As New OrderedDictionary
        If sSql.Contains("{filter_value}") Then
            sSql = sSql.Replace("{filter_value}", "@filter_value")
            params("@filter_value") = ew_Get("f")
        End If
        Dim opts As New List(Of String)
        For Each odwrk As OrderedDictionary In Conn.GetRows(sSql, params)
            opts.Add("[""" & ew_JsEncode2(odwrk.Item(0)) & """,""" & ew_JsEncode2(odwrk.Item(1)) & """]")
        Next
        Response.ContentType = "application/json"
        Response.Write("[" & String.Join(",", opts) & "]")
    End Sub

    '
    ' Page_Unload
    '
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As EventArgs)
        If Conn IsNot Nothing Then Conn.Dispose()
    End Sub

#End Region

End Class
