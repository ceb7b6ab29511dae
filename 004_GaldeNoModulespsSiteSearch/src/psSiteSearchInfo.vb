''' <summary>
''' One site to search and index: a row of psSiteSearch as the provider reads it. The 0/1 flags are
''' Integers, as the provider and the indexer pass them; text fields start empty, as the columns do.
''' </summary>
Public Class psSiteSearchInfo

    Public Sub New()
    End Sub

    Public Property SitePKID As Integer
    Public Property ModuleId As Integer
    Public Property ItemId As Integer
    Public Property PortalId As Integer
    Public Property URL As String = ""
    Public Property EnableSpidering As Integer
    Public Property WinAuthentication As Integer
    Public Property WinDomain As String = ""
    Public Property WinUsername As String = ""
    Public Property WinPassword As String = ""
    Public Property DNNRole As String = ""
    Public Property DNNUser As String = ""
    Public Property DefaultDoc As String = ""
    Public Property Debug As Integer
    Public Property IgnoreLinkText As Integer
    Public Property DirIndexPortalAlias As String = ""
    Public Property CanonicalLinkRegEx As String = ""
    Public Property UseFileLinkTitle As Integer
    Public Property CanonicalLinkURLCaseSensitive As Integer
    Public Property IndexAnalyzer As String = ""
    Public Property CreatedByUser As Integer
    Public Property CreatedByUserName As String = ""
    Public Property CreatedDate As Date

End Class
