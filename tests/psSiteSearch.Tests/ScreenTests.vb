Imports System.Text.RegularExpressions
Imports DotNetNuke.Host
Imports GaldeNo.Modules.psSiteSearch

''' <summary>The search box in the host page's header, and the module's edit and settings screens, tried through the host.</summary>
Public Class ScreenTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the module is looked up again every time.
    ''' </summary>
    Private ReadOnly m As (TabId As Integer, ModuleId As Integer, TabModuleId As Integer) = Site.ResultsModule()

    <Fact>
    Public Sub SearchBoxLandsOnTheResultsPageWithTheWordsAndShowsThemAgain()
        Dim browser As New Site()
        ' The header's search form is loaded before posting to it.
        browser.Get("/Default.aspx")
        ' The .x and .y fields mark the image button cmdSearch as the one clicked.
        browser.Post(New Dictionary(Of String, String) From {{"SEARCH$txtSearchSkin", "walrus gazette"}, {"SEARCH$cmdSearch.x", "4"}, {"SEARCH$cmdSearch.y", "4"}})
        ' The words arrive on the results tab, with the space encoded as "+".
        Assert.EndsWith("/Default.aspx?tabid=" & m.TabId & "&search=walrus+gazette", browser.Url)
        Assert.Matches("<input type=""text"" value=""walrus gazette"" name=""SEARCH\$txtSearchSkin""", browser.Html)
    End Sub

    <Fact>
    Public Sub AdministratorAddsEditsAndDeletesTheSiteRecord()
        Site.SetSetting(m.TabModuleId, "ModuleView", "1")
        Dim ctl As New psSiteSearchController()
        ' Record ItemId 1 is removed so that the Edit screen starts with no record, which is why
        ' no delete button is expected.
        ctl.DeletepsSiteSearch(m.ModuleId, 1)
        Dim admin As Site = New Site().SignIn("admin", "admin123")
        Dim p As String = "ctr" & m.ModuleId & "_EditpsSiteSearch$"
        admin.Get("/Default.aspx?tabid=" & m.TabId & "&mid=" & m.ModuleId & "&ctl=Edit")
        Assert.DoesNotContain(p & "cmdDelete", admin.Html)

        ' ThreadAbortException entries in EventLog are counted before and after the save.
        Dim aborts As String = "SELECT COUNT(*) FROM EventLog WHERE LogProperties LIKE '%ThreadAbortException%'"
        Dim abortsBefore As Object = HostDb.Scalar(aborts)
        admin.Post(New Dictionary(Of String, String) From {{p & "tbxURL", "http://127.0.0.1:9/a/"}, {p & "cbxEnableSpidering", "on"}}, p & "cmdUpdate")
        ' The save ends in a redirect, which is no error to log.
        Assert.Equal(abortsBefore, HostDb.Scalar(aborts))
        Dim added As psSiteSearchInfo = ctl.GetpsSiteSearch(m.ModuleId, 1)
        Assert.Equal(1, added.EnableSpidering)
        Assert.Contains("value=""http://127.0.0.1:9/a/""", admin.Html)
        ' A save that leaves the box as loaded keeps spidering on.
        admin.Post(New Dictionary(Of String, String) From {{p & "tbxURL", "http://127.0.0.1:9/a/"}}, p & "cmdUpdate")
        Assert.Equal(1, ctl.GetpsSiteSearch(m.ModuleId, 1).EnableSpidering)

        ' A Nothing value clears the checkbox explicitly, which must store 0.
        admin.Post(New Dictionary(Of String, String) From {{p & "tbxURL", "http://127.0.0.1:9/b/"}, {p & "cbxEnableSpidering", Nothing}}, p & "cmdUpdate")
        Dim edited As psSiteSearchInfo = ctl.GetpsSiteSearch(m.ModuleId, 1)
        ' An unchanged SitePKID shows that the edit updated the record in place.
        Assert.Equal(added.SitePKID, edited.SitePKID)
        Assert.Equal("http://127.0.0.1:9/b/", edited.URL)
        Assert.Equal(0, edited.EnableSpidering)

        admin.Post(New Dictionary(Of String, String)(), p & "cmdDelete")
        Assert.Null(ctl.GetpsSiteSearch(m.ModuleId, 1))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndReloadedAndTheLicenceIsRefused()
        Dim admin As Site = New Site().SignIn("admin", "admin123")
        Dim page As String = "/Default.aspx?tabid=" & m.TabId & "&mid=" & m.ModuleId & "&ctl=Settings"
        Dim p As String = "ctr" & m.ModuleId & "_Settings$"
        admin.Get(page)
        ' Changing ddlModuleView posts back first, before the other fields are filled and saved.
        admin.Post(New Dictionary(Of String, String) From {{p & "ddlModuleView", "3"}}, p & "ddlModuleView")
        admin.Post(New Dictionary(Of String, String) From {{p & "tbxResultsPerPage", "7"}, {p & "ddlQueryOperator", "AND"}, {p & "cbxRecordUserQueries", "on"}}, "cmdUpdate")
        Assert.Contains("Settings saved.", admin.Html)

        admin.Get(page)
        ' Reloading the screen must show each saved value: the view, the page size, the operator
        ' and the checkbox.
        Assert.Matches("<option selected=""selected"" value=""3"">", admin.Html)
        Assert.Matches("value=""7""[^>]*name=""" & Regex.Escape(p) & "tbxResultsPerPage""", admin.Html)
        Assert.Matches("<option selected=""selected"" value=""AND"">", admin.Html)
        Assert.Contains("name=""" & p & "cbxRecordUserQueries"" checked=""checked""", admin.Html)
        Assert.Contains("License status: NotLicensed", admin.Html)

        ' A serial never yields a key from the licence stand-in.
        admin.Post(New Dictionary(Of String, String) From {{p & "txtSerial", "ABCD-1234"}}, p & "lbValidate")
        Assert.Contains("License status: NotLicensed", admin.Html)
        ' The key textarea stays empty after validation.
        Assert.Matches("name=""" & Regex.Escape(p) & "txtKey""[^>]*>\s*</textarea>", admin.Html)
    End Sub

    <Fact>
    Public Sub SettingsShowingAllSitesKeepASiteOfAnotherPortalSelected()
        Dim ctl As New psSiteSearchController()
        ' The random ModuleId falls in the range 7100 to 7899, away from this host's real modules.
        Dim other As Integer = 7100 + New Random().Next(800)
        ctl.AddpsSiteSearch(New psSiteSearchInfo With {.ModuleId = other, .PortalId = 1, .URL = "http://127.0.0.1:9/other/"})
        ' This is the key of the record just added, the first one for that ModuleId.
        Dim id As Integer = ctl.GetpsSiteSearches(other)(0).SitePKID
        Site.SetSetting(m.TabModuleId, "ModuleView", "3")
        Site.SetSetting(m.TabModuleId, "ShowAllSites", "True")
        Site.SetSetting(m.TabModuleId, "SiteURLID", id.ToString)
        Dim html As String = New Site().SignIn("admin", "admin123").Get("/Default.aspx?tabid=" & m.TabId & "&mid=" & m.ModuleId & "&ctl=Settings")
        ' ShowAllSites is reset before the assert, so a failure does not leave it on.
        Site.SetSetting(m.TabModuleId, "ShowAllSites", "False")
        ' The record belongs to portal 1, yet it must still be listed and selected.
        Assert.Contains("<option selected=""selected"" value=""" & id & """>http://127.0.0.1:9/other/</option>", html)
    End Sub

End Class
