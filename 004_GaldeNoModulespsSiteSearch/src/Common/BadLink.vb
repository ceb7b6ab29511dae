' Holds one bad-link record: the status code reported, the URL of the page containing the link,
' the link's own URL and the owning site's ID. psSiteSearchController stores it through
' AddpsSiteSearchBadLink and rebuilds it with CBO, which fills properties by name.
Namespace Common
Public Class BadLink

    Private _StatusCode As String
    Private _ParentURL As String
    Private _LinkURL As String
    Private _SiteID As Integer

    Public Sub New()

    End Sub

    Public Property StatusCode() As String
        Get
            Return _StatusCode
        End Get
        Set(ByVal value As String)
            _StatusCode = value
        End Set
    End Property

    Public Property LinkURL() As String
        Get
            Return _LinkURL
        End Get
        Set(ByVal value As String)
            _LinkURL = value
        End Set
    End Property

    Public Property ParentURL() As String
        Get
            Return _ParentURL
        End Get
        Set(ByVal value As String)
            _ParentURL = value
        End Set
    End Property

    Public Property SiteID() As Integer
        Get
            Return _SiteID
        End Get
        Set(ByVal value As Integer)
            _SiteID = value
        End Set
    End Property

End Class

End Namespace
