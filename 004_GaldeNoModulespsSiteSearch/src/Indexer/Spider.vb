Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml
Imports DotNetNuke.Services.FileSystem
Imports GaldeNo.Modules.Lucene.Net.Documents
Imports GaldeNo.Modules.Lucene.Net.Index
Imports HtmlAgilityPack

Namespace Indexer

    ''' <summary>
    ''' Crawls one site for the indexer. Pages are fetched over HTTP(S) from the start URL, following
    ''' links on the same host; each page, and each file of the DNN folders to index, becomes one
    ''' document with the fields siteid, url, title, description and contents. Links that fail go to BadLinks.
    ''' </summary>
    Public Class Spider

        ''' <summary>
        ''' PageKey reads every dupRegEx element anywhere in this XML, using each element's text as
        ''' a case-insensitive pattern. When this is Nothing, pages are keyed by path and query
        ''' only.
        ''' </summary>
        Public Property DupRules As XmlDocument
        ''' <summary>
        ''' When 1, anchor elements are removed before the page text is collected, so link text is
        ''' left out of contents. The links have already been followed by then.
        ''' </summary>
        Public Property IgnoreLinkText As Integer
        ''' <summary>
        ''' Each entry is compared as a string. A URL that contains any non-empty entry, ignoring
        ''' case, is not followed.
        ''' </summary>
        Public Property LinkFilters As New ArrayList
        ''' <summary>
        ''' Put directly in front of the URL FileManager returns for each folder file, with no
        ''' separator added between them.
        ''' </summary>
        Public Property PortalAlias As String = ""
        Public Property TempPath As String = ""
        Public Property LogPath As String = ""
        Public Property Debug As Integer
        Public Property EnableWinAuthentication As Integer
        Public Property NetworkDomain As String = ""
        Public Property NetworkUsername As String = ""
        Public Property NetworkPassword As String = ""
        Public Property DNNUsername As String = ""
        Public Property CanonicalLinkRegEx As String = ""
        ''' <summary>
        ''' Used only for responses that are not HTML. When 1 and the link that led to the page had
        ''' text, that text replaces the file-name title.
        ''' </summary>
        Public Property UseLinkTitle As Integer
        ''' <summary>
        ''' When not 1, keys are lowercased, so /Home.aspx and /home.aspx count as one page.
        ''' </summary>
        Public Property CanonicalLinkURLCaseSensitive As Integer
        ''' <summary>
        ''' Written into every document's siteid field and onto every BadLink.
        ''' </summary>
        Public Property SiteID As Integer
        Public Property PortalId As Integer
        ''' <summary>
        ''' Each item goes through CInt, so it must hold a folder ID. IDs with no matching folder
        ''' are skipped.
        ''' </summary>
        Public Property DNNFoldersToIndex As New ArrayList
        Public Property PortalGuid As String = ""
        Public Property PortalRootFolder As String = ""
        ''' <summary>
        ''' Links are appended across calls and nothing here clears the list.
        ''' </summary>
        Public Property BadLinks As New ArrayList

        ''' <summary>
        ''' Compared after the dot is stripped and the extension lowercased, so "Notes.TXT" matches
        ''' "txt". A file with no extension gives "" and is indexed by name only.
        ''' </summary>
        Private Shared ReadOnly TextExtensions() As String = {"txt", "htm", "html", "xml", "csv"}

        ''' <summary>
        ''' Adds every file of the folders in DNNFoldersToIndex, under its URL on PortalAlias. Text
        ''' files are indexed with their content, other files by name only.
        ''' </summary>
        Public Sub IndexDNNFolderDocuments(ByVal writer As IndexWriter)
            For Each folderId As Object In DNNFoldersToIndex
                Dim folder As IFolderInfo = FolderManager.Instance.GetFolder(CInt(folderId))
                If folder Is Nothing Then Continue For
                For Each file As IFileInfo In FolderManager.Instance.GetFiles(folder)
                    Dim contents As String = ""
                    If Array.IndexOf(TextExtensions, Path.GetExtension(file.FileName).TrimStart("."c).ToLowerInvariant) >= 0 Then
                        ' StreamReader without an encoding argument reads UTF-8 unless a
                        ' byte-order mark says otherwise.
                        Using reader As New StreamReader(FileManager.Instance.GetFileContent(file))
                            contents = reader.ReadToEnd()
                        End Using
                    End If
                    ' Folder files get no description, and their file name is their title.
                    AddDocument(writer, PortalAlias & FileManager.Instance.GetUrl(file), file.FileName, "", contents)
                    If Debug = 1 Then WriteLog(LogPath, "Indexed file " & file.FileName)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Crawls the site from baseUri and indexes each page reached; returns the URLs indexed.
        ''' </summary>
        Public Function BuildDocumentList(ByVal baseUri As Uri, ByVal intWinAuth As Integer, ByVal strDomain As String, ByVal strUsername As String, ByVal strPassword As String, ByVal strDNNUser As String, ByVal strDefaultDoc As String, ByVal intDebug As Integer, ByVal strLogPath As String, ByVal strTempPath As String, ByVal writer As IndexWriter) As ArrayList
            ' Holds each URL as it was stored in the index, which can be the canonical address
            ' rather than the fetched one.
            Dim indexed As New ArrayList
            ' Holds PageKey values, not URLs, so URLs that share a key are fetched once. The start
            ' page is marked before the loop so links back to it are not queued again.
            Dim seen As New HashSet(Of String)
            ' One container is shared by every request, so cookies set by one page are sent with
            ' later fetches.
            Dim cookies As New CookieContainer
            ' Each entry: URL, the page linking to it, the link text.
            Dim pending As New Queue(Of String())
            ' A first-in, first-out queue, so pages are fetched breadth-first in the order they
            ' were found.
            pending.Enqueue(New String() {baseUri.AbsoluteUri, "", ""})
            seen.Add(PageKey(baseUri, strDefaultDoc))

            While pending.Count > 0
                Dim item() As String = pending.Dequeue()
                ' item(0) is an absolute URL, either the start address or one stored by Follow
                ' without its fragment.
                Dim pageUri As New Uri(item(0))
                Dim body As String
                Dim contentType As String
                Dim redirectTo As String = Nothing
                Try
                    Dim request As HttpWebRequest = CType(WebRequest.Create(pageUri), HttpWebRequest)
                    request.CookieContainer = cookies
                    request.UserAgent = "psSiteSearch"
                    ' A redirect is followed as a link below, so it too must stay on the site.
                    request.AllowAutoRedirect = False
                    If intWinAuth = 1 Then request.Credentials = New NetworkCredential(strUsername, strPassword, strDomain)
                    Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                        contentType = If(response.ContentType, "")
                        ' With automatic redirects off, a 3xx comes back as an ordinary response.
                        ' If there is no Location header, redirectTo stays Nothing and the body is
                        ' indexed as a page.
                        If CInt(response.StatusCode) >= 300 AndAlso CInt(response.StatusCode) < 400 Then redirectTo = response.Headers("Location")
                        Using reader As New StreamReader(response.GetResponseStream())
                            body = reader.ReadToEnd()
                        End Using
                    End Using
                Catch ex As WebException
                    ' HTTP error codes arrive with a response, so the number is recorded, e.g.
                    ' "404". Network failures have none, so the WebExceptionStatus name is stored
                    ' instead, e.g. "Timeout". Only WebException is caught here.
                    Dim failed As HttpWebResponse = TryCast(ex.Response, HttpWebResponse)
                    Dim link As New Common.BadLink
                    link.StatusCode = If(failed IsNot Nothing, CInt(failed.StatusCode).ToString, ex.Status.ToString)
                    link.ParentURL = item(1)
                    link.LinkURL = item(0)
                    link.SiteID = SiteID
                    BadLinks.Add(link)
                    If intDebug = 1 Then WriteLog(strLogPath, "Bad link " & item(0) & " (" & link.StatusCode & ") on " & item(1))
                    Continue While
                End Try
                If redirectTo IsNot Nothing Then
                    ' The redirecting address itself is not indexed. Its target keeps the original
                    ' parent and link text, so it goes through the same host, filter and seen
                    ' checks.
                    Follow(pageUri, redirectTo, item(1), item(2), baseUri, strDefaultDoc, seen, pending)
                    Continue While
                End If

                Dim url As String = pageUri.AbsoluteUri
                ' The default title is the last path segment, which is "" for a folder URL such as
                ' /docs/.
                Dim title As String = Path.GetFileName(pageUri.AbsolutePath)
                Dim description As String = ""
                Dim contents As String = ""
                If contentType.StartsWith("text/html", StringComparison.OrdinalIgnoreCase) Then
                    Dim doc As New HtmlDocument
                    doc.LoadHtml(body)
                    ' SelectNodes returns Nothing when nothing matches, hence the empty fallback.
                    ' Links are followed before url can change, so each link's parent is the
                    ' fetched address.
                    For Each a As HtmlNode In If(doc.DocumentNode.SelectNodes("//a[@href]"), Enumerable.Empty(Of HtmlNode)())
                        Follow(pageUri, HtmlEntity.DeEntitize(a.GetAttributeValue("href", "")), url, CleanText(a.InnerText), baseUri, strDefaultDoc, seen, pending)
                    Next
                    Dim canonical As HtmlNode = doc.DocumentNode.SelectSingleNode("//link[@rel='canonical'][@href]")
                    ' A canonical href is adopted only when a pattern is set and matches the raw
                    ' href. A relative href is resolved against the page.
                    If canonical IsNot Nothing AndAlso CanonicalLinkRegEx <> "" AndAlso Regex.IsMatch(canonical.GetAttributeValue("href", ""), CanonicalLinkRegEx) Then
                        url = New Uri(pageUri, HtmlEntity.DeEntitize(canonical.GetAttributeValue("href", ""))).AbsoluteUri
                    End If
                    Dim titleNode As HtmlNode = doc.DocumentNode.SelectSingleNode("//title")
                    If titleNode IsNot Nothing Then title = CleanText(titleNode.InnerText)
                    Dim meta As HtmlNode = doc.DocumentNode.SelectSingleNode("//meta[@name='description']")
                    If meta IsNot Nothing Then description = CleanText(meta.GetAttributeValue("content", ""))
                    ' ToList takes a snapshot so nodes can be removed while looping. Anchors go
                    ' only after their links were queued above.
                    For Each skipped As HtmlNode In If(doc.DocumentNode.SelectNodes("//script|//style" & If(IgnoreLinkText = 1, "|//a", "")), Enumerable.Empty(Of HtmlNode)()).ToList()
                        skipped.Remove()
                    Next
                    ' Documents with no body element fall back to the whole tree.
                    Dim bodyNode As HtmlNode = If(doc.DocumentNode.SelectSingleNode("//body"), doc.DocumentNode)
                    ' Text nodes are joined with spaces so words from adjacent elements stay
                    ' apart. CleanText then collapses runs of whitespace.
                    contents = CleanText(String.Join(" ", bodyNode.DescendantsAndSelf().Where(Function(n) n.NodeType = HtmlNodeType.Text).Select(Function(n) n.InnerText)))
                Else
                    If UseLinkTitle = 1 AndAlso item(2) <> "" Then title = item(2)
                    ' Other text types such as text/plain are stored raw. Non-text types such as
                    ' application/pdf get empty contents and are found by title only.
                    If contentType.StartsWith("text/", StringComparison.OrdinalIgnoreCase) Then contents = body
                End If

                AddDocument(writer, url, title, description, contents)
                indexed.Add(url)
                If intDebug = 1 Then WriteLog(strLogPath, "Indexed " & url)
            End While

            Return indexed
        End Function

        ''' <summary>
        ''' The key that tells two URLs apart: a folder URL stands for its default document, case
        ''' counts only when CanonicalLinkURLCaseSensitive is 1, and a URL that duplicate rules match
        ''' is known by the rules' names and captured values alone.
        ''' </summary>
        Private Function PageKey(ByVal target As Uri, ByVal strDefaultDoc As String) As String
            Dim key As String = target.GetLeftPart(UriPartial.Path)
            If key.EndsWith("/") Then key &= strDefaultDoc
            key &= target.Query
            If CanonicalLinkURLCaseSensitive <> 1 Then key = key.ToLowerInvariant()
            Dim ruleKey As String = ""
            If DupRules IsNot Nothing Then
                ' Every matching rule adds to the key, in document order.
                For Each rule As XmlNode In DupRules.SelectNodes("//dupRegEx")
                    Dim pattern As New Regex(rule.InnerText, RegexOptions.IgnoreCase)
                    Dim m As Match = pattern.Match(key)
                    If Not m.Success Then Continue For
                    ruleKey &= rule.Attributes("name")?.Value & ":"
                    ' Group "0" is the whole match and is skipped. A rule named "item" with
                    ' pattern id=(\d+) keys both ?id=42&x=1 and ?id=42&x=2 as "item:42,|", so the
                    ' second is not queued. A rule with no groups merges every URL it matches.
                    For Each name As String In pattern.GetGroupNames()
                        If name <> "0" Then ruleKey &= m.Groups(name).Value & ","
                    Next
                    ruleKey &= "|"
                Next
            End If
            Return If(ruleKey <> "", ruleKey, key)
        End Function

        ''' <summary>
        ''' Queues the link (relative to the page) when it is an HTTP(S) address on the site's own host,
        ''' no link filter matches it and no page with the same key was queued before.
        ''' </summary>
        Private Sub Follow(ByVal pageUri As Uri, ByVal href As String, ByVal parentUrl As String, ByVal linkText As String, ByVal baseUri As Uri, ByVal strDefaultDoc As String, ByVal seen As HashSet(Of String), ByVal pending As Queue(Of String()))
            Dim target As Uri = Nothing
            ' A relative href is resolved against the page. An href that cannot form a URI is
            ' dropped, and a mailto: link fails the scheme check below.
            If Not Uri.TryCreate(pageUri, href, target) Then Return
            If target.Scheme <> Uri.UriSchemeHttp AndAlso target.Scheme <> Uri.UriSchemeHttps Then Return
            ' Authority includes the port, so site:8080 differs from site. The scheme is not
            ' compared, so http and https on one host both pass.
            If Not String.Equals(target.Authority, baseUri.Authority, StringComparison.OrdinalIgnoreCase) Then Return
            If IsFiltered(target.AbsoluteUri) Then Return
            ' HashSet.Add returns False for a key already present, so checking and marking happen
            ' in one step. The queued URL drops any fragment.
            If seen.Add(PageKey(target, strDefaultDoc)) Then pending.Enqueue(New String() {target.GetLeftPart(UriPartial.Query), parentUrl, linkText})
        End Sub

        Private Function IsFiltered(ByVal url As String) As Boolean
            For Each filter As Object In LinkFilters
                If CStr(filter) <> "" AndAlso url.IndexOf(CStr(filter), StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
            Next
            Return False
        End Function

        Private Shared Function CleanText(ByVal text As String) As String
            ' Entities are decoded first, so the characters they stand for are collapsed along
            ' with ordinary whitespace.
            Return Regex.Replace(HtmlEntity.DeEntitize(text), "\s+", " ").Trim()
        End Function

        Private Sub AddDocument(ByVal writer As IndexWriter, ByVal url As String, ByVal title As String, ByVal description As String, ByVal contents As String)
            Dim doc As New Document
            ' siteid and url are kept as single exact terms so they can be matched whole. The
            ' other three fields are analyzed for full-text search. All five are stored so results
            ' can display them.
            doc.Add(New Field("siteid", SiteID.ToString, Field.Store.YES, Field.Index.NOT_ANALYZED))
            doc.Add(New Field("url", url, Field.Store.YES, Field.Index.NOT_ANALYZED))
            doc.Add(New Field("title", title, Field.Store.YES, Field.Index.ANALYZED))
            doc.Add(New Field("description", description, Field.Store.YES, Field.Index.ANALYZED))
            doc.Add(New Field("contents", contents, Field.Store.YES, Field.Index.ANALYZED))
            writer.AddDocument(doc)
        End Sub

        Private Shared Sub WriteLog(ByVal strLogPath As String, ByVal line As String)
            ' An empty path turns logging off.
            If strLogPath = "" Then Return
            Try
                File.AppendAllText(strLogPath, Now() & ": " & line & Environment.NewLine)
            Catch
                ' Logging must not stop the crawl.
            End Try
        End Sub

    End Class

End Namespace
