' Holds the settings and caller context that other code reads for a single request: who is
' calling, site and application paths, mail settings, language, password policy, device details
' and database dialect. Most members are plain stored values whose defaults come from the field
' initializers. A few are worked out on first read from the current HTTP request or the
' application configuration and then cached in the instance: connection settings, site metabase
' path, the HTML5 check and the services path. Mail credentials, connection data and multimedia
' settings are kept out of binary serialization. ValidateRI normalises a possibly missing instance
' before use, and Clone builds a copy that gets its own nested settings objects.
Namespace Common

    ''' <summary>
    ''' Binary serialization carries every field not marked NonSerialized. That path does not run
    ''' constructors, so NonSerialized fields come back as Nothing or zero rather than their
    ''' initializer values. For example, SMTPServerName reads Nothing rather than "localhost" after
    ''' a round trip.
    ''' </summary>
    <Serializable()> _
    Public Class EkRequestInformation
        Implements ICloneable

#Region "Private Members"

        ''' <summary>
        ''' Set to True by the LoggedInUsername setter. It is a separate field from m_IsDirty, which
        ''' is the field the IsDirty property reads and writes.
        ''' </summary>
        Private m_bDirty As Boolean = False
        ''' <summary>
        ''' Holds the name exactly as it was assigned. The LoggedInUsername getter URL-decodes it on
        ''' every read, so this raw form is never returned directly.
        ''' </summary>
        Private m_strLoggedInUsername As String = "admin"
        ''' <summary>
        ''' The server name, user and password are NonSerialized, and their properties also carry
        ''' XmlIgnore, so neither binary nor XML serialization carries them. The port and the mail
        ''' format have neither attribute and do travel.
        ''' </summary>
        <NonSerialized()> _
        Private m_strSMTPServerName As String = "localhost"
        Private m_intSMTPPort As Integer = 25
        <NonSerialized()> _
        Private m_strSMTPUser As String = ""
        <NonSerialized()> _
        Private m_strSMTPPass As String = ""
        Private m_strMailFormat As String = "Text"
        ''' <summary>
        ''' Backs WorkAreaDateFormat. It is a free-form string that is returned unchanged; the
        ''' setter does not check it.
        ''' </summary>
        Private m_strWAdateFormat As String = "long"
        ''' <summary>
        ''' Backs the obsolete DateFormat property. It is a .NET custom date and time pattern string
        ''' that is stored and returned as-is.
        ''' </summary>
        Private m_strDateFormat As String = "dd-MMM-yyyy hh:mm:ss tt"
        ''' <summary>
        ''' Zero is the value ValidateRI treats as "no user", which forces preview off and resets
        ''' the unique id.
        ''' </summary>
        Private m_iUserId As Long = 0
        Private m_iUniqueId As Integer = 0
        Private m_iCallerId As Long = 0
        Private m_bDeclineAdminBehavior As Boolean = False
        Private m_bPreviewMode As Boolean = False
        ''' <summary>
        ''' This is the initial culture value. The UserCulture setter maps 0 back to this same
        ''' number, so the property never leaves the field at 0.
        ''' </summary>
        Private m_iUserCulture As Integer = 1033
        ''' <summary>
        ''' Despite its integer-style prefix, this field holds a string and is exposed unchanged
        ''' through UserTimeZone.
        ''' </summary>
        Private m_iUserTimeZone As String = ""
        Private m_strSitePath As String = ""
        Private m_strAppPath As String = ""
        Private m_strAssetPath As String = ""
        Private m_strCookieSite As String = ""
        Private m_strXmlPath As String = ""
        ''' <summary>
        ''' The protocol flag and both ports are kept as strings ("off", "80", "443") and are not
        ''' parsed or checked by any member here.
        ''' </summary>
        Private m_strHttps As String = "off"
        Private m_strPort As String = "80"
        Private m_strSSLPort As String = "443"

        Private m_strRemoteIP As String = ""
        ''' <summary>
        ''' Starts at -1. ContentLanguage reads and writes it with no range check.
        ''' </summary>
        Private m_iContentLanguage As Integer = -1
        Private m_iFilterByLanguage As Integer = 0
        Private m_iUserMenuType As Integer = 0
        ''' <summary>
        ''' Stored as an Integer flag rather than a Boolean. It starts at 1 and is exposed unchanged
        ''' through EnableMultilingual.
        ''' </summary>
        Private m_iEnableMultilingual As Integer = 1
        Private m_iDefaultContentLanguage As Integer = 1033
        Private m_strAppImgPath As String = ""
        Private m_strAppXSLTPath As String = ""

        ''' <summary>
        ''' Starts at -1 like the content language. It is exposed unchanged through
        ''' OriginalLanguageId.
        ''' </summary>
        Private m_iOriginalLanguageId As Integer = -1

        ' for Redirector
        Private m_RedirectorOn As Boolean = False
        Private m_bEnableReplication As Boolean = False
        ''' <summary>
        ''' Backs HostUrl. It starts as "localhost" until a caller assigns a real host.
        ''' </summary>
        Private m_strHostUrl As String = "localhost"
        Private m_strRemoteHostUrl As String = ""
        Private m_RedirectorManExt As String = "" ' to pass ext in ecm_TreeRefresh, so qunatity jumps "back to root level" is prevented




        Private m_iMenuDisplay As Integer = 0 'default to display the full menu

        Private m_bDMSEnabled As Boolean = False
        Private m_strPhysicalPath As String = ""
        Private m_bWorkAreaOperationMode As Boolean = False

        'added for import/export
        ' for Insight/Jallavik eWebEditor communication
        Private m_strPhysicalAppPath As String = ""

        ' for Ex:sessions
        Private m_ClientTellaraGUID As String = ""

        Private m_intTreeModel As Integer = 0

        ' for full text search
        Private m_bFullTextSearch As Boolean = False


        Private m_userDomain As String = ""

        ''' <summary>
        ''' Returned by PagingSize. The setter accepts any integer, including zero or negative
        ''' values.
        ''' </summary>
        Private m_PagingSize As Integer = 50

        Private m_bLDAPMembershipUser As Boolean = False

        Private m_bLinkManagement As Boolean = True

        Private m_strToolBarFormatTag As String = "table" 'set to actual tool tips just in case 'table'

        ''' <summary>
        ''' Has no initializer, so BrowserType returns Nothing until it is assigned.
        ''' </summary>
        Private m_strBrowserType As String

        ''' <summary>
        ''' Assigned only through SetMultimediaSettings. It is NonSerialized and its property is
        ''' XmlIgnore, so it is Nothing after deserialization until it is set again.
        ''' </summary>
        <NonSerialized()> _
        Private m_multimediaSettings As System.Collections.Specialized.NameValueCollection = Nothing

        ''' <summary>
        ''' Int16, like the three password-policy counts below. Values above 32767 cannot be
        ''' assigned through these properties.
        ''' </summary>
        Private m_iLoginAttempts As Int16 = 5

        Private m_iPasswordExpireDays As Int16 = 0
        Private m_iPasswordReuseTimeSpanDays As Int16 = 0
        Private m_iPasswordReuseCount As Int16 = 0
        Private m_bPasswordCaseSensitive As Boolean = False
        ''' <summary>
        ''' Exposed unchanged through UseLegacyPasswordHash. Nothing in this class acts on it.
        ''' </summary>
        Private m_bUseLegacyPasswordHash As Boolean = False

        ''' <summary>
        ''' Held as the text "1.1", not as a number.
        ''' </summary>
        Private m_strXliffVersion As String = "1.1"

        ''' <summary>
        ''' Cache behind the ConnectionStringSettings getter. Nothing here means the next read will
        ''' build a fresh settings object from ConnectionString.
        ''' </summary>
        <NonSerialized()> _
        Private m_objConnectionStringSettings As System.Configuration.ConnectionStringSettings = Nothing

        Private m_IsStaging As Boolean = False
        ''' <summary>
        ''' Backs IsDirty. It is separate from m_bDirty above, and LoggedInUsername never touches
        ''' it.
        ''' </summary>
        Private m_IsDirty As Boolean = False

        Private m_appName As String = "CMS400.Net"
        Private m_version As String = ""
        Private m_buildNumber As String = ""
        Private m_servicepack As String = ""
        ''' <summary>
        ''' A relative path ending in a slash. It is returned unchanged by AppeWebPath.
        ''' </summary>
        Private m_AppeWebPath As String = "ewebeditpro/"

        ''' <summary>
        ''' Always one of "text", "mixed" or "graphical", because the WorkareaSearchResultMode
        ''' setter only stores those three lowercase values.
        ''' </summary>
        Private m_WorkareaSearchResultMode As String = "text"

        ''' <summary>
        ''' Declared as Integer but initialized from the string "350". VB converts this to the
        ''' number 350 when the instance is built.
        ''' </summary>
        Private m_LoginScreenWidth As Integer = "350"

        Private m_logLevel As EkEnumeration.LogLevel = EkEnumeration.LogLevel.None

        Private m_bDebug_ShowHelpAlias As Boolean = False

        ''' <summary>
        ''' Has no initializer, so IsMembershipUser reads 0 until it is set.
        ''' </summary>
        Private m_isMembershipUser As Integer

        Private m_bExtensionServiceEnabled As Boolean = True
        Private m_ShowBorders As Boolean = True
        ''' <summary>
        ''' Empty until it is assigned, or until the SiteMetabasePath getter fills it from the
        ''' APPL_MD_PATH server variable during a request.
        ''' </summary>
        Private m_sSiteMetabasePath As String = String.Empty

        Private m_bAllowMembershipEdit As Boolean = False
        Private m_EnableMessaging As Boolean = False
        ''' <summary>
        ''' Exposed as AllocationBlockSize, with a starting value of 10000.
        ''' </summary>
        Private m_iIDAllocSize As Integer = 10000
        ''' <summary>
        ''' Exposed as IDAllocationURL. It is empty until configured.
        ''' </summary>
        Private m_szIDAllocUrl As String = String.Empty
        Private m_invitationFromEmail As String = String.Empty

        Private m_EnableMessageBoardEmail As Boolean = False

        ' to show user management in levels
        Private m_usereditorType As EkEnumeration.UserEditorType

        ' Sync setting
        Private m_eSyncEnabled As Boolean = False

        ' Commerce settings
        Private m_CommerceSettings As New CommerceSettings

        ' Analytics settings
        Private m_AnalyticsSettings As New AnalyticsSettings()

        ' AD settings
        Private m_ADSettings As New ActiveDirectorySettings

        ' Single sign-on settings
        Private m_RedirectFromLoginKeyName As String = String.Empty
        Private m_RedirectToLoginURL As String = String.Empty

        ' Measurement system
        Private m_MeasurementSystem As String = 0
        ''' <summary>
        ''' Exposed unchanged through WidgetsPath.
        ''' </summary>
        Private m_widgetsPath As String = String.Empty

        Private m_syncCommunicationKey As String = String.Empty

        Private m_strWorkAreaDir As String = String.Empty
        Private _systemEmail As String = String.Empty
        Private _disableWebAlerts As Boolean = False
        Private m_highlightTerm As Boolean = True
        Private _enableRequestCache As Boolean = True
        Private _enableBusinessAnalyticsEventStorage As Boolean = True
        Private _enableBusinessAnalyticsEventReports As Boolean = True

        ''' <summary>
        ''' The device fields are plain strings, even those holding sizes. No member here parses
        ''' them.
        ''' </summary>
        Private _deviceModel As String = String.Empty
        Private _deviceOs As String = String.Empty
        Private _deviceType As String = String.Empty
        Private _deviceResWidth As String = String.Empty
        Private _deviceResHeight As String = String.Empty
        Private _deviceMaxImageWidth As String = String.Empty
        Private _deviceMaxImageHeight As String = String.Empty
        Private _deviceBreakpoint As String = String.Empty
        Private _deviceSupportOrientation As Boolean = False
        Private _isDeviceDetectionEnabled As Boolean = False
        ''' <summary>
        ''' A Nullable with no value means "not yet evaluated". IsDeviceHTML5 fills it on its first
        ''' read and keeps it for the life of the instance; MemberwiseClone and Clone copy it as-is.
        ''' </summary>
        Private _isDeviceHTML5 As System.Nullable(Of Boolean)
        ''' <summary>
        ''' Returned unchanged by DefaultCurrency, with 840 as the starting number.
        ''' </summary>
        Private m_defaultCurrency As Integer = 840
        Private m_IsCloud As Boolean = False
        Private m_HttpOnly As Boolean = False
        Private m_forceApplyDefaultTaxonomy As Boolean = True
        ''' <summary>
        ''' Has no initializer, so AuthenticationToken is Nothing until it is assigned.
        ''' </summary>
        Private _AuthenticationToken As String
        Private m_SMTPEnableSsl As Boolean = False

        ''' <summary>
        ''' Nothing means the services path has not been resolved yet, and ServicesPath resolves and
        ''' caches it on first read. An empty string counts as resolved and is returned as it is.
        ''' </summary>
        Private _servicePath As String

#End Region

#Region "Properties"


        ''' <summary>
        ''' Returns the enumeration's zero value until it is assigned, because the backing field has
        ''' no initializer.
        ''' </summary>
        Public Property UserEditorType() As EkEnumeration.UserEditorType
            Get
                Return m_usereditorType
            End Get
            Set(ByVal value As EkEnumeration.UserEditorType)
                m_usereditorType = value
            End Set
        End Property

        Public Property IsMembershipUser() As Integer
            Get
                Return m_isMembershipUser
            End Get
            Set(ByVal value As Integer)
                m_isMembershipUser = value
            End Set
        End Property

        Public Property LogLevel() As EkEnumeration.LogLevel
            Get
                Return m_logLevel
            End Get
            Set(ByVal value As EkEnumeration.LogLevel)
                m_logLevel = value
            End Set
        End Property

#Region "Connection String"

        ''' <summary>
        ''' Built lazily on first read from the current ConnectionString, with a fixed name and the
        ''' SqlClient provider. Once built it is reused, so a later change to ConnectionString does
        ''' not alter it. Call SetConnectionStringSettings to replace it.
        ''' </summary>
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ConnectionStringSettings() As System.Configuration.ConnectionStringSettings
            Get
                ' Only the first read with an empty cache creates the object. Every later read
                ' returns that same instance, including reads made through ProviderInvariantName
                ' and the prefix properties.
                If m_objConnectionStringSettings Is Nothing Then
                    m_objConnectionStringSettings = New System.Configuration.ConnectionStringSettings("Jallavik.DBConnection", Me.ConnectionString, "System.Data.SqlClient")
                End If
                Return m_objConnectionStringSettings
            End Get
        End Property

        ''' <summary>
        ''' Replaces the cached settings and copies their connection string into _connectionString,
        ''' so both views agree. If Nothing is passed, the field is assigned first and then reading
        ''' its ConnectionString throws a NullReferenceException.
        ''' </summary>
        Public Sub SetConnectionStringSettings(ByVal settings As System.Configuration.ConnectionStringSettings)
            m_objConnectionStringSettings = settings
            _connectionString = m_objConnectionStringSettings.ConnectionString
        End Sub

        ''' <summary>
        ''' NonSerialized, and its property is XmlIgnore, so it is lost in both kinds of
        ''' serialization. If the settings cache is also empty, it would then be rebuilt from that
        ''' Nothing value.
        ''' </summary>
        <NonSerialized()> _
        Private _connectionString As String
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property ConnectionString() As String
            Get
                ' Returns only the stored string. Unlike ConnectionStringSettings, it does not
                ' build anything.
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Compares the provider name case-insensitively by lowercasing it. Only
        ''' "system.data.sqlclient" gives MSSQL; any other name, including an empty one, gives
        ''' Oracle. For example, the default "System.Data.SqlClient" lowercases to a match and
        ''' yields MSSQL. Reading this property creates the cached connection settings if none exist
        ''' yet.
        ''' </summary>
        Public ReadOnly Property ProviderInvariantName() As EkEnumeration.Database
            Get
                If ConnectionStringSettings.ProviderName.ToLower() = "system.data.sqlclient" Then
                    Return EkEnumeration.Database.MSSQL
                Else
                    Return EkEnumeration.Database.Oracle
                End If
            End Get
        End Property

        ''' <summary>
        ''' Follows the provider choice. For MSSQL a function name F is written dbo.F; for Oracle it
        ''' stays F. With the default SqlClient settings the result is "dbo.".
        ''' </summary>
        Public ReadOnly Property DbFunctionPrefix() As String
            Get
                If Me.ProviderInvariantName = EkEnumeration.Database.Oracle Then
                    Return ""
                Else
                    Return "dbo."
                End If
            End Get
        End Property

        Public ReadOnly Property DbBindPrefix() As String
            Get
                If Me.ProviderInvariantName = EkEnumeration.Database.Oracle Then
                    Return ":"
                Else
                    Return "@"
                End If
            End Get
        End Property
#End Region

        Public Property ToolBarFormatTag() As String
            Get
                Return m_strToolBarFormatTag
            End Get
            Set(ByVal value As String)
                m_strToolBarFormatTag = value
            End Set
        End Property

        ''' <summary>
        ''' Backs onto m_strPort. The value is text and is not checked as a number.
        ''' </summary>
        Public Property HostPort() As String
            Get
                Return m_strPort
            End Get
            Set(ByVal value As String)
                m_strPort = value
            End Set
        End Property

        ''' <summary>
        ''' Also text, starting at "443". It is not validated.
        ''' </summary>
        Public Property HostSSLPort() As String
            Get
                Return m_strSSLPort
            End Get
            Set(ByVal value As String)
                m_strSSLPort = value
            End Set
        End Property

        ''' <summary>
        ''' Computed on every read from the current request and not stored in any field. The
        ''' X-Forwarded-For header is tried first, and REMOTE_ADDR is used when that header is
        ''' missing or empty. Outside a request the result is an empty string.
        ''' </summary>
        Public ReadOnly Property RemoteIP() As String
            Get
                Dim ip As String = ""

                If Not (System.Web.HttpContext.Current Is Nothing) Then
                    ' The header value is returned exactly as received. If it lists several
                    ' comma-separated addresses, they all come back in one unsplit string.
                    ip = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
                    If String.IsNullOrEmpty(ip) Then
                        ip = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
                    End If
                End If

                Return ip
            End Get
        End Property

        ''' <summary>
        ''' A text flag starting at "off", not a Boolean. Callers compare it as a string.
        ''' </summary>
        Public Property HttpsProtocol() As String
            Get
                Return m_strHttps
            End Get
            Set(ByVal value As String)
                m_strHttps = value
            End Set
        End Property

        ''' <summary>
        ''' The getter URL-decodes on each read, so a stored "a%40b" comes back as "a@b" and a
        ''' stored "x+y" comes back as "x y". The setter stores the raw value and sets m_bDirty.
        ''' Writing back a value that was read can therefore change the stored form.
        ''' </summary>
        Public Property LoggedInUsername() As String
            Get
                Return System.Web.HttpUtility.UrlDecode(m_strLoggedInUsername)
            End Get
            Set(ByVal value As String)
                m_bDirty = True
                m_strLoggedInUsername = value
            End Set
        End Property

        Public Property HostUrl() As String
            Get
                Return m_strHostUrl
            End Get
            Set(ByVal value As String)
                m_strHostUrl = value
            End Set
        End Property

        Public Property RemoteHostUrl() As String
            Get
                Return m_strRemoteHostUrl
            End Get
            Set(ByVal value As String)
                m_strRemoteHostUrl = value
            End Set
        End Property

        Public Property WorkAreaDateFormat() As String
            Get
                Return m_strWAdateFormat
            End Get
            Set(ByVal value As String)
                m_strWAdateFormat = value
            End Set
        End Property

        ''' <summary>
        ''' Marked Obsolete, so any use draws a compiler warning with this message. The value is
        ''' still stored and returned unchanged.
        ''' </summary>
        <Obsolete("This property is not supported in CMS400.NET. It will use your environment localization settings for date format.")> _
        Public Property DateFormat() As String
            Get
                Return m_strDateFormat
            End Get
            Set(ByVal value As String)
                m_strDateFormat = value
            End Set
        End Property

        ''' <summary>
        ''' A value of 0 is treated by ValidateRI as an anonymous caller.
        ''' </summary>
        Public Property UserId() As Long
            Get
                Return m_iUserId
            End Get
            Set(ByVal value As Long)
                m_iUserId = value
            End Set
        End Property

        Public Property CallerId() As Long
            Get
                Return m_iCallerId
            End Get
            Set(ByVal value As Long)
                m_iCallerId = value
            End Set
        End Property

        Public Property UniqueId() As Integer
            Get
                Return m_iUniqueId
            End Get
            Set(ByVal value As Integer)
                m_iUniqueId = value
            End Set
        End Property

        Public Property AuthenticationToken() As String
            Get
                Return _AuthenticationToken
            End Get
            Set(ByVal value As String)
                _AuthenticationToken = value
            End Set
        End Property

        Public Property DeclineAdminBehavior() As Boolean
            Get
                Return m_bDeclineAdminBehavior
            End Get
            Set(ByVal value As Boolean)
                m_bDeclineAdminBehavior = value
            End Set
        End Property

        Public Property PreviewMode() As Boolean
            Get
                Return m_bPreviewMode
            End Get
            Set(ByVal value As Boolean)
                m_bPreviewMode = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning 0 stores the starting culture value instead, so 0 becomes 1033. Any other
        ''' number, including a negative one, is stored as given; for example, 5 stays 5.
        ''' </summary>
        Public Property UserCulture() As Integer
            Get
                Return m_iUserCulture
            End Get
            Set(ByVal value As Integer)
                If value = 0 Then
                    m_iUserCulture = 1033
                Else
                    m_iUserCulture = value
                End If
            End Set
        End Property

        Public Property UserTimeZone() As String
            Get
                Return m_iUserTimeZone
            End Get
            Set(ByVal value As String)
                m_iUserTimeZone = value
            End Set
        End Property

        Public Property TreeModel() As Integer
            Get
                Return m_intTreeModel
            End Get
            Set(ByVal value As Integer)
                m_intTreeModel = value
            End Set
        End Property

        Public Property FullTextSearch() As Boolean
            Get
                Return m_bFullTextSearch
            End Get
            Set(ByVal value As Boolean)
                m_bFullTextSearch = value
            End Set
        End Property

        Public Property LDAPMembershipUser() As Boolean
            Get
                Return m_bLDAPMembershipUser
            End Get
            Set(ByVal value As Boolean)
                m_bLDAPMembershipUser = value
            End Set
        End Property

        Public Property UserDomain() As String
            Get
                Return m_userDomain
            End Get
            Set(ByVal value As String)
                m_userDomain = value
            End Set
        End Property

        Public Property SitePath() As String
            Get
                Return m_strSitePath
            End Get
            Set(ByVal value As String)
                m_strSitePath = value
            End Set
        End Property

        Public Property ApplicationPath() As String
            Get
                Return m_strAppPath
            End Get
            Set(ByVal value As String)
                m_strAppPath = value
            End Set
        End Property

        Public Property WorkAreaDir() As String
            Get
                Return m_strWorkAreaDir
            End Get
            Set(ByVal value As String)
                m_strWorkAreaDir = value
            End Set
        End Property

        Public Property AppImgPath() As String
            Get
                Return m_strAppImgPath
            End Get
            Set(ByVal value As String)
                m_strAppImgPath = value
            End Set
        End Property

        Public Property AssetPath() As String
            Get
                Return m_strAssetPath
            End Get
            Set(ByVal value As String)
                m_strAssetPath = value
            End Set
        End Property

        Public Property AppXSLTPath() As String
            Get
                Return m_strAppXSLTPath
            End Get
            Set(ByVal value As String)
                m_strAppXSLTPath = value
            End Set
        End Property

        Public Property CookieSite() As String
            Get
                Return m_strCookieSite
            End Get
            Set(ByVal value As String)
                m_strCookieSite = value
            End Set
        End Property

        Public Property XmlPath() As String
            Get
                Return m_strXmlPath
            End Get
            Set(ByVal value As String)
                m_strXmlPath = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore on the property plus NonSerialized on the field means neither XML nor binary
        ''' serialization carries the server name.
        ''' </summary>
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SMTPServerName() As String
            Get
                Return m_strSMTPServerName
            End Get
            Set(ByVal value As String)
                m_strSMTPServerName = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the server name and credentials, the port is carried by both XML and binary
        ''' serialization.
        ''' </summary>
        Public Property SMTPPort() As Integer
            Get
                Return m_intSMTPPort
            End Get
            Set(ByVal value As Integer)
                m_intSMTPPort = value
            End Set
        End Property

        ''' <summary>
        ''' Excluded from XML here and from binary serialization by its field attribute.
        ''' </summary>
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SMTPUsername() As String
            Get
                Return m_strSMTPUser
            End Get
            Set(ByVal value As String)
                m_strSMTPUser = value
            End Set
        End Property

        ''' <summary>
        ''' Excluded from both serializers in the same way as the user name.
        ''' </summary>
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public Property SMTPPassword() As String
            Get
                Return m_strSMTPPass
            End Get
            Set(ByVal value As String)
                m_strSMTPPass = value
            End Set
        End Property

        Public Property SMTPEnableSsl() As Boolean
            Get
                Return m_SMTPEnableSsl
            End Get
            Set(ByVal value As Boolean)
                m_SMTPEnableSsl = value
            End Set
        End Property

        Public Property MailFormat() As String
            Get
                Return m_strMailFormat
            End Get
            Set(ByVal value As String)
                m_strMailFormat = value
            End Set
        End Property

        ''' <summary>
        ''' This property and the four below store nothing here and forward to
        ''' ActiveDirectorySettings. Replacing that object changes what they return, and setting it
        ''' to Nothing makes them throw.
        ''' </summary>
        Public Property AuthProtocol() As String
            Get
                Return Me.ActiveDirectorySettings.AuthenticationProtocol
            End Get
            Set(ByVal value As String)
                Me.ActiveDirectorySettings.AuthenticationProtocol = value
            End Set
        End Property

        Public Property ADEnabled() As String
            Get
                Return Me.ActiveDirectorySettings.Enabled
            End Get
            Set(ByVal value As String)
                Me.ActiveDirectorySettings.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes AdvancedConfig on the current ActiveDirectorySettings object.
        ''' </summary>
        Public Property ADAdvancedConfig() As Boolean
            Get
                Return Me.ActiveDirectorySettings.AdvancedConfig
            End Get
            Set(ByVal value As Boolean)
                Me.ActiveDirectorySettings.AdvancedConfig = value
            End Set
        End Property

        Public Property ADUsername() As String
            Get
                Return Me.ActiveDirectorySettings.Username
            End Get
            Set(ByVal value As String)
                Me.ActiveDirectorySettings.Username = value
            End Set
        End Property

        ''' <summary>
        ''' The AD password lives inside the nested settings object, so Clone gives the copy its own
        ''' settings object holding it.
        ''' </summary>
        Public Property ADPassword() As String
            Get
                Return Me.ActiveDirectorySettings.Password
            End Get
            Set(ByVal value As String)
                Me.ActiveDirectorySettings.Password = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at -1. It is stored and returned with no validation.
        ''' </summary>
        Public Property ContentLanguage() As Integer
            Get
                Return m_iContentLanguage
            End Get
            Set(ByVal value As Integer)
                m_iContentLanguage = value
            End Set
        End Property

        Public Property OriginalLanguageId() As Integer
            Get
                Return m_iOriginalLanguageId
            End Get
            Set(ByVal value As Integer)
                m_iOriginalLanguageId = value
            End Set
        End Property

        Public Property FilterByLanguage() As Integer
            Get
                Return m_iFilterByLanguage
            End Get
            Set(ByVal value As Integer)
                m_iFilterByLanguage = value
            End Set
        End Property

        Public Property UserMenuType() As Integer
            Get
                Return m_iUserMenuType
            End Get
            Set(ByVal value As Integer)
                m_iUserMenuType = value
            End Set
        End Property

        ''' <summary>
        ''' Integer flag, starting at 1. It is not restricted to 0 and 1.
        ''' </summary>
        Public Property EnableMultilingual() As Integer
            Get
                Return m_iEnableMultilingual
            End Get
            Set(ByVal value As Integer)
                m_iEnableMultilingual = value
            End Set
        End Property

        Public Property DefaultContentLanguage() As Integer
            Get
                Return m_iDefaultContentLanguage
            End Get
            Set(ByVal value As Integer)
                m_iDefaultContentLanguage = value
            End Set
        End Property

        Public Property RedirectorOn() As Boolean
            Get
                Return m_RedirectorOn
            End Get
            Set(ByVal value As Boolean)
                m_RedirectorOn = value
            End Set
        End Property

        Public Property EnableReplication() As Boolean
            Get
                Return m_bEnableReplication
            End Get
            Set(ByVal value As Boolean)
                m_bEnableReplication = value
            End Set
        End Property

        Public Property RedirectorManExt() As String
            Get
                Return m_RedirectorManExt
            End Get
            Set(ByVal value As String)
                m_RedirectorManExt = value
            End Set
        End Property

        Public Property MenuDisplay() As Integer
            Get
                Return m_iMenuDisplay
            End Get
            Set(ByVal value As Integer)
                m_iMenuDisplay = value
            End Set
        End Property

        Public Property DMSEnabled() As Boolean
            Get
                Return m_bDMSEnabled
            End Get
            Set(ByVal value As Boolean)
                m_bDMSEnabled = value
            End Set
        End Property

        Public Property PhysicalSitePath() As String
            Get
                Return m_strPhysicalPath
            End Get
            Set(ByVal value As String)
                m_strPhysicalPath = value
            End Set
        End Property

        Public Property PhysicalAppPath() As String
            Get
                Return m_strPhysicalAppPath
            End Get
            Set(ByVal value As String)
                m_strPhysicalAppPath = value
            End Set
        End Property

        Public Property WorkAreaOperationMode() As Boolean
            Get
                Return m_bWorkAreaOperationMode
            End Get
            Set(ByVal value As Boolean)
                m_bWorkAreaOperationMode = value
            End Set
        End Property

        ' Used to get a new session started after the
        'web server is reset.
        Public Property ClientTellaraGUID() As String
            Get
                Return m_ClientTellaraGUID
            End Get
            Set(ByVal value As String)
                m_ClientTellaraGUID = value
            End Set
        End Property

        Public Property LinkManagement() As Boolean
            Get
                Return m_bLinkManagement
            End Get
            Set(ByVal value As Boolean)
                m_bLinkManagement = value
            End Set
        End Property

        Public Property BrowserType() As String
            Get
                Return m_strBrowserType
            End Get
            Set(ByVal value As String)
                m_strBrowserType = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts any integer. Callers that divide or loop by it see whatever was assigned.
        ''' </summary>
        Public Property PagingSize() As Integer
            Get
                Return m_PagingSize
            End Get
            Set(ByVal value As Integer)
                m_PagingSize = value
            End Set
        End Property


        ' The flag IsCloud was added in the EkrequestInformation class because Jallavik is migrating to a cloud based solution and
        ' we corrently want to have cache wrapper functions in accordance with the cache technique to be used in cloud.
        Public Property IsCloud() As Boolean
            Get
                Return m_IsCloud
            End Get
            Set(ByVal Value As Boolean)
                m_IsCloud = Value
            End Set
        End Property

        Public Property HttpOnly() As Boolean
            Get
                Return m_HttpOnly
            End Get
            Set(value As Boolean)
                m_HttpOnly = value
            End Set
        End Property

        Public Property ForceApplyDefaultTaxonomy() As Boolean
            Get
                Return m_forceApplyDefaultTaxonomy
            End Get
            Set(value As Boolean)
                m_forceApplyDefaultTaxonomy = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only. Only SetMultimediaSettings changes it, and it returns Nothing until that is
        ''' called. It hands out the stored collection itself, so edits through it affect this
        ''' instance.
        ''' </summary>
        <Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property MultimediaSettings() As System.Collections.Specialized.NameValueCollection
            Get
                Return m_multimediaSettings
            End Get
        End Property

        ''' <summary>
        ''' Stores the given reference without copying it. Nothing is accepted and simply clears the
        ''' settings.
        ''' </summary>
        Public Sub SetMultimediaSettings(ByVal settings As System.Collections.Specialized.NameValueCollection)
            m_multimediaSettings = settings
        End Sub

        Public Property PasswordCaseSensitive() As Boolean
            Get
                Return m_bPasswordCaseSensitive
            End Get
            Set(ByVal value As Boolean)
                m_bPasswordCaseSensitive = value
            End Set
        End Property

        ''' <summary>
        ''' Int16-typed, starting at 5 attempts. It is not range-checked.
        ''' </summary>
        Public Property LoginAttempts() As Int16
            Get
                Return m_iLoginAttempts
            End Get
            Set(ByVal value As Int16)
                m_iLoginAttempts = value
            End Set
        End Property

        Public Property PasswordExpireDays() As Int16
            Get
                Return m_iPasswordExpireDays
            End Get
            Set(ByVal value As Int16)
                m_iPasswordExpireDays = value
            End Set
        End Property

        Public Property PasswordReuseTimeSpanDays() As Int16
            Get
                Return m_iPasswordReuseTimeSpanDays
            End Get
            Set(ByVal value As Int16)
                m_iPasswordReuseTimeSpanDays = value
            End Set
        End Property

        Public Property PasswordReuseCount() As Int16
            Get
                Return m_iPasswordReuseCount
            End Get
            Set(ByVal value As Int16)
                m_iPasswordReuseCount = value
            End Set
        End Property

        Public Property UseLegacyPasswordHash() As Boolean
            Get
                Return m_bUseLegacyPasswordHash
            End Get
            Set(ByVal value As Boolean)
                m_bUseLegacyPasswordHash = value
            End Set
        End Property

        Public Property XliffVersion() As String
            Get
                Return m_strXliffVersion
            End Get
            Set(ByVal value As String)
                m_strXliffVersion = value
            End Set
        End Property

        Public Property IsStaging() As Boolean
            Get
                Return m_IsStaging
            End Get
            Set(ByVal Value As Boolean)
                m_IsStaging = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes m_IsDirty only, so changing LoggedInUsername does not make this return
        ''' True.
        ''' </summary>
        Public Property IsDirty() As Boolean
            Get
                Return m_IsDirty
            End Get
            Set(ByVal Value As Boolean)
                m_IsDirty = Value
            End Set
        End Property

        Public Property AppName() As String
            Get
                Return m_appName
            End Get
            Set(ByVal Value As String)
                m_appName = Value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return m_version
            End Get
            Set(ByVal Value As String)
                m_version = Value
            End Set
        End Property

        Public Property BuildNumber() As String
            Get
                Return m_buildNumber
            End Get
            Set(ByVal Value As String)
                m_buildNumber = Value
            End Set
        End Property

        Public Property ServicePack() As String
            Get
                Return m_servicepack
            End Get
            Set(ByVal Value As String)
                m_servicepack = Value
            End Set
        End Property

        Public Property AppeWebPath() As String
            Get
                Return m_AppeWebPath
            End Get
            Set(ByVal value As String)
                m_AppeWebPath = value
            End Set
        End Property

        ''' <summary>
        ''' The getter always returns one of the three allowed lowercase modes.
        ''' </summary>
        Public Property WorkareaSearchResultMode() As String
            Get
                Return m_WorkareaSearchResultMode
            End Get
            Set(ByVal value As String)
                ' Lowercasing first makes the match case-insensitive, so "Mixed" is stored as
                ' "mixed". Passing Nothing throws here.
                value = value.ToLower
                ' A value outside the three is dropped silently and the previous mode stays. For
                ' example, "list" leaves "text" in place.
                Select Case value
                    Case "text"
                        m_WorkareaSearchResultMode = value
                    Case "mixed"
                        m_WorkareaSearchResultMode = value
                    Case "graphical"
                        m_WorkareaSearchResultMode = value
                End Select
            End Set
        End Property

        Public Property LoginScreenWidth() As Integer
            Get
                ' Returns the integer converted from the initializer "350" until it is set.
                Return m_LoginScreenWidth
            End Get
            Set(ByVal Value As Integer)
                m_LoginScreenWidth = Value
            End Set
        End Property

        Public Property Debug_ShowHelpAlias() As Boolean
            Get
                Return m_bDebug_ShowHelpAlias
            End Get
            Set(ByVal Value As Boolean)
                m_bDebug_ShowHelpAlias = Value
            End Set
        End Property

        Public Property ExtensionServiceEnabled() As Boolean
            Get
                Return m_bExtensionServiceEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_bExtensionServiceEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Filled lazily: when empty, during a request, and when APPL_MD_PATH exists, the server
        ''' variable is copied in and kept. A non-empty assigned value wins over the server
        ''' variable. Assigning "" or Nothing makes the next read inside a request fetch the
        ''' variable again.
        ''' </summary>
        Public Property SiteMetabasePath() As String
            Get
                If String.IsNullOrEmpty(m_sSiteMetabasePath) AndAlso System.Web.HttpContext.Current IsNot Nothing AndAlso System.Web.HttpContext.Current.Request.ServerVariables.Item("APPL_MD_PATH") IsNot Nothing Then
                    m_sSiteMetabasePath = System.Web.HttpContext.Current.Request.ServerVariables.Item("APPL_MD_PATH")
                End If
                Return m_sSiteMetabasePath
            End Get
            Set(ByVal value As String)
                m_sSiteMetabasePath = value
            End Set
        End Property

        Public Property AllowMembershipEdit() As Boolean
            Get
                Return m_bAllowMembershipEdit
            End Get
            Set(value As Boolean)
                m_bAllowMembershipEdit = value
            End Set
        End Property

        Public Property ShowBorders() As Boolean
            Get
                Return m_ShowBorders
            End Get
            Set(value As Boolean)
                m_ShowBorders = value
            End Set
        End Property


        Public Property EnableMessaging() As Boolean
            Get
                Return m_EnableMessaging
            End Get
            Set(ByVal value As Boolean)
                m_EnableMessaging = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes m_iIDAllocSize, starting at 10000. It is not range-checked.
        ''' </summary>
        Public Property AllocationBlockSize() As Integer
            Get
                Return m_iIDAllocSize
            End Get
            Set(ByVal value As Integer)
                m_iIDAllocSize = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes m_szIDAllocUrl, which starts empty.
        ''' </summary>
        Public Property IDAllocationURL() As String
            Get
                Return m_szIDAllocUrl
            End Get
            Set(ByVal value As String)
                m_szIDAllocUrl = value
            End Set
        End Property

        Public Property InvitationFromEmail() As String
            Get
                Return m_invitationFromEmail
            End Get
            Set(ByVal value As String)
                m_invitationFromEmail = value
            End Set
        End Property


        Public Property EnableMessageBoardEmail() As Boolean
            Get
                Return m_EnableMessageBoardEmail
            End Get
            Set(ByVal Value As Boolean)
                m_EnableMessageBoardEmail = Value
            End Set
        End Property


        ''' <summary>
        ''' Indicates that all sync venhances are enabled.
        ''' </summary>
        Public Property IsSyncEnabled() As Boolean
            Get
                Return m_eSyncEnabled
            End Get
            Set(ByVal Value As Boolean)
                m_eSyncEnabled = Value
            End Set
        End Property

        ''' <summary>
        ''' Commerece Settings
        ''' </summary>
        Public Property CommerceSettings() As CommerceSettings
            Get
                ' Returns the live object, so changes made through it affect this instance. Clone
                ' gives copies their own object.
                Return m_CommerceSettings
            End Get
            Set(ByVal Value As CommerceSettings)
                m_CommerceSettings = Value
            End Set
        End Property

        ''' <summary>
        ''' Analytics settings
        ''' </summary>
        Public Property AnalyticsSettings() As AnalyticsSettings
            Get
                Return m_AnalyticsSettings
            End Get
            Set(ByVal Value As AnalyticsSettings)
                m_AnalyticsSettings = Value
            End Set
        End Property

        ''' <summary>
        ''' The AD-forwarding properties above all go through this getter. Assigning a new object
        ''' re-targets all of them at once.
        ''' </summary>
        Public Property ActiveDirectorySettings As ActiveDirectorySettings
            Get
                Return m_ADSettings
            End Get
            Set(value As ActiveDirectorySettings)
                m_ADSettings = value
            End Set
        End Property


        ''' <summary>
        ''' Single Sign On settings
        ''' </summary>
        Public Property RedirectFromLoginKeyName() As String
            Get
                Return m_RedirectFromLoginKeyName
            End Get
            Set(ByVal Value As String)
                m_RedirectFromLoginKeyName = Value
            End Set
        End Property

        Public Property RedirectToLoginURL() As String
            Get
                Return m_RedirectToLoginURL
            End Get
            Set(ByVal Value As String)
                m_RedirectToLoginURL = Value
            End Set
        End Property

        ''' <summary>
        ''' The field holds numeric text. The getter turns it into an Integer with CInt and then
        ''' into the enumeration, and the setter writes the enum's number as text; an enum member
        ''' with value 2 is stored as "2". The field starts as "0" and is written only here, so CInt
        ''' always sees digits.
        ''' </summary>
        Public Property MeasurementSystem() As EkEnumeration.MeasurementSystem
            Get
                Return CInt(m_MeasurementSystem)
            End Get
            Set(ByVal value As EkEnumeration.MeasurementSystem)
                m_MeasurementSystem = CInt(value).ToString
            End Set
        End Property

        Public Property SyncCommunicationKey() As String
            Get
                Return m_syncCommunicationKey
            End Get
            Set(ByVal value As String)
                m_syncCommunicationKey = value
            End Set
        End Property

        ''' <summary>
        ''' Plain stored path, starting empty.
        ''' </summary>
        Public Property WidgetsPath() As String
            Get
                Return m_widgetsPath
            End Get
            Set(ByVal value As String)
                m_widgetsPath = value
            End Set
        End Property

        Public Property SystemEmail() As String
            Get
                Return _systemEmail
            End Get
            Set(ByVal value As String)
                _systemEmail = value
            End Set
        End Property

        Public Property DisableWebAlerts() As Boolean
            Get
                Return _disableWebAlerts
            End Get
            Set(ByVal value As Boolean)
                _disableWebAlerts = value
            End Set
        End Property

        Public Property HighLightTerm() As Boolean
            Get
                Return m_highlightTerm
            End Get
            Set(ByVal Value As Boolean)
                m_highlightTerm = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts True. It is stored and returned unchanged.
        ''' </summary>
        Public Property EnableRequestCache() As Boolean
            Get
                Return _enableRequestCache
            End Get
            Set(ByVal Value As Boolean)
                _enableRequestCache = Value
            End Set
        End Property

        Public Property EnableBusinessAnalyticsEventStorage() As Boolean
            Get
                Return _enableBusinessAnalyticsEventStorage
            End Get
            Set(ByVal Value As Boolean)
                _enableBusinessAnalyticsEventStorage = Value
            End Set
        End Property

        Public Property EnableBusinessAnalyticsEventReports() As Boolean
            Get
                Return _enableBusinessAnalyticsEventReports
            End Get
            Set(ByVal Value As Boolean)
                _enableBusinessAnalyticsEventReports = Value
            End Set
        End Property

        ''' <summary>
        ''' Free text, not validated.
        ''' </summary>
        Public Property DeviceModel() As String
            Get
                Return _deviceModel
            End Get
            Set(ByVal value As String)
                _deviceModel = value
            End Set
        End Property

        Public Property DeviceOs() As String
            Get
                Return _deviceOs
            End Get
            Set(ByVal value As String)
                _deviceOs = value
            End Set
        End Property

        Public Property DeviceType() As String
            Get
                Return _deviceType
            End Get
            Set(ByVal value As String)
                _deviceType = value
            End Set
        End Property

        ''' <summary>
        ''' The resolution and image-size properties hold text such as "320". Consumers must parse
        ''' it themselves.
        ''' </summary>
        Public Property DeviceResWidth() As String
            Get
                Return _deviceResWidth
            End Get
            Set(ByVal value As String)
                _deviceResWidth = value
            End Set
        End Property

        Public Property DeviceResHeight() As String
            Get
                Return _deviceResHeight
            End Get
            Set(ByVal value As String)
                _deviceResHeight = value
            End Set
        End Property

        Public Property DeviceMaxImageWidth() As String
            Get
                Return _deviceMaxImageWidth
            End Get
            Set(ByVal value As String)
                _deviceMaxImageWidth = value
            End Set
        End Property

        Public Property DeviceMaxImageHeight() As String
            Get
                Return _deviceMaxImageHeight
            End Get
            Set(ByVal value As String)
                _deviceMaxImageHeight = value
            End Set
        End Property

        Public Property DeviceBreakpoint() As String
            Get
                Return _deviceBreakpoint
            End Get
            Set(ByVal value As String)
                _deviceBreakpoint = value
            End Set
        End Property

        Public Property DeviceSupportOrientation() As Boolean
            Get
                Return _deviceSupportOrientation
            End Get
            Set(ByVal value As Boolean)
                _deviceSupportOrientation = value
            End Set
        End Property

        ''' <summary>
        ''' Starts False. This flag does not feed IsDeviceHTML5, which reads the request's browser
        ''' data directly.
        ''' </summary>
        Public Property IsDeviceDetectionEnabled() As Boolean
            Get
                Return _isDeviceDetectionEnabled
            End Get
            Set(ByVal value As Boolean)
                _isDeviceDetectionEnabled = value
            End Set
        End Property

        '''this method return trident version of context object
        '''this method getting called from IsDeviceHTML5 property not need of unit test coverage 
        '''as this method is private
        ''' 
        Private Function GetTridentVersionOfContext() As Decimal
            ' Assumes a current HTTP context, which IsDeviceHTML5 checks before calling. A request
            ' without a user agent would make IsMatch throw.
            Dim rgx As System.Text.RegularExpressions.Regex
            Dim userAgent = System.Web.HttpContext.Current.Request.UserAgent
            Dim version As Decimal
            ' Matches "Trident/" followed by a digit run and any further digits or dots. For a
            ' user agent containing "Trident/7.0;" the match is "Trident/7.0".
            rgx = New System.Text.RegularExpressions.Regex("Trident/([0-9]{1,}[\.0-9]{0,})")
            If rgx.IsMatch(userAgent) Then
                Dim base As String = rgx.Match(userAgent).Value
                ' The second pattern takes the first digit run out of that match, giving "7.0". It
                ' is parsed with the invariant culture so the dot is read as the decimal separator
                ' on any server culture, which yields 7.0.
                Dim baseRgx As New System.Text.RegularExpressions.Regex("([0-9]{1,}[\.0-9]{0,})")
                version = Decimal.Parse(baseRgx.Match(base).Value, System.Globalization.CultureInfo.InvariantCulture)
            Else
                ' With no Trident token the version is 0. That is below 5, so the IE check treats
                ' the browser as old.
                version = 0
            End If
            Return version
        End Function

        ''' <summary>
        ''' Evaluated once per instance and then cached. It starts True and each rule can only
        ''' switch it to False. Without a request it is False.
        ''' </summary>
        Public ReadOnly Property IsDeviceHTML5() As Boolean
            Get
                If (Not _isDeviceHTML5.HasValue) Then
                    _isDeviceHTML5 = True

                    If System.Web.HttpContext.Current Is Nothing Then
                        _isDeviceHTML5 = False
                    Else
                        With System.Web.HttpContext.Current.Request.Browser
                            ' HTML5 Doctype Check (Version: (IE: 6, Gecko: 1, WebKit: 125, Presto: 7.0))
                            ' Jallavik Support Explorer 7/Trident 4(IE 8)
                            If (.Type.ToUpper().Contains("IE") And .MajorVersion < 9 _
                                    AndAlso GetTridentVersionOfContext() < 5) Then
                                _isDeviceHTML5 = False
                            End If

                            ' Each rule is a substring test on the upper-cased browser type, so a
                            ' type containing several of these names is checked by every rule it
                            ' matches.
                            If (.Type.ToUpper().Contains("CHROME") And .MajorVersion < 4) Then
                                _isDeviceHTML5 = False
                            End If

                            If (.Type.ToUpper().Contains("FIREFOX") And .MajorVersion < 4) Then
                                _isDeviceHTML5 = False
                            End If

                            If (.Type.ToUpper().Contains("SAFARI") And .MajorVersion < 4) Then
                                _isDeviceHTML5 = False
                            End If

                            ' Opera needs major version 11 or higher. The other non-IE browsers
                            ' above need 4 or higher.
                            If (.Type.ToUpper().Contains("OPERA") And .MajorVersion < 11) Then
                                _isDeviceHTML5 = False
                            End If
                        End With
                    End If
                End If

                ' Always has a value here, because the block above assigns it on the first read.
                Return _isDeviceHTML5.Value

            End Get
        End Property

        Public Property DefaultCurrency() As Integer
            Get
                Return m_defaultCurrency
            End Get
            Set(ByVal value As Integer)
                m_defaultCurrency = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets path for Jallavik services.
        ''' </summary>
        ''' <returns>String</returns>
        ''' <remarks>
        '''     When getting this value, it will only return the value in the web.config until the user 
        '''     has loaded the setting via the Workarea. Once loaded, this value will be overriden by
        '''     by the value in the Settings table.
        ''' </remarks>
        Public Property ServicesPath() As String
            Get
                ' Resolution happens once per instance. Assigning Nothing through the setter makes
                ' the next read resolve the path again.
                If (_servicePath Is Nothing) Then


                    'Need to qualify this path correctly, otherwise we get inconsistent behaviour.
                    _servicePath = System.Configuration.ConfigurationManager.AppSettings("ek_ServicesPath")


                    If (String.IsNullOrEmpty(_servicePath) OrElse Not (_servicePath.Contains("https://") OrElse _servicePath.Contains("http://"))) Then

                        If (Not System.Web.HttpContext.Current Is Nothing AndAlso System.Web.HttpContext.Current.Request.Url.ToString().ToLower.StartsWith("https://")) Then
                            _servicePath = "https://"
                        Else
                            _servicePath = "http://"
                        End If

                        Dim root As String = System.Configuration.ConfigurationManager.AppSettings("ek_sitePath")
                        Dim appPath As String = System.Configuration.ConfigurationManager.AppSettings("ek_appPath")
                        ' ek_sitePath and ek_appPath are joined by EkFunctions.QualifyURL.
                        appPath = Jallavik.Cms.Common.EkFunctions.QualifyURL(root, appPath)
                        ' "services/" is appended with no separator added, so the result is the
                        ' scheme, then the QualifyURL output, then "services/".
                        _servicePath &= appPath & "services/"
                    End If

                End If

                Return _servicePath
            End Get
            Set(ByVal value As String)
                _servicePath = value
            End Set
        End Property

#End Region

#Region "Functions"

        ''' <summary>
        ''' ByRef lets this replace a Nothing argument with a new default instance. After the call
        ''' the caller's variable is never Nothing.
        ''' </summary>
        Public Shared Sub ValidateRI(ByRef RequestInfo As EkRequestInformation)
            If IsNothing(RequestInfo) Then
                RequestInfo = New EkRequestInformation
            End If

            ' An anonymous caller (UserId 0) always leaves with PreviewMode False and UniqueId 0,
            ' whatever was set before. A caller with UserId 7 keeps both values.
            If RequestInfo.UserId = 0 Then
                RequestInfo.PreviewMode = False
                RequestInfo.UniqueId = 0
            End If
        End Sub

        ''' <summary>
        ''' Exposes a public, typed member-wise copy. Every field is copied as-is, so reference-type
        ''' fields (nested settings, connection settings, multimedia collection) are shared with the
        ''' source. Cached lazy values such as the HTML5 result and services path are copied too.
        ''' </summary>
        Public Overloads Function MemberwiseClone() As Jallavik.Cms.Common.EkRequestInformation
            Return CType(MyBase.MemberwiseClone, EkRequestInformation)
        End Function

        ''' <summary>
        ''' Clones EkRequestInformation
        ''' </summary>
        ''' <remarks>
        ''' Deeply clones EkRequestInformation and any nested, modifiable types.
        ''' </remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone

            ' Starts as a fresh default instance, so if the member-wise copy itself throws, the
            ' caller receives default settings rather than Nothing.
            Dim retVal As New EkRequestInformation

            Try

                ' Replaces the default with a copy of every field. The nested settings objects
                ' that follow are each replaced by their own member-wise copy, so assigning their
                ' fields on the copy leaves the source's objects alone.
                retVal = Me.MemberwiseClone()

                ' nested types
                retVal.ActiveDirectorySettings = Me.ActiveDirectorySettings.MemberwiseClone()
                retVal.CommerceSettings = Me.CommerceSettings.MemberwiseClone()
                retVal.AnalyticsSettings = Me.AnalyticsSettings.MemberwiseClone()

                ' possible race condition here
                ' these are only getters so we should not cause the 
                ' objects to be hydrated on our side
                retVal.SetConnectionStringSettings(Me.ConnectionStringSettings)
                ' Reading Me.ConnectionStringSettings on the previous line builds and caches the
                ' source's settings if it had none, and the copy then shares that same object.
                ' This line then reapplies the source's own ConnectionString, which can differ
                ' from the one inside those settings if it changed after they were cached.
                retVal.ConnectionString = Me.ConnectionString
                ' The copy receives the same multimedia collection reference, not a new
                ' collection.
                retVal.SetMultimediaSettings(Me.MultimediaSettings)

            Catch ex As Exception
                ' Any failure is logged and swallowed. The caller then gets whatever retVal holds
                ' at that point: either the default instance or a partly adjusted copy.
                EkException.LogException(ex)
            End Try

            ' Returned as Object to satisfy ICloneable, so callers cast it back to this type.
            Return retVal

        End Function

#End Region

    End Class

End Namespace
