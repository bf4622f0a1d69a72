Imports Jallavik.Cms.BusinessObjects
Imports System.Transactions
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Workarea

Namespace API

    ''' <summary>
    ''' Common collection of properties and methods for all Jallavik CMS APIs.
    ''' </summary>
    Public Class CmsApi

        ''' <summary>
        ''' actualUserID and actualUniqueID hold the identity the request had before any helper was
        ''' switched to the fixed service account. The constructor fills them from the current
        ''' request. The first creation of each helper then overwrites them with that helper's own
        ''' values, read before the override. So they always reflect the most recently created
        ''' helper, not the first one.
        ''' </summary>
        Protected actualUserID As Long
        Protected actualUniqueID As Long


#Region " Instance Variables "

        'properties instances
        Protected contentAPI As Jallavik.Cms.ContentAPI
        Protected calendarAPI As Jallavik.Cms.CalendarAPI
        Protected siteAPI As Jallavik.Cms.SiteAPI
        Protected userAPI As Jallavik.Cms.UserAPI
        Protected customFieldAPI As CustomFieldsApi
        Protected localizationAPI As Jallavik.Cms.LocalizationAPI
        Protected fileIOAPI As EkFileIO
        Protected dateTimeSelectorAPI As EkDTSelector
        Protected commonAPI As Jallavik.Cms.CommonApi
        Protected calendarEvtAPI As Jallavik.Cms.CalendarEventAPI
        Protected customFieldsAPI As CustomFieldsApi
        Protected dateTimeSelector As EkDTSelector

        Protected analyticsAPI As Jallavik.Cms.AnalyticsAPI
        Protected calendarEvtTypeAPI As Jallavik.Cms.CalendarEventTypeAPI
        Protected searchAPI As Jallavik.Cms.SearchManager
        Protected customFields As Jallavik.Cms.API.CustomFields
        Protected taskAPI As Jallavik.Cms.TaskAPI

        Protected communityGroupAPI As Jallavik.Cms.Community.CommunityGroupAPI
        Protected favoritesAPI As Jallavik.Cms.Community.FavoritesAPI
        Protected tagsAPI As Jallavik.Cms.Community.TagsAPI
        Protected friendsAPI As Jallavik.Cms.Community.FriendsAPI
        Protected messageBoardAPI As Jallavik.Cms.Community.MessageBoardAPI
        Protected flaggingAPI As Jallavik.Cms.Community.FlaggingAPI


#End Region

        ' Integration Classes.
        Protected Enum InstanceType
            ''' <summary>
            ''' One entry per kind of helper that is created lazily below. restoreActualUserID in
            ''' the Common class takes this enum as its parameter.
            ''' </summary>
            User
            Content
            Analytics
            CalendarEvt
            CalendarEvtType
            CustomField
            Localization
            Search
            Calendar
            Site
            Common
            Task
            CommunityGroup
            Favorites
            Flagging
            Friends
            MessageBoard
            Tags
        End Enum

#Region " Instance Getters "

        ''' <summary>
        ''' Every getter below follows this pattern. It creates the helper once per CmsApi object
        ''' and records the helper's original user and unique ID. It then switches the helper to the
        ''' fixed service caller and user ID, with unique ID 0.
        ''' </summary>
        Protected ReadOnly Property FlaggingAPIInstance() As Jallavik.Cms.Community.FlaggingAPI
            Get
                ' Creation happens only when the field is Nothing. The identity override therefore
                ' runs once per helper, and later fetches reuse the same object with its
                ' overridden IDs.
                If flaggingAPI Is Nothing Then
                    flaggingAPI = New Jallavik.Cms.Community.FlaggingAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = flaggingAPI.RequestInformationRef.UserId
                    actualUniqueID = flaggingAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    flaggingAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    flaggingAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    flaggingAPI.RequestInformationRef.UniqueId = 0
                End If
                ' CopyProperties runs on every access, not only on creation. Language, preview and
                ' site path changes made through this object reach the helper the next time it is
                ' fetched. Any value set directly on the helper is overwritten then.
                Me.CopyProperties(flaggingAPI)
                Return flaggingAPI
            End Get
        End Property
        ''' <summary>
        ''' Same creation, override and copy pattern as FlaggingAPIInstance.
        ''' </summary>
        Protected ReadOnly Property MessageBoardAPIInstance() As Jallavik.Cms.Community.MessageBoardAPI
            Get
                If messageBoardAPI Is Nothing Then
                    messageBoardAPI = New Jallavik.Cms.Community.MessageBoardAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = messageBoardAPI.RequestInformationRef.UserId
                    actualUniqueID = messageBoardAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    messageBoardAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    messageBoardAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    messageBoardAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(messageBoardAPI)
                Return messageBoardAPI
            End Get
        End Property
        ''' <summary>
        ''' Same pattern as FlaggingAPIInstance. Fetching this for the first time replaces
        ''' actualUserID and actualUniqueID.
        ''' </summary>
        Protected ReadOnly Property FriendsAPIInstance() As Jallavik.Cms.Community.FriendsAPI
            Get
                If friendsAPI Is Nothing Then
                    friendsAPI = New Jallavik.Cms.Community.FriendsAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = friendsAPI.RequestInformationRef.UserId
                    actualUniqueID = friendsAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    friendsAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    friendsAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    friendsAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(friendsAPI)
                Return friendsAPI
            End Get
        End Property
        Protected ReadOnly Property TagsAPIInstance() As Jallavik.Cms.Community.TagsAPI
            Get
                If tagsAPI Is Nothing Then
                    tagsAPI = New Jallavik.Cms.Community.TagsAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = tagsAPI.RequestInformationRef.UserId
                    actualUniqueID = tagsAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    tagsAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    tagsAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    tagsAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(tagsAPI)
                Return tagsAPI
            End Get
        End Property
        Protected ReadOnly Property FavoritesAPIInstance() As Jallavik.Cms.Community.FavoritesAPI
            Get
                If favoritesAPI Is Nothing Then
                    favoritesAPI = New Jallavik.Cms.Community.FavoritesAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = favoritesAPI.RequestInformationRef.UserId
                    actualUniqueID = favoritesAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    favoritesAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    favoritesAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    favoritesAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(favoritesAPI)
                Return favoritesAPI
            End Get
        End Property
        Protected ReadOnly Property CommunityGroupAPIInstance() As Jallavik.Cms.Community.CommunityGroupAPI
            Get
                If communityGroupAPI Is Nothing Then
                    communityGroupAPI = New Jallavik.Cms.Community.CommunityGroupAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = communityGroupAPI.RequestInformationRef.UserId
                    actualUniqueID = communityGroupAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    communityGroupAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    communityGroupAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    communityGroupAPI.RequestInformationRef.UniqueId = 0
                    Me.CopyProperties(communityGroupAPI)
                End If
                Me.CopyProperties(communityGroupAPI)
                Return communityGroupAPI
            End Get
        End Property
        ''' <summary>
        ''' Same pattern. The first fetch of any helper changes what UserId returns, so the order in
        ''' which helpers are first used matters.
        ''' </summary>
        Protected ReadOnly Property SearchAPIInstance() As Jallavik.Cms.SearchManager
            Get
                If searchAPI Is Nothing Then
                    searchAPI = New Jallavik.Cms.SearchManager()
                    ' Set the APIs actual user/unique ID
                    actualUserID = searchAPI.RequestInformationRef.UserId
                    actualUniqueID = searchAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    searchAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    searchAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    searchAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(searchAPI)
                Return searchAPI
            End Get
        End Property

        Protected ReadOnly Property CalendarEvtTypeAPIInstance() As Jallavik.Cms.CalendarEventTypeAPI
            Get
                If calendarEvtTypeAPI Is Nothing Then
                    calendarEvtTypeAPI = New Jallavik.Cms.CalendarEventTypeAPI()

                    ' Set the APIs actual user/unique ID
                    actualUserID = calendarEvtTypeAPI.RequestInformationRef.UserId
                    actualUniqueID = calendarEvtTypeAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    calendarEvtTypeAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    calendarEvtTypeAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    calendarEvtTypeAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(calendarEvtTypeAPI)
                Return calendarEvtTypeAPI
            End Get
        End Property

        Protected ReadOnly Property AnalyticsAPIInstance() As Jallavik.Cms.AnalyticsAPI
            Get
                If analyticsAPI Is Nothing Then
                    analyticsAPI = New Jallavik.Cms.AnalyticsAPI()
                    ' Set the APIs actual user/unique ID
                    actualUserID = analyticsAPI.RequestInformationRef.UserId
                    actualUniqueID = analyticsAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    analyticsAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    analyticsAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    analyticsAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(analyticsAPI)
                Return analyticsAPI
            End Get
        End Property

        Protected ReadOnly Property CustomFieldsAPIInstance() As CustomFieldsApi

            Get
                If customFieldsAPI Is Nothing Then
                    customFieldsAPI = New CustomFieldsApi()

                    ' Set the APIs actual user/unique ID
                    actualUserID = customFieldsAPI.RequestInformationRef.UserId
                    actualUniqueID = customFieldsAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    customFieldsAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    customFieldsAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    customFieldsAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(customFieldsAPI)
                Return customFieldsAPI
            End Get
        End Property

        Protected ReadOnly Property CalendarEvtAPIInstance() As Jallavik.Cms.CalendarEventAPI

            Get
                If calendarEvtAPI Is Nothing Then
                    ' CalendarEventAPI is built with Nothing as its constructor argument. Identity
                    ' and settings are applied afterwards, the same way as for the other helpers.
                    calendarEvtAPI = New Jallavik.Cms.CalendarEventAPI(Nothing)

                    ' Set the APIs actual user/unique ID
                    actualUserID = calendarEvtAPI.RequestInformationRef.UserId
                    actualUniqueID = calendarEvtAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    calendarEvtAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    calendarEvtAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    calendarEvtAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(calendarEvtAPI)
                Return calendarEvtAPI
            End Get
        End Property

        Protected ReadOnly Property ContentApiInstance() As Jallavik.Cms.ContentAPI

            Get
                If contentAPI Is Nothing Then
                    contentAPI = New Jallavik.Cms.ContentAPI()

                    ' Set the APIs actual user/unique ID
                    actualUserID = contentAPI.RequestInformationRef.UserId
                    actualUniqueID = contentAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    contentAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    contentAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    contentAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(contentAPI)
                Return contentAPI
            End Get
        End Property

        Protected ReadOnly Property CalendarApiInstance() As Jallavik.Cms.CalendarAPI

            Get
                If calendarAPI Is Nothing Then
                    ' Passing CommonAPIInstance.RequestInformationRef creates the common helper
                    ' first, if it does not exist yet. That creation sets actualUserID, and the
                    ' calendar helper's original IDs are stored after it, so the calendar values
                    ' win.
                    calendarAPI = New Jallavik.Cms.CalendarAPI(Me.CommonAPIInstance.RequestInformationRef)

                    ' Set the APIs actual user/unique ID
                    actualUserID = calendarAPI.RequestInformationRef.UserId
                    actualUniqueID = calendarAPI.RequestInformationRef.UniqueId

                    ' Assign the API callerid, userid and uniqueid to the instance
                    calendarAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    calendarAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    calendarAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(calendarAPI)
                Return calendarAPI
            End Get
        End Property

        Protected ReadOnly Property SiteApiInstance() As Jallavik.Cms.SiteAPI

            Get
                If siteAPI Is Nothing Then
                    siteAPI = New Jallavik.Cms.SiteAPI()

                    ' Set the APIs actual user/unique ID
                    actualUserID = siteAPI.RequestInformationRef.UserId
                    actualUniqueID = siteAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    siteAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    siteAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    siteAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(siteAPI)
                Return siteAPI
            End Get
        End Property

        Protected ReadOnly Property UserApiInstance() As Jallavik.Cms.UserAPI

            Get
                If userAPI Is Nothing Then
                    userAPI = New Jallavik.Cms.UserAPI()

                    ' Set the APIs actual user/unique ID
                    actualUserID = userAPI.RequestInformationRef.UserId
                    actualUniqueID = userAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    userAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    userAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    userAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(userAPI)
                Return userAPI
            End Get
        End Property

        Protected ReadOnly Property LocalizationApiInstance() As Jallavik.Cms.LocalizationAPI

            Get
                If localizationAPI Is Nothing Then
                    localizationAPI = New Jallavik.Cms.LocalizationAPI()

                    ' Set the APIs actual user/unique ID
                    actualUserID = localizationAPI.RequestInformationRef.UserId
                    actualUniqueID = localizationAPI.RequestInformationRef.UniqueId
                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    localizationAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    localizationAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    localizationAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(localizationAPI)
                Return localizationAPI
            End Get
        End Property


        Protected ReadOnly Property TaskApiInstance() As TaskAPI

            Get
                If taskAPI Is Nothing Then
                    taskAPI = New TaskAPI()

                    ' Set the APIs actual user/unique ID
                    actualUserID = taskAPI.RequestInformationRef.UserId
                    actualUniqueID = taskAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    taskAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    taskAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    taskAPI.RequestInformationRef.UniqueId = 0
                End If
                Me.CopyProperties(taskAPI)
                Return taskAPI
            End Get
        End Property

        ''' <summary>
        ''' The common helper is the source that CopyProperties reads from, so it is never passed to
        ''' CopyProperties itself. Its settings are exactly what callers set through the public
        ''' properties.
        ''' </summary>
        Protected ReadOnly Property CommonAPIInstance() As Jallavik.Cms.CommonApi

            Get
                ' Every public property and every CopyProperties call goes through this getter.
                ' The first touch of any of them creates this helper and replaces actualUserID and
                ' actualUniqueID.
                If commonAPI Is Nothing Then
                    commonAPI = New Jallavik.Cms.CommonApi()

                    ' Set the APIs actual user/unique ID
                    actualUserID = commonAPI.RequestInformationRef.UserId
                    actualUniqueID = commonAPI.RequestInformationRef.UniqueId

                    ' Assign the CMS API Team callerid, userid and uniqueid to the instance
                    commonAPI.RequestInformationRef.CallerId = EkConstants.InternalAdmin
                    commonAPI.RequestInformationRef.UserId = EkConstants.InternalAdmin
                    ' This is a known int that will be converted to long so not an issue, better that using teh name and typcasting to int.
                    commonAPI.RequestInformationRef.UniqueId = 0
                End If
                Return commonAPI
            End Get
        End Property

        ''' <summary>
        ''' The date-time selectors and the file IO helper get neither the service identity nor the
        ''' copied settings. They are plain lazy instances built with Nothing or no arguments.
        ''' </summary>
        Protected ReadOnly Property DateTimeSelectorInstance() As EkDTSelector
            Get
                If dateTimeSelectorAPI Is Nothing Then
                    dateTimeSelectorAPI = New EkDTSelector(Nothing)
                End If
                Return dateTimeSelectorAPI
            End Get
        End Property

        Protected ReadOnly Property EkFileIOInstance() As EkFileIO
            Get
                If fileIOAPI Is Nothing Then
                    fileIOAPI = New EkFileIO()
                End If
                Return fileIOAPI
            End Get
        End Property

        ''' <summary>
        ''' This getter uses a different field from DateTimeSelectorInstance. The two properties
        ''' return two separate EkDTSelector objects.
        ''' </summary>
        Protected ReadOnly Property EkDtAPIInstance() As EkDTSelector
            Get
                If dateTimeSelector Is Nothing Then
                    dateTimeSelector = New EkDTSelector(Nothing)
                End If
                Return dateTimeSelector
            End Get
        End Property

#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Stored on the common helper. Reading it creates that helper on first use. CopyProperties
        ''' pushes this flag to every other helper on its next fetch.
        ''' </summary>
        Public Property CmsPreview() As Boolean
            Get
                Return CommonAPIInstance.CmsPreview
            End Get
            Set(ByVal Value As Boolean)
                CommonAPIInstance.CmsPreview = Value
            End Set
        End Property

        ''' <summary>
        ''' SitePreview is not among the values CopyProperties copies. Setting it affects only the
        ''' common helper.
        ''' </summary>
        Public Property SitePreview() As Integer
            Get
                Return CommonAPIInstance.SitePreview
            End Get
            Set(ByVal Value As Integer)
                CommonAPIInstance.SitePreview = Value
            End Set
        End Property

        Public Property ContentLanguage() As Integer
            Get
                ' Pushed to every helper by CopyProperties. A helper fetched after a change always
                ' sees the new language.
                Return CommonAPIInstance.ContentLanguage
            End Get
            Set(ByVal Value As Integer)
                CommonAPIInstance.ContentLanguage = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the actual user ID.
        ''' </summary>
        Public Property UserId() As Long
            Get
                ' Returns the identity recorded before the service override, not the ID the
                ' helpers run as.
                Return actualUserID
            End Get
            Set(ByVal Value As Long)
                ' This updates only the stored field. No helper's RequestInformationRef changes,
                ' and the next first-time helper creation overwrites it.
                actualUserID = Value
            End Set
        End Property

        ''' <summary>
        ''' Copied to every helper by CopyProperties on its next fetch.
        ''' </summary>
        Public Property SitePath() As String
            Get
                ' Returns the site path defined in RequestInformation.SitePath      
                Return CommonAPIInstance.SitePath
            End Get
            Set(ByVal Value As String)
                ' Sets the site path defined in RequestInformation.SitePath      
                CommonAPIInstance.SitePath = Value

            End Set
        End Property
#End Region

#Region " Methods "
        ''' <summary>
        ''' Copies settings from the common helper onto another helper. Language, preview flag and
        ''' site path go to every helper. The remaining values go only when the target is itself a
        ''' CommonApi. Because every getter calls this, changes made here overwrite anything set
        ''' directly on a helper.
        ''' </summary>
        Protected Sub CopyProperties(ByVal commonApiBase As Jallavik.Cms.CommonApiBase)
            ' Reading CommonAPIInstance here creates the common helper if needed. Calling this
            ' before it exists therefore also resets actualUserID.
            commonApiBase.ContentLanguage = Me.CommonAPIInstance.ContentLanguage
            commonApiBase.CmsPreview = Me.CommonAPIInstance.CmsPreview
            commonApiBase.SitePath = Me.CommonAPIInstance.SitePath
            ' The members set below exist only on CommonApi. Other CommonApiBase types skip them
            ' and keep their own values.
            If (TypeOf commonApiBase Is Jallavik.Cms.CommonApi) Then
                ' The TypeOf check above guarantees this conversion succeeds.
                Dim cApi As Jallavik.Cms.CommonApi = commonApiBase
                cApi.SiteId = Me.CommonAPIInstance.SiteId
                cApi.WorkareaSearchResultMode = Me.CommonAPIInstance.WorkareaSearchResultMode
                cApi.Debug_ShowHelpAlias = Me.CommonAPIInstance.Debug_ShowHelpAlias
                cApi.EnableReplication = Me.CommonAPIInstance.EnableReplication
                cApi.MemberType = Me.CommonAPIInstance.MemberType
                cApi.RedirectorManExt = Me.CommonAPIInstance.RedirectorManExt
                cApi.RedirectorOn = Me.CommonAPIInstance.RedirectorOn
            End If
        End Sub
#End Region

#Region " Constructor "

        'Default constructor
        Public Sub New()

            'Get the current request information and keep its user and unique ID as the actual ones
            Dim requestInformation As Jallavik.Cms.Common.EkRequestInformation = (New RequestInformationManager()).GetRequestInformation()
            ' The current request's IDs are recorded before any helper exists. The first helper
            ' created later replaces them with its own pre-override values.
            actualUserID = requestInformation.UserId
            actualUniqueID = requestInformation.UniqueId

        End Sub

#End Region

    End Class

End Namespace
