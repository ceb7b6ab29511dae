Imports System
Imports System.Data
Imports DotNetNuke.Host

''' <summary>
''' The concrete data provider that DataProvider.Instance() creates: each member calls the stored
''' procedure of the same name (psSiteSearch.sql) on the site's MariaDB database, arguments in order.
''' </summary>
Public Class SqlDataProvider
    Inherits DataProvider

#Region " Private Methods "

    Private Shared Function CallText(ByVal ProcName As String, ByVal Count As Integer) As String
        Dim names(Count - 1) As String
        For i As Integer = 0 To Count - 1
            names(i) = "@" & i
        Next
        Return "CALL " & ProcName & "(" & String.Join(",", names) & ")"
    End Function

    ''' <summary>
    ''' The caller owns the returned reader, and closing it closes the connection. If building or
    ''' running the command fails, no reader exists to close the connection, so it is disposed here.
    ''' Throw then rethrows with the original stack.
    ''' </summary>
    Private Shared Function ExecuteReader(ByVal ProcName As String, ByVal ParamArray Values() As Object) As IDataReader
        ' The connection closes with the reader, which CBO disposes once it is filled.
        Dim con = HostDb.Open()
        Try
            Return HostDb.Command(con, CallText(ProcName, Values.Length), Values).ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            con.Dispose()
            Throw
        End Try
    End Function

    Private Shared Sub ExecuteNonQuery(ByVal ProcName As String, ByVal ParamArray Values() As Object)
        ' Connection handling is left to HostDb.Execute, and no result is returned.
        HostDb.Execute(CallText(ProcName, Values.Length), Values)
    End Sub

    Private Shared Function ExecuteInteger(ByVal ProcName As String, ByVal ParamArray Values() As Object) As Integer
        Dim result As Object = HostDb.Scalar(CallText(ProcName, Values.Length), Values)
        ' Returns -1 when Scalar gives Nothing. Other values go through Convert.ToInt32, so a
        ' numeric 7 of any integer type becomes 7.
        Return If(result Is Nothing, -1, Convert.ToInt32(result))
    End Function

#End Region

#Region " Public Methods "

    Public Overrides Function GetpsSiteSearchesAll() As IDataReader
        ' The one call with no arguments, producing "CALL GetpsSiteSearchesAll()".
        Return ExecuteReader("GetpsSiteSearchesAll")
    End Function

    Public Overrides Function GetpsSiteSearches(ByVal ModuleId As Integer) As IDataReader
        Return ExecuteReader("GetpsSiteSearches", ModuleId)
    End Function

    Public Overrides Function GetpsSiteSearch(ByVal ModuleId As Integer, ByVal ItemId As Integer) As IDataReader
        ' Both keys are passed, module first, as the procedure expects.
        Return ExecuteReader("GetpsSiteSearch", ModuleId, ItemId)
    End Function

    Public Overrides Sub AddpsSiteSearch(ByVal ModuleId As Integer, ByVal ItemID As Integer, ByVal PortalId As Integer, ByVal URL As String, ByVal EnableSpider As Integer, ByVal UserId As Integer, ByVal WinAuthentication As Integer, ByVal WinDomain As String, ByVal WinUsername As String, ByVal WinPassword As String, ByVal DNNRole As String, ByVal DNNUser As String, ByVal DefaultDoc As String, ByVal Debug As Integer, ByVal IgnoreLinkText As Integer, ByVal DirIndexPortalAlias As String, ByVal CanonicalLinkRegEx As String, ByVal UseFileLinkTitle As Integer, ByVal CanonicalLinkURLCaseSensitive As Integer, ByVal IndexAnalyzer As String)
        ' This list has no SitePKID.
        ExecuteNonQuery("AddpsSiteSearch", ModuleId, ItemID, PortalId, URL, EnableSpider, UserId, WinAuthentication, WinDomain, WinUsername, WinPassword, DNNRole, DNNUser, DefaultDoc, Debug, IgnoreLinkText, DirIndexPortalAlias, CanonicalLinkRegEx, UseFileLinkTitle, CanonicalLinkURLCaseSensitive, IndexAnalyzer)
    End Sub

    Public Overrides Sub UpdatepsSiteSearch(ByVal ModuleId As Integer, ByVal ItemId As Integer, ByVal PortalId As Integer, ByVal URL As String, ByVal EnableSpider As Integer, ByVal UserId As Integer, ByVal WinAuthentication As Integer, ByVal WinDomain As String, ByVal WinUsername As String, ByVal WinPassword As String, ByVal DNNRole As String, ByVal DNNUser As String, ByVal DefaultDoc As String, ByVal Debug As Integer, ByVal IgnoreLinkText As Integer, ByVal DirIndexPortalAlias As String, ByVal SitePKID As Integer, ByVal CanonicalLinkRegEx As String, ByVal UseFileLinkTitle As Integer, ByVal CanonicalLinkURLCaseSensitive As Integer, ByVal IndexAnalyzer As String)
        ' Unlike the add call, SitePKID sits between DirIndexPortalAlias and CanonicalLinkRegEx.
        ' Moving it would shift every later argument onto the wrong parameter.
        ExecuteNonQuery("UpdatepsSiteSearch", ModuleId, ItemId, PortalId, URL, EnableSpider, UserId, WinAuthentication, WinDomain, WinUsername, WinPassword, DNNRole, DNNUser, DefaultDoc, Debug, IgnoreLinkText, DirIndexPortalAlias, SitePKID, CanonicalLinkRegEx, UseFileLinkTitle, CanonicalLinkURLCaseSensitive, IndexAnalyzer)
    End Sub

    Public Overrides Sub DeletepsSiteSearch(ByVal ModuleId As Integer, ByVal ItemId As Integer)
        ' Removes by module and item. DeletepsSiteSearchBySiteID below removes by the site key.
        ExecuteNonQuery("DeletepsSiteSearch", ModuleId, ItemId)
    End Sub

    Public Overrides Sub UpdatepsSiteSearchSchedule(ByVal ScheduleId As Integer, ByVal FriendlyName As String)
        ExecuteNonQuery("UpdatepsSiteSearchSchedule", ScheduleId, FriendlyName)
    End Sub

    Public Overrides Function GetpsSiteSearchByID(ByVal SitePKID As Integer) As IDataReader
        ' Looks the site up by its own key, the SitePKID that Spider writes into each document's
        ' siteid field.
        Return ExecuteReader("GetpsSiteSearchByID", SitePKID)
    End Function

    Public Overrides Function GetTabIDByPathCulture(ByVal intPortalID As Integer, ByVal strTabPath As String, ByVal strCultureCode As String) As Integer
        ' The culture code is the third positional argument. A missing tab gives -1 through
        ' ExecuteInteger.
        Return ExecuteInteger("GetTabIDByPathCulture", intPortalID, strTabPath, strCultureCode)
    End Function

    Public Overrides Function GetTabIDByPath(ByVal intPortalID As Integer, ByVal strTabPath As String) As Integer
        ' Same lookup without a culture, also -1 when nothing comes back.
        Return ExecuteInteger("GetTabIDByPath", intPortalID, strTabPath)
    End Function

    Public Overrides Function GetpsSiteSearchesByPortalID(ByVal PortalID As Integer) As IDataReader
        Return ExecuteReader("GetpsSiteSearchesByPortalID", PortalID)
    End Function

    Public Overrides Sub DeletepsSiteSearchBySiteID(ByVal SitePKID As Integer)
        ExecuteNonQuery("DeletepsSiteSearchBySiteID", SitePKID)
    End Sub

    Public Overrides Sub UpdatepsSiteSearchQuery(ByVal SiteFKID As Integer, ByVal strQuery As String)
        ' Takes the site key and the query text, as the view sends for each site searched.
        ExecuteNonQuery("UpdatepsSiteSearchQuery", SiteFKID, strQuery)
    End Sub

    Public Overrides Function GetpsSiteUserQueriesBySiteID(ByVal SiteID As Integer, ByVal OrderBy As String, ByVal RecordCount As Integer) As IDataReader
        ' OrderBy and RecordCount are passed as plain values, and how they are used depends on the
        ' procedure.
        Return ExecuteReader("GetpsSiteUserQueriesBySiteID", SiteID, OrderBy, RecordCount)
    End Function

    Public Overrides Function GetpsSiteSearchHostNamesBySiteID(ByVal SiteID As Integer) As IDataReader
        Return ExecuteReader("GetpsSiteSearchHostNamesBySiteID", SiteID)
    End Function

    Public Overrides Sub AddpsSiteSearchHostName(ByVal HostName As String, ByVal SiteFKID As Integer)
        ExecuteNonQuery("AddpsSiteSearchHostName", HostName, SiteFKID)
    End Sub

    Public Overrides Sub DeletepsSiteSearchHostName(ByVal HostNameID As Integer)
        ExecuteNonQuery("DeletepsSiteSearchHostName", HostNameID)
    End Sub

    Public Overrides Sub AddpsSiteSearchBadLink(ByVal StatusCode As String, ByVal ParentURL As String, ByVal LinkURL As String, ByVal SiteID As Integer)
        ' StatusCode is text because a BadLink can hold either an HTTP number or a status name.
        ExecuteNonQuery("AddpsSiteSearchBadLink", StatusCode, ParentURL, LinkURL, SiteID)
    End Sub

    Public Overrides Function GetpsSiteSearchBadLinksBySiteID(ByVal SiteID As Integer) As IDataReader
        Return ExecuteReader("GetpsSiteSearchBadLinksBySiteID", SiteID)
    End Function

    Public Overrides Sub DeletepsSiteSearchBadLinks(ByVal SiteID As Integer)
        ' Clears every bad link stored for the site in one call.
        ExecuteNonQuery("DeletepsSiteSearchBadLinks", SiteID)
    End Sub

    Public Overrides Sub AddpsSiteSearchIndexFolder(ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer, ByVal IndexFolderIsRecursive As Integer, ByVal IndexFolderPath As String, ByVal IndexFolderPortalId As Integer)
        ' The recursive flag is an Integer 0/1 like the other flags, and the folder's path and
        ' portal are stored with it.
        ExecuteNonQuery("AddpsSiteSearchIndexFolder", IndexFolderSiteFKID, IndexFolderID, IndexFolderIsRecursive, IndexFolderPath, IndexFolderPortalId)
    End Sub

    Public Overrides Function GetpsSiteSearchIndexFolderBySiteID(ByVal IndexFolderSiteFKID As Integer) As IDataReader
        Return ExecuteReader("GetpsSiteSearchIndexFolderBySiteID", IndexFolderSiteFKID)
    End Function

    Public Overrides Sub DeletepsSiteSearchIndexFolder(ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer)
        ' Needs both the site key and the folder ID, so only that one folder entry of the site is
        ' removed.
        ExecuteNonQuery("DeletepsSiteSearchIndexFolder", IndexFolderSiteFKID, IndexFolderID)
    End Sub

    Public Overrides Function GetpsSiteSearchIndexFolderBySiteIDFolderID(ByVal IndexFolderSiteFKID As Integer, ByVal IndexFolderID As Integer) As IDataReader
        ' Same key pair as the delete, reading the single entry back.
        Return ExecuteReader("GetpsSiteSearchIndexFolderBySiteIDFolderID", IndexFolderSiteFKID, IndexFolderID)
    End Function

#End Region

End Class
