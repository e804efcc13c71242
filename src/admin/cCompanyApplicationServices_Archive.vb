''' <summary>
''' Table object of [dbo].[CompanyApplicationServices_Archive].
''' </summary>
Public Class cCompanyApplicationServices_Archive
    Inherits cTable

    Public ArchiveID As cField

    Public ComAppServ_ID As cField

    Public FromDate As cField

    Public ToDate As cField

    Public Price As cField

    Public IsPaid As cField

    Public PayDate As cField

    Public Sub New(ByVal page As Object)
        MyBase.New("CompanyApplicationServices_Archive")
        ArchiveID = AddField("ArchiveID")
        ComAppServ_ID = AddField("ComAppServ_ID")
        FromDate = AddField("FromDate")
        ToDate = AddField("ToDate")
        Price = AddField("Price")
        IsPaid = AddField("IsPaid")
        PayDate = AddField("PayDate")
        KeyField = ArchiveID
    End Sub
End Class
