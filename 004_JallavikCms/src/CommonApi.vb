' Gives page code one entry point per web request to CMS settings and service objects. Current
' stores a single instance in HttpContext.Current.Items and stamps the logged-in user id onto its
' request information; outside a valid context it hands back an instance that is not stored. Most
' settings properties read or write straight through to m_RequestInformation, which is also passed
' into every service the ...Ref properties build. Most of those properties create their service on
' first read and reuse it afterwards. Smaller helpers read appSettings with defaults, join paths,
' build blog month query strings, and check or download the wurfl.zip data file.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Collection
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.Library
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Commerce
Imports System.Collections.Generic
Imports System.Web
Imports Jallavik.Cms.Core.Common
Imports System.Linq
Imports Jallavik.Cms.Core.Services
Imports Jallavik.Cms.Core.Url.Configuration
Imports Jallavik.Cms.Core.Framework.Personalization
Imports Jallavik.Cms.Framework.Service
Imports Jallavik.Cms.Core.Extensibility
Imports Jallavik.Cms.Framework.UI.ClientModules

Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider

    ''' <summary>
    ''' Each service field starts as Nothing and is filled on first read by its matching ...Ref
    ''' property, which then returns that same object for the rest of this instance's life.
    ''' </summary>
    Private m_EkUser As Jallavik.Cms.User.EkUser = Nothing
    Private m_EkContent As EkContent = Nothing
    Private m_EmailMessages As EmailMessages = Nothing
    Private m_refCommunityGroup As Jallavik.Cms.Community.ICommunityGroup = Nothing
    Private m_EkMessageBoard As Jallavik.Cms.Community.IMessageBoard = Nothing
    Private m_tagReg As Jallavik.Cms.Community.ITag = Nothing

    Private m_EkSite As Jallavik.Cms.Site.EkSite = Nothing
    Private m_EkLibrary As EkLibrary = Nothing

    Private m_EkFont As Jallavik.Cms.Font.EkFont = Nothing
    Private m_EkAnalytics As EkAnalytics = Nothing
    Private m_EkADUser As Jallavik.Cms.User.EkADUser = Nothing
    Private m_EkMailService As EkMailService = Nothing
    Private m_EkXmlIndexing As EkXmlIndexing = Nothing
    Private m_iUserId As Long = 0
    Private m_iUniqueId As Integer = 0
    Private m_strCookiePath As String = ""
    Private m_iUserCulture As Integer = 1033
    Private m_EkWebMenu As Object = Nothing
    Private m_strConnType As String = ""   ' connection type (ftp/http)
    Private m_strRemoteHost As String = ""   ' remote host name / ip
    Private m_strSMTPServerName As String = "localhost"
    Private m_strSMTPPort As String = "25"
    Private m_strSMTPUser As String = ""
    Private m_strSMTPPass As String = ""
    Private m_RedirectorOn As Boolean = False
    Private m_RedirectorManExt As String = ""
    Private m_bEnableReplication As Boolean = False
    Private m_WorkareaSearchResultMode As String = "text" ' or "gallery"
    Private m_strBuildNumber As String = ""
    Private m_strServicePack As String = ""
    Private m_strVersion As String = ""
    Private m_strUserCulture As String = "en-us"
    Private m_iUserTheme As Integer = 0
    Private m_iWindowWidth As Integer = 800 'browser window widthxheight
    Private m_iWindowHeight As Integer = 600
    Private m_strDateFormat As String = ""
    Private m_bSSL As Boolean = False
    Private m_strSSLPort As String = ""
    Private m_bADEnabled As Boolean = True
    Private m_strAUTHProtocol As String = "LDAP"
    Private m_strXmlPath As String = ""
    Private m_strAppPath As String = ""
    Private m_strAppImgPath As String = ""
    Private m_strAppXSLTPath As String = ""
    Private m_strAppeWebPath As String = ""
    Private m_strAssetPath As String = ""
    Private m_strAppName As String = ""
    Private m_bContextInit As Boolean = False
    Private m_bCookieInited As Boolean = False

    Private m_strEkImage1 As String = "btn_close.gif"
    Private m_strEkImage2 As String = "btn_login.gif"
    Private m_strEkImage3 As String = "btn_login_big.gif"


    Private ErrorString As String = ""
    Private expresscounter As Integer = 0

    Private m_bPopUpLoaded As Boolean = False

    Private InitExecuted As Boolean = False

    Private isCMS400 As Boolean = True
    ''' <summary>
    ''' Shared, so one cookie name serves every instance and every request in the application
    ''' domain.
    ''' </summary>
    Private Shared m_strCookieName As String = "ecm"
    Private MyImageName As Integer = 100

    Private gtMess As Collection
    Private m_iFilterByLanguage As Integer = 0
    Private m_iUserMenuType As Integer = 0
    Private m_iEnableMultilingual As Integer = 1
    Private m_iDefaultContentLanguage As Integer = 1033
    Private m_iOriginalLanguageId As Integer = -1
    Private m_iMemberType As Integer = 0
    Private m_strLoggedInUserName As String = ""

    Private m_iMenuDisplay As Integer = 0
    Private m_EkModule As Jallavik.Cms.Modules.EkModule
    Private m_EkTaskHistory As EkTaskHistory = Nothing
    Private m_EkTask As EkTask = Nothing
    Private m_EkTaskType As EkTaskType = Nothing
    Private m_EkDTSelector As EkDTSelector = Nothing
    Private m_objConfigSettings As System.Configuration.AppSettingsReader = Nothing
    Private m_ASPNetControlLogin As Boolean = False
    ''' <summary>
    ''' Keys into HttpContext.Current.Items. Items belongs to a single request, so the same fixed
    ''' names never collide across requests.
    ''' </summary>
    Private Shared CacheKeyCommonApi As String = "urn:Jallavik.Cms.CommonApi"
    Private Shared CacheKeyLoggedInUserId As String = "urn:Jallavik.Cms.CommonApi.LoggedInUserId"
    ''' <summary>
    ''' Shared lock object held by Current while it constructs and stores the per-request instance.
    ''' </summary>
    Private Shared SingletonSyncObject As New Object
    Private m_EkMsgHelper As Common.EkMessageHelper = Nothing
    Private m_intTreeModel As Integer = 0
    Private m_intLoginScreenWidth As Integer = 250
    Private Shared eSyncEnabledKey As String = "eSyncEnabled"
    Private m_bExtensionServerEnabled As Boolean = True
    Private m_EnableMessageBoardEmail As Boolean = False
    Private m_iDefaultCurrency As Long = 840
    Private m_iCurrentCurrency As Long = 840

    ''' <summary>
    ''' The first read in a request constructs the instance and stores it under CacheKeyCommonApi,
    ''' and later reads in that request return the same object. Every read, whether it creates the
    ''' instance or reuses it, copies LoggedInUserId into UserId and CallerId on the request
    ''' information. This means callers always see the current id, not the one set at creation.
    ''' </summary>
    Public Shared ReadOnly Property Current() As CommonApi
        Get
            Dim commonApiCurrent As CommonApi = Nothing
            If EkFunctions.IsContextValid() Then
                commonApiCurrent = HttpContext.Current.Items(CacheKeyCommonApi)
                If commonApiCurrent Is Nothing Then
                    SyncLock SingletonSyncObject
                        commonApiCurrent = New CommonApi()
                        ' Storing the instance in Items is what makes later reads in the same
                        ' request reuse it instead of building a new one.
                        HttpContext.Current.Items(CacheKeyCommonApi) = commonApiCurrent
                    End SyncLock
                End If
                ' Runs on each read rather than only at creation, so both ids follow
                ' LoggedInUserId every time Current is used.
                commonApiCurrent.RequestInformationRef.UserId = commonApiCurrent.LoggedInUserId
                commonApiCurrent.RequestInformationRef.CallerId = commonApiCurrent.LoggedInUserId
            End If

            ' Reached only when IsContextValid is false. The new instance is not stored and its
            ' user ids are not stamped, so each such read returns a separate object.
            If (commonApiCurrent Is Nothing) Then
                commonApiCurrent = New CommonApi()
            End If
            Return commonApiCurrent
        End Get
    End Property
    ''' <summary>
    ''' Caches UserId once per request under CacheKeyLoggedInUserId. An absent item converts to 0
    ''' under Option Strict Off. Outside a valid context the result is 0.
    ''' </summary>
    Protected ReadOnly Property LoggedInUserId() As Long
        Get
            Dim loggedInUserId_Renamed As Long = 0
            If EkFunctions.IsContextValid Then
                loggedInUserId_Renamed = HttpContext.Current.Items(CacheKeyLoggedInUserId)
                ' A stored 0 is treated the same as no cache entry, so UserId is read again on
                ' each call until it yields a non-zero id.
                If (loggedInUserId_Renamed = 0) Then
                    loggedInUserId_Renamed = UserId
                    HttpContext.Current.Items(CacheKeyLoggedInUserId) = loggedInUserId_Renamed
                End If
            End If
            Return loggedInUserId_Renamed
        End Get
    End Property


    ''' <summary>
    ''' Returns DefaultValue when Name is not an appSettings key, and also when the reader raises
    ''' InvalidOperationException. The Finally block assigns the function result on both paths.
    ''' </summary>
    Private Function GetConfigString(ByVal Name As String, ByVal DefaultValue As String) As String
        Dim strTemp As String
        strTemp = DefaultValue
        Try
            ' Array.IndexOf matches keys exactly and case-sensitively, so a key that differs only
            ' in letter case counts as absent and DefaultValue is kept.
            If Array.IndexOf(System.Configuration.ConfigurationManager.AppSettings.AllKeys, Name) >= 0 Then
                strTemp = m_objConfigSettings.GetValue(Name, GetType(String))
            End If

        Catch caught As InvalidOperationException
            strTemp = DefaultValue
        Finally
            GetConfigString = strTemp
        End Try
    End Function

    ''' <summary>
    ''' Works like GetConfigString but asks the reader for an Integer. For example, a key whose
    ''' value is "abc" cannot be converted, AppSettingsReader raises InvalidOperationException, and
    ''' DefaultValue is returned.
    ''' </summary>
    Private Function GetConfigInteger(ByVal Name As String, ByVal DefaultValue As Integer) As Integer
        Dim intTemp As Integer
        intTemp = DefaultValue
        Try
            If Array.IndexOf(System.Configuration.ConfigurationManager.AppSettings.AllKeys, Name) >= 0 Then
                intTemp = m_objConfigSettings.GetValue(Name, GetType(Integer))
            End If
        Catch caught As InvalidOperationException
            intTemp = DefaultValue
        Finally
            GetConfigInteger = intTemp
        End Try
    End Function

    ''' <summary>
    ''' Reads the raw setting and converts it with CBool, which accepts "True" or "False" in any
    ''' letter case and numeric text: "0" gives False and "1" gives True.
    ''' </summary>
    Private Function GetConfigBoolean(ByVal Name As String, ByVal DefaultValue As Boolean) As Boolean
        Dim tf As Boolean
        Try
            ' A String compared to Nothing in VB also matches the empty string, so a key that
            ' exists with an empty value falls back to DefaultValue as well.
            If System.Configuration.ConfigurationManager.AppSettings.Get(Name) = Nothing Then
                tf = DefaultValue
            Else
                tf = CBool(System.Configuration.ConfigurationManager.AppSettings.Get(Name))
            End If
        Catch caught As InvalidOperationException
            tf = DefaultValue
        End Try
        Return tf
    End Function

    ''' <summary>
    ''' Joins Path and URL with exactly one separator after trimming both. For example, ("/cms",
    ''' "page.aspx") gives "/cms/page.aspx", and ("C:\site", "img.gif") gives "C:\site\img.gif". A
    ''' URL starting with two separators, or containing ':' anywhere, is returned unchanged, because
    ''' it is treated as already absolute.
    ''' </summary>
    Public Function QualifyURL(ByVal Path As String, _
                               ByVal URL As String) As String

        ' When either argument is Nothing, the other is returned as passed, without trimming or
        ' slash conversion.
        If IsNothing(Path) Then
            Return URL
        End If
        If IsNothing(URL) Then
            Return Path
        End If

        'Trim the Path or URL
        Path = Path.Trim
        URL = URL.Trim

        'Figure out if we should use forward slashes or backslashes
        Dim slash As String
        ' One forward slash in either string decides the separator for both. For example, "a\b"
        ' with "c/d" becomes "a/b/c/d".
        If Path.IndexOf("/") >= 0 Or URL.IndexOf("/") >= 0 Then
            slash = "/"
            Path = Path.Replace("\", slash)
            URL = URL.Replace("\", slash)
        Else
            slash = "\"
            Path = Path.Replace("/", slash)
            URL = URL.Replace("/", slash)
        End If

        'Handle some special cases
        If URL.StartsWith(slash & slash) OrElse URL.IndexOf(":") >= 0 Then Return URL
        ' Both sides carry the separator, so one is dropped: "/cms/" plus "/a.aspx" gives
        ' "/cms/a.aspx".
        If Path.EndsWith(slash) AndAlso URL.StartsWith(slash) Then
            Return Path & URL.Substring(1)
        End If
        ' Only one side carries the separator, so plain concatenation already yields a single one.
        If Path.EndsWith(slash) OrElse URL.StartsWith(slash) Then
            Return Path & URL
        End If
        Return Path & slash & URL

    End Function

    ''' <summary>
    ''' Any URL that does not match the .aspx test returns an empty string. Exceptions raised
    ''' inside, including one from a Nothing URL, are passed to EkException.ThrowException.
    ''' </summary>
    Public Function QualifyUrlForServerTransfer(ByVal URL As String) As String
        'Fully qualifies a URL and removes domain and protocol if it exists within the SitePath
        Dim qualifiedURL As String = ""

        Try
            ' The IndexOf test needs ".aspx?" at position 1 or later, so "x.aspx?id=1" qualifies
            ' while a bare ".aspx?id=1" does not.
            If URL.EndsWith(".aspx", StringComparison.OrdinalIgnoreCase) OrElse URL.IndexOf(".aspx?", StringComparison.OrdinalIgnoreCase) >= 1 Then
                qualifiedURL = FullyQualifyURL(URL)
                Dim fullSitePath As String = FullyQualifyURL(SitePath)
                If qualifiedURL.StartsWith(fullSitePath, StringComparison.OrdinalIgnoreCase) Then
                    qualifiedURL = qualifiedURL.Remove(0, FullyQualifyURL("/").Length - 1)
                End If

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return qualifiedURL
    End Function

    ''' <summary>
    ''' Takes the first day of the next month and steps back one day. DateSerial rolls month 13 into
    ''' January of the next year, so December gives 31, and month 2 of a leap year gives 29.
    ''' </summary>
    Private Function GetDaysInMonth(ByVal iMonth, ByVal iYear) As Integer
        Return DateAndTime.Day(DateAdd("d", -1, DateSerial(iYear, iMonth + 1, 1)))
    End Function

    ''' <summary>
    ''' Moves back Day - 1 days to the first of the month and returns its weekday counted from
    ''' Sunday = 1 to Saturday = 7.
    ''' </summary>
    Private Function GetWeekdayMonthStartsOn(ByVal dAnyDayInTheMonth) As Integer
        Dim dTmp = DateAdd("d", -(DateAndTime.Day(CDate(dAnyDayInTheMonth)) - 1), dAnyDayInTheMonth)
        Return (DateAndTime.Weekday(dTmp, FirstDayOfWeek.Sunday))
    End Function
    ''' <summary>
    ''' DateAdd with "m" clamps the day when the earlier month is shorter, so a 31st in a month that
    ''' follows a 30-day month lands on the 30th. Month and Year are therefore still correct for the
    ''' previous month.
    ''' </summary>
    Private Function SubtractOneMonth(ByVal dDate As Object, ByRef customparams As Hashtable) As String

        Dim dTmp As Date, ret As String
        dTmp = DateAdd("m", -1, dDate)
        ' Parameters are joined with the HTML entity &amp; because the query string is written
        ' into markup. GetCustomValue supplies the names, with blogmonth and blogyear passed
        ' as defaults, for example "blogmonth=12&amp;blogyear=...".
        ret = GetCustomValue("DynamicBlogMonthParameter", "blogmonth", customparams) & "=" & DateAndTime.Month(dTmp) & "&amp;" & GetCustomValue("DynamicBlogYearParameter", "blogyear", customparams) & "=" & DateAndTime.Year(dTmp)

        Return ret
    End Function
    ''' <summary>
    ''' Builds the same query-string shape as SubtractOneMonth from dDate itself after CDate
    ''' conversion, so it needs a value that CDate can convert.
    ''' </summary>
    Private Function CurrentMonth(ByVal dDate As Object, ByRef customparams As Hashtable) As String
        Return GetCustomValue("DynamicBlogMonthParameter", "blogmonth", customparams) & "=" & DateAndTime.Month(CDate(dDate)) & "&amp;" & GetCustomValue("DynamicBlogYearParameter", "blogyear", customparams) & "=" & DateAndTime.Year(CDate(dDate))
    End Function


    ''' <summary>
    ''' Reports whether any entry in list falls on the same calendar day as dTmp. Time of day is
    ''' ignored through .Date, the scan stops at the first match, and an empty list gives False.
    ''' </summary>
    Private Function PostDate(ByVal dTmp As Date, ByVal list As List(Of Date)) As Boolean
        Dim result As Boolean = False
        For i As Integer = 0 To list.Count - 1
            If dTmp.Date.Equals(list(i).Date) Then
                result = True
                Exit For
            End If
        Next
        Return (result)
    End Function
    ''' <summary>
    ''' Mirrors SubtractOneMonth: a December date moves to month 1 and the year increases by one,
    ''' and the day is clamped when the next month is shorter.
    ''' </summary>
    Private Function AddOneMonth(ByVal dDate As Object, ByRef customparams As Hashtable) As String
        Dim dTmp As Date, ret As String
        dTmp = DateAdd("m", 1, dDate)
        ret = GetCustomValue("DynamicBlogMonthParameter", "blogmonth", customparams) & "=" & DateAndTime.Month(dTmp) & "&amp;" & GetCustomValue("DynamicBlogYearParameter", "blogyear", customparams) & "=" & DateAndTime.Year(dTmp)
        Return ret

    End Function

    ''' <summary>
    ''' Unlike most settings here, the window size lives only in local fields, starting at 800 by
    ''' 600, and is not written to the request information.
    ''' </summary>
    Public Property WindowHeight() As Integer
        Get
            Return m_iWindowHeight
        End Get
        Set(ByVal Value As Integer)
            m_iWindowHeight = Value
        End Set
    End Property
    Public Property WindowWidth() As Integer
        Get
            Return m_iWindowWidth
        End Get
        Set(ByVal Value As Integer)
            m_iWindowWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by IsMembershipUser on the request information, not by the m_iMemberType field.
    ''' </summary>
    Public Property MemberType() As Integer
        Get
            Return m_RequestInformation.IsMembershipUser
        End Get
        Set(ByVal value As Integer)
            m_RequestInformation.IsMembershipUser = value
        End Set
    End Property
    ''' <summary>
    ''' Gives False only when the DisplayTitleText cookie value is exactly "0". Any other value,
    ''' including whatever GetCookieValue returns for a missing cookie, gives True.
    ''' </summary>
    Public ReadOnly Property DisplayTransText() As Boolean
        Get
            If GetCookieValue("DisplayTitleText") = "0" Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public ReadOnly Property ApplicationPath() As String
        Get
            'Application path includes the full path of the CMS Workarea.
            'Used for DB writebacks. ex: /workarea
            If Not (IsNothing(m_RequestInformation)) AndAlso Not (IsNothing(m_RequestInformation.ApplicationPath)) Then
                Return m_RequestInformation.ApplicationPath
            End If
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property UniqueId() As Integer
        Get
            Return m_RequestInformation.UniqueId
        End Get
    End Property
    Public ReadOnly Property AppName() As String
        Get
            Return m_RequestInformation.AppName
        End Get
    End Property
    Public ReadOnly Property SyncEnabled() As Boolean
        Get
            Return m_RequestInformation.IsSyncEnabled
        End Get
    End Property
    Public ReadOnly Property HighlightTerm() As Boolean
        Get
            Return m_RequestInformation.HighLightTerm
        End Get
    End Property
    '   Added for support of multiple users
    Public Property SiteId() As String
        Get
            ' Reads and writes the same CookieSite value that the protected write-only CookieSite
            ' property sets.
            Return m_RequestInformation.CookieSite
        End Get
        Set(ByVal value As String)
            m_RequestInformation.CookieSite = value
        End Set
    End Property

    Public ReadOnly Property AppImgPath() As String
        Get
            Return m_RequestInformation.AppImgPath
        End Get
    End Property
    Public ReadOnly Property AppXSLTPath() As String
        Get
            Return m_RequestInformation.AppXSLTPath
        End Get
    End Property

    Public ReadOnly Property AppPath() As String
        Get
            Return m_RequestInformation.ApplicationPath
        End Get
    End Property
    Public ReadOnly Property XmlPath() As String
        Get
            Return m_RequestInformation.XmlPath
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return m_RequestInformation.Version
        End Get
    End Property
    Public ReadOnly Property BuildNumber() As String
        Get
            Return m_RequestInformation.BuildNumber
        End Get
    End Property

    Public ReadOnly Property ServicePack() As String
        Get
            Return m_RequestInformation.ServicePack
        End Get
    End Property
    Public ReadOnly Property AppeWebPath() As String
        Get
            Return m_RequestInformation.AppeWebPath

        End Get
    End Property
    ''' <summary>
    ''' Gives True only when HttpsProtocol equals "on" in any letter case. Any other value gives
    ''' False.
    ''' </summary>
    Public ReadOnly Property UseSsl() As Boolean
        Get
            If "on" = m_RequestInformation.HttpsProtocol.ToLower() Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public ReadOnly Property SslPort() As String
        Get
            Return m_RequestInformation.HostSSLPort
        End Get
    End Property
    Public ReadOnly Property AuthProtocol() As String
        Get
            Return m_RequestInformation.AuthProtocol
        End Get
    End Property

    Protected WriteOnly Property CookieSite() As String
        Set(ByVal Value As String)
            m_RequestInformation.CookieSite = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only. The value goes to both the local field and the request information.
    ''' </summary>
    Public WriteOnly Property FilterByLanguage() As Integer
        Set(ByVal value As Integer)
            m_iFilterByLanguage = value
            m_RequestInformation.FilterByLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' These return the button image file names assigned in the field initializers above.
    ''' </summary>
    Public ReadOnly Property ImageEk1() As String
        Get
            Return m_strEkImage1
        End Get
    End Property

    Public ReadOnly Property ImageEk2() As String
        Get
            Return m_strEkImage2
        End Get
    End Property

    Public ReadOnly Property ImageEk3() As String
        Get
            Return m_strEkImage3
        End Get
    End Property
    ''' <summary>
    ''' Built around m_RequestInformation on first read. The same service object is returned on
    ''' every later read.
    ''' </summary>
    Public ReadOnly Property EkMailRef() As Jallavik.Cms.Common.EkMailService
        Get
            If m_EkMailService Is Nothing Then
                m_EkMailService = New Jallavik.Cms.Common.EkMailService(m_RequestInformation)
            End If
            Return m_EkMailService
        End Get
    End Property
    Public ReadOnly Property EkUserRef() As Jallavik.Cms.User.EkUser
        Get
            If m_EkUser Is Nothing Then
                m_EkUser = New Jallavik.Cms.User.EkUser(m_RequestInformation)
            End If

            Return m_EkUser
        End Get
    End Property
    Public ReadOnly Property EkAdUserRef() As Jallavik.Cms.User.EkADUser
        Get
            If m_EkADUser Is Nothing Then
                m_EkADUser = New Jallavik.Cms.User.EkADUser(m_RequestInformation)
            End If
            Return m_EkADUser
        End Get
    End Property

    Public ReadOnly Property EkAnalyticsRef() As EkAnalytics
        Get
            If m_EkAnalytics Is Nothing Then
                m_EkAnalytics = New EkAnalytics(m_RequestInformation)
            End If
            Return m_EkAnalytics
        End Get
    End Property
    Public ReadOnly Property EmailMessagesRef() As EmailMessages
        Get
            If m_EmailMessages Is Nothing Then
                m_EmailMessages = New EmailMessages(m_RequestInformation)
            End If
            Return m_EmailMessages
        End Get
    End Property
    Public ReadOnly Property EkContentRef() As EkContent
        Get
            If m_EkContent Is Nothing Then
                m_EkContent = New EkContent(m_RequestInformation)
            End If
            Return m_EkContent
        End Get
    End Property
    ''' <summary>
    ''' Unlike the directly constructed services, this comes from ObjectFactory, so the request
    ''' information is assigned afterwards through an ICmsObject cast. CType raises
    ''' InvalidCastException if the factory's object does not implement ICmsObject. The message
    ''' board and tag properties below follow the same pattern.
    ''' </summary>
    Public ReadOnly Property CommunityGroupRef() As Jallavik.Cms.Community.ICommunityGroup
        Get
            If m_refCommunityGroup Is Nothing Then
                m_refCommunityGroup = ObjectFactory.GetCommunityGroup()
                CType(m_refCommunityGroup, ICmsObject).RequestInformation = m_RequestInformation
            End If
            Return m_refCommunityGroup
        End Get
    End Property
    Public ReadOnly Property EkMessageBoardRef() As Jallavik.Cms.Community.IMessageBoard
        Get
            If m_EkMessageBoard Is Nothing Then
                m_EkMessageBoard = ObjectFactory.GetMessageBoard()
                CType(m_EkMessageBoard, ICmsObject).RequestInformation = m_RequestInformation
            End If

            Return m_EkMessageBoard
        End Get
    End Property
    Public ReadOnly Property TagRef() As Jallavik.Cms.Community.ITag
        Get
            If m_tagReg Is Nothing Then
                m_tagReg = ObjectFactory.GetTag()
                CType(m_tagReg, ICmsObject).RequestInformation = m_RequestInformation
            End If

            Return m_tagReg
        End Get
    End Property

    Public ReadOnly Property EkSiteRef() As Jallavik.Cms.Site.EkSite
        Get
            If m_EkSite Is Nothing Then
                m_EkSite = New Jallavik.Cms.Site.EkSite(m_RequestInformation)
            End If
            Return m_EkSite
        End Get
    End Property
    Public ReadOnly Property EkMsgRef() As Jallavik.Cms.Common.EkMessageHelper
        Get
            If m_EkMsgHelper Is Nothing Then
                m_EkMsgHelper = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInformation)
            End If
            Return m_EkMsgHelper
        End Get
    End Property
    Public ReadOnly Property EkModuleRef() As Jallavik.Cms.Modules.EkModule
        Get
            If m_EkModule Is Nothing Then
                m_EkModule = New Jallavik.Cms.Modules.EkModule(m_RequestInformation)
            End If
            Return m_EkModule
        End Get
    End Property
    Public ReadOnly Property EkTaskRef() As EkTask
        Get
            If m_EkTask Is Nothing Then
                m_EkTask = New EkTask(m_RequestInformation)
            End If
            Return m_EkTask
        End Get
    End Property

    Public ReadOnly Property EkTaskTypeRef() As EkTaskType
        Get
            If m_EkTaskType Is Nothing Then
                m_EkTaskType = New EkTaskType(m_RequestInformation)
            End If
            Return m_EkTaskType
        End Get
    End Property

    Public ReadOnly Property EkTaskhistoryRef() As EkTaskHistory
        Get
            If m_EkTaskHistory Is Nothing Then
                m_EkTaskHistory = New EkTaskHistory(m_RequestInformation)
            End If
            Return m_EkTaskHistory
        End Get
    End Property

    Public ReadOnly Property EkLibraryRef() As EkLibrary
        Get
            If m_EkLibrary Is Nothing Then
                m_EkLibrary = New EkLibrary(m_RequestInformation)
            End If
            Return m_EkLibrary
        End Get
    End Property


    Public ReadOnly Property EkFontRef() As Jallavik.Cms.Font.EkFont
        Get
            If m_EkFont Is Nothing Then
                m_EkFont = New Jallavik.Cms.Font.EkFont(m_RequestInformation)
            End If
            Return m_EkFont
        End Get
    End Property
    Public ReadOnly Property EkXmlIndexingRef() As Jallavik.Cms.Content.EkXmlIndexing
        Get
            If m_EkXmlIndexing Is Nothing Then
                m_EkXmlIndexing = New Jallavik.Cms.Content.EkXmlIndexing(m_RequestInformation)
            End If
            Return m_EkXmlIndexing
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other ...Ref properties, this builds a new selector on every read and overwrites
    ''' the field, so two reads return different objects.
    ''' </summary>
    Public ReadOnly Property EkDTSelectorRef() As EkDTSelector
        Get
            m_EkDTSelector = New EkDTSelector(m_RequestInformation)
            Return m_EkDTSelector
        End Get
    End Property
    Public ReadOnly Property RemoteHost() As String
        Get
            Return m_RequestInformation.RemoteHostUrl
        End Get
    End Property
    Public ReadOnly Property UserMenuType() As Integer
        Get
            Return m_RequestInformation.UserMenuType
        End Get
    End Property
    Public ReadOnly Property EnableMultilingual() As Integer
        Get
            Return m_RequestInformation.EnableMultilingual
        End Get
    End Property
    Public ReadOnly Property DefaultContentLanguage() As Integer
        Get
            Return m_RequestInformation.DefaultContentLanguage
        End Get
    End Property
    Public Property RedirectorOn() As Boolean
        Get
            Return m_RequestInformation.RedirectorOn
        End Get
        Set(ByVal value As Boolean)
            m_RequestInformation.RedirectorOn = value
        End Set
    End Property
    Public Property EnableReplication() As Boolean
        Get
            Return m_RequestInformation.EnableReplication
        End Get
        Set(ByVal value As Boolean)
            m_RequestInformation.EnableReplication = value
        End Set
    End Property
    Public Property RedirectorManExt() As String
        Get
            Return m_RequestInformation.RedirectorManExt
        End Get
        Set(ByVal Value As String)
            m_RequestInformation.RedirectorManExt = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter reads the local field while the setter writes both the field and the request
    ''' information. The getter therefore returns "text" until a value is set through this property.
    ''' </summary>
    Public Property WorkareaSearchResultMode() As String
        Get
            Return m_WorkareaSearchResultMode
        End Get
        Set(ByVal Value As String)
            m_WorkareaSearchResultMode = Value
            m_RequestInformation.WorkareaSearchResultMode = Value
        End Set
    End Property
    Public Property LoginScreenWidth() As Integer
        Get
            Return m_RequestInformation.LoginScreenWidth
        End Get
        Set(ByVal value As Integer)
            m_RequestInformation.LoginScreenWidth = value
        End Set
    End Property
    Public Property Debug_ShowHelpAlias() As Boolean
        Get
            Return m_RequestInformation.Debug_ShowHelpAlias
        End Get
        Set(ByVal Value As Boolean)
            m_RequestInformation.Debug_ShowHelpAlias = Value
        End Set
    End Property
    Public Property EnableMessageBoardEmail() As Boolean
        Get
            Return m_RequestInformation.EnableMessageBoardEmail
        End Get
        Set(ByVal Value As Boolean)
            m_RequestInformation.EnableMessageBoardEmail = Value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the site service's GetLanguageByID. Any exception is rethrown to the caller.
    ''' </summary>
    <Obsolete("Please use Jallavik.Cms.Framework.Localization.LocaleManager")> _
    Public Function GetLanguageByIDV48(ByVal LanguageId As Integer) As Hashtable
        Dim Site As Jallavik.Cms.Site.EkSite = EkSiteRef
        Try
            Return Site.GetLanguageByID(LanguageId)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Downloads from the WURFLUpdateURL setting into App_Data/wurfl.zip with a conditional
    ''' request. A full response replaces the file and returns "sucessful". A 304 Not Modified
    ''' arrives as a WebException and returns "already updated". Any other WebException returns its
    ''' message instead of propagating.
    ''' </summary>
    Public Function UpdateWurflFile() As String
        Dim updateMessage As String = String.Empty
        Dim wurflUrl As String = System.Configuration.ConfigurationManager.AppSettings("WURFLUpdateURL")

        If (String.IsNullOrEmpty(wurflUrl)) Then
            Return "Cannot update: the WURFLUpdateURL key is not set or does not exist in web.config"
        End If

        Dim wurflFile As String = HttpContext.Current.Server.MapPath("~/App_Data/wurfl.zip")
        Dim wurflInfo As New IO.FileInfo(wurflFile)
        ' The local file's write time becomes the If-Modified-Since value. With no file present,
        ' seven days before now is used, so the server sends its copy whenever that copy is newer.
        Dim fileDate As DateTime = If(wurflInfo.Exists, wurflInfo.LastWriteTime, DateTime.UtcNow.AddDays(-7))
        Dim webRequest As Net.HttpWebRequest = Net.HttpWebRequest.Create(wurflUrl)

        ' Timeout is in milliseconds, so the call waits up to ten seconds for the response.
        webRequest.Timeout = 10000
        webRequest.AllowWriteStreamBuffering = False
        webRequest.UserAgent = "WURFL Downloader/dotNet"
        webRequest.IfModifiedSince = fileDate
        Try
            Using webResponse As Net.HttpWebResponse = webRequest.GetResponse()
                Using responseStream As IO.Stream = webResponse.GetResponseStream()
                    ' FileMode.Create truncates any existing file before the response is copied in
                    ' 4096-byte chunks, until Read returns 0.
                    Using binFileData As IO.FileStream = New IO.FileStream(wurflFile, IO.FileMode.Create)
                        Dim bindata(4095) As Byte
                        Dim read As Integer = responseStream.Read(bindata, 0, bindata.Length)

                        While read > 0
                            binFileData.Write(bindata, 0, read)
                            read = responseStream.Read(bindata, 0, bindata.Length)
                        End While
                    End Using
                    ' Runs after the inner Using block has closed the file, so later writes cannot
                    ' overwrite this timestamp. Setting it to the server's Last-Modified makes the
                    ' next request ask about that same version.
                    IO.File.SetLastWriteTime(wurflFile, webResponse.LastModified)
                End Using
            End Using
            updateMessage = "sucessful"
        Catch ex As Net.WebException
            If Not ex.Response Is Nothing Then
                If CType(ex.Response, Net.HttpWebResponse).StatusCode = Net.HttpStatusCode.NotModified Then
                    updateMessage = "already updated"
                Else
                    updateMessage = ex.Message
                End If
                ' Closes the error response so its connection is released.
                ex.Response.Close()
            Else
                updateMessage = ex.Message
            End If
        End Try

        Return updateMessage
    End Function

    ''' <summary>
    ''' Sends the same conditional request as UpdateWurflFile but only opens and discards the
    ''' response, writing nothing to disk. A successful response gives 0, a 304 gives 1, and any
    ''' other failure leaves 2.
    ''' </summary>
    Public Function WURFLCheckUpdate() As Integer
        ' 0 - update available
        ' 1 - no updated needed
        ' 2 - unknown error
        Dim retVal As Integer = 2
        Dim wurflUrl As String = System.Configuration.ConfigurationManager.AppSettings("WURFLUpdateURL")

        ' A missing or empty WURFLUpdateURL setting reports that no update is needed rather than
        ' an error.
        If (String.IsNullOrEmpty(wurflUrl)) Then
            Return 1
        End If

        Dim wurflFile As String = HttpContext.Current.Server.MapPath("~/App_Data/wurfl.zip")
        Dim wurflInfo As New IO.FileInfo(wurflFile)
        Dim fileDate As DateTime = If(wurflInfo.Exists, wurflInfo.LastWriteTime, DateTime.UtcNow.AddDays(-7))
        Dim webRequest As Net.HttpWebRequest = Net.HttpWebRequest.Create(wurflUrl)

        webRequest.Timeout = 10000
        webRequest.AllowWriteStreamBuffering = False
        webRequest.UserAgent = "WURFL Downloader/dotNet"
        webRequest.IfModifiedSince = fileDate
        Try
            Using webResponse As Net.HttpWebResponse = webRequest.GetResponse()
                Using responseStream As IO.Stream = webResponse.GetResponseStream()
                    ' Reaching this point means the server sent a full response, so its copy is
                    ' newer than fileDate.
                    retVal = 0
                End Using
            End Using
        Catch ex As Net.WebException
            If Not ex.Response Is Nothing Then
                If CType(ex.Response, Net.HttpWebResponse).StatusCode = Net.HttpStatusCode.NotModified Then
                    retVal = 1
                End If
                ex.Response.Close()
            End If
        End Try

        Return retVal
    End Function

End Class
