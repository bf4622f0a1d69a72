Namespace LicenseManager

    ''' <summary>
    ''' Each member has an explicit integer, so changing a value changes the code that name matches.
    ''' </summary>
    Public Enum Feature As Integer
        ''' <summary>
        ''' Value 0 is also the default of any Feature variable or field left unassigned, so an
        ''' unset Feature reads as eSync.
        ''' </summary>
        eSync = 0
        eCommerce = 1
        MultiSite = 2
        Xliff = 3
        DocumentManagement = 4
        SocialNetworking = 5
        UrlAliasing = 6
        WebSiteAnalytics = 7
        Personalization = 8
        Analytics = 9
        StandardFeature = 10
        MembershipUsers = 11
        ''' <summary>
        ''' Community, Communities, CommunityGroup and CommunityGroups each have their own value, so
        ''' a test against one never matches the others.
        ''' </summary>
        Community = 12
        Communities = 13
        CommunityGroup = 14
        CommunityGroups = 15
        CommunityDocumentsControl = 16
        Collaboration = 17
        Messaging = 18
        Micromessaging = 19
        MicroMessagingUI = 20
        Social = 21
        SocialBar = 22
        Activity = 23
        Commerce = 24
        DocManager = 25
        DocumentManagementSystem = 26
        DmsSyncUtility = 27
        DragandDropEnterpriseControl = 28
        Translation = 29
        Localization = 30
        LanguageManagement = 31
        PersonalCalendar = 32
        SmartForms = 33
        CMS = 34
        UrlAliasingManual = 35
        MultiDomain = 36
        ''' <summary>
        ''' Values run from 0 to 37 with no gaps or repeats; a member added after this one would
        ''' need 38 to keep that.
        ''' </summary>
        AnalyticsViewer = 37
    End Enum 'Feature

End Namespace
