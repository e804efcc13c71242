''' <summary>
''' Checks the mailing-list add form through a logged-in browser, then reads the data file directly
''' to confirm what was stored. The tests cover a plain add, a copy prefilled from an existing row
''' by MailingID, and a failed validation that must insert nothing. Dates are posted and shown day
''' first, while the stored value begins with year-month-day.
''' </summary>
<Collection("Site")>
Public Class MailingListTests

    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' The where text is pasted into the SQL as it is, so callers pass a finished condition with
    ''' quotes already in place.
    ''' </summary>
    Private Function Count(ByVal where As String) As Long
        Return CLng(Site.Scalar("SELECT COUNT(*) FROM MailingList WHERE " & where))
    End Function

    <Fact>
    Public Sub AddedEntryIsInTheDataFile()
        Dim browser = Site.Browser()
        ' The form must carry the hidden a_add value A, which every add post below sends back.
        Assert.Contains("name=""a_add"" id=""a_add"" value=""A""", Site.Text(Site.Get(browser, "MailingListadd.aspx")))
        Dim r = Site.Post(browser, "MailingListadd.aspx", "a_add", "A", "x_RegisterDate", "05/03/2024", "x_zName", "Nadia Added",
                          "x_CompanyName", "Gulf Holidays", "x_MobileNo", "0500000001", "x_zEmail", "nadia@gulf.example", "x_Active", "1", "x_Remove", "0")
        Assert.Equal("MailingListlist.aspx", Site.Page(r))
        ' The posted 05/03/2024 is read day first, so it is stored as 2024-03-05, which LIKE
        ' matches whatever time part follows.
        Assert.Equal(1L, Count("Name = 'Nadia Added' AND Email = 'nadia@gulf.example' AND RegisterDate LIKE '2024-03-05%' AND Active = 1 AND Remove = 0"))
    End Sub

    <Fact>
    Public Sub CopyPrefillsTheFormAndAddsANewEntryWithItsFlags()
        ' The values follow table column order, with Active 0 and Remove 1, which are the flags
        ' the copy must carry over.
        Site.Execute("INSERT INTO MailingList VALUES (301, '2023-11-20 00:00:00', 'Copy Source', 'Desert Tours', '0551112222', 'src@desert.example', 0, 1)")
        Dim browser = Site.Browser()
        Dim html = Site.Text(Site.Get(browser, "MailingListadd.aspx?MailingID=301"))
        Assert.Contains("id=""x_RegisterDate"" value=""20/11/2023""", html)
        Assert.Contains("value=""Copy Source""", html)
        ' If server tags reached the browser, some of the page was sent without being run.
        Assert.DoesNotContain("<%", html)
        Assert.Contains("value=""src@desert.example""", html)
        Assert.Contains("id=""x_Active"" value=""0"" checked", html)
        Assert.Contains("id=""x_Remove"" value=""1"" checked", html)
        Assert.Contains("id=""x_MailingID"" value=""301""", html)
        Dim r = Site.Post(browser, "MailingListadd.aspx", "a_add", "A", "x_RegisterDate", "20/11/2023", "x_zName", "Copy Made",
                          "x_zEmail", "src@desert.example", "x_Active", "0", "x_Remove", "1", "x_MailingID", "301")
        Assert.Equal("MailingListlist.aspx", Site.Page(r))
        ' The copy gets a new MailingID even though 301 is posted back, and the source row at 84
        ' stays untouched.
        Assert.Equal(1L, Count("Name = 'Copy Made' AND MailingID <> 301 AND Active = 0 AND Remove = 1"))
        Assert.Equal(1L, Count("Name = 'Copy Source'"))
    End Sub

    <Fact>
    Public Sub EmptyDateAndBadEmailShowBothMessagesKeepInputAndInsertNothing()
        Dim browser = Site.Browser()
        Site.Get(browser, "MailingListadd.aspx")
        ' Counts every row, so any insert by the failed post would change the number checked at
        ' 99.
        Dim before = Count("1 = 1")
        Dim r = Site.Post(browser, "MailingListadd.aspx", "a_add", "A", "x_RegisterDate", "", "x_zName", "Kept Name", "x_zEmail", "not-an-email")
        Dim html = Site.Text(r)
        Assert.Equal("MailingListadd.aspx", Site.Page(r))
        Assert.Contains("Please enter required field - Register Date", html)
        Assert.Contains("Incorrect email - E-mail", html)
        Assert.Contains("value=""Kept Name""", html)
        Assert.Contains("value=""not-an-email""", html)
        Assert.Equal(before, Count("1 = 1"))
    End Sub
End Class
