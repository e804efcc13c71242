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
    End Sub
End Class
