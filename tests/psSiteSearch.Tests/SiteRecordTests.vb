Imports GaldeNo.Modules.psSiteSearch

''' <summary>Site records through the module's own controller and its data provider on the database.</summary>
Public Class SiteRecordTests

    <Fact>
    Public Sub ExportThenImportCarriesTheSiteRecordsToAnotherModule()
        Dim ctl As New psSiteSearchController()
        ' The source ModuleId lies in 9100 to 9899, so the import target at source + 1000 lies in
        ' 10100 to 10899 and never overlaps it.
        Dim source As Integer = 9100 + New Random().Next(800)
        Dim site As New psSiteSearchInfo With {.ModuleId = source, .URL = "http://127.0.0.1:8080/Default.aspx", .EnableSpidering = 1, .DefaultDoc = "Default.aspx"}
        ctl.AddpsSiteSearch(site)

        Dim xml As String = ctl.ExportModule(source)
        ' The exported XML is imported into another module id.
        ctl.ImportModule(source + 1000, xml, "01.00.00", 1)

        Dim imported = ctl.GetpsSiteSearches(source + 1000)
        ' Exactly one record must arrive, carrying its URL and its spidering flag.
        Assert.Single(imported)
        Assert.Equal("http://127.0.0.1:8080/Default.aspx", imported(0).URL)
        Assert.Equal(1, imported(0).EnableSpidering)
    End Sub

End Class
