Namespace LicenseManager

    ''' <summary>
    ''' Each member has an explicit integer, so changing a value changes the code that name matches.
    ''' </summary>
    Public Enum Feature As Integer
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
    End Enum 'Feature

End Namespace
