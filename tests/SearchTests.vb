''' <summary>
''' Seeds four records for each test, then checks the search form, the results page and its links,
''' the CSV, XML and print exports, the language switch, sign-out, the colours read from
''' personalization_master, and the alert shown on a database error. Each instance gets its own
''' application_class, and only two of its records match Filter, so rows left by other tests stay
''' out of the counts. The seeded values include an apostrophe and a URL with commas and an
''' ampersand, which exercise quoting in SQL, CSV, XML and query strings.
''' </summary>
<Collection("site")>
Public Class SearchTests
    Private ReadOnly site As Site
    ''' <summary>
    ''' Takes eight hex digits of a new GUID; xUnit builds an instance per test, so each test
    ''' filters on a class of its own.
    ''' </summary>
    Private ReadOnly applicationClass As String = "class" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly matching As New List(Of Long)

    Public Sub New(ByVal site As Site)
        Me.site = site
        ' The records whose numbers go into matching fit both filters; the other two each miss
        ' one, A2 on the contact name and A3 on the class.
        matching.Add(site.AddRecord("application_no", "A1", "application_class", applicationClass, "bp_contact_name", "O'Brien", "sla_rto", "4"))
        site.AddRecord("application_no", "A2", "application_class", applicationClass, "bp_contact_name", "Smith")
        site.AddRecord("application_no", "A3", "application_class", "other", "bp_contact_name", "O'Brien")
        ' Gives A4 a null pri_url and a sec_url with commas, query characters and an ampersand for
        ' the exports to carry.
        matching.Add(site.AddRecord("application_no", "A4", "application_class", applicationClass, "bp_contact_name", "O'Brien", "pri_url", Nothing, "sec_url", "http://example.org/a,b?c&d"))
    End Sub

    Private ReadOnly Property Filter() As String
        Get
            ' Starts with an ampersand so it can follow either a lang parameter or an empty
            ' documentation_no=.
            Return "&application_class=" & applicationClass & "&bp_contact_name=O'Brien"
        End Get
    End Property

    Private Shared Function RowNumbers(ByVal page As Page) As List(Of Long)
        ' Collects record numbers in page order from the view links, whose ampersands the page
        ' writes as &amp;.
        Return Regex.Matches(page.Body, "mode=view&amp;documentation_no=(\d+)").Cast(Of Match)().Select(Function(m) CLng(m.Groups(1).Value)).ToList()
    End Function

    <Fact>
    Public Sub SearchSendsEveryFilterToTheResultsOfItsLanguageAndAddOpensTheAddForm()
        Dim browser As Browser = site.SignIn()
        Dim form As Page = browser.Get("SearchAttributes_pri.aspx?lang=pri")
        Dim names As String() = {"documentation_no", "application_no", "application_class", "sla_coretime", "sla_responsetime", "sla_rto", "production_start_date", "bp_contact_name", "it_support_name", "sla_review_frequency", "sla_last_reviewed_date", "pri_lang_text", "sec_lang_text", "pri_url", "sec_url"}
        Dim fields As New List(Of String)
        For Each name As String In names
            fields.Add(If(name = "sla_review_frequency", "ddwnl", "txt") & name)
            ' Each text box gets a value that needs URL encoding: txtapplication_no, at index 1,
            ' gets v&=1, which must reach the query string as v%26%3d1. The drop-down gets
            ' Quarterly.
            fields.Add(If(name = "sla_review_frequency", "Quarterly", "v&=" & Array.IndexOf(names, name)))
        Next
        Dim search As Page = browser.Click(form, "btnSearch", fields.ToArray())
        Assert.Equal(HttpStatusCode.Found, search.Status)
        ' The redirect lists all fifteen filters in the order of names.
        Assert.EndsWith("SearchResults_pri.aspx?lang=pri&" & String.Join("&", names.Select(Function(n) n & "=" & If(n = "sla_review_frequency", "Quarterly", "v%26%3d" & Array.IndexOf(names, n)))), search.Location)

        ' A blank secondary search still sends its filters, empty, starting with
        ' documentation_no=&.
        Assert.Contains("SearchResults_sec.aspx?lang=sec&documentation_no=&", browser.Click(browser.Get("SearchAttributes_sec.aspx?lang=sec"), "btnSearch").Location)
        Assert.EndsWith("DataOperations_pri.aspx?lang=pri&mode=add", browser.Click(form, "btnAdd").Location)
        ' Without a lang parameter, the secondary search page still sends Add to the secondary add
        ' form.
        Assert.EndsWith("DataOperations_sec.aspx?lang=sec&mode=add", browser.Click(browser.Get("SearchAttributes_sec.aspx"), "btnAdd").Location)
    End Sub

    <Fact>
    Public Sub ResultsShowOnlyTheMatchingRowsWithTheirLinks()
        Dim results As Page = site.SignIn().Get("SearchResults_pri.aspx?lang=pri&documentation_no=" & Filter)
        ' Expects exactly the two matching records, in the order they were added.
        Assert.Equal(matching, RowNumbers(results))
        For Each mode As String In {"view", "update", "delete"}
            Assert.Contains("href=""DataOperations_pri.aspx?lang=pri&amp;mode=" & mode & "&amp;documentation_no=" & matching(0) & """", results.Body)
        Next
        Assert.Contains("href=""DataOperations_sec.aspx?lang=sec&amp;mode=update&amp;documentation_no=" & matching(1) & """", site.SignIn().Get("SearchResults_sec.aspx?lang=sec" & Filter).Body)
    End Sub

    <Fact>
    Public Sub CsvExportDownloadsTheResultRows()
        Dim browser As Browser = site.SignIn()
        Dim csv As Page = browser.Click(browser.Get("SearchResults_pri.aspx?lang=pri" & Filter), "btnCSV")
        Assert.Contains("Content-Disposition: attachment; filename=SearchResults.csv", csv.Headers)
        ' Splits on either line ending and drops blank lines.
        Dim lines As String() = csv.Body.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal("documentation_no,application_no,application_class,sla_coretime,sla_responsetime,sla_rto,production_start_date,bp_contact_name,it_support_name,sla_review_frequency,sla_last_reviewed_date,pri_lang_text,sec_lang_text,pri_url,sec_url", lines(0))
        ' Empty and null columns give empty fields; A4's sec_url contains commas, so it is wrapped
        ' in double quotes.
        Assert.Equal({matching(0) & ",A1," & applicationClass & ",,,4,,O'Brien,,,,,,,", matching(1) & ",A4," & applicationClass & ",,,,,O'Brien,,,,,,,""http://example.org/a,b?c&d"""}, lines.Skip(1))
    End Sub

    <Fact>
    Public Sub XmlExportDownloadsOneRecordARow()
        Dim browser As Browser = site.SignIn()
        Dim export As Page = browser.Click(browser.Get("SearchResults_pri.aspx?lang=pri" & Filter), "btnXML")
        Assert.Contains("Content-Disposition: attachment; filename=SearchResults.xml", export.Headers)
        Dim records = Xml.Linq.XDocument.Parse(export.Body).Root.Elements("Record").ToList()
        Assert.Equal(matching, records.Select(Function(r) CLng(r.Element("documentation_no").Value)))
        Assert.Equal("O'Brien", records(1).Element("bp_contact_name").Value)
        ' XDocument undoes the XML escaping, so the ampersand reads back as itself.
        Assert.Equal("http://example.org/a,b?c&d", records(1).Element("sec_url").Value)
    End Sub

    <Fact>
    Public Sub PrintOpensThePrintPageOfItsLanguageWithTheSameRows()
        Dim browser As Browser = site.SignIn()
        For Each language As String In {"pri", "sec"}
            Dim print As Page = browser.Click(browser.Get("SearchResults_" & language & ".aspx?lang=" & language & Filter), "btnPrint")
            ' Takes the address out of the window.open call; Regex.Unescape undoes any backslash
            ' escapes in it.
            Dim url As String = Regex.Unescape(Regex.Match(print.Body, "window\.open\('([^']*)'\)").Groups(1).Value)
            Assert.StartsWith("Print_" & language & ".aspx?documentation_no=&application_no=&application_class=" & applicationClass & "&", url)
            Dim preview As Page = browser.Get(url)
            ' The print page lists the same records in the same order, each number cell followed
            ' by an application_no that starts with A.
            Assert.Equal(matching.Select(Function(n) "<td>" & n & "</td><td>A"), Regex.Matches(preview.Body, "<td>\d+</td><td>A").Cast(Of Match)().Select(Function(m) m.Value))
        Next
    End Sub

    <Fact>
    Public Sub LanguageButtonsReachTheOtherCopyOfEachPage()
        Dim browser As Browser = site.SignIn()
        For Each page As String In {"SearchAttributes", "SearchResults", "Print", "DataOperations"}
            ' mode=add is sent to every page, and each language button must redirect to the other
            ' language's copy of the same page.
            Assert.Contains(page & "_sec.aspx", browser.Click(browser.Get(page & "_pri.aspx?lang=pri&mode=add"), "btnSec").Location)
            Assert.Contains(page & "_pri.aspx", browser.Click(browser.Get(page & "_sec.aspx?lang=sec&mode=add"), "btnPri").Location)
        Next
    End Sub

    <Fact>
    Public Sub SignOutGoesToTheLoginPageAndForgetsTheUser()
        For Each page As String In {"SearchAttributes_pri.aspx", "SearchResults_sec.aspx", "DataOperations_pri.aspx?mode=add"}
            Dim browser As Browser = site.SignIn()
            Assert.Contains("Welcome user", browser.Get(page).Body)
            Assert.EndsWith("login.aspx", browser.Click(browser.Get(page), "btnLogin").Location)
            ' The page still loads after sign-out, but its greeting no longer names anyone.
            Assert.Contains("<span id=""lblLoggedInAs"">Welcome </span>", browser.Get(page).Body)
        Next
    End Sub

    <Fact>
    Public Sub EveryPageTakesItsColoursFromTheDatabase()
        site.Sql("UPDATE personalization_master SET background = '#101010', font_color = '#202020', line_color = '#303030', header_footer_color = '#404040', header_footer_font_color = '#505050'")
        Try
            Dim browser As Browser = site.SignIn()
            For Each page As String In {"login.aspx", "SearchAttributes_sec.aspx", "SearchResults_pri.aspx", "Print_sec.aspx", "DataOperations_pri.aspx?mode=add"}
                Dim body As String = browser.Get(page).Body
                Assert.Contains("<body style=""background-color:#101010; color:#202020"">", body)
                Assert.Contains("<div style=""background-color:#404040; color:#505050; border-bottom:2px solid #303030"">", body)
            Next
        Finally
            ' Restores the colours LoginTests expects, even when an assertion above fails.
            site.Sql("UPDATE personalization_master SET background = '#FFFFFF', font_color = '#000033', line_color = '#336699', header_footer_color = '#336699', header_footer_font_color = '#FFFFFF'")
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseErrorsShowAnAlert()
        Dim browser As Browser = site.SignIn()
        ' Keeps a copy of the database file to put back, since SQL can't undo dropping the table.
        File.Copy(site.Database, site.Database & ".saved")
        Try
            site.Sql("DROP TABLE personalization_master")
            For Each page As String In {"login.aspx", "SearchAttributes_pri.aspx", "SearchResults_pri.aspx", "Print_pri.aspx", "DataOperations_pri.aspx?mode=view&documentation_no=" & matching(0)}
                Assert.Matches("<script language=JavaScript>alert\('SQLite error no such table\S+ personalization\S+master'\);</Script>", browser.Get(page).Body)
            Next
        Finally
            ' Replaces the damaged database with the saved copy.
            File.Delete(site.Database)
            File.Move(site.Database & ".saved", site.Database)
        End Try
    End Sub
End Class
