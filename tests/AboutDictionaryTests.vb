Imports System.Text.RegularExpressions

''' <summary>
''' Classes in the xUnit collection "Site" share its fixture and do not run in parallel with each
''' other; they all work on one data file, so each test here uses a row id of its own (11 to 14).
''' </summary>
<Collection("Site")>
Public Class AboutDictionaryTests

    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    Private Const Page As String = "Company_AboutDictionaryedit.aspx"

    ' A row of its own for each test: (id, AboutID 1, LanguageID 2, "Our story", "Old text")
    Private Sub AddRow(ByVal id As Integer)
        Site.Execute("INSERT INTO Company_AboutDictionary VALUES (" & id & ", 1, 2, 'Our story', 'Old text')")
    End Sub

    Private Function Save(ByVal browser As HttpClient, ByVal id As Integer, ByVal title As String) As HttpResponseMessage
        ' Posts LanguageID 1 and "New text" over the row's 2 and "Old text", so a stored save
        ' shows in every column read back; x_AboutID 1 is posted even where the page fixes AboutID
        ' to 2.
        Return Site.Post(browser, Page, "a_edit", "U", "x_AboutID", "1", "x_LanguageID", "1", "x_Title", title, "x_Description", "New text", "x_DictionaryID", id.ToString())
    End Function

    <Fact>
    Public Sub PageShowsTheTitleAndSelectsItsLanguage()
        AddRow(11)
        Dim html = Site.Text(Site.Get(Site.Browser(), Page & "?DictionaryID=11"))
        Assert.Contains("id=""x_Title"" size=""30"" maxlength=""500"" value=""Our story""", html)
        Assert.Matches("<option value=""2"" selected=""selected"">\s*Arabic", html)
        ' Singleline lets .*? run across lines, which limits the check to the options of the
        ' AboutID select rather than the whole page.
        Assert.Contains("Blue Sky Travel", Regex.Match(html, "<select id=""x_AboutID"".*?</select>", RegexOptions.Singleline).Value)
    End Sub

    <Fact>
    Public Sub SavingUpdatesTheRowAndReturns()
        AddRow(12)
        Dim r = Save(Site.Browser(), 12, "New title")
        ' Landing on the list page is how a successful save shows; a rejected one stays on the
        ' edit page, as in the next test.
        Assert.Equal("Company_AboutDictionarylist.aspx", Site.Page(r))
        Assert.Equal("New title|New text|1", CStr(Site.Scalar("SELECT Title || '|' || Description || '|' || LanguageID FROM Company_AboutDictionary WHERE DictionaryID = 12")))
    End Sub

    <Fact>
    Public Sub EmptyTitleShowsTheRequiredMessageAndChangesNothing()
        AddRow(13)
        Dim r = Save(Site.Browser(), 13, "")
        Assert.Equal(Page, Site.Page(r))
        Assert.Contains("Please enter required field - Title", Site.Text(r))
        Assert.Equal("Our story|Old text", CStr(Site.Scalar("SELECT Title || '|' || Description FROM Company_AboutDictionary WHERE DictionaryID = 13")))
    End Sub

    <Fact>
    Public Sub OpenedUnderAnAboutEntryAboutIDIsFixedToIt()
        AddRow(14)
        Dim browser = Site.Browser()
        Dim html = Site.Text(Site.Get(browser, Page & "?DictionaryID=14&showmaster=Company_About&AboutID=2"))
        Assert.Contains("About Desert Tours", html)
        Assert.Contains("<input type=""hidden"" id=""x_AboutID"" name=""x_AboutID"" value=""2"">", html)
        Assert.DoesNotContain("<select id=""x_AboutID""", html)
        ' Uses the same browser as the Get, so the post is made under the About entry opened
        ' there; the posted AboutID 1 must give way to 2.
        Save(browser, 14, "Fixed")
        Assert.Equal(2L, Site.Scalar("SELECT AboutID FROM Company_AboutDictionary WHERE DictionaryID = 14"))
    End Sub

    <Fact>
    Public Sub MissingRowOrNoEditRightGoesBackToTheList()
        ' No row 999 exists, and the "guest" browser lacks the edit right; both end on the list
        ' page instead of the form.
        Assert.Equal("Company_AboutDictionarylist.aspx", Site.Page(Site.Get(Site.Browser(), Page & "?DictionaryID=999")))
        Assert.Equal("Company_AboutDictionarylist.aspx", Site.Page(Site.Get(Site.Browser("guest"), Page & "?DictionaryID=1")))
    End Sub
End Class
