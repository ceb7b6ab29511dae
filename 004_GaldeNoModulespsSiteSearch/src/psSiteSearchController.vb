' Business layer for the site search module: each public method forwards to the DataProvider
' singleton. For reads, it turns the returned IDataReader into psSiteSearchInfo, psHostNameInfo,
' BadLink, IndexFoldersInfo or psUserQueryInfo objects with CBO, which maps columns to properties
' by name. Writes take an info object and unpack its properties in the provider's parameter order;
' several skip the call when a required text is blank or the object is Nothing. ExportModule and
' ImportModule implement IPortable, writing a subset of site settings as XML and reading those
' elements back into new records through AddpsSiteSearch.
Imports System
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports DotNetNuke
Imports DotNetNuke.Common
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Entities.Modules.Definitions
Imports DotNetNuke.Services.Search
Imports DotNetNuke.Services.Localization
Imports System.Web.HttpContext

Public Class psSiteSearchController
    Implements IPortable

#Region " Public Methods "

    Public Function GetpsSiteSearchesAll() As List(Of psSiteSearchInfo)
        Return CBO.FillCollection(Of psSiteSearchInfo)(DataProvider.Instance().GetpsSiteSearchesAll)
    End Function

    Public Function GetpsSiteSearches(ByVal ModuleId As Integer) As List(Of psSiteSearchInfo)

        Return CBO.FillCollection(Of psSiteSearchInfo)(DataProvider.Instance().GetpsSiteSearches(ModuleId))

    End Function
    ''' <summary>
    ''' CBO.FillObject returns Nothing when the reader has no row, so callers must check the result
    ''' before using it.
    ''' </summary>
    Public Function GetpsSiteSearch(ByVal ModuleId As Integer, ByVal ItemId As Integer) As psSiteSearchInfo
        Return CBO.FillObject(Of psSiteSearchInfo)(DataProvider.Instance().GetpsSiteSearch(ModuleId, ItemId))
    End Function

    Public Function GetpsSiteSearchByID(ByVal SitePKID As Integer) As psSiteSearchInfo
        Return CBO.FillObject(Of psSiteSearchInfo)(DataProvider.Instance().GetpsSiteSearchByID(SitePKID))
    End Function
    Public Sub AddpsSiteSearch(ByVal objpsSiteSearch As psSiteSearchInfo)

        ' A blank or whitespace-only URL makes the insert a silent no-op. URL must not be Nothing,
        ' since Trim would then throw.
        If objpsSiteSearch.URL.Trim() <> "" Then
            ' Arguments are positional and must match DataProvider.AddpsSiteSearch exactly;
            ' CreatedByUser fills the UserId parameter, and the Integer flags go through
            ' unchanged.
            DataProvider.Instance().AddpsSiteSearch( _
                objpsSiteSearch.ModuleId, _
           objpsSiteSearch.ItemId, objpsSiteSearch.PortalId, objpsSiteSearch.URL, _
          objpsSiteSearch.EnableSpidering, objpsSiteSearch.CreatedByUser, _
          objpsSiteSearch.WinAuthentication, objpsSiteSearch.WinDomain, objpsSiteSearch.WinUsername, _
          objpsSiteSearch.WinPassword, objpsSiteSearch.DNNRole, objpsSiteSearch.DNNUser, objpsSiteSearch.DefaultDoc, _
          objpsSiteSearch.Debug, objpsSiteSearch.IgnoreLinkText, objpsSiteSearch.DirIndexPortalAlias, objpsSiteSearch.CanonicalLinkRegEx, _
          objpsSiteSearch.UseFileLinkTitle, objpsSiteSearch.CanonicalLinkURLCaseSensitive, objpsSiteSearch.IndexAnalyzer)
        End If

    End Sub

    Public Sub UpdatepsSiteSearch(ByVal objpsSiteSearch As psSiteSearchInfo)

        ' Applies the same blank-URL rule as AddpsSiteSearch, so an update that clears the URL is
        ' dropped rather than stored.
        If objpsSiteSearch.URL.Trim() <> "" Then
            ' SitePKID is placed after DirIndexPortalAlias to follow the update signature; moving
            ' it would shift every later value into the wrong column.
            DataProvider.Instance().UpdatepsSiteSearch( _
                objpsSiteSearch.ModuleId, _
                objpsSiteSearch.ItemId, _
          objpsSiteSearch.PortalId, objpsSiteSearch.URL, objpsSiteSearch.EnableSpidering, objpsSiteSearch.CreatedByUser, _
          objpsSiteSearch.WinAuthentication, objpsSiteSearch.WinDomain, objpsSiteSearch.WinUsername, objpsSiteSearch.WinPassword, _
          objpsSiteSearch.DNNRole, objpsSiteSearch.DNNUser, objpsSiteSearch.DefaultDoc, _
          objpsSiteSearch.Debug, objpsSiteSearch.IgnoreLinkText, objpsSiteSearch.DirIndexPortalAlias, objpsSiteSearch.SitePKID, _
          objpsSiteSearch.CanonicalLinkRegEx, objpsSiteSearch.UseFileLinkTitle, objpsSiteSearch.CanonicalLinkURLCaseSensitive, _
          objpsSiteSearch.IndexAnalyzer)
        End If

    End Sub

    Public Sub DeletepsSiteSearch(ByVal ModuleId As Integer, ByVal ItemId As Integer)

        DataProvider.Instance().DeletepsSiteSearch( _
          ModuleId, _
          ItemId)

    End Sub

    Public Sub UpdatepsSiteSearchSchedule(ByVal ScheduleId As Integer, ByVal FriendlyName As String)

        ' A blank FriendlyName skips the update, leaving the schedule unchanged.
        If FriendlyName.Trim() <> "" Then
            DataProvider.Instance().UpdatepsSiteSearchSchedule( _
                ScheduleId, _
                FriendlyName)
        End If

    End Sub

    Public Function GetTabIDByPathCulture(ByVal PortalID As Integer, ByVal strTabPath As String, ByVal strCultureCode As String) As Integer
        Return DataProvider.Instance().GetTabIDByPathCulture(PortalID, strTabPath, strCultureCode)
    End Function

    Public Function GetTabIDByPath(ByVal PortalID As Integer, ByVal strTabPath As String) As Integer
        Return DataProvider.Instance().GetTabIDByPath(PortalID, strTabPath)
    End Function

    Public Function GetpsSiteSearchesByPortalID(ByVal PortalID As Integer) As List(Of psSiteSearchInfo)
        Return CBO.FillCollection(Of psSiteSearchInfo)(DataProvider.Instance().GetpsSiteSearchesByPortalID(PortalID))
    End Function
    Public Sub DeletepsSiteSearchBySiteID(ByVal SitePKID As Integer)
        DataProvider.Instance().DeletepsSiteSearchBySiteID(SitePKID)
    End Sub
    ''' <summary>
    ''' The parameters have no declared types, so they are Object and the calls on them are
    ''' late-bound.
    ''' </summary>
    Public Sub UpdatepsSiteSearchQuery(ByVal intSiteID, ByVal strQuery)
        ' Because "And" evaluates both sides, Trim runs even when intSiteID is invalid. A query is
        ' stored only for a positive site ID: intSiteID 0 with "news" is dropped, while intSiteID
        ' 3 with "news" is stored.
        If strQuery.Trim <> "" And intSiteID > 0 Then
            DataProvider.Instance().UpdatepsSiteSearchQuery(intSiteID, strQuery)
        End If
    End Sub
    Public Function GetpsSiteUserQueriesBySiteID(ByVal SiteID As Integer, ByVal OrderBy As String, ByVal RecordCount As Integer) As List(Of psUserQueryInfo)
        Return CBO.FillCollection(Of psUserQueryInfo)(DataProvider.Instance().GetpsSiteUserQueriesBySiteID(SiteID, OrderBy, RecordCount))
    End Function
    Public Function GetpsSiteSearchHostNamesBySiteID(ByVal SiteID As Integer) As List(Of psHostNameInfo)

        Return CBO.FillCollection(Of psHostNameInfo)(DataProvider.Instance().GetpsSiteSearchHostNamesBySiteID(SiteID))

    End Function

    ''' <summary>
    ''' Only HostName and SiteFKID are sent; a blank HostName is skipped, and a Nothing HostName
    ''' throws at Trim.
    ''' </summary>
    Public Sub AddpsSiteSearchHostName(ByVal objpsSiteSearchHostName As psHostNameInfo)
        If objpsSiteSearchHostName.HostName.Trim() <> "" Then
            DataProvider.Instance().AddpsSiteSearchHostName(objpsSiteSearchHostName.HostName, objpsSiteSearchHostName.SiteFKID)
        End If
    End Sub
    Public Sub DeletepsSiteSearchHostName(ByVal HostNameID As Integer)

        DataProvider.Instance().DeletepsSiteSearchHostName(HostNameID)

    End Sub

    Public Sub AddpsSiteSearchBadLink(ByVal objBadLink As Common.BadLink)

        ' Only a Nothing object is filtered out; the individual fields reach the provider
        ' unchecked.
        If Not objBadLink Is Nothing Then
            DataProvider.Instance().AddpsSiteSearchBadLink(objBadLink.StatusCode, objBadLink.ParentURL, objBadLink.LinkURL, objBadLink.SiteID)
        End If

    End Sub

    Public Function GetpsSiteSearchBadLinks(ByVal SiteID As Integer) As List(Of Common.BadLink)

        Return CBO.FillCollection(Of Common.BadLink)(DataProvider.Instance().GetpsSiteSearchBadLinksBySiteID(SiteID))

    End Function

    Public Sub DeletepsSiteSearchBadLinks(ByVal SiteID As Integer)

        DataProvider.Instance().DeletepsSiteSearchBadLinks(SiteID)

    End Sub

    Public Sub AddpsSiteSearchIndexFolder(ByVal objIndexFolder As IndexFoldersInfo)

        If Not objIndexFolder Is Nothing Then
            DataProvider.Instance().AddpsSiteSearchIndexFolder(objIndexFolder.IndexFolderSiteFKID, _
                                                               objIndexFolder.IndexFolderID, _
                                                               objIndexFolder.IndexFolderIsRecursive, _
                                                               objIndexFolder.IndexFolderPath, _
                                                               objIndexFolder.IndexFolderPortalId)
        End If

    End Sub

    Public Function GetpsSiteSearchIndexFolderBySiteID(ByVal IndexFolderSiteFKID As Integer) As List(Of IndexFoldersInfo)

        Return CBO.FillCollection(Of IndexFoldersInfo)(DataProvider.Instance().GetpsSiteSearchIndexFolderBySiteID(IndexFolderSiteFKID))

    End Function

    Public Sub DeletepsSiteSearchIndexFolder(ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer)

        DataProvider.Instance().DeletepsSiteSearchIndexFolder(IndexFolderSiteFKID, IndexFolderID)

    End Sub

    ''' <summary>
    ''' Returns a list even though site and folder ID together pick out one folder, so callers read
    ''' the first entry or treat an empty list as "not configured".
    ''' </summary>
    Public Function GetpsSiteSearchIndexFolderBySiteIDFolderID(ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer) As List(Of IndexFoldersInfo)

        Return CBO.FillCollection(Of IndexFoldersInfo)(DataProvider.Instance().GetpsSiteSearchIndexFolderBySiteIDFolderID(IndexFolderSiteFKID, IndexFolderID))

    End Function

#End Region

#Region " Optional Interfaces "

    ''' <summary>
    ''' Returns an empty string when the module has no records; otherwise it returns one
    ''' psSiteSearches element holding a psSiteSearch element per record.
    ''' </summary>
    Function ExportModule(ByVal ModuleID As Integer) As String Implements IPortable.ExportModule

        Dim strXML As String = ""

        Dim colpsSiteSearches As List(Of psSiteSearchInfo) = GetpsSiteSearches(ModuleID)
        If colpsSiteSearches.Count <> 0 Then
            strXML += "<psSiteSearches>"

            For Each objpsSiteSearch As psSiteSearchInfo In colpsSiteSearches
                strXML += "<psSiteSearch>"
                ' Each value is XML-encoded so markup characters in URLs or patterns cannot break
                ' the document. Integer flags become text through implicit conversion.
                ' Credentials, role, user, analyzer and case-sensitivity settings are not written,
                ' so an import leaves them at their defaults.
                strXML += "<url>" & XmlUtils.XMLEncode(objpsSiteSearch.URL) & "</url>"
                strXML += "<enablespidering>" & XmlUtils.XMLEncode(objpsSiteSearch.EnableSpidering) & "</enablespidering>"
                strXML += "<debug>" & XmlUtils.XMLEncode(objpsSiteSearch.Debug) & "</debug>"
                strXML += "<defaultdoc>" & XmlUtils.XMLEncode(objpsSiteSearch.DefaultDoc) & "</defaultdoc>"
                strXML += "<ignorelinktext>" & XmlUtils.XMLEncode(objpsSiteSearch.IgnoreLinkText) & "</ignorelinktext>"
                strXML += "<dirindexportalalias>" & XmlUtils.XMLEncode(objpsSiteSearch.DirIndexPortalAlias) & "</dirindexportalalias>"
                strXML += "<canonicallink>" & XmlUtils.XMLEncode(objpsSiteSearch.CanonicalLinkRegEx) & "</canonicallink>"
                strXML += "<usefilelinktitle>" & XmlUtils.XMLEncode(objpsSiteSearch.UseFileLinkTitle) & "</usefilelinktitle>"
                strXML += "</psSiteSearch>"
            Next

            strXML += "</psSiteSearches>"
        End If

        Return strXML

    End Function

    Sub ImportModule(ByVal ModuleID As Integer, ByVal Content As String, ByVal Version As String, ByVal UserId As Integer) Implements IPortable.ImportModule

        ' GetContent locates the psSiteSearches node in the supplied content, and each
        ' psSiteSearch child becomes one new record.
        Dim xmlpsSiteSearches As XmlNode = DotNetNuke.Common.Globals.GetContent(Content, "psSiteSearches")
        Dim xmlpsSiteSearch As XmlNode
        For Each xmlpsSiteSearch In xmlpsSiteSearches.SelectNodes("psSiteSearch")
            Dim objpsSiteSearch As New psSiteSearchInfo

            objpsSiteSearch.ModuleId = ModuleID
            ' Every element named here must be present: a missing one makes SelectSingleNode
            ' return Nothing and InnerText throw. The numeric elements must hold text that CInt
            ' accepts, as ExportModule writes them.
            objpsSiteSearch.URL = xmlpsSiteSearch.SelectSingleNode("url").InnerText
            objpsSiteSearch.EnableSpidering = CInt(xmlpsSiteSearch.SelectSingleNode("enablespidering").InnerText)
            objpsSiteSearch.Debug = CInt(xmlpsSiteSearch.SelectSingleNode("debug").InnerText)
            objpsSiteSearch.DefaultDoc = xmlpsSiteSearch.SelectSingleNode("defaultdoc").InnerText
            objpsSiteSearch.IgnoreLinkText = CInt(xmlpsSiteSearch.SelectSingleNode("ignorelinktext").InnerText)
            objpsSiteSearch.DirIndexPortalAlias = xmlpsSiteSearch.SelectSingleNode("dirindexportalalias").InnerText
            objpsSiteSearch.CanonicalLinkRegEx = xmlpsSiteSearch.SelectSingleNode("canonicallink").InnerText
            objpsSiteSearch.UseFileLinkTitle = CInt(xmlpsSiteSearch.SelectSingleNode("usefilelinktitle").InnerText)
            ' Imported records are attributed to the importing user, and ItemId and PortalId keep
            ' their defaults.
            objpsSiteSearch.CreatedByUser = UserId

            ' A record with a blank URL is silently skipped by AddpsSiteSearch's own check.
            AddpsSiteSearch(objpsSiteSearch)

        Next

    End Sub

#End Region

End Class
