''' <summary>
''' Data holder for one find-and-replace pair belonging to a site: ReplaceFind is the text to look
''' for, ReplaceWith its substitute, SiteFKID the owning site and PKID the record's own key. The
''' properties are plain get/set with no checks, so empty or Nothing strings pass through unchanged.
''' </summary>
Public Class psSiteSearchWordReplaceInfo

#Region " Private Members "

    Private _PKID As Integer
    Private _SiteFKID As Integer
    Private _ReplaceFind As String
    Private _ReplaceWith As String

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "

    Public Property PKID() As Integer
        Get
            Return _PKID
        End Get
        Set(ByVal value As Integer)
            _PKID = value
        End Set
    End Property

    Public Property SiteFKID() As Integer
        Get
            Return _SiteFKID
        End Get
        Set(ByVal value As Integer)
            _SiteFKID = value
        End Set
    End Property

    Public Property ReplaceFind() As String
        Get
            Return _ReplaceFind
        End Get
        Set(ByVal value As String)
            _ReplaceFind = value
        End Set
    End Property

    Public Property ReplaceWith() As String
        Get
            Return _ReplaceWith
        End Get
        Set(ByVal value As String)
            _ReplaceWith = value
        End Set
    End Property

#End Region

End Class
