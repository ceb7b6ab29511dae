Imports System.IO

Imports System.Convert
Imports System.Security.Cryptography
Imports System.Text

Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Services.Scheduling
Imports DotNetNuke.Services.Localization
Imports System.Web


Imports DotNetNuke.Security
Imports DotNetNuke.Services.Exceptions
Imports GaldeNo.Modules.psSiteSearch.Indexer
Imports System.Security.Principal
Imports System.Web.HttpContext

Imports GaldeNo.Modules.Lucene.Net.Analysis
Imports GaldeNo.Modules.Lucene.Net.Analysis.Standard
Imports GaldeNo.Modules.Lucene.Net.Analysis.CJK
Imports GaldeNo.Modules.Lucene.Net.Index
Imports GaldeNo.Modules.Lucene.Net.Store
Imports GaldeNo.Modules.Lucene.Net.Util

Imports System.Threading

''' <summary>
''' Scheduled job that builds a Lucene search index for each configured site. DoWork calls
''' StartCrawl, which first fills a set of parallel per-site arrays through LoadAdminContent. For
''' each site whose crawl flag is 1, StartCrawl picks an analyzer, resolves the impersonation user
''' and calls Crawl. Crawl opens the site's working index folder into the shared _directory field,
''' writes a new index with a Spider set up from that site's settings, records bad links and returns
''' the page count. StartCrawl then disposes _directory and, when pages were indexed, copies the
''' working index files into a sibling folder ending in .search.
''' </summary>
Public Class psSiteIndex
    Inherits SchedulerClient

    ''' <summary>
    ''' Working index folder for the site being crawled; StartCrawl sets it, and Crawl opens it as
    ''' the Lucene store.
    ''' </summary>
    Private _path As DirectoryInfo
    ''' <summary>
    ''' Same folder as _path, returned by CreateDirectory; StartCrawl reads its files when copying
    ''' to the .search folder.
    ''' </summary>
    Private _dirIndex As DirectoryInfo
    ''' <summary>
    ''' Lucene store opened by Crawl and disposed by StartCrawl after each site, so it only holds a
    ''' value while one site is being processed.
    ''' </summary>
    Private _directory As GaldeNo.Modules.Lucene.Net.Store.Directory
    ''' <summary>
    ''' Analyzer chosen per site in StartCrawl before Crawl runs; Crawl passes it to the
    ''' IndexWriter, so tokenizing follows that site's setting.
    ''' </summary>
    Private _analyzer As GaldeNo.Modules.Lucene.Net.Analysis.Analyzer

    ''' <summary>
    ''' Parallel arrays, one slot per configured site, all sized and filled by LoadAdminContent;
    ''' StartCrawl reads slot intRow of each, so they must stay aligned with strSiteURL.
    ''' </summary>
    Private intCrawl() As Integer
    Private strSiteURL() As String
    Private intWinAuth() As Integer
    Private strWinDomain() As String
    Private strWinUsername() As String
    Private strWinPassword() As String
    Private strDNNUser() As String
    Private strDefaultDoc() As String
    Private intDebug() As Integer
    Private intIgnoreLinkText() As Integer
    Private intPortalID() As Integer
    Private strPortalAliases() As String
    Private intSiteID() As Integer
    Private strCanonicalLinkRegEx() As String
    Private intUseFileLinkTitle() As Integer
    Private intCanonicalLinkURLCaseSensitive() As Integer
    Private strIndexAnalyzer() As String


    ''' <summary>
    ''' Both log paths are set at the start of StartCrawl; UpdateLogFile appends to strLogPath, and
    ''' the spider is given strSpiderLogPath.
    ''' </summary>
    Private strLogPath As String = ""
    Private strSpiderLogPath As String = ""
    Private blnIndexStarted As Boolean = False
    Private blnIndexFinished As Boolean = False

    ''' <summary>
    ''' Rule and filter helpers shared across sites; Crawl reloads their XML for every site it
    ''' crawls.
    ''' </summary>
    Private objRegExDupRules As New DuplicateRules
    Private objLinkFilters As New IndexLinkFilters
    Private objDirPathsToIndex As New DirectoryPaths
    Private _RootFolder As String

    ''' <summary>
    ''' Keeps the history item that DoWork, StartCrawl and Crawl all write notes and the success
    ''' flag to.
    ''' </summary>
    Public Sub New(ByVal objScheduleHistoryItem As DotNetNuke.Services.Scheduling.ScheduleHistoryItem)
        MyBase.New()
        ScheduleHistoryItem = objScheduleHistoryItem
    End Sub

    ''' <summary>
    ''' Leaves ScheduleHistoryItem unassigned, so a caller using this overload must set it before
    ''' StartCrawl, which writes log notes to it.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Looks up the portal's home directory map path on the first read and stores it in
    ''' _RootFolder; every later read returns the stored value without a new lookup.
    ''' </summary>
    Default Public ReadOnly Property RootFolder(ByVal PortalID As Integer) As String
        Get
            If _RootFolder Is Nothing Then
                Dim objPortalController As New PortalController
                Dim objPortal As PortalInfo

                objPortal = objPortalController.GetPortal(PortalID)
                _RootFolder = objPortal.HomeDirectoryMapPath
            End If

            Return _RootFolder
        End Get
    End Property

    ''' <summary>
    ''' Scheduler entry point. Exceptions from a single site's crawl are caught inside StartCrawl,
    ''' so only failures outside that, such as loading settings or path setup, reach the Catch and
    ''' mark the run as failed.
    ''' </summary>
    Public Overrides Sub DoWork()

        Try
            Dim objLicenseValidation As LicenseValidation
            objLicenseValidation = New LicenseValidation

            ' Reports the job as in progress to the scheduler before the long crawl starts.
            Me.Progressing()

            StartCrawl()


            ScheduleHistoryItem.Succeeded = True
            ScheduleHistoryItem.AddLogNote("psSiteSearch - Success")
        Catch exc As Exception
            ' Marks the run failed, logs the full exception text in the history, and reports it
            ' through both the scheduler and the site's exception log.
            ScheduleHistoryItem.Succeeded = False
            ScheduleHistoryItem.AddLogNote("psSiteSearch indexing Failed. " & exc.ToString)
            Errored(exc)
            Exceptions.LogException(exc)
        End Try
    End Sub


    ''' <summary>
    ''' Runs the whole indexing pass. Settings must be loaded first because every later step reads
    ''' the parallel arrays by row. Each enabled site is crawled into its own working folder and
    ''' then copied into a .search folder.
    ''' </summary>
    Public Sub StartCrawl()

        Dim strSiteID As String = ""
        Dim intRow As Integer = 0

        Dim strOutputPath As String = ""
        Dim strBackupOutputPath As String
        Dim strTempPath As String = ""
        Dim intLinesProcessed As Integer = 0

        ' Must run before the loop below; it sizes every per-site array to the current number of
        ' configured sites.
        LoadAdminContent()

        strOutputPath = HttpRuntime.AppDomainAppPath & "DesktopModules\psSiteSearch\indexes\"
        strLogPath = HttpRuntime.AppDomainAppPath & "DesktopModules\psSiteSearch\log.txt"
        strSpiderLogPath = HttpRuntime.AppDomainAppPath & "DesktopModules\psSiteSearch\log_spider.txt"

        strTempPath = HttpRuntime.AppDomainAppPath & "DesktopModules\psSiteSearch\temp\"
        ' The spider receives this folder as its TempPath, so it is created up front;
        ' CreateDirectory does nothing if the folder already exists.
        System.IO.Directory.CreateDirectory(strTempPath)

        ' Each run starts with empty log files, so the logs only show the latest pass.
        File.Delete(strLogPath)
        File.Delete(strSpiderLogPath)

        ' intRow moves in step with strURL and is incremented for every entry, crawled or not, so
        ' it keeps the arrays aligned.
        For Each strURL As String In strSiteURL
            If intCrawl(intRow) = 1 Then
                If intDebug(intRow) = 1 Then
                    UpdateLogFile("psSiteSearch indexing site " & strSiteURL(intRow))
                End If
                ScheduleHistoryItem.AddLogNote("psSiteSearch indexing site " & strSiteURL(intRow) & "<br />")

                strSiteID = Replace(strSiteURL(intRow), "http://", "")
                strSiteID = Replace(strSiteID, "https://", "")
                strSiteID = Replace(strSiteID, "/", "")
                strSiteID = Replace(strSiteID, ":", "")
                strSiteID = Replace(strSiteID, "?", "")
                strSiteID = Replace(strSiteID, "\", "")
                strSiteID = Replace(strSiteID, "*", "")
                strSiteID = Replace(strSiteID, """", "")
                strSiteID = Replace(strSiteID, "<", "")
                strSiteID = Replace(strSiteID, ">", "")
                strSiteID = Replace(strSiteID, "|", "")

                UpdateLogFile("Index path: " & strOutputPath & strSiteID)

                ' _path and _dirIndex point at the same working folder; CreateDirectory ensures it
                ' exists before Crawl opens it with Lucene.
                _path = New DirectoryInfo(strOutputPath & strSiteID)
                _dirIndex = System.IO.Directory.CreateDirectory(strOutputPath & strSiteID)
                Dim dirExists As Boolean = _path.Exists
                UpdateLogFile("Directory exists? " & dirExists.ToString)

                ' Only the exact text "CJKAnalyzer" selects the CJK analyzer; any other value,
                ' including empty, falls back to StandardAnalyzer. Both are built for Lucene 3.0
                ' behaviour.
                If strIndexAnalyzer(intRow) = "CJKAnalyzer" Then
                    _analyzer = New GaldeNo.Modules.Lucene.Net.Analysis.CJK.CJKAnalyzer(GaldeNo.Modules.Lucene.Net.Util.Version.LUCENE_30)
                Else
                    _analyzer = New GaldeNo.Modules.Lucene.Net.Analysis.Standard.StandardAnalyzer(GaldeNo.Modules.Lucene.Net.Util.Version.LUCENE_30)
                End If

                Dim objUser As DotNetNuke.Entities.Users.UserInfo

                ' Resolves the configured impersonation user. If no user is found, the configured
                ' name is passed on unchanged. If one is found, it is kept only when approved, not
                ' locked out, and not in Administrators; otherwise it becomes empty. The array
                ' slot itself is overwritten.
                objUser = DotNetNuke.Entities.Users.UserController.GetUserByName(intPortalID(intRow), strDNNUser(intRow))
                If (objUser IsNot Nothing) Then
                    strDNNUser(intRow) = ""
                    'verify user is valid.
                    If ((objUser.Membership.LockedOut = False) And objUser.Membership.Approved = True) Then
                        strDNNUser(intRow) = objUser.Username
                        'check if user is administrator... if so, we can't impersonate.  all files and folders are allowed access if you're an "Administrators" role member.
                        If objUser.Roles.Contains("Administrators") Then
                            strDNNUser(intRow) = ""
                        End If
                    End If
                End If

                ' A failing site is logged and skipped, so the remaining sites are still indexed.
                Try
                    UpdateLogFile("Starting Crawl for " & strSiteURL(intRow))
                    intLinesProcessed = Crawl(strURL, intWinAuth(intRow), strWinDomain(intRow), strWinUsername(intRow), strWinPassword(intRow), strDNNUser(intRow), strDefaultDoc(intRow), intDebug(intRow), strTempPath, intIgnoreLinkText(intRow), intPortalID(intRow), strPortalAliases(intRow), intSiteID(intRow), strCanonicalLinkRegEx(intRow), intUseFileLinkTitle(intRow), intCanonicalLinkURLCaseSensitive(intRow))
                Catch ex As Exception
                    UpdateLogFile("Crawl() exception caught. " & strSiteURL(intRow) & ":" & ex.ToString)
                End Try

                ' Crawl opens _directory but never closes it, so it is released here after every
                ' site, including when Crawl threw.
                If _directory IsNot Nothing Then _directory.Dispose()
                _directory = Nothing

                ' The .search copy is only refreshed when the crawl reported indexed pages, so a
                ' crawl that found nothing leaves the previous .search contents in place.
                If intLinesProcessed > 0 Then

                    'now that crawl is complete on each site, copy temporary files to destination folder
                    strBackupOutputPath = strOutputPath & strSiteID & ".search"
                    Try
                        'Delete older index files if present. We probably could just delete everything, but we shouldn't delete any
                        'additional files such as thesaurus or context aware files.
                        Dim dir As DirectoryInfo
                        ' CreateDirectory returns the folder whether or not it already existed, so
                        ' the loop can clear any old index files before new ones are copied in.
                        dir = System.IO.Directory.CreateDirectory(strBackupOutputPath)

                        If (System.IO.Directory.Exists(strBackupOutputPath)) Then
                            For Each fi As FileInfo In dir.GetFiles()
                                fi.Delete()
                            Next
                        End If

                    Catch exc As Exception
                        If intDebug(intRow) = 1 Then
                            UpdateLogFile("Error deleting old index files from .search output directory." & strSiteURL(intRow))
                        End If
                        ScheduleHistoryItem.AddLogNote("Error deleting old index files from .search output directory." & strSiteURL(intRow))
                    End Try

                    ' Copies every file from the working index folder, overwriting files of the
                    ' same name, so the .search folder ends up holding the fresh index files.
                    If (System.IO.Directory.Exists(strBackupOutputPath)) Then
                        Dim fiIndexFile As FileInfo
                        ' Loop through all files in the source folder

                        For Each fiIndexFile In _dirIndex.GetFiles()
                            fiIndexFile.CopyTo(System.IO.Path.Combine(strBackupOutputPath, fiIndexFile.Name), True)
                        Next fiIndexFile

                    Else
                        If intDebug(intRow) = 1 Then
                            UpdateLogFile("psSiteSearch indexing site - cannot copy index to output directory." & strSiteURL(intRow))
                        End If

                        ScheduleHistoryItem.AddLogNote("psSiteSearch indexing site - cannot copy index to output directory." & strSiteURL(intRow))
                    End If


                End If
            End If
            intRow = intRow + 1
        Next

    End Sub

    ''' <summary>
    ''' Builds a fresh index for one site and returns the number of pages the spider reported as
    ''' indexed. Returns 0 without touching the index when the URL is null or empty. Expects _path
    ''' and _analyzer to be set by the caller, and leaves _directory open for the caller to dispose.
    ''' </summary>
    Private Function Crawl(ByVal strSiteURL As String, ByVal intEnableWinAuth As Integer, ByVal strWinDomain As String, ByVal strWinUsername As String, ByVal strWinPassword As String, ByVal strDNNUser As String, Optional ByVal strDefaultDoc As String = "default.aspx", Optional ByVal intDebug As Integer = 0, Optional ByVal strTempPath As String = "C:\temp", Optional ByVal intIgnoreLinkText As Integer = 0, Optional ByVal _intPortalID As Integer = 0, Optional ByVal _strPortalAlias As String = "", Optional ByVal _siteID As Integer = 0, Optional ByVal _strCanonicalLinkRegEx As String = "", Optional ByVal _UseLinkTitle As Integer = 0, Optional ByVal _intCanonicalLinkURLCaseSensitive As Integer = 0) As Integer

        Dim intLinesProcessed As Integer = 0

        If (Not String.IsNullOrEmpty(strSiteURL)) Then
            Dim sp As New Spider
            Dim baseUri As Uri

            ' Throws UriFormatException on a malformed URL; StartCrawl catches it and moves on to
            ' the next site.
            baseUri = New Uri(strSiteURL)

            Dim objPortalController As New PortalController
            Dim objPortal As PortalInfo

            objPortal = objPortalController.GetPortal(_intPortalID)

            _directory = GaldeNo.Modules.Lucene.Net.Store.FSDirectory.Open(_path)

            Try
                'check for locked index directory remove any locks?
                If GaldeNo.Modules.Lucene.Net.Index.IndexWriter.IsLocked(_directory) Then
                    If intDebug = 1 Then
                        UpdateLogFile("Index was locked.")
                    End If
                    ScheduleHistoryItem.AddLogNote("Index was locked.<br />")
                    GaldeNo.Modules.Lucene.Net.Index.IndexWriter.Unlock(_directory)  'Lucene 3.0
                End If
            Catch exc As Exception
                If intDebug = 1 Then
                    UpdateLogFile("Error on directory read lock: " & If(exc.InnerException, exc).ToString)
                End If
                ScheduleHistoryItem.AddLogNote("Error on directory read lock: " & If(exc.InnerException, exc).ToString & "<br />")
            End Try

            ' The create argument True makes Lucene start a new index and discard any existing one
            ' in the folder, so every crawl rebuilds the site index from scratch. LIMITED caps the
            ' number of terms indexed per field.
            Dim _writer As GaldeNo.Modules.Lucene.Net.Index.IndexWriter = New GaldeNo.Modules.Lucene.Net.Index.IndexWriter(_directory, _analyzer, True, _
                                                                                GaldeNo.Modules.Lucene.Net.Index.IndexWriter.MaxFieldLength.LIMITED)
            '30 seconds
            _writer.WriteLockTimeout = 30000

            ' Loads the duplicate rules and the link filters for this site into the spider;
            ' CheckLinkFilterFileExists runs first so the filter XML is there before it is loaded.
            sp.DupRules = objRegExDupRules.LoadXmlDoc
            sp.IgnoreLinkText = intIgnoreLinkText

            objLinkFilters.CheckLinkFilterFileExists()
            sp.LinkFilters = objLinkFilters.GetXmlDocValues(objLinkFilters.LoadXmlDoc, _siteID)

            Dim psSiteSearchController As New psSiteSearchController
            ' Collects only the folder IDs configured for this site, which the spider uses when
            ' indexing portal folder documents.
            Dim lstIndexFolders As List(Of IndexFoldersInfo) = psSiteSearchController.GetpsSiteSearchIndexFolderBySiteID(_siteID)
            Dim arrIndexFolders As New ArrayList
            For intIndexFolders = 0 To lstIndexFolders.Count - 1
                arrIndexFolders.Add(lstIndexFolders(intIndexFolders).IndexFolderID)
            Next

            If (InStr(strSiteURL, "http://") <> 0) Then
                sp.PortalAlias = "http://" & _strPortalAlias
            ElseIf (InStr(strSiteURL, "https://") <> 0) Then
                sp.PortalAlias = "https://" & _strPortalAlias
            Else
                sp.PortalAlias = "http://" & _strPortalAlias
            End If

            sp.TempPath = strTempPath

            sp.LogPath = strSpiderLogPath
            sp.Debug = intDebug

            sp.EnableWinAuthentication = intEnableWinAuth
            sp.NetworkDomain = strWinDomain
            sp.NetworkUsername = strWinUsername
            sp.NetworkPassword = strWinPassword
            sp.DNNUsername = strDNNUser
            sp.CanonicalLinkRegEx = _strCanonicalLinkRegEx
            sp.UseLinkTitle = _UseLinkTitle
            sp.CanonicalLinkURLCaseSensitive = _intCanonicalLinkURLCaseSensitive
            sp.SiteID = _siteID
            sp.PortalId = _intPortalID
            sp.DNNFoldersToIndex = arrIndexFolders
            sp.PortalGuid = objPortal.GUID.ToString
            sp.PortalRootFolder = objPortal.HomeDirectory
            ScheduleHistoryItem.AddLogNote("DNN Folders to index for PortalID " & _intPortalID & ": " & sp.DNNFoldersToIndex.Count.ToString & "<br />")
            UpdateLogFile("DNN Folders to index for PortalID " & _intPortalID & ": " & sp.DNNFoldersToIndex.Count.ToString)

            ScheduleHistoryItem.AddLogNote("Windows Authentication enabled: " & IIf(intEnableWinAuth = 1, "Yes", "No") & "<br />")
            ScheduleHistoryItem.AddLogNote("Debug enabled: " & IIf(intDebug = 1, "Yes", "No") & "<br />")
            If strDNNUser <> "" Then
                ScheduleHistoryItem.AddLogNote("DNN impersonation user: " & strDNNUser & "<br />")
            End If

            ' Portal folder documents are written with the same writer before the page crawl, so
            ' they end up in the same index.
            sp.IndexDNNFolderDocuments(_writer)

            Dim arrIndexedDocs As New ArrayList
            Try
                ' If the page crawl throws, arrIndexedDocs stays empty, so Crawl returns 0 and
                ' StartCrawl skips the copy, even though folder documents may already be in the
                ' working index.
                arrIndexedDocs = sp.BuildDocumentList(baseUri, intEnableWinAuth, strWinDomain, strWinUsername, strWinPassword, strDNNUser, strDefaultDoc, intDebug, strSpiderLogPath, strTempPath, _writer)
            Catch exc As Exception
                'Error in Crawl routine.
                UpdateLogFile("BuildDocumentList failed. Portal ID " & _intPortalID & ": " & baseUri.AbsoluteUri & ". Exception=" & If(exc.InnerException, exc).ToString & ". Source=" & exc.Source.ToString)
            End Try

            ' Optimize merges the segments, and Commit makes the changes durable before the writer
            ' is disposed. The Finally clears any lock that remains, so the next run or a reader
            ' is not blocked.
            _writer.Optimize()
            _writer.Commit()
            Try
                _writer.Dispose()
            Finally
                If GaldeNo.Modules.Lucene.Net.Index.IndexWriter.IsLocked(_directory) Then
                    GaldeNo.Modules.Lucene.Net.Index.IndexWriter.Unlock(_directory)  'Lucene 3.0
                End If
            End Try

            'Process sp.badLinks
            Dim objBadLinkController As New psSiteSearchController

            ' Replaces this site's stored bad links with the ones found in this crawl.
            objBadLinkController.DeletepsSiteSearchBadLinks(_siteID)
            For Each objBadLink As Common.BadLink In sp.BadLinks
                objBadLinkController.AddpsSiteSearchBadLink(objBadLink)
            Next

            blnIndexFinished = True
            ' The returned count is the number of pages the spider reported, not the number of
            ' documents in the index, so folder documents alone do not count toward it.
            intLinesProcessed = arrIndexedDocs.Count
            If (arrIndexedDocs.Count > 0) Then
                For Each d As Object In arrIndexedDocs
                    'Log all docs that are indexed.
                    ScheduleHistoryItem.AddLogNote("Adding " & d.ToString & "<br />")
                Next
            End If

            arrIndexedDocs = Nothing
            If intDebug = 1 Then
                UpdateLogFile("Total pages indexed: " & intLinesProcessed)
            End If

            ScheduleHistoryItem.AddLogNote("Total pages indexed: " & intLinesProcessed & "<br />")

        End If
        Return intLinesProcessed
    End Function

    Public Function GetDuplicateRules() As ArrayList
        Return Nothing

    End Function

    ''' <summary>
    ''' Appends one timestamped line to strLogPath, opening and closing the file on each call. Any
    ''' failure is swallowed, so logging can never stop a crawl.
    ''' </summary>
    Public Sub UpdateLogFile(ByVal strContent As String)
        Try
            Dim objStreamWriter As StreamWriter
            objStreamWriter = New StreamWriter(strLogPath, True)
            objStreamWriter.WriteLine(Now() & ": " & strContent)
            objStreamWriter.Flush()
            objStreamWriter.Close()
        Catch exc As Exception
            'Required for compatibilty as otherwise the logging can fail and give all sorts of problems.
        End Try
    End Sub


    ''' <summary>
    ''' Fills the parallel per-site arrays from all stored site records, one row per record in the
    ''' order returned.
    ''' </summary>
    Public Sub LoadAdminContent()
        Dim intRow As Integer = 0

        Dim psSiteSearchController As New psSiteSearchController
        Dim arrayValues As List(Of psSiteSearchInfo)
        Dim psSiteSearchInfo As psSiteSearchInfo

        arrayValues = psSiteSearchController.GetpsSiteSearchesAll
        ' With zero records, every array is redimensioned to upper bound -1, which makes it empty,
        ' so the StartCrawl loop simply runs no iterations.
        Dim intNumRows As Integer = arrayValues.Count

        ReDim strSiteURL(intNumRows - 1)
        ReDim intCrawl(intNumRows - 1)
        ReDim intWinAuth(intNumRows - 1)
        ReDim strWinDomain(intNumRows - 1)
        ReDim strWinUsername(intNumRows - 1)
        ReDim strWinPassword(intNumRows - 1)
        ReDim strDNNUser(intNumRows - 1)
        ReDim strDefaultDoc(intNumRows - 1)
        ReDim intDebug(intNumRows - 1)
        ReDim intIgnoreLinkText(intNumRows - 1)
        ReDim intPortalID(intNumRows - 1)
        ReDim strPortalAliases(intNumRows - 1)
        ReDim intSiteID(intNumRows - 1)
        ReDim strCanonicalLinkRegEx(intNumRows - 1)
        ReDim intUseFileLinkTitle(intNumRows - 1)
        ReDim intCanonicalLinkURLCaseSensitive(intNumRows - 1)
        ReDim strIndexAnalyzer(intNumRows - 1)

        If intNumRows > 0 Then
            For Each psSiteSearchInfo In arrayValues
                strSiteURL(intRow) = psSiteSearchInfo.URL
                intCrawl(intRow) = psSiteSearchInfo.EnableSpidering
                intWinAuth(intRow) = psSiteSearchInfo.WinAuthentication
                strWinDomain(intRow) = psSiteSearchInfo.WinDomain
                strWinUsername(intRow) = psSiteSearchInfo.WinUsername
                strDefaultDoc(intRow) = psSiteSearchInfo.DefaultDoc
                intDebug(intRow) = psSiteSearchInfo.Debug
                intIgnoreLinkText(intRow) = psSiteSearchInfo.IgnoreLinkText
                intPortalID(intRow) = psSiteSearchInfo.PortalId
                strPortalAliases(intRow) = psSiteSearchInfo.DirIndexPortalAlias
                intSiteID(intRow) = psSiteSearchInfo.SitePKID
                strCanonicalLinkRegEx(intRow) = psSiteSearchInfo.CanonicalLinkRegEx
                intUseFileLinkTitle(intRow) = psSiteSearchInfo.UseFileLinkTitle
                intCanonicalLinkURLCaseSensitive(intRow) = psSiteSearchInfo.CanonicalLinkURLCaseSensitive
                strIndexAnalyzer(intRow) = psSiteSearchInfo.IndexAnalyzer

                ' Stored passwords are Base64 ciphertext; an empty value is kept empty instead of
                ' being decrypted, because decrypting empty text would fail.
                If (psSiteSearchInfo.WinPassword <> "") Then
                    strWinPassword(intRow) = DecryptString(psSiteSearchInfo.WinPassword)
                Else
                    strWinPassword(intRow) = ""
                End If

                strDNNUser(intRow) = psSiteSearchInfo.DNNUser

                intRow = intRow + 1
            Next
        Else
            ScheduleHistoryItem.AddLogNote("psSiteSearch indexing - there are no sites to index.")
        End If


    End Sub

    ''' <summary>
    ''' Reverses the stored password encoding: it decodes the Base64 text, decrypts it with the
    ''' algorithm from InitializeEncryptionAlgorithm, and reads the bytes as UTF-8. Invalid Base64
    ''' or padding throws here, which fails LoadAdminContent and so the whole run.
    ''' </summary>
    Private Function DecryptString(ByVal encryptedEncodedText As String) As String
        Dim des As SymmetricAlgorithm = InitializeEncryptionAlgorithm()

        'First convert the encoded string into a byte array.
        Dim encryptedInputBytes As Byte() = System.Convert.FromBase64String(encryptedEncodedText)

        Dim decryptedOutputBytes As Byte() = des.CreateDecryptor().TransformFinalBlock(encryptedInputBytes, 0, encryptedInputBytes.Length)

        'Convert the byte array back into a string.
        Return System.Text.Encoding.UTF8.GetString(decryptedOutputBytes)
    End Function

    ''' <summary>
    ''' Builds the Rijndael instance used by DecryptString. Key and IV are set to buffers of 32 and
    ''' 16 bytes, which select 256-bit keys with a 128-bit IV, and they must match whatever
    ''' encrypted the stored passwords.
    ''' </summary>
    Private Function InitializeEncryptionAlgorithm() As SymmetricAlgorithm
        'This key should obtained once, and stored so both the encryption 
        'and the decryption use the same key.

        Dim sym As SymmetricAlgorithm

        sym = Rijndael.Create()


        sym.Key = New Byte(31) {}
        sym.IV = New Byte(15) {}


        Return sym
    End Function

End Class
