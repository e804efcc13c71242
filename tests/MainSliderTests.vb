''' <summary>
''' Checks the slider delete page, which lists the rows named by one or more SliderID parameters,
''' then deletes the keys posted back as repeated key_m fields. Unknown keys and a user without
''' delete rights both end on the list page with no row removed, which the tests confirm by counting
''' rows in the data file. The IDs are separate from other tests' rows, because all tests share one
''' data file.
''' </summary>
<Collection("Site")>
Public Class MainSliderTests

    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    Private Function Count(ByVal ids As String) As Long
        Return CLng(Site.Scalar("SELECT COUNT(*) FROM Main_Slider WHERE SliderID IN (" & ids & ")"))
    End Function

    <Fact>
    Public Sub ConfirmPageListsTwoEntriesAndDeleteRemovesBoth()
        ' Row 103 is a control: it must not be listed and must survive the delete.
        Site.Execute("INSERT INTO Main_Slider (SliderID, TitleEN, ShowEN) VALUES (101, 'Gone One', 1), (102, 'Gone Two', 0), (103, 'Stays', 1)")
        Dim browser = Site.Browser()
        Dim html = Site.Text(Site.Get(browser, "Main_Sliderdelete.aspx?SliderID=101&SliderID=102"))
        Assert.Contains("Gone One", html)
        Assert.Contains("Gone Two", html)
        Assert.DoesNotContain("Stays", html)
        ' The confirm page writes one hidden key_m for each listed row, and the post at 125
        ' repeats that key for both IDs.
        Assert.Contains("name=""key_m"" id=""key_m"" value=""102""", html)
        Dim r = Site.Post(browser, "Main_Sliderdelete.aspx", "t", "Main_Slider", "a_delete", "D", "key_m", "101", "key_m", "102")
        Assert.Equal("Main_Sliderlist.aspx", Site.Page(r))
        Assert.Equal(0L, Count("101, 102"))
        Assert.Equal(1L, Count("103"))
    End Sub

    <Fact>
    Public Sub UnknownKeyDeletesNothingAndGoesToList()
        Dim browser = Site.Browser()
        Dim before = Site.Scalar("SELECT COUNT(*) FROM Main_Slider")
        ' ID 999 is never inserted, so the GET and the POST both send the browser to the list.
        Assert.Equal("Main_Sliderlist.aspx", Site.Page(Site.Get(browser, "Main_Sliderdelete.aspx?SliderID=999")))
        Assert.Equal("Main_Sliderlist.aspx", Site.Page(Site.Post(browser, "Main_Sliderdelete.aspx", "a_delete", "D", "key_m", "999")))
        Assert.Equal(before, Site.Scalar("SELECT COUNT(*) FROM Main_Slider"))
    End Sub

    <Fact>
    Public Sub UserWithoutDeleteRightDeletesNothing()
        Site.Execute("INSERT INTO Main_Slider (SliderID, TitleEN) VALUES (201, 'Guarded')")
        ' The guest logs in with the password guest; the post still ends on the list, but row 201
        ' stays.
        Dim r = Site.Post(Site.Browser("guest"), "Main_Sliderdelete.aspx", "a_delete", "D", "key_m", "201")
        Assert.Equal("Main_Sliderlist.aspx", Site.Page(r))
        Assert.Equal(1L, Count("201"))
    End Sub
End Class
