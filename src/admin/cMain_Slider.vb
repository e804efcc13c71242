''' <summary>
''' Table object of [dbo].[Main_Slider].
''' </summary>
Public Class cMain_Slider
    Inherits cTable

    Public SliderID As cField

    Public TitleAR As cField

    Public TitleEN As cField

    Public EndDate As cField

    Public SortAR As cField

    Public SortEN As cField

    Public ShowEN As cField

    Public ShowAR As cField

    Public Sub New(ByVal page As Object)
        ' The table variable and the table name are both Main_Slider, so queries address
        ' [dbo].[Main_Slider] and captions and Session keys use Main_Slider.
        MyBase.New("Main_Slider")
        SliderID = AddField("SliderID")
        TitleAR = AddField("TitleAR")
        TitleEN = AddField("TitleEN")
        EndDate = AddField("EndDate")
        SortAR = AddField("SortAR")
        SortEN = AddField("SortEN")
        ShowEN = AddField("ShowEN")
        ShowAR = AddField("ShowAR")
        ' Update and Delete match rows on SliderID.
        KeyField = SliderID
    End Sub
End Class
