''' <summary>
''' Pairs the local site's paths with the remote site's paths and address. Both start as Nothing.
''' </summary>
<Serializable()> _
Public Class SyncSitesData
    ''' <summary>
    ''' LocalSiteData is typed as the base SiteData, so it also accepts a Remote_SiteData, while
    ''' RemoteSiteData accepts only Remote_SiteData.
    ''' </summary>
    Private _localSiteData As SiteData = Nothing
    Private _remoteSiteData As Remote_SiteData = Nothing

    Public Property LocalSiteData() As SiteData
        Get
            Return _localSiteData
        End Get
        Set(ByVal value As SiteData)
            _localSiteData = value
        End Set
    End Property

    Public Property RemoteSiteData() As Remote_SiteData
        Get
            Return _remoteSiteData
        End Get
        Set(ByVal value As Remote_SiteData)
            _remoteSiteData = value
        End Set
    End Property
End Class
