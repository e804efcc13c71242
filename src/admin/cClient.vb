''' <summary>
''' Table object of [dbo].[Client].
''' </summary>
Public Class cClient
    Inherits cTable

    Public ClientID As cField

    Public CompanyID As cField

    Public RegisteredFromApplicationID As cField

    Public ClientName As cField

    Public ClientCityID As cField

    Public ClientMail As cField

    Public RegisterDate As cField

    Public UserID As cField

    Public Sub New(ByVal page As Object)
        MyBase.New("Client")
        ClientID = AddField("ClientID")
        CompanyID = AddField("CompanyID")
        RegisteredFromApplicationID = AddField("RegisteredFromApplicationID")
        ClientName = AddField("ClientName")
        ClientCityID = AddField("ClientCityID")
        ClientMail = AddField("ClientMail")
        RegisterDate = AddField("RegisterDate")
        UserID = AddField("UserID")
        KeyField = ClientID
        ExportAll = True ' The printer-friendly view shows all records
    End Sub

    ' Address a click on the column header goes to: ascending, descending once the column is sorted ascending.
    ' "" (not sortable) in an export
    Public Function SortUrl(ByVal fld As cField) As String
        If ew_NotEmpty(Export) Then Return ""
        Return ew_CurrentPage() & "?order=" & ew_UrlEncode(fld.FldVar) & "&ordertype=" & If(fld.Sort = "ASC", "DESC", "ASC")
    End Function

    ' Sorts by the field named order (only a field of this table), one field at a time, kept in Session
    Public Sub UpdateSort(ByVal order As String, ByVal ordertype As String)
        If Not Fields.Contains(order) Then Exit Sub
        For Each fld As cField In Fields.Values
            fld.Sort = If(fld.FldVar = order, If(ordertype = "DESC", "DESC", "ASC"), "")
        Next
    End Sub

    ' ORDER BY of the sorted field, "" when none
    Public ReadOnly Property OrderBy() As String
        Get
            For Each fld As cField In Fields.Values
                If fld.Sort = "ASC" OrElse fld.Sort = "DESC" Then Return " ORDER BY [" & fld.FldName & "] " & fld.Sort
            Next
            Return ""
        End Get
    End Property
End Class
