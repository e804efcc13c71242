''' <summary>
''' Table object of [dbo].[CompanyApplicationServices].
''' </summary>
Public Class cCompanyApplicationServices
    Inherits cTable

    ''' <summary>
    ''' Registers the table's columns as cField members through AddField in a fixed order and marks
    ''' ComAppServ_ID as the key field. DetailUrl then uses the current key value to build the
    ''' address of the archive list for the row in hand.
    ''' </summary>
    Public ComAppServ_ID As cField

    Public CompanyID As cField

    Public ApplicationID As cField

    Public ApplicationServiceID As cField

    Public FromDate As cField

    Public ToDate As cField

    Public IsActive As cField

    Public Price As cField

    Public CurrencyID As cField

    Public IsPaid As cField

    Public PayDate As cField

    Public zEmail As cField

    Public Notes As cField

    Public UserID_Add As cField

    Public Date_Add As cField

    Public UserID_Edit As cField

    Public Date_Edit As cField

    Public Sub New(ByVal page As Object)
        MyBase.New("CompanyApplicationServices")
        ComAppServ_ID = AddField("ComAppServ_ID")
        CompanyID = AddField("CompanyID")
        ApplicationID = AddField("ApplicationID")
        ApplicationServiceID = AddField("ApplicationServiceID")
        FromDate = AddField("FromDate")
        ToDate = AddField("ToDate")
        IsActive = AddField("IsActive")
        Price = AddField("Price")
        CurrencyID = AddField("CurrencyID")
        IsPaid = AddField("IsPaid")
        PayDate = AddField("PayDate")
        ' Unlike every other field here, zEmail passes a second name, "Email", to AddField, so the
        ' member name and that name differ.
        zEmail = AddField("zEmail", "Email")
        Notes = AddField("Notes")
        UserID_Add = AddField("UserID_Add")
        Date_Add = AddField("Date_Add")
        UserID_Edit = AddField("UserID_Edit")
        Date_Edit = AddField("Date_Edit")
        KeyField = ComAppServ_ID
    End Sub

    ' Address after a save with the detail table shown: the archive rows of this service
    Public ReadOnly Property DetailUrl() As String
        Get
            ' ComAppServ_ID.CurrentValue must hold a loaded row's key before this is read. The key
            ' is URL-encoded, but TableVar is appended as it stands.
            Return "CompanyApplicationServices_Archivelist.aspx?showmaster=" & TableVar & "&ComAppServ_ID=" & ew_UrlEncode(ComAppServ_ID.CurrentValue)
        End Get
    End Property
End Class
