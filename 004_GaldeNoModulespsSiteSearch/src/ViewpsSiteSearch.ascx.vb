Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI.WebControls
Imports DotNetNuke
Imports DotNetNuke.Services.Exceptions
Imports GaldeNo.Modules.Lucene.Net
Imports DotNetNuke.Services.Localization
Imports GaldeNo.Modules.Lucene.Net.Analysis
Imports GaldeNo.Modules.Lucene.Net.Index
Imports GaldeNo.Modules.Lucene.Net.QueryParsers
Imports GaldeNo.Modules.Lucene.Net.Search
Imports GaldeNo.Modules.Lucene.Net.Store

''' <summary>
''' The module's view, the search results: once the licence check passes it searches the copied indexes
''' (indexes\&lt;siteId&gt;.search\) of the sites chosen in the settings (SiteURLID) for ?search= and lists the
''' hits, title linked to the URL with a fragment of the text, a page (?page=) at a time.
''' </summary>
Partial Public Class ViewpsSiteSearch
    Inherits Entities.Modules.PortalModuleBase

    Protected WithEvents litResults As Literal

    ''' <summary>With EnableFacetedSearch: each site searched, with the number of hits in it.</summary>
    Public ReadOnly Facets As New List(Of String)

    ''' <summary>One hit: the fields the Spider stores for a page or file.</summary>
    Public Class SearchHit
        Public Property URL As String
        Public Property Title As String
        Public Property Fragment As String
    End Class

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            Dim strLicenceMessage As String = ""
            If New LicenseValidation().CheckLicense(True, strLicenceMessage, Me) Then ShowResults()
        Catch exc As Exception
            ProcessModuleLoadException(Me, exc)
        End Try
    End Sub

    ''' <summary>Lists the hits for ?search= and ?page=, recording the query when RecordQueries is set.</summary>
    Public Sub ShowResults()
        Dim query As String = Trim(Request.QueryString("search"))
        If query = "" AndAlso CBool(Setting("HideSearchResultsForEmptyQuery", "False")) Then Return
        Dim pageNo As Integer = Math.Max(1, CInt(Val(Request.QueryString("page"))))
        Dim total As Integer
        Dim hits As List(Of SearchHit) = Search(query, pageNo, total)
        If pageNo = 1 AndAlso CBool(Setting("RecordQueries", "False")) Then
            Dim controller As New psSiteSearchController
            For Each id As String In Split(Setting("SiteURLID", ""), ",")
                If IsNumeric(id) Then controller.UpdatepsSiteSearchQuery(CInt(id), query)
            Next
        End If

        Dim html As New StringBuilder
        If total = 0 Then
            html.Append("<p class=""psSearchNone"">" & Localization.GetString("NoResults", LocalResourceFile) & "</p>")
        Else
            html.AppendFormat("<p class=""psSearchCount"">{0} {1}</p>", total, Localization.GetString("Results", LocalResourceFile))
            If Facets.Count > 0 Then html.Append("<ul class=""psSearchFacets""><li>" & String.Join("</li><li>", Facets.Select(Function(f) HttpUtility.HtmlEncode(f))) & "</li></ul>")
            html.Append("<ol class=""psSearchResults"">")
            Dim urlLength As Integer = CInt(Val(Setting("URLLength", "0")))
            For Each hit As SearchHit In hits
                html.Append("<li><a href=""" & HttpUtility.HtmlAttributeEncode(hit.URL) & """>" & HttpUtility.HtmlEncode(hit.Title) & "</a>")
                If CBool(Setting("ShowDescription", "True")) Then html.Append("<div class=""psSearchText"">" & HttpUtility.HtmlEncode(hit.Fragment) & "</div>")
                If CBool(Setting("ShowURL", "True")) Then html.Append("<div class=""psSearchURL"">" & HttpUtility.HtmlEncode(If(urlLength > 0 AndAlso hit.URL.Length > urlLength, Left(hit.URL, urlLength) & "...", hit.URL)) & "</div>")
                html.Append("</li>")
            Next
            html.Append("</ol>")
            Dim perPage As Integer = ResultsPerPage()
            If total > perPage Then
                html.Append("<div class=""psSearchPager"">")
                For n As Integer = 1 To (total + perPage - 1) \ perPage
                    html.Append(If(n = pageNo, " <span>" & n & "</span>", " <a href=""" & HttpUtility.HtmlAttributeEncode(DotNetNuke.Common.Globals.NavigateURL(TabId, PortalSettings, "", "search=" & HttpUtility.UrlEncode(query), "page=" & n)) & """>" & n & "</a>"))
                Next
                html.Append("</div>")
            End If
        End If
        litResults.Text = html.ToString
    End Sub

    ''' <summary>
    ''' Searches the sites' copied indexes for the query (QueryOperator, DefaultSearchType FUZZY with its
    ''' similarity and prefix length) in the title, description and text; returns the hits of the page asked
    ''' for (ResultsPerPage) from the best MaxResults, and in total how many of those there are.
    ''' </summary>
    Public Function Search(ByVal query As String, ByVal pageNo As Integer, ByRef total As Integer) As List(Of SearchHit)
        Dim hits As New List(Of SearchHit)
        total = 0
        Dim directories As New List(Of Store.Directory)
        Dim readers As New List(Of IndexReader)
        Dim sites As New List(Of psSiteSearchInfo)
        For Each id As String In Split(Setting("SiteURLID", ""), ",")
            Dim site As psSiteSearchInfo = If(IsNumeric(id), New psSiteSearchController().GetpsSiteSearchByID(CInt(id)), Nothing)
            If site Is Nothing Then Continue For
            Dim folder As New DirectoryInfo(HttpRuntime.AppDomainAppPath & "DesktopModules\psSiteSearch\indexes\" & SiteFolder(site.URL) & ".search\")
            If Not folder.Exists OrElse folder.GetFiles().Length = 0 Then Continue For
            directories.Add(FSDirectory.Open(folder))
            readers.Add(IndexReader.Open(directories(directories.Count - 1), True))
            sites.Add(site)
        Next
        If query = "" OrElse readers.Count = 0 Then Return hits

        Try
            Using reader As New MultiReader(readers.ToArray)
                Dim analyzer As Analyzer = If(Setting("IndexAnalyzer", "") = "CJKAnalyzer", CType(New CJK.CJKAnalyzer(Util.Version.LUCENE_30), Analyzer), New Standard.StandardAnalyzer(Util.Version.LUCENE_30))
                Dim parser As New MultiFieldQueryParser(Util.Version.LUCENE_30, New String() {"title", "description", "contents"}, analyzer)
                parser.DefaultOperator = If(Setting("QueryOperator", "OR") = "AND", QueryParser.Operator.AND, QueryParser.Operator.OR)
                parser.FuzzyMinSim = CSng(Val(Setting("FuzzyMinSimilarity", "0.7")))
                parser.FuzzyPrefixLength = CInt(Val(Setting("FuzzyPrefixLength", "2")))
                Dim text As String = If(Setting("DefaultSearchType", "") = "FUZZY", Regex.Replace(query, "\w+", "$0~"), query)
                Dim parsed As Query
                Try
                    parsed = parser.Parse(text)
                Catch ex As Exception
                    ' Query syntax the parser does not take finds nothing.
                    Return hits
                End Try

                Dim searcher As New IndexSearcher(reader)
                Dim top As TopDocs = searcher.Search(parsed, Nothing, CInt(Val(Setting("MaxResults", "100"))))
                total = top.ScoreDocs.Length
                If CBool(Setting("EnableFacetedSearch", "False")) Then
                    Dim matches As New QueryWrapperFilter(parsed)
                    For Each site As psSiteSearchInfo In sites
                        Dim facet As New FacetValueCache(site.URL, New CachingWrapperFilter(New QueryWrapperFilter(New TermQuery(New Term("siteid", site.SitePKID.ToString)))))
                        Facets.Add(facet.FacetValue & " (" & facet.GetFacetCount(reader, matches) & ")")
                    Next
                End If
                Dim perPage As Integer = ResultsPerPage()
                For i As Integer = (pageNo - 1) * perPage To Math.Min(pageNo * perPage, total) - 1
                    Dim doc = searcher.Doc(top.ScoreDocs(i).Doc)
                    Dim title As String = doc.Get("title")
                    If Setting("TitleReplace", "") <> "" Then title = Replace(title, Setting("TitleReplace", ""), "")
                    hits.Add(New SearchHit With {.URL = doc.Get("url"), .Title = If(title.Trim = "", doc.Get("url"), title), .Fragment = Fragment(If(doc.Get("description") <> "", doc.Get("description") & " ", "") & doc.Get("contents"), query)})
                Next
            End Using
        Finally
            For Each d As Store.Directory In directories
                d.Dispose()
            Next
        End Try
        Return hits
    End Function

    ''' <summary>The index folder name of a site: its URL without the scheme and the characters a path cannot hold (as the indexer names it).</summary>
    Public Shared Function SiteFolder(ByVal url As String) As String
        For Each part As String In New String() {"http://", "https://", "/", ":", "?", "\", "*", """", "<", ">", "|"}
            url = Replace(url, part, "")
        Next
        Return url
    End Function

    ''' <summary>Up to MaxFragments pieces of DescriptionLength characters around the query's words, else the text's start.</summary>
    Private Function Fragment(ByVal text As String, ByVal query As String) As String
        Dim length As Integer = Math.Max(10, CInt(Val(Setting("DescriptionLength", "100"))))
        Dim parts As New List(Of String)
        For Each word As String In Regex.Split(query, "\W+")
            If word = "" OrElse parts.Count >= CInt(Val(Setting("MaxFragments", "3"))) Then Continue For
            Dim at As Integer = text.IndexOf(word, StringComparison.OrdinalIgnoreCase)
            If at < 0 Then Continue For
            Dim start As Integer = Math.Max(0, at - length \ 2)
            parts.Add(text.Substring(start, Math.Min(length, text.Length - start)))
        Next
        If parts.Count = 0 Then parts.Add(Left(text, length))
        Return String.Join(" ... ", parts)
    End Function

    Private Function ResultsPerPage() As Integer
        Return Math.Max(1, CInt(Val(Setting("ResultsPerPage", "10"))))
    End Function

    ''' <summary>The stored setting, or the default when it is missing or blank.</summary>
    Private Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim value As String = CStr(Settings(name))
        Return If(String.IsNullOrEmpty(value), defaultValue, value)
    End Function

End Class
