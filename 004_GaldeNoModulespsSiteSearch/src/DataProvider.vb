' Abstract data access contract for the site search module, with one shared concrete instance. The
' shared constructor runs once, before the class is first used, and asks the DotNetNuke reflection
' helper to create the configured "data" provider for this module. Instance then hands that object
' to every caller, such as psSiteSearchController. Each abstract member is one storage operation:
' reads return an open IDataReader for the caller to map, and writes return nothing. Yes/no
' settings travel as Integer, and callers must follow each signature's parameter order
' positionally.
Imports System
Imports System.Data

Public MustInherit Class DataProvider

    ''' <summary>
    ''' Holds the one provider created in CreateProvider; it stays Nothing until the shared
    ''' constructor has run.
    ''' </summary>
    Private Shared objProvider As DataProvider = Nothing

    '' return the provider
    Public Shared Shadows Function Instance() As DataProvider

        ' No creation happens here; the object was built by the shared constructor, so every call
        ' returns that same instance.
        Return objProvider

    End Function

    ''' <summary>
    ''' Runs once per application domain before any shared member is used, so Instance needs no lazy
    ''' check of its own.
    ''' </summary>
    Shared Sub New()
        CreateProvider()
    End Sub

    Private Shared Sub CreateProvider()
        ' If the created object does not inherit DataProvider, CType throws InvalidCastException,
        ' which surfaces from the shared constructor as a type initialization failure.
        objProvider = CType(DotNetNuke.Framework.Reflection.CreateObject("data", "GaldeNo.Modules.psSiteSearch", ""), DataProvider)
    End Sub

    '' Site Search Methods
    Public MustOverride Function GetpsSiteSearchesAll() As IDataReader

    Public MustOverride Function GetpsSiteSearches( _
	 ByVal ModuleId As Integer) As IDataReader

    Public MustOverride Function GetpsSiteSearch( _
	 ByVal ModuleId As Integer, _
	 ByVal ItemId As Integer) As IDataReader

    Public MustOverride Sub AddpsSiteSearch( _
	 ByVal ModuleId As Integer, _
     ByVal ItemID As Integer, _
     ByVal PortalId As Integer, _
     ByVal URL As String, _
     ByVal EnableSpider As Integer, _
     ByVal UserId As Integer, _
     ByVal WinAuthentication As Integer, _
     ByVal WinDomain As String, _
     ByVal WinUsername As String, _
     ByVal WinPassword As String, _
     ByVal DNNRole As String, _
     ByVal DNNUser As String, _
     ByVal DefaultDoc As String, _
     ByVal Debug As Integer, _
     ByVal IgnoreLinkText As Integer, _
     ByVal DirIndexPortalAlias As String, _
     ByVal CanonicalLinkRegEx As String, _
     ByVal UseFileLinkTitle As Integer, _
     ByVal CanonicalLinkURLCaseSensitive As Integer, _
     ByVal IndexAnalyzer As String)

    ''' <summary>
    ''' Takes the same values as AddpsSiteSearch plus SitePKID, which sits between
    ''' DirIndexPortalAlias and CanonicalLinkRegEx; positional callers must keep that order.
    ''' </summary>
    Public MustOverride Sub UpdatepsSiteSearch( _
	 ByVal ModuleId As Integer, _
	 ByVal ItemId As Integer, _
     ByVal PortalId As Integer, _
     ByVal URL As String, _
     ByVal EnableSpider As Integer, _
     ByVal UserId As Integer, _
     ByVal WinAuthentication As Integer, _
     ByVal WinDomain As String, _
     ByVal WinUsername As String, _
     ByVal WinPassword As String, _
     ByVal DNNRole As String, _
     ByVal DNNUser As String, _
     ByVal DefaultDoc As String, _
     ByVal Debug As Integer, _
     ByVal IgnoreLinkText As Integer, _
     ByVal DirIndexPortalAlias As String, _
     ByVal SitePKID As Integer, _
     ByVal CanonicalLinkRegEx As String, _
     ByVal UseFileLinkTitle As Integer, _
     ByVal CanonicalLinkURLCaseSensitive As Integer, _
     ByVal IndexAnalyzer As String)

    Public MustOverride Sub DeletepsSiteSearch( _
	 ByVal ModuleId As Integer, _
	 ByVal ItemId As Integer)

    Public MustOverride Sub UpdatepsSiteSearchSchedule(ByVal ScheduleId As Integer, ByVal FriendlyName As String)

    Public MustOverride Function GetpsSiteSearchByID(ByVal SitePKID As Integer) As IDataReader

    ''' <summary>
    ''' Returns a tab ID as a plain Integer rather than a reader; the implementation decides what
    ''' comes back for a path with no match.
    ''' </summary>
    Public MustOverride Function GetTabIDByPathCulture(ByVal intPortalID As Integer, ByVal strTabPath As String, ByVal strCultureCode As String) As Integer

    Public MustOverride Function GetTabIDByPath(ByVal intPortalID As Integer, ByVal strTabPath As String) As Integer

    Public MustOverride Function GetpsSiteSearchesByPortalID(ByVal PortalID As Integer) As IDataReader

    Public MustOverride Sub DeletepsSiteSearchBySiteID(ByVal SitePKID As Integer)

    Public MustOverride Sub UpdatepsSiteSearchQuery(ByVal SiteFKID As Integer, ByVal strQuery As String)

    ''' <summary>
    ''' OrderBy and RecordCount pass through unchanged, and the implementation decides how they sort
    ''' and limit the rows.
    ''' </summary>
    Public MustOverride Function GetpsSiteUserQueriesBySiteID(ByVal SiteID As Integer, ByVal OrderBy As String, ByVal RecordCount As Integer) As IDataReader

    Public MustOverride Function GetpsSiteSearchHostNamesBySiteID(ByVal SiteID As Integer) As IDataReader

    Public MustOverride Sub AddpsSiteSearchHostName(ByVal HostName As String, ByVal SiteFKID As Integer)

    Public MustOverride Sub DeletepsSiteSearchHostName(ByVal HostNameID As Integer)

    Public MustOverride Sub AddpsSiteSearchBadLink(ByVal StatusCode As String, _
         ByVal ParentURL As String, _
         ByVal LinkURL As String, _
         ByVal SiteID As Integer)

    Public MustOverride Function GetpsSiteSearchBadLinksBySiteID(ByVal SiteID As Integer) As IDataReader

    Public MustOverride Sub DeletepsSiteSearchBadLinks(ByVal SiteID As Integer)

    Public MustOverride Sub AddpsSiteSearchIndexFolder( _
	 ByVal IndexFolderSiteFKID As Integer, _
	 ByVal IndexFolderID As Integer, _
	 ByVal IndexFolderIsRecursive As Integer, _
     ByVal IndexFolderPath As String, _
     ByVal IndexFolderPortalId As Integer)

    Public MustOverride Function GetpsSiteSearchIndexFolderBySiteID _
     (ByVal IndexFolderSiteFKID As Integer) As IDataReader

    Public MustOverride Sub DeletepsSiteSearchIndexFolder(ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer)

    Public MustOverride Function GetpsSiteSearchIndexFolderBySiteIDFolderID _
     (ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer) As IDataReader

End Class
