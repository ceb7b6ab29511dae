''' <summary>
''' Data holder for one folder chosen for indexing under a site, tying IndexFolderSiteFKID to a
''' folder ID, portal and path, with IndexFolderIsRecursive as an Integer flag. CBO fills it from
''' the readers returned by the index folder queries, and psSiteSearchController passes its fields
''' to DataProvider.AddpsSiteSearchIndexFolder.
''' </summary>
Public Class IndexFoldersInfo

#Region " Private Members "

    Private _IndexFolderPKID As Integer
    Private _IndexFolderSiteFKID As Integer
    Private _IndexFolderID As Integer
    Private _IndexFolderIsRecursive As Integer
    Private _IndexFolderPath As String
    Private _IndexFolderPathCombined As String
    Private _IndexFolderPortalId As Integer

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "

    Public Property IndexFolderPKID() As Integer
        Get
            Return _IndexFolderPKID
        End Get
        Set(ByVal value As Integer)
            _IndexFolderPKID = value
        End Set
    End Property

    Public Property IndexFolderSiteFKID() As Integer
        Get
            Return _IndexFolderSiteFKID
        End Get
        Set(ByVal value As Integer)
            _IndexFolderSiteFKID = value
        End Set
    End Property

    Public Property IndexFolderID() As Integer
        Get
            Return _IndexFolderID
        End Get
        Set(ByVal value As Integer)
            _IndexFolderID = value
        End Set
    End Property

    Public Property IndexFolderPortalId() As Integer
        Get
            Return _IndexFolderPortalId
        End Get
        Set(ByVal value As Integer)
            _IndexFolderPortalId = value
        End Set
    End Property

    Public Property IndexFolderPath() As String
        Get
            Return _IndexFolderPath
        End Get
        Set(ByVal value As String)
            _IndexFolderPath = value
        End Set
    End Property

    Public Property IndexFolderPathCombined() As String
        Get
            ' The getter always recomputes the path from IndexFolderPortalId and IndexFolderID
            ' through UtilityFunctions.GetDNNFolderPath, so it follows those two properties rather
            ' than the value last assigned; set both before reading it.
            Return UtilityFunctions.GetDNNFolderPath(Me.IndexFolderPortalId, Me.IndexFolderID)
        End Get
        Set(ByVal value As String)
            _IndexFolderPathCombined = value
        End Set
    End Property

    Public Property IndexFolderIsRecursive() As Integer
        Get
            Return _IndexFolderIsRecursive
        End Get
        Set(ByVal value As Integer)
            _IndexFolderIsRecursive = value
        End Set
    End Property


#End Region

End Class
