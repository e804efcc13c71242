''' <summary>
''' Table object of [dbo].[Company_AboutDictionary].
''' </summary>
Public Class cCompany_AboutDictionary
    Inherits cTable

    ''' <summary>
    ''' Maps five columns to cField members through AddField and marks DictionaryID as the key
    ''' field. The class adds no logic beyond that setup.
    ''' </summary>
    Public DictionaryID As cField

    Public AboutID As cField

    Public LanguageID As cField

    Public Title As cField

    Public Description As cField

    Public Sub New(ByVal page As Object)
        MyBase.New("Company_AboutDictionary")
        DictionaryID = AddField("DictionaryID")
        AboutID = AddField("AboutID")
        LanguageID = AddField("LanguageID")
        Title = AddField("Title")
        Description = AddField("Description")
        KeyField = DictionaryID
    End Sub
End Class
