''' <summary>
''' Master page: the page scripts, the menu and the Content placeholder.
''' </summary>
Public Class masterpage
    Inherits System.Web.UI.MasterPage
End Class
