Imports System.Text.RegularExpressions

<Collection("Site")>
Public Class ClientListTests

    Private ReadOnly Site As Site

    ' 25 clients: the 3 seeded and Client 04 to Client 25
    Public Sub New(ByVal site As Site)
        ' xUnit builds the class anew for each test, so this runs before every test; INSERT OR
        ' IGNORE skips ids already present, which keeps the count at 25 however often it runs. The
        ' recursive CTE yields ids 4 to 25, and printf pads them, so 4 gives "Client 04".
        Me.Site = site
        site.Execute("INSERT OR IGNORE INTO [Client] WITH RECURSIVE n(i) AS (SELECT 4 UNION ALL SELECT i + 1 FROM n WHERE i < 25) " &
            "SELECT i, 2, 2, printf('Client %02d', i), 2, 'c' || i || '@example.com', '2024-01-01 00:00:00', 1 FROM n")
    End Sub

    Private Shared Function Rows(ByVal html As String) As Integer
        ' Each data row of the list opens with this attribute, so counting it counts the rows
        ' shown.
        Return Regex.Matches(html, "<tr onmouseover").Count
    End Function

    ' The ClientName cell (third text cell) of each row
    Private Shared Function Names(ByVal html As String) As List(Of String)
        Dim result As New List(Of String)
        For Each row As String In html.Split("<tr onmouseover").Skip(1)
            ' Skip(1) drops the markup before the first row; a row with fewer than three such divs
            ' makes the index throw.
            result.Add(Regex.Matches(row, "<div>([^<]*)</div>")(2).Groups(1).Value)
        Next
        Return result
    End Function

    Private Shared Function SortUrl(ByVal html As String, ByVal field As String) As String
        ' The sort link sits in an ew_Sort onclick; the URL holding order=<field> is returned, or
        ' an empty string when there is none.
        Return Regex.Match(html, "ew_Sort\(event,'([^']*order=" & field & "[^']*)'").Groups(1).Value
    End Function

    <Fact>
    Public Sub ListPagesTwentyClientsAtATime()
        Dim browser = Site.Browser()
        Dim html = Site.Text(Site.Get(browser, "Clientlist.aspx"))
        Assert.Equal(20, Rows(html))
        Assert.Contains("Records&nbsp;1&nbsp;to&nbsp;20&nbsp;of&nbsp;25", html)
        Assert.Contains("<a href=""mailto:ali@example.com"">ali@example.com</a>", html)
        Assert.Contains("<div>Blue Sky Travel</div>", html) ' lookups: company, application, city, user
        Assert.Contains("<div>Booking</div>", html)
        Assert.Contains("<div>Riyadh</div>", html)
        Assert.Contains("<div>Administrator</div>", html)
        ' At 20 a page, 25 rows give a second page that starts at record 21.
        Assert.Contains("href=""Clientlist.aspx?start=21""", html)

        html = Site.Text(Site.Get(browser, "Clientlist.aspx?start=21"))
        Assert.Equal(5, Rows(html))
        Assert.Contains("Records&nbsp;21&nbsp;to&nbsp;25&nbsp;of&nbsp;25", html)
    End Sub

    <Fact>
    Public Sub PageNumberAndStartPastTheEndLandOnAPage()
        Dim browser = Site.Browser()
        ' pageno=2 at 20 a page means start 21; start=99 lies past the 25 rows and is brought back
        ' to the last page.
        Assert.Contains("Records&nbsp;21&nbsp;to&nbsp;25", Site.Text(Site.Get(browser, "Clientlist.aspx?t=Client&pageno=2")))
        Assert.Contains("Records&nbsp;21&nbsp;to&nbsp;25", Site.Text(Site.Get(browser, "Clientlist.aspx?start=99")))
    End Sub

    <Fact>
    Public Sub RecordsPerPageIsKeptForTheTable()
        Dim browser = Site.Browser()
        Dim html = Site.Text(Site.Get(browser, "Clientlist.aspx?t=Client&pageno=1&RecPerPage=50"))
        Assert.Equal(25, Rows(html))
        Assert.Contains("<option value=""50"" selected=""selected"">", html)
        ' Without RecPerPage, the same browser still gets 25 rows, so the chosen page size is kept
        ' for the table between requests.
        Assert.Equal(25, Rows(Site.Text(Site.Get(browser, "Clientlist.aspx"))))
    End Sub

    <Fact>
    Public Sub ClickingAHeaderSortsUpThenDown()
        Dim browser = Site.Browser()
        ' All 25 rows on one page, so the order is checked over every row, not just the first 20.
        Dim html = Site.Text(Site.Get(browser, "Clientlist.aspx?RecPerPage=50"))
        html = Site.Text(Site.Get(browser, SortUrl(html, "ClientName")))
        Dim up = Names(html)
        Assert.Equal(25, up.Count)
        Assert.Equal(up.OrderBy(Function(n) n, StringComparer.Ordinal), up)
        Assert.Contains("sortup.gif", html)

        ' On the ascending page, the sort link points to the descending order.
        html = Site.Text(Site.Get(browser, SortUrl(html, "ClientName")))
        Dim down = Names(html)
        ' Reverse works in place, turning up into the expected descending list.
        up.Reverse()
        Assert.Equal(up, down)

        ' The sort stays for the next pages; a name that is not a column changes nothing
        Assert.Equal(down, Names(Site.Text(Site.Get(browser, "Clientlist.aspx?order=ClientName%20ASC;--"))))
    End Sub

    <Fact>
    Public Sub PrinterFriendlyViewShowsAllRowsWithoutPagerOrScripts()
        Dim html = Site.Text(Site.Get(Site.Browser(), "Clientlist.aspx?export=print"))
        Assert.Equal(25, Rows(html))
        Assert.DoesNotContain("ewpagerform", html)
        Assert.DoesNotContain("jquery", html)
        Assert.DoesNotContain("ew_Sort", html)
        Assert.DoesNotContain("export=print", html)
    End Sub

    <Fact>
    Public Sub WithoutListRightNoRowsAndWithoutLoginTheLoginPage()
        Dim html = Site.Text(Site.Get(Site.Browser("guest"), "Clientlist.aspx"))
        Assert.Equal(0, Rows(html))
        Assert.Contains("You do not have permission to access", html)
        Assert.DoesNotContain("Clientadd.aspx", html)
        ' Browser(Nothing) has no login and is sent to the login page.
        Assert.Equal("login.aspx", Site.Page(Site.Get(Site.Browser(Nothing), "Clientlist.aspx")))
    End Sub
End Class
