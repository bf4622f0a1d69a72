''' <summary>
''' Holds a set of path strings for a site: the asset library, public and private assets, the site
''' and the web site, uploaded files and images, and the work area. Each property stores and returns
''' its value unchanged, with no path joining, trailing-slash handling or existence check.
''' Remote_SiteData inherits this class to add a remote address, and SyncSitesData keeps one of each
''' kind.
''' </summary>
<Serializable()> _
Public Class SiteData
    ''' <summary>
    ''' Every path starts as String.Empty, so reading one that was never set gives an empty string
    ''' rather than Nothing, unless a caller assigns Nothing.
    ''' </summary>
    Private m_AssetLibraryPath As String = String.Empty
    Private m_AssetsPath As String = String.Empty
    Private m_PrivateAssetsPath As String = String.Empty
    ''' <summary>
    ''' SitePath and WebSitePath are separate fields, and setting one never updates the other.
    ''' </summary>
    Private m_SitePath As String = String.Empty
    Private m_WebSitePath As String = String.Empty
    Private m_UploadedFilesPath As String = String.Empty
    Private m_UploadedImagesPath As String = String.Empty
    Private m_WorkareaPath As String = String.Empty

    Public Property AssetLibraryPath() As String
        Get
            Return m_AssetLibraryPath
        End Get
        Set(ByVal value As String)
            m_AssetLibraryPath = value
        End Set
    End Property

    Public Property AssetsPath() As String
        Get
            Return m_AssetsPath
        End Get
        Set(ByVal value As String)
            m_AssetsPath = value
        End Set
    End Property

    Public Property PrivateAssetsPath() As String
        Get
            Return m_PrivateAssetsPath
        End Get
        Set(ByVal value As String)
            m_PrivateAssetsPath = value
        End Set
    End Property

    Public Property SitePath() As String
        Get
            Return m_SitePath
        End Get
        Set(ByVal value As String)
            m_SitePath = value
        End Set
    End Property

    Public Property WebSitePath() As String
        Get
            Return m_WebSitePath
        End Get
        Set(ByVal value As String)
            m_WebSitePath = value
        End Set
    End Property

    Public Property UploadedFilesPath() As String
        Get
            Return m_UploadedFilesPath
        End Get
        Set(ByVal value As String)
            m_UploadedFilesPath = value
        End Set
    End Property

    Public Property UploadedImagesPath() As String
        Get
            Return m_UploadedImagesPath
        End Get
        Set(ByVal value As String)
            m_UploadedImagesPath = value
        End Set
    End Property

    Public Property WorkareaPath() As String
        Get
            Return m_WorkareaPath
        End Get
        Set(ByVal value As String)
            m_WorkareaPath = value
        End Set
    End Property
End Class
