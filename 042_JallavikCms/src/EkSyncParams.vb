' Carries the options for one synchronization schedule between a local and a remote site, as a
' serializable object of plain properties with no validation. String fields start as String.Empty,
' and the sync flags start False except SyncAssetLibrary, which starts True. The conflict policy,
' direction and scope filter are enums that default to DestinationWins, bidirectional and none.
' SyncScopeFilterList is a separate free-text string. Nothing here checks that the URLs are well
' formed or that any sync flag is set.
Option Strict On
Option Explicit On
Option Infer Off

<Serializable()> Public Class EkSyncParams

#Region "Properties"
    Public Property ScheduleId() As Int64
        Get
            Return m_scheduleId
        End Get
        Set(ByVal Value As Int64)
            m_scheduleId = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero by default; the setter accepts any Int64, including negative values.
    ''' </summary>
    Private m_scheduleId As Int64 = 0

    Public Property ScheduleName() As String
        Get
            Return m_scheduleName
        End Get
        Set(ByVal Value As String)
            m_scheduleName = Value
        End Set
    End Property
    Private m_scheduleName As String = String.Empty

    Public Property LocalSiteName() As String
        Get
            Return m_localSiteName
        End Get
        Set(ByVal Value As String)
            m_localSiteName = Value
        End Set
    End Property
    Private m_localSiteName As String = String.Empty

    Public Property RemoteSiteName() As String
        Get
            Return m_remoteSiteName
        End Get
        Set(ByVal Value As String)
            m_remoteSiteName = Value
        End Set
    End Property
    Private m_remoteSiteName As String = String.Empty

    ''' <summary>
    ''' Stored exactly as given; no trimming, trailing-slash handling or URL parsing happens in this
    ''' class.
    ''' </summary>
    Public Property RemoteUrl() As String
        Get
            Return m_remoteUrl
        End Get
        Set(ByVal Value As String)
            m_remoteUrl = Value
        End Set
    End Property
    Private m_remoteUrl As String = String.Empty

    Public Property SiteUrl() As String
        Get
            Return m_siteUrl
        End Get
        Set(ByVal Value As String)
            m_siteUrl = Value
        End Set
    End Property
    Private m_siteUrl As String = String.Empty

    Public Property SyncAssets() As Boolean
        Get
            Return m_syncassets
        End Get
        Set(ByVal Value As Boolean)
            m_syncassets = Value
        End Set
    End Property
    Private m_syncassets As Boolean = False

    Public Property SyncWorkArea() As Boolean
        Get
            Return m_syncWorkArea
        End Get
        Set(ByVal Value As Boolean)
            m_syncWorkArea = Value
        End Set
    End Property
    Private m_syncWorkArea As Boolean = False

    Public Property SyncUploadedImages() As Boolean
        Get
            Return m_syncUploadedImages
        End Get
        Set(ByVal Value As Boolean)
            m_syncUploadedImages = Value
        End Set
    End Property
    Private m_syncUploadedImages As Boolean = False

    Public Property SyncDatabase() As Boolean
        Get
            Return m_syncDatabase
        End Get
        Set(ByVal Value As Boolean)
            m_syncDatabase = Value
        End Set
    End Property
    Private m_syncDatabase As Boolean = False

    Public Property SyncPrivateAssets() As Boolean
        Get
            Return m_syncPrivateAssets
        End Get
        Set(ByVal Value As Boolean)
            m_syncPrivateAssets = Value
        End Set
    End Property
    Private m_syncPrivateAssets As Boolean = False

    Public Property SyncTemplates() As Boolean
        Get
            Return m_syncTemplates
        End Get
        Set(ByVal Value As Boolean)
            m_syncTemplates = Value
        End Set
    End Property
    Private m_syncTemplates As Boolean = False

    Public Property SyncUploadedFiles() As Boolean
        Get
            Return m_syncUploadedFiles
        End Get
        Set(ByVal Value As Boolean)
            m_syncUploadedFiles = Value
        End Set
    End Property
    Private m_syncUploadedFiles As Boolean = False

    Public Property SyncCSS() As Boolean
        Get
            Return m_syncCss
        End Get
        Set(ByVal Value As Boolean)
            m_syncCss = Value
        End Set
    End Property
    Private m_syncCss As Boolean = False

    Public Property SyncJavascript() As Boolean
        Get
            Return m_syncJavascript
        End Get
        Set(ByVal Value As Boolean)
            m_syncJavascript = Value
        End Set
    End Property
    Private m_syncJavascript As Boolean = False

    Public Property SyncAssetLibrary() As Boolean
        Get
            Return m_syncAssetLibrary
        End Get
        Set(ByVal Value As Boolean)
            m_syncAssetLibrary = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the only sync flag that starts True, so a new instance includes the asset library
    ''' until a caller clears it.
    ''' </summary>
    Private m_syncAssetLibrary As Boolean = True

    ''' <summary>
    ''' The property shares its name with its enum type, so inside this class an unqualified
    ''' ConflictResolutionPolicy names the property. That is why the default below spells out
    ''' Jallavik.Cms.ConflictResolutionPolicy.
    ''' </summary>
    Public Property ConflictResolutionPolicy() As ConflictResolutionPolicy
        Get
            Return m_conflictPolicy
        End Get
        Set(ByVal Value As ConflictResolutionPolicy)
            m_conflictPolicy = Value
        End Set
    End Property
    Private m_conflictPolicy As ConflictResolutionPolicy = Jallavik.Cms.ConflictResolutionPolicy.DestinationWins

    Public Property SyncDirection() As SyncDirection
        Get
            Return m_syncDirection
        End Get
        Set(ByVal Value As SyncDirection)
            m_syncDirection = Value
        End Set
    End Property
    ''' <summary>
    ''' Qualified for the same reason as the conflict policy: SyncDirection on its own would mean
    ''' the property.
    ''' </summary>
    Private m_syncDirection As SyncDirection = Jallavik.Cms.SyncDirection.bidirectional

    Public Property SyncScopeFilter() As ScopeFilter
        Get
            Return m_syncFilter
        End Get
        Set(ByVal Value As ScopeFilter)
            m_syncFilter = Value
        End Set
    End Property
    ''' <summary>
    ''' No property is named ScopeFilter, so this enum needs no qualification.
    ''' </summary>
    Private m_syncFilter As ScopeFilter = ScopeFilter.none

    Public Property SyncScopeFilterList() As String
        Get
            Return m_syncFilterList
        End Get
        Set(ByVal Value As String)
            m_syncFilterList = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as one string; this class does no splitting or parsing of its entries.
    ''' </summary>
    Private m_syncFilterList As String = String.Empty

#End Region
End Class
