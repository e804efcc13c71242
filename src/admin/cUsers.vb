''' <summary>
''' Table object of [dbo].[Users].
''' </summary>
Public Class cUsers
    Inherits cTable

    Public Sub New(ByVal page As Object)
        MyBase.New("Users")
    End Sub
End Class
