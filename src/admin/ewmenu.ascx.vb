''' <summary>
''' The menu: links to the pages of this site.
''' </summary>
Public Class ewmenu
    Inherits System.Web.UI.UserControl
End Class
