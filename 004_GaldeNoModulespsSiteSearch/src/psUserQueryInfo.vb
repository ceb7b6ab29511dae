''' <summary>
''' Data holder for one stored search query of a site, filled by CBO from
''' GetpsSiteUserQueriesBySiteID, which matches reader columns to these property names. QueryCount
''' and QueryDateUpdated hold the counter and last-update time exactly as read; the class computes
''' neither.
''' </summary>
Public Class psUserQueryInfo

#Region " Private Members "

    Private _QuerySiteFKID As Integer
    Private _QueryText As String
    Private _QueryDateUpdated As Date
    Private _QueryCount As Integer

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

#End Region

#Region " Properties "

    Public Property QuerySiteFKID() As Integer
        Get
            Return _QuerySiteFKID
        End Get
        Set(ByVal value As Integer)
            _QuerySiteFKID = value
        End Set
    End Property

    Public Property QueryText() As String
        Get
            Return _QueryText
        End Get
        Set(ByVal value As String)
            _QueryText = value
        End Set
    End Property

    ''' <summary>
    ''' Date is a value type, so a row without this column leaves Date's default value here rather
    ''' than Nothing.
    ''' </summary>
    Public Property QueryDateUpdated() As Date
        Get
            Return _QueryDateUpdated
        End Get
        Set(ByVal value As Date)
            _QueryDateUpdated = value
        End Set
    End Property

    Public Property QueryCount() As Integer
        Get
            Return _QueryCount
        End Get
        Set(ByVal value As Integer)
            _QueryCount = value
        End Set
    End Property

#End Region

End Class
