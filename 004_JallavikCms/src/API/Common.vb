' Exposes a CommonApi's application paths, engine object references, request data and display and
' site settings through a subclass of CmsApi. Every member forwards to the inherited
' CommonAPIInstance getter, so all reads and writes hit the same lazily created CommonApi. When
' that getter builds the instance, it sets the request's CallerId and UserId to
' EkConstants.InternalAdmin and its UniqueId to zero. Settings written here reach the other API
' objects only through the base CopyProperties, which the base's other API getters run each time
' they return an instance. Values outside that copy list stay on the shared instance alone.
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content

Namespace API


    ''' <summary>
    ''' Provides properties and methods for common information 
    ''' </summary>
    Public Class Common
        Inherits CmsApi

        ''' <summary>
        ''' The base constructor reads the current request through RequestInformationManager and
        ''' keeps its user and unique ID in actualUserID and actualUniqueID; no CommonApi exists yet
        ''' at this point.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The first access to any member of this class creates the shared CommonApi. Before
        ''' replacing that instance's IDs, creation copies the instance's request user and unique ID
        ''' into actualUserID and actualUniqueID, so the base UserId can change after this first
        ''' call.
        ''' </summary>
        Public ReadOnly Property AppeWebPath() As String
            Get
                Return CommonAPIInstance.AppeWebPath
            End Get
        End Property

        Public ReadOnly Property AppImgPath() As String
            Get
                Return CommonAPIInstance.AppImgPath
            End Get
        End Property

        Public ReadOnly Property ApplicationPath() As String
            Get
                Return CommonAPIInstance.ApplicationPath
            End Get
        End Property

        Public ReadOnly Property AppName() As String
            Get
                Return CommonAPIInstance.AppName
            End Get
        End Property

        Public ReadOnly Property AppPath() As String
            Get
                Return CommonAPIInstance.AppPath
            End Get
        End Property

        Public ReadOnly Property AppXSLTPath() As String
            Get
                Return CommonAPIInstance.AppXSLTPath
            End Get
        End Property

        Public ReadOnly Property AuthProtocol() As String
            Get
                Return CommonAPIInstance.AuthProtocol
            End Get
        End Property

        Public ReadOnly Property DefaultContentLanguage() As Integer
            Get
                Return CommonAPIInstance.DefaultContentLanguage
            End Get
        End Property

        Public ReadOnly Property DisplayTransText() As Boolean
            Get
                Return CommonAPIInstance.DisplayTransText
            End Get
        End Property

        Public ReadOnly Property EkAdUserRef() As Jallavik.Cms.User.EkADUser
            Get
                Return CommonAPIInstance.EkAdUserRef
            End Get
        End Property

        Public ReadOnly Property EkAnalyticsRef() As Jallavik.Cms.EkAnalytics
            Get
                Return CommonAPIInstance.EkAnalyticsRef
            End Get
        End Property

        Public ReadOnly Property EkContentRef() As Jallavik.Cms.Content.EkContent
            Get
                Return CommonAPIInstance.EkContentRef
            End Get
        End Property

        Public ReadOnly Property EkDTSelectorRef() As Jallavik.Cms.EkDTSelector
            Get
                Return CommonAPIInstance.EkDTSelectorRef
            End Get
        End Property

        Public ReadOnly Property EkFontRef() As Jallavik.Cms.Font.EkFont
            Get
                Return CommonAPIInstance.EkFontRef
            End Get
        End Property

        Public ReadOnly Property EkLibraryRef() As Jallavik.Cms.Library.EkLibrary
            Get
                Return CommonAPIInstance.EkLibraryRef
            End Get
        End Property

        Public ReadOnly Property EkMailRef() As Jallavik.Cms.Common.EkMailService
            Get
                Return CommonAPIInstance.EkMailRef
            End Get
        End Property

        Public ReadOnly Property EkModuleRef() As Jallavik.Cms.Modules.EkModule
            Get
                Return CommonAPIInstance.EkModuleRef
            End Get
        End Property

        Public ReadOnly Property EkMsgRef() As Jallavik.Cms.Common.EkMessageHelper
            Get
                Return CommonAPIInstance.EkMsgRef
            End Get
        End Property

        Public ReadOnly Property EkSiteRef() As Jallavik.Cms.Site.EkSite
            Get
                Return CommonAPIInstance.EkSiteRef
            End Get
        End Property

        Public ReadOnly Property EkTaskhistoryRef() As Jallavik.Cms.Content.EkTaskHistory
            Get
                Return CommonAPIInstance.EkTaskhistoryRef
            End Get
        End Property

        Public ReadOnly Property EkTaskRef() As Jallavik.Cms.Content.EkTask
            Get
                Return CommonAPIInstance.EkTaskRef
            End Get
        End Property

        Public ReadOnly Property EkTaskTypeRef() As Jallavik.Cms.Content.EkTaskType
            Get
                Return CommonAPIInstance.EkTaskTypeRef
            End Get
        End Property

        ''' <summary>
        ''' Typed as Object, so callers must cast the result before using any toolbar members.
        ''' </summary>
        Public ReadOnly Property EkToolbarRef() As Object
            Get
                Return CommonAPIInstance.EkToolbarRef
            End Get
        End Property

        Public ReadOnly Property EkUserRef() As Jallavik.Cms.User.EkUser
            Get
                Return CommonAPIInstance.EkUserRef
            End Get
        End Property

        Public ReadOnly Property EkXmlIndexingRef() As Jallavik.Cms.Content.EkXmlIndexing
            Get
                Return CommonAPIInstance.EkXmlIndexingRef
            End Get
        End Property

        ''' <summary>
        ''' Returned as an Integer rather than a Boolean, so callers compare it against a number
        ''' instead of testing it as a flag.
        ''' </summary>
        Public ReadOnly Property EnableMultilingual() As Integer
            Get
                Return CommonAPIInstance.EnableMultilingual
            End Get
        End Property

        Public ReadOnly Property ImageEk1() As String
            Get
                Return CommonAPIInstance.ImageEk1
            End Get
        End Property

        Public ReadOnly Property ImageEk2() As String
            Get
                Return CommonAPIInstance.ImageEk2
            End Get
        End Property

        Public ReadOnly Property ImageEk3() As String
            Get
                Return CommonAPIInstance.ImageEk3
            End Get
        End Property

        Public ReadOnly Property OriginalLanguageId() As Integer
            Get
                Return CommonAPIInstance.OriginalLanguageId
            End Get
        End Property

        Public ReadOnly Property RemoteHost() As String
            Get
                Return CommonAPIInstance.RemoteHost
            End Get
        End Property

        ''' <summary>
        ''' Reads the shared instance's RequestInformationRef, the same property whose CallerId,
        ''' UserId and UniqueId CommonAPIInstance overwrote on creation; the IDs saved in
        ''' actualUserID and actualUniqueID live on the base and are not put back here.
        ''' </summary>
        Public ReadOnly Property RequestInformationRef() As Jallavik.Cms.Common.EkRequestInformation
            Get
                Return CommonAPIInstance.RequestInformationRef
            End Get
        End Property

        Public ReadOnly Property SslPort() As String
            Get
                Return CommonAPIInstance.SslPort
            End Get
        End Property

        Public ReadOnly Property TreeModel() As Integer
            Get
                Return CommonAPIInstance.TreeModel
            End Get
        End Property

        ''' <summary>
        ''' Comes from the shared CommonApi, not from the actualUniqueID field captured in the
        ''' constructor, whereas the base UserId returns the actualUserID field directly.
        ''' </summary>
        Public ReadOnly Property UniqueId() As Long
            Get
                Return CommonAPIInstance.UniqueId
            End Get
        End Property

        Public ReadOnly Property UserLanguage() As Integer
            Get
                Return CommonAPIInstance.UserLanguage
            End Get
        End Property

        Public ReadOnly Property UserMenuType() As Integer
            Get
                Return CommonAPIInstance.UserMenuType
            End Get
        End Property

        Public ReadOnly Property UseSsl() As Boolean
            Get
                Return CommonAPIInstance.UseSsl
            End Get
        End Property

        Public ReadOnly Property Version() As String
            Get
                Return CommonAPIInstance.Version
            End Get
        End Property

        Public ReadOnly Property XmlPath() As String
            Get
                Return CommonAPIInstance.XmlPath
            End Get
        End Property

        ''' <summary>
        ''' SiteId is one of the values CopyProperties copies into any target that is a CommonApi,
        ''' so a change here reaches such instances the next time a base getter hands them out.
        ''' </summary>
        Public Property SiteId() As String
            Get
                Return CommonAPIInstance.SiteId
            End Get
            Set(ByVal Value As String)
                CommonAPIInstance.SiteId = Value
            End Set
        End Property

        ''' <summary>
        ''' Copied by CopyProperties to CommonApi targets on each fetch through a base getter, the
        ''' same as SiteId.
        ''' </summary>
        Public Property RedirectorManExt() As String
            Get
                Return CommonAPIInstance.RedirectorManExt
            End Get
            Set(ByVal Value As String)
                CommonAPIInstance.RedirectorManExt = Value
            End Set
        End Property

        ''' <summary>
        ''' Also in the CopyProperties list, so toggling it here carries over to CommonApi targets
        ''' on their next fetch.
        ''' </summary>
        Public Property RedirectorOn() As Boolean
            Get
                Return CommonAPIInstance.RedirectorOn
            End Get
            Set(ByVal Value As Boolean)
                CommonAPIInstance.RedirectorOn = Value
            End Set
        End Property

        ''' <summary>
        ''' Not part of CopyProperties, so WindowHeight, like WindowWidth and LoginScreenWidth, is
        ''' set only on the shared instance and never reaches the other API objects.
        ''' </summary>
        Public Property WindowHeight() As Integer
            Get
                Return CommonAPIInstance.WindowHeight
            End Get
            Set(ByVal Value As Integer)
                CommonAPIInstance.WindowHeight = Value
            End Set
        End Property

        Public Property WindowWidth() As Integer
            Get
                Return CommonAPIInstance.WindowWidth
            End Get
            Set(ByVal Value As Integer)
                CommonAPIInstance.WindowWidth = Value
            End Set
        End Property

        ''' <summary>
        ''' Copied by CopyProperties into CommonApi targets, so the search result mode set here
        ''' follows them on their next fetch.
        ''' </summary>
        Public Property WorkareaSearchResultMode() As String
            Get
                Return CommonAPIInstance.WorkareaSearchResultMode
            End Get
            Set(ByVal Value As String)
                CommonAPIInstance.WorkareaSearchResultMode = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored only on the shared instance; no base getter copies it elsewhere.
        ''' </summary>
        Public Property LoginScreenWidth() As Integer
            Get
                Return CommonAPIInstance.LoginScreenWidth
            End Get
            Set(ByVal Value As Integer)
                CommonAPIInstance.LoginScreenWidth = Value
            End Set
        End Property

        ''' <summary>
        ''' MemberType is in the CopyProperties list and propagates to CommonApi targets on their
        ''' next fetch.
        ''' </summary>
        Public Property MemberType() As Integer
            Get
                Return CommonAPIInstance.MemberType
            End Get
            Set(ByVal Value As Integer)
                CommonAPIInstance.MemberType = Value
            End Set
        End Property

        ''' <summary>
        ''' Propagates through CopyProperties like the other replication and redirector settings.
        ''' </summary>
        Public Property EnableReplication() As Boolean
            Get
                Return CommonAPIInstance.EnableReplication
            End Get
            Set(ByVal Value As Boolean)
                CommonAPIInstance.EnableReplication = Value
            End Set
        End Property

        ''' <summary>
        ''' Included in CopyProperties, so the flag set here is pushed to CommonApi targets each
        ''' time a base getter returns them.
        ''' </summary>
        Public Property Debug_ShowHelpAlias() As Boolean
            Get
                Return CommonAPIInstance.Debug_ShowHelpAlias
            End Get
            Set(ByVal Value As Boolean)
                CommonAPIInstance.Debug_ShowHelpAlias = Value
            End Set
        End Property

        ''' <summary>
        ''' Write-only and absent from CopyProperties, so the filter is stored only on the shared
        ''' instance and cannot be read back through this class.
        ''' </summary>
        Public WriteOnly Property FilterByLanguage() As Integer
            Set(ByVal Value As Integer)
                CommonAPIInstance.FilterByLanguage = Value
            End Set
        End Property

        Protected Sub restoreActualUserID(ByVal InstanceType As CmsApi.InstanceType)
        End Sub

    End Class

End Namespace
