Imports System.IO
Imports System.Text.RegularExpressions
Imports DotNetNuke.Host
Imports galdeno.Modules.ContentPro.Components
Imports GaldeNo.Modules.psSiteSearch

''' <summary>
''' Crawls the host once, as the host's scheduler runs the indexer task: pages that hold the words (tabs, and the
''' published items of a ContentPro page whose view, a test control, is behind ContentPro's licence gate), a link to
''' a missing page, a text file in the chosen DNN folder, and a broken site record ahead of the host's own.
''' </summary>
Public Class IndexerRun
    ''' <summary>
    ''' SiteId is the SitePKID of the site record with ItemId 2, read back after it is added;
    ''' NewsTab is the TabID of the "News" page, used to build the URLs that the tests expect in the
    ''' notes and the results.
    ''' </summary>
    Public ReadOnly SiteId, NewsTab As Integer
    ''' <summary>
    ''' Notes is the response of RunSchedule.aspx for the indexer's schedule; the tests look in it
    ''' for "Succeeded" and for lines of the form "Adding &lt;url&gt;&lt;br /&gt;".
    ''' </summary>
    Public ReadOnly Notes As String
    ''' <summary>
    ''' The results module is looked up once per fixture, and Search writes its settings against
    ''' m.TabModuleId.
    ''' </summary>
    Public ReadOnly m As (TabId As Integer, ModuleId As Integer, TabModuleId As Integer) = Site.ResultsModule()
    ''' <summary>
    ''' Shared, so that the tests can reach log.txt, the duplicate rules file and the copied indexes
    ''' under the module's folder.
    ''' </summary>
    Public Shared ReadOnly ModuleDir As String = Path.Combine(Site.SiteDir, "DesktopModules", "psSiteSearch")
    Public ReadOnly Articles As New GaldeNoModules.Tests.ContentProViewSite()

    ''' <summary>
    ''' Pages, items and files are all created before the site record and the scheduler run, because
    ''' the crawl can only index what exists when it runs; the test control is registered afterwards
    ''' because only Search needs it.
    ''' </summary>
    Public Sub New()
        ' Tab reuses a page that already has the name, so repeated runs against one host keep the
        ' same TabIDs.
        NewsTab = Tab("News", "Walrus gazette", "")
        Tab("Events", "Pelican almanac", "")
        ' The page's Url points at a missing address; LinkToAMissingPageIsRecordedAsABadLink
        ' expects it to be recorded with status 404.
        Tab("Old page", "Old page", "/OldPage.aspx")
        File.WriteAllText(Path.Combine(Site.SiteDir, "Portals/0/garden.html"), "<html><body><h1>Garden Index</h1><p>Welcome to the garden</p></body></html>")
        Tab("Garden", "Garden", "/Portals/0/garden.html")
        ' The list links every item (links with tabid= are one page to the crawler); item Alpha's body gets a word
        ' of its own (not held by pages of earlier runs); item Bravo opens instead of redirecting.
        Articles.Show(Sub(v) v.NumArticles = 20, "")
        ' The word is made unique per run by appending FieldSetID: with FieldSetID 42 the body
        ' reads "Quokka42 chronicle", and the ContentPro test searches for "quokka42".
        Articles.Alpha.ContentXML = Articles.Alpha.ContentXML.Replace("Alpha body", "Quokka" & Articles.Set.FieldSetID & " chronicle")
        Articles.Bravo.RedirectURL = ""
        ' Both changed items are written back, so that the crawl sees Alpha's new body and Bravo
        ' without a redirect.
        Dim content As New ContentController()
        content.UpdateArticles(Articles.Alpha)
        content.UpdateArticles(Articles.Bravo)
        Directory.CreateDirectory(Path.Combine(Site.SiteDir, "Portals/0/Images"))
        File.WriteAllText(Path.Combine(Site.SiteDir, "Portals/0/Images/okapi-notes.txt"), "Field notes on the okapi.")
        ' CInt of the scalar throws if portal 0 has no "Images/" folder row, so the fixture fails
        ' early rather than indexing nothing.
        Dim images As Integer = CInt(HostDb.Scalar("SELECT FolderID FROM Folders WHERE PortalID = 0 AND FolderPath = 'Images/'"))
        ' The Files row is inserted only when absent, so reruns don't register the text file
        ' twice.
        If HostDb.Scalar("SELECT FileID FROM Files WHERE FolderID = @0 AND FileName = 'okapi-notes.txt'", images) Is Nothing Then
            HostDb.Execute("INSERT INTO Files (PortalID, FolderID, FileName, Extension, ContentType) VALUES (0, @0, 'okapi-notes.txt', 'txt', 'text/plain')", images)
        End If

        Dim ctl As New psSiteSearchController()
        ' Spidering is switched off on every record first, so that only the two records set up
        ' below are enabled for the run.
        HostDb.Execute("UPDATE psSiteSearch SET EnableSpidering = 0")
        ' Rows from earlier runs are removed, so GetpsSiteSearch(m.ModuleId, 2) finds exactly the
        ' record added here.
        HostDb.Execute("DELETE FROM psSiteSearch WHERE ModuleID = @0 AND ItemID IN (2, 3)", m.ModuleId)
        ' ItemId 3 has an empty URL and spidering on, and it is inserted before record 2 so that
        ' the broken record comes first.
        HostDb.Execute("INSERT INTO psSiteSearch (ModuleID, ItemID, URL, EnableSpidering) VALUES (@0, 3, '', 1)", m.ModuleId)
        ctl.AddpsSiteSearch(New psSiteSearchInfo With {.ModuleId = m.ModuleId, .ItemId = 2, .URL = Site.Root & "/Default.aspx", .EnableSpidering = 1,
                            .Debug = 1, .DNNUser = "admin", .DefaultDoc = "Default.aspx", .DirIndexPortalAlias = New Uri(Site.Root).Authority})
        ' The generated key is needed for the index folder, the bad links query and the results
        ' module's SiteURLID setting.
        SiteId = ctl.GetpsSiteSearch(m.ModuleId, 2).SitePKID
        ' Attaching the Images/ folder to the site is what brings okapi-notes.txt into the index.
        ctl.AddpsSiteSearchIndexFolder(New IndexFoldersInfo With {.IndexFolderSiteFKID = SiteId, .IndexFolderID = images, .IndexFolderPath = "Images/", .IndexFolderPortalId = 0})

        ' The schedule row is found by the indexer's type name; schedule.ToString throws if no
        ' such row exists.
        Dim schedule As Object = HostDb.Scalar("SELECT ScheduleID FROM Schedule WHERE TypeFullName = 'GaldeNo.Modules.psSiteSearch.psSiteIndex, GaldeNo.Modules.psSiteSearch'")
        Notes = New Site().SignIn("admin", "admin123").Get("/RunSchedule.aspx?id=" & schedule.ToString)

        ' A test-only control of the module runs the results view's own ShowResults behind its licence gate.
        File.WriteAllText(Path.Combine(Site.SiteDir, "Portals/0/SearchResultsTest.ascx"),
            "<%@ Control Language=""C#"" Inherits=""DotNetNuke.Entities.Modules.PortalModuleBase"" %>" & vbLf &
            "<script runat=""server"">protected void Page_Load(object sender, EventArgs e) { var view = (GaldeNo.Modules.psSiteSearch.ViewpsSiteSearch)" &
            "LoadControl(""~/DesktopModules/psSiteSearch/ViewpsSiteSearch.ascx""); view.ModuleConfiguration = ModuleConfiguration; Controls.Add(view); view.ShowResults(); }</script>" & vbLf)
        ' The control key is registered only once, on the results module's ModuleDefID, so that
        ' Search's ctl=SearchTest loads the test control.
        If CInt(HostDb.Scalar("SELECT COUNT(*) FROM ModuleControls WHERE ControlKey = 'SearchTest'")) = 0 Then
            HostDb.Execute("INSERT INTO ModuleControls (ModuleDefID, ControlKey, ControlSrc) SELECT ModuleDefID, 'SearchTest', 'Portals/0/SearchResultsTest.ascx' FROM Modules WHERE ModuleID = @0", m.ModuleId)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a portal-0 tab with TabOrder 9 and a TabPath of "//" plus the name without spaces
    ''' ("Old page" gives "//OldPage"); the value returned by Execute is taken as the new TabID.
    ''' </summary>
    Private Shared Function Tab(ByVal name As String, ByVal title As String, ByVal url As String) As Integer
        Dim id As Object = HostDb.Scalar("SELECT TabID FROM Tabs WHERE TabName = @0", name)
        If id IsNot Nothing Then Return CInt(id)
        Return CInt(HostDb.Execute("INSERT INTO Tabs (PortalID, TabName, Title, TabPath, TabOrder, Url) VALUES (0, @0, @1, @2, 9, @3)", name, title, "//" & name.Replace(" ", ""), url))
    End Function

    ''' <summary>The results of the search through the test-only control, with the given settings of the results module.</summary>
    Public Function Search(ByVal words As String, Optional ByVal perPage As String = "10", Optional ByVal record As String = "False") As String
        ' All four settings are written on every call because some tests change settings in
        ' between; SiteURLID points the view at this run's site record.
        Site.SetSetting(m.TabModuleId, "SiteURLID", SiteId.ToString)
        Site.SetSetting(m.TabModuleId, "ResultsPerPage", perPage)
        Site.SetSetting(m.TabModuleId, "RecordQueries", record)
        Site.SetSetting(m.TabModuleId, "QueryOperator", "OR")
        ' The request is anonymous, and the words are escaped for the query string, so "walrus
        ' gazette" is sent as "walrus%20gazette".
        Return New Site().Get("/Default.aspx?tabid=" & m.TabId & "&mid=" & m.ModuleId & "&ctl=SearchTest&search=" & Uri.EscapeDataString(words))
    End Function
End Class

Public Class IndexerTests
    Implements IClassFixture(Of IndexerRun)

    Private ReadOnly run As IndexerRun

    ''' <summary>
    ''' xUnit hands every test the same IndexerRun, so the crawl runs once for the whole class.
    ''' </summary>
    Public Sub New(ByVal run As IndexerRun)
        Me.run = run
    End Sub

    <Fact>
    Public Sub SchedulerRunFillsTheIndexWithTheHostPagesWhereTheResultsViewReadsIt()
        Assert.StartsWith("Succeeded", run.Notes)
        Assert.Contains("Adding " & Site.Root & "/Default.aspx?tabid=" & run.NewsTab & "<br />", run.Notes)
        ' The record sets DNNUser to "admin", so the notes must not mention the impersonation
        ' user.
        Assert.DoesNotContain("DNN impersonation user", run.Notes)
        Assert.Contains("Total pages indexed", File.ReadAllText(Path.Combine(IndexerRun.ModuleDir, "log.txt")))
        Dim rules As New Xml.XmlDocument()
        rules.Load(Path.Combine(IndexerRun.ModuleDir, "psSpiderRegExDups.xml"))
        ' The rule matches the tab id in both the "tabid=" and the "tabid/" forms of an address.
        Assert.Contains("tabid=(?<id>\d*[^&])|tabid/(?<id>\d*[^/])", New DuplicateRules().GetXmlDocValues(rules).Cast(Of String)())
        ' The index is expected in a folder under "indexes", named by SiteFolder of the root URL
        ' plus ".search".
        Dim copied As String = Path.Combine(IndexerRun.ModuleDir, "indexes", ViewpsSiteSearch.SiteFolder(Site.Root & "/Default.aspx") & ".search")
        Assert.NotEmpty(Directory.GetFiles(copied))
    End Sub

    <Fact>
    Public Sub LinkToAMissingPageIsRecordedAsABadLink()
        ' Single fails if there is no bad link for OldPage.aspx or if there is more than one.
        Dim bad = New psSiteSearchController().GetpsSiteSearchBadLinks(run.SiteId).Single(Function(b) b.LinkURL = Site.Root & "/OldPage.aspx")
        Assert.Equal("404", bad.StatusCode)
        Assert.StartsWith(Site.Root & "/Default.aspx", bad.ParentURL)
    End Sub

    <Fact>
    Public Sub SearchListsThePageHoldingTheWordFirstOnlyBehindTheLicenceGate()
        Dim html As String = run.Search("walrus")
        ' This is a regex, hence the escaped "?"; the News page must be the first item of the
        ' list.
        Assert.Matches("<ol class=""psSearchResults""><li><a href=""" & Site.Root & "/Default.aspx\?tabid=" & run.NewsTab & """>Walrus gazette</a>", html)
        Assert.Contains(Site.Root & "/Portals/0/Images/okapi-notes.txt"">okapi-notes.txt</a>", run.Search("okapi"))
        ' Without ctl=SearchTest the view is reached through the results page itself, where the
        ' licence gate shows its message and no results.
        Dim page As String = New Site().Get("/Default.aspx?tabid=" & run.m.TabId & "&search=walrus")
        Assert.Contains("not been licensed", page)
        Assert.DoesNotContain("Walrus gazette</a>", page)
    End Sub

    <Fact>
    Public Sub CrawlReachesTheContentProItemsAndAWordOfOneListsItsPageFirst()
        ' ContentPro item URLs are relative to "<root>/<TabName>/".
        Dim page As String = Site.Root & "/" & run.Articles.TabName & "/"
        ' Bravo appears among the added pages because its RedirectURL was cleared.
        Assert.Contains("Adding " & page & run.Articles.Bravo.Url & "<br />", run.Notes)
        Assert.Contains("<ol class=""psSearchResults""><li><a href=""" & page & run.Articles.Alpha.Url & """>", run.Search("quokka" & run.Articles.Set.FieldSetID))
    End Sub

    <Fact>
    Public Sub EveryWordOfAPageIsFoundAndItsSnippetReadsAsThePage()
        ' One word comes from the h1 and one from the p; both must find the page, with a snippet
        ' that joins the text of both tags without markup.
        For Each word As String In {"index", "welcome"}
            Assert.Contains("/Portals/0/garden.html"">garden.html</a><div class=""psSearchText"">Garden Index Welcome to the garden</div>", run.Search(word))
        Next
    End Sub

    <Fact>
    Public Sub SearchForAWordNoPageHoldsListsNothing()
        Assert.Contains("<div class=""psSiteSearch""><p class=""psSearchNone"">", run.Search("aardvark"))
    End Sub

    <Fact>
    Public Sub FacetedSearchCountsTheHitsOfEachSite()
        ' The setting is switched back before the asserts, so a failing assert does not leave
        ' faceting on for other tests.
        Site.SetSetting(run.m.TabModuleId, "EnableFacetedSearch", "True")
        Dim html As String = run.Search("walrus")
        Site.SetSetting(run.m.TabModuleId, "EnableFacetedSearch", "False")
        ' Only the host site's record holds the word, with a count of 1.
        Assert.Contains("<ul class=""psSearchFacets""><li>" & Site.Root & "/Default.aspx (1)</li></ul>", html)
    End Sub

    <Fact>
    Public Sub ResultsArePagedAndTheQueryRecorded()
        ' Two results per page, with queries recorded.
        Dim html As String = run.Search("login", "2", "True")
        Assert.Equal(2, Regex.Matches(html, "<li><a ").Count)
        Assert.Contains("search=login&amp;page=2"">2</a>", html)
        Dim logged = New psSiteSearchController().GetpsSiteUserQueriesBySiteID(run.SiteId, "QueryCount", 10)
        ' ">= 1" because recorded counts add up across runs against the same host.
        Assert.Contains(logged, Function(q) q.QueryText = "login" AndAlso q.QueryCount >= 1)
    End Sub

    <Fact>
    Public Sub ListWithANullablePropertyTurnsIntoATableAndQuotedCsv()
        Dim util As New UtilityFunctions()
        Dim table = util.ConvertTo(New List(Of KeyValuePair(Of String, Integer?)) From {
            New KeyValuePair(Of String, Integer?)("walrus, gazette", 2), New KeyValuePair(Of String, Integer?)("say ""hi""", Nothing)})
        Dim n As String = Environment.NewLine
        ' A field holding a comma or a quote is quoted and its quotes are doubled (say "hi"
        ' becomes "say ""hi"""); the Nothing value gives an empty field, and every row, the last
        ' included, ends with NewLine.
        Assert.Equal("Key,Value" & n & """walrus, gazette"",2" & n & """say """"hi""""""," & n, util.CreateCSVFileInMemory(table))
    End Sub

    <Fact>
    Public Sub PlatformVersionReadsAlikeWhereTheDecimalSeparatorIsAComma()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The current culture is kept and restored in Finally, so other tests still run under the
        ' thread's own culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' The cached version is removed, so GetDNNVersion parses it afresh under de-DE.
        DotNetNuke.Common.Utilities.DataCache.RemoveCache("psSiteSearchDNNVersion")
        Try
            Assert.Equal(9.4, UtilityFunctions.GetDNNVersion())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub RewriterGivesThePageAddressOfAFriendlyUrlWithItsQuery()
        ' A page of the site runs the rewriter on the given address; the site's SiteUrls.config holds one rule.
        File.WriteAllText(Path.Combine(Site.SiteDir, "Portals/0/RewriteTest.aspx"),
            "<%@ Page Language=""C#"" %><%= new GaldeNo.Modules.psSiteSearch.UrlRewriter().RewriteUrl(new Uri(Request[""u""]), """") %>")
        Dim config As String = Path.Combine(Site.SiteDir, "SiteUrls.config")
        File.WriteAllText(config, "<RewriterConfig><Rules><RewriterRule><LookFor>~/Walrus/(\d+)</LookFor><SendTo>~/Default.aspx?TabId=$1</SendTo></RewriterRule></Rules></RewriterConfig>")
        ' If evaluates the insert only when no Host Settings tab exists; that tab has PortalID -1.
        Dim hostPage As Object = If(HostDb.Scalar("SELECT TabID FROM Tabs WHERE TabPath = '//Host//HostSettings'"),
            HostDb.Execute("INSERT INTO Tabs (PortalID, TabName, Title, TabPath, TabOrder) VALUES (-1, 'Host Settings', 'Host Settings', '//Host//HostSettings', 1)"))
        ' Each call loads RewriteTest.aspx with the address escaped into "u" and returns the page
        ' body, which is the rewritten URL.
        Dim rewrite = Function(url As String) New Site().Get("/Portals/0/RewriteTest.aspx?u=" & Uri.EscapeDataString(url))
        Try
            ' "/Walrus/5" matches the rule and becomes "Default.aspx?TabId=5", and the original
            ' query is appended with "&".
            Assert.Equal("https://127.0.0.1/Default.aspx?TabId=5&page=2&sort=up", rewrite("https://127.0.0.1/Walrus/5?page=2&sort=up"))
            ' Without a matching rule, the path "/Host/HostSettings.aspx" resolves to the TabID of
            ' the tab with TabPath "//Host//HostSettings".
            Assert.Equal(Site.Root & "/Default.aspx?TabID=" & hostPage.ToString & "&page=2", rewrite(Site.Root & "/Host/HostSettings.aspx?page=2"))
        Finally
            ' The config is deleted even when an assert fails, so its rule does not affect other
            ' tests.
            File.Delete(config)
        End Try
    End Sub
End Class
