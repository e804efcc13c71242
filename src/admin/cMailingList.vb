''' <summary>
''' Table object of [dbo].[MailingList].
''' </summary>
Public Class cMailingList
    Inherits cTable

    Public MailingID As cField

    Public RegisterDate As cField

    Public zName As cField

    Public CompanyName As cField

    Public MobileNo As cField

    Public zEmail As cField

    Public Active As cField

    Public Remove As cField

    Public Sub New(ByVal page As Object)
        MyBase.New("MailingList")
        MailingID = AddField("MailingID")
        RegisterDate = AddField("RegisterDate")
        ' AddField's second argument is the column name, so this field is the Name column in SQL
        ' and row dictionaries; zName stays the variable used for captions and Session keys.
        zName = AddField("zName", "Name")
        CompanyName = AddField("CompanyName")
        MobileNo = AddField("MobileNo")
        zEmail = AddField("zEmail", "Email")
        Active = AddField("Active")
        Remove = AddField("Remove")
        ' KeyFilter and Update match rows on MailingID's CurrentValue, and Delete on the row's
        ' MailingID entry.
        KeyField = MailingID
    End Sub

    ' View page of the current key
    Public ReadOnly Property ViewUrl() As String
        Get
            Return "MailingListview.aspx?MailingID=" & ew_UrlEncode(MailingID.CurrentValue)
        End Get
    End Property
End Class
