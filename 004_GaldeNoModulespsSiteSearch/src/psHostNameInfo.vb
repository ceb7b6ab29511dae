''' <summary>
''' Data holder for one host name attached to a site through SiteFKID, with HostNameID as its own
''' key. CBO fills it from GetpsSiteSearchHostNamesBySiteID, while AddpsSiteSearchHostName sends
''' only HostName and SiteFKID, so HostNameID matters only for deletion.
''' </summary>
Public Class psHostNameInfo

#Region " Private Members "

    Private _HostNameID As Integer
    Private _HostName As String
    Private _SiteFKID As Integer

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "

    Public Property HostNameID() As Integer
        Get
            Return _HostNameID
        End Get
        Set(ByVal value As Integer)
            _HostNameID = value
        End Set
    End Property

    Public Property HostName() As String
        Get
            Return _HostName
        End Get
        Set(ByVal value As String)
            _HostName = value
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

#End Region

End Class
