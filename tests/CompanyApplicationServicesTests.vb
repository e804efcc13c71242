Imports System.Text.RegularExpressions

<Collection("Site")>
Public Class CompanyApplicationServicesTests

    Private ReadOnly Site As Site

    Private Const Edit As String = "CompanyApplicationServicesedit.aspx"

    ''' <summary>
    ''' Opens service 1 with its archive rows as a detail grid, which the archive tests load before
    ''' they post.
    ''' </summary>
    Private Const WithArchive As String = Edit & "?ComAppServ_ID=1&showdetail=CompanyApplicationServices_Archive"

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    ' The service's form fields, with the given ones replaced or added
    Private Shared Function Form(ByVal id As String, ParamArray ByVal changes As String()) As String()
        ' Alternating names and values: each name sits at an even index, with its value right
        ' after it.
        Dim f As New List(Of String) From {"a_edit", "U", "x_ComAppServ_ID", id, "x_CompanyID", "1", "x_ApplicationID", "1",
            "x_ApplicationServiceID", "2", "x_FromDate", "01/02/2024", "x_ToDate", "31/12/2024", "x_Price", "1600", "x_CurrencyID", "1",
            "x_PayDate", "05/02/2024", "x_zEmail", "a@example.com", "x_Notes", "n"}
        ' Changes come as name/value pairs, and a trailing odd item is ignored. IndexOf finds the
        ' first equal item, and only an even position is a name: "x_Price","99.5" finds index 14
        ' and sets index 15, while a name not in the list (x_IsActive, key_count, x1_...) is
        ' appended.
        For i As Integer = 0 To changes.Length - 2 Step 2
            Dim at As Integer = f.IndexOf(changes(i))
            If at >= 0 AndAlso at Mod 2 = 0 Then f(at + 1) = changes(i + 1) Else f.AddRange({changes(i), changes(i + 1)})
        Next
        Return f.ToArray()
    End Function

    ' Text of the selected option of a select
    Private Shared Function Selected(ByVal html As String, ByVal name As String) As String
        ' With Singleline, the lazy .*? stops at the first selected option after the select's
        ' opening tag and captures its text without surrounding whitespace; no match gives an
        ' empty string.
        Return Regex.Match(html, "<select id=""" & name & """.*?selected=""selected"">\s*(.*?)\s*</option>", RegexOptions.Singleline).Groups(1).Value
    End Function

    ' A value from the data file as text
    Private Function Value(ByVal sql As String) As String
        ' Convert.ToString turns a null or DBNull result into an empty string.
        Return Convert.ToString(Site.Scalar(sql))
    End Function

    ' Service 1 and its archive rows as one text
    Private Function Snapshot() As String
        ' Gives service 1's company, price, start date and edit date, followed by every archive
        ' row's start date, price and paid flag; equal values before and after a rejected post
        ' show that neither table changed.
        Return Value("SELECT (SELECT CompanyID || '|' || Price || '|' || FromDate || '|' || ifnull(Date_Edit, '') FROM CompanyApplicationServices WHERE ComAppServ_ID = 1) || (SELECT group_concat(FromDate || '|' || Price || '|' || IsPaid, ';') FROM CompanyApplicationServices_Archive)")
    End Function

    <Fact>
    Public Sub SeededServiceShowsWithLookupTexts()
        Dim html = Site.Text(Site.Get(Site.Browser(), Edit & "?ComAppServ_ID=2"))
        Assert.Equal("Desert Tours", Selected(html, "x_CompanyID"))
        Assert.Equal("Hotels", Selected(html, "x_ApplicationID"))
        Assert.Equal("Hotel Search", Selected(html, "x_ApplicationServiceID"))
        Assert.Equal("EUR", Selected(html, "x_CurrencyID"))
        Assert.Contains("value=""01/03/2024""", html)
        Assert.DoesNotContain("<%", html)
    End Sub

    <Fact>
    Public Sub SaveStoresTheChangeWithTheEditStamp()
        ' Clears the edit stamp and sets both flags to 1, so the values checked afterwards can
        ' only come from this save.
        Site.Execute("UPDATE CompanyApplicationServices SET UserID_Edit = NULL, Date_Edit = NULL, IsActive = 1, IsPaid = 1 WHERE ComAppServ_ID = 1")
        Dim r = Site.Post(Site.Browser(), Edit, Form("1", "x_ApplicationID", "2", "x_ApplicationServiceID", "4", "x_Price", "99.5", "x_FromDate", "02/03/2024", "x_IsActive", "0", "x_IsPaid", "0"))
        Assert.Equal("CompanyApplicationServiceslist.aspx", Site.Page(r))
        ' 02/03/2024 is read day first and stored as 2 March 2024; both flags go from the 1s set
        ' above to the posted 0.
        Assert.Equal("4|99.5|2024-03-02 00:00:00|1|0|0", Value("SELECT ApplicationServiceID || '|' || Price || '|' || FromDate || '|' || UserID_Edit || '|' || IsActive || '|' || IsPaid FROM CompanyApplicationServices WHERE ComAppServ_ID = 1"))
        Dim stamp As DateTime = DateTime.Parse(Value("SELECT Date_Edit FROM CompanyApplicationServices WHERE ComAppServ_ID = 1"))
        Assert.InRange(stamp, DateTime.Now.AddMinutes(-10), DateTime.Now.AddMinutes(1))
    End Sub

    <Fact>
    Public Sub EmptyRequiredFieldAndBadDateShowBothAndChangeNothing()
        Dim before = Value("SELECT CompanyID || FromDate || Price FROM CompanyApplicationServices WHERE ComAppServ_ID = 2")
        ' Company is emptied and 31/02/2024 is no real date; the price 77 must not reach the row
        ' either.
        Dim html = Site.Text(Site.Post(Site.Browser(), Edit, Form("2", "x_CompanyID", "", "x_FromDate", "31/02/2024", "x_Price", "77")))
        ' Both messages appear, joined by <br>, so every failing field is reported rather than
        ' only the first.
        Assert.Contains("Please enter required field - Company<br>Incorrect date, format = dd/mm/yyyy - From Date", html)
        Assert.Contains("name=""x_FromDate"" id=""x_FromDate"" value=""31/02/2024""", html)
        Assert.Equal(before, Value("SELECT CompanyID || FromDate || Price FROM CompanyApplicationServices WHERE ComAppServ_ID = 2"))
    End Sub

    <Fact>
    Public Sub LookupAnswersOnlyTheServicesOfTheGivenApplication()
        Dim browser = Site.Browser()
        Dim html = Site.Text(Site.Get(browser, Edit & "?ComAppServ_ID=2"))
        ' The page carries its lookup queries in hidden s_x_ inputs; ewlookup.aspx answers the one
        ' named by s, filtered by f.
        Dim services = Regex.Match(html, "name=""s_x_ApplicationServiceID"" id=""s_x_ApplicationServiceID"" value=""([^""]*)""").Groups(1).Value
        Dim applications = Regex.Match(html, "name=""s_x_ApplicationID"" id=""s_x_ApplicationID"" value=""([^""]*)""").Groups(1).Value
        ' f=3 is application 3 (Visas in the list below), giving only its two services; an empty
        ' filter gives no services, while the application lookup without a filter lists all three.
        Assert.Equal("[[""5"",""Tourist Visa""],[""6"",""Business Visa""]]", Site.Text(Site.Get(browser, "ewlookup.aspx?s=" & services & "&f=3")))
        Assert.Equal("[]", Site.Text(Site.Get(browser, "ewlookup.aspx?s=" & services & "&f=")))
        Assert.Equal("[[""1"",""Booking""],[""2"",""Hotels""],[""3"",""Visas""]]", Site.Text(Site.Get(browser, "ewlookup.aspx?s=" & applications & "&f=")))
    End Sub

    <Fact>
    Public Sub UserWithoutEditRightIsSentToTheList()
        Dim r = Site.Get(Site.Browser("guest"), Edit & "?ComAppServ_ID=1")
        Assert.Equal("CompanyApplicationServiceslist.aspx", Site.Page(r))
        Assert.DoesNotContain("x_ComAppServ_ID", Site.Text(r))
    End Sub

    <Fact>
    Public Sub SaveWithArchiveUpdatesServiceAndTwoArchiveRows()
        Dim browser = Site.Browser()
        ' key_count 2 on the form means service 1 has two archive rows.
        Assert.Contains("name=""key_count"" id=""key_count"" value=""2""", Site.Text(Site.Get(browser, WithArchive)))
        ' Archive rows are posted under x1_ and x2_ prefixes along with key_count 2; the empty
        ' x2_PayDate is expected back as an empty value after ifnull.
        Dim r = Site.Post(browser, Edit, Form("1", "x_Price", "1750", "key_count", "2",
            "x1_ArchiveID", "1", "x1_FromDate", "01/01/2022", "x1_ToDate", "31/12/2022", "x1_Price", "1250", "x1_IsPaid", "1", "x1_PayDate", "10/01/2022",
            "x2_ArchiveID", "2", "x2_FromDate", "02/01/2023", "x2_ToDate", "31/12/2023", "x2_Price", "1350.75", "x2_IsPaid", "0", "x2_PayDate", ""))
        Assert.Equal("CompanyApplicationServices_Archivelist.aspx", Site.Page(r))
        Assert.Equal("1750", Value("SELECT Price || '' FROM CompanyApplicationServices WHERE ComAppServ_ID = 1"))
        Assert.Equal("1250|1", Value("SELECT Price || '|' || IsPaid FROM CompanyApplicationServices_Archive WHERE ArchiveID = 1"))
        ' 02/01/2023 is read day first, giving 2 January 2023.
        Assert.Equal("2023-01-02 00:00:00|0|", Value("SELECT FromDate || '|' || IsPaid || '|' || ifnull(PayDate, '') FROM CompanyApplicationServices_Archive WHERE ArchiveID = 2"))
    End Sub

    <Fact>
    Public Sub BadArchiveDateShowsItsMessageAndChangesNothing()
        Dim browser = Site.Browser()
        ' The Get opens the archive detail grid for this browser before the post.
        Site.Get(browser, WithArchive)
        Dim before = Snapshot()
        ' Only row 2's day 45 is invalid; the service price and row 1 would otherwise change, and
        ' Snapshot shows that they did not.
        Dim html = Site.Text(Site.Post(browser, Edit, Form("1", "x_Price", "1", "key_count", "2",
            "x1_ArchiveID", "1", "x1_FromDate", "01/01/2022", "x1_ToDate", "31/12/2022", "x1_Price", "2", "x1_PayDate", "",
            "x2_ArchiveID", "2", "x2_FromDate", "45/01/2023", "x2_ToDate", "31/12/2023", "x2_Price", "3", "x2_PayDate", "")))
        Assert.Contains("<p class=""ewErrorMessage"">Incorrect date, format = dd/mm/yyyy - From Date</p>", html)
        Assert.Contains("name=""x2_FromDate"" id=""x2_FromDate"" value=""45/01/2023""", html)
        Assert.Equal(before, Snapshot())
    End Sub

    <Fact>
    Public Sub ArchiveRowOfAnotherServiceRollsTheServiceBack()
        Dim browser = Site.Browser()
        Site.Get(browser, WithArchive)
        Dim before = Snapshot()
        ' Archive id 3 is not one of service 1's rows; the save ends with "No records found", and
        ' Snapshot shows that the service's new company 3 and price 5 and row 1's price were not
        ' kept.
        Dim html = Site.Text(Site.Post(browser, Edit, Form("1", "x_CompanyID", "3", "x_Price", "5", "key_count", "2",
            "x1_ArchiveID", "1", "x1_FromDate", "01/01/2022", "x1_ToDate", "31/12/2022", "x1_Price", "6", "x1_PayDate", "",
            "x2_ArchiveID", "3", "x2_FromDate", "01/01/2023", "x2_ToDate", "31/12/2023", "x2_Price", "7", "x2_PayDate", "")))
        Assert.Contains("No records found", html)
        Assert.Equal(before, Snapshot())
    End Sub
End Class
