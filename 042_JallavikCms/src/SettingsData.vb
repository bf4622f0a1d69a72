Imports Jallavik.Cms.Common.EkEnumeration

''' <summary>
''' Summary description for SettingsData.
''' </summary>
<Serializable()> _
Public Class SettingsData
    ''' <summary>
    ''' Every String field here starts as an empty string and every flag as False. A new instance
    ''' therefore reads as all text empty and all options off until the caller fills it.
    ''' </summary>
    Private m_strLicenseKey As String = ""
    ''' <summary>
    ''' The Language property reads and writes this field.
    ''' </summary>
    Private m_strLanguae As String = ""
    Private m_strPreApprovalGroup As String = ""
    ''' <summary>
    ''' The group id is kept as text. Nothing here checks that it is numeric or that it matches
    ''' PreApprovalGroup.
    ''' </summary>
    Private m_strPreApprovalGroupId As String = ""
    ''' <summary>
    ''' The size limits are kept as strings and are not parsed or checked here.
    ''' </summary>
    Private m_strMaxContentSize As String = ""
    Private m_strMaxSummarySize As String = ""
    Private m_strADDomainName As String = ""
    Private m_strEmail As String = ""
    ''' <summary>
    ''' EnableMessaging and Email are independent. Nothing here requires an address when messaging
    ''' is on.
    ''' </summary>
    Private m_bEnableMessaging As Boolean = False
    Private m_strAsynchLocation As String = ""
    Private m_bAsynchStaging As Boolean = False
    ''' <summary>
    ''' ADAuthentication accepts any Long. The AD flags that follow are independent of it and of
    ''' each other, and nothing in this class sets one from another.
    ''' </summary>
    Private m_lADAuthentication As Long = 0
    Private m_bADIntegration As Boolean = False
    Private m_bADAutoUserAdd As Boolean = False
    Private m_bADAutoUserToGroup As Boolean = False
    ''' <summary>
    ''' Defaults to Author.
    ''' </summary>
    Private m_bAutoAddType As AutoAddUserTypes = AutoAddUserTypes.Author
    ''' <summary>
    ''' These editor and file flags are plain switches with no link between them. For example,
    ''' RemoveStyles and PreserveWordStyles may both be True.
    ''' </summary>
    Private m_bFileSystemSupport As Boolean = False
    Private m_bEnableFontButtons As Boolean = False
    Private m_bRemoveStyles As Boolean = False
    Private m_bPreserverWordStyles As Boolean = False
    Private m_bPreserverWordClasses As Boolean = False
    Private m_bDisableImageResize As Boolean = False

    ''' <summary>
    ''' ModuleLicense starts as Nothing, not as an empty array, so code that loops over it must
    ''' check for Nothing first.
    ''' </summary>
    Private m_ModuleLicense As LicenseData() = Nothing
    Private m_bAdInstalled As Boolean = False
    Private m_bAdValid As Boolean = False
    Private m_bPdf As Boolean = False
    Private m_bPdfEnabled As Boolean = False
    Private m_bVerifyUserOnAdd As Boolean = False
    Private m_bEnablePreApproval As Boolean = False
    ''' <summary>
    ''' The value is kept as a Long even though the Accessibility property exchanges it as a String.
    ''' That property does the conversions.
    ''' </summary>
    Private m_lAccessibility As Long = 0

    ''' <summary>
    ''' These three objects are created for each new instance, so reading a member through
    ''' LDAPSettings, PaymentSettings or PasswordRegexSettings on a fresh instance does not hit
    ''' Nothing. Because the class is Serializable, binary serialisation also walks into them and
    ''' needs their types to be serializable.
    ''' </summary>
    Private m_LDAPSettings As LDAPSettingsData = New LDAPSettingsData()
    Private m_PaymentSettings As PaymentSettingsData = New PaymentSettingsData()
    Private m_PasswordRegexSettings As PasswordRegexSettingsData = New PasswordRegexSettingsData()

    ''' <summary>
    ''' Field initializers run before this empty body. Each instance therefore gets its own three
    ''' settings objects and the defaults above.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' AdValid and IsAdInstalled are separate flags. Nothing in this class derives one from the
    ''' other or from ADIntegration.
    ''' </summary>
    Public Property AdValid() As Boolean
        Get
            Return m_bAdValid
        End Get
        Set(ByVal Value As Boolean)
            m_bAdValid = Value
        End Set
    End Property

    Public Property LicenseKey() As String
        Get
            Return m_strLicenseKey
        End Get
        Set(ByVal value As String)
            m_strLicenseKey = value
        End Set
    End Property

    Public Property Language() As String
        Get
            Return m_strLanguae
        End Get
        Set(ByVal value As String)
            m_strLanguae = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return m_strEmail
        End Get
        Set(ByVal value As String)
            m_strEmail = value
        End Set
    End Property

    Public Property PreApprovalGroup() As String
        Get
            Return m_strPreApprovalGroup
        End Get
        Set(ByVal value As String)
            m_strPreApprovalGroup = value
        End Set
    End Property

    Public Property PreApprovalGroupId() As String
        Get
            Return m_strPreApprovalGroupId
        End Get
        Set(ByVal value As String)
            m_strPreApprovalGroupId = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored text unchanged. Callers that need a number must parse it and
    ''' handle an empty string.
    ''' </summary>
    Public Property MaxContentSize() As String
        Get
            Return m_strMaxContentSize
        End Get
        Set(ByVal value As String)
            m_strMaxContentSize = value
        End Set
    End Property

    Public Property MaxSummarySize() As String
        Get
            Return m_strMaxSummarySize
        End Get
        Set(ByVal value As String)
            m_strMaxSummarySize = value
        End Set
    End Property

    Public Property ADDomainName() As String
        Get
            Return m_strADDomainName
        End Get
        Set(ByVal value As String)
            m_strADDomainName = value
        End Set
    End Property

    Public Property EnableMessaging() As Boolean
        Get
            Return m_bEnableMessaging
        End Get
        Set(ByVal value As Boolean)
            m_bEnableMessaging = value
        End Set
    End Property

    Public Property ADAuthentication() As Long
        Get
            Return m_lADAuthentication
        End Get
        Set(ByVal value As Long)
            m_lADAuthentication = value
        End Set
    End Property

    Public Property ADIntegration() As Boolean
        Get
            Return m_bADIntegration
        End Get
        Set(ByVal value As Boolean)
            m_bADIntegration = value
        End Set
    End Property

    Public Property ADAutoUserAdd() As Boolean
        Get
            Return m_bADAutoUserAdd
        End Get
        Set(ByVal value As Boolean)
            m_bADAutoUserAdd = value
        End Set
    End Property

    Public Property ADAutoUserToGroup() As Boolean
        Get
            Return m_bADAutoUserToGroup
        End Get
        Set(ByVal value As Boolean)
            m_bADAutoUserToGroup = value
        End Set
    End Property

    ''' <summary>
    ''' The enum setter does not check the value, so a number cast to AutoAddUserTypes that names no
    ''' member is stored as it is.
    ''' </summary>
    Public Property ADAutoUserAddType() As AutoAddUserTypes
        Get
            Return m_bAutoAddType
        End Get
        Set(ByVal value As AutoAddUserTypes)
            m_bAutoAddType = value
        End Set
    End Property

    Public Property FileSystemSupport() As Boolean
        Get
            Return m_bFileSystemSupport
        End Get
        Set(ByVal value As Boolean)
            m_bFileSystemSupport = value
        End Set
    End Property

    Public Property EnableFontButtons() As Boolean
        Get
            Return m_bEnableFontButtons
        End Get
        Set(ByVal value As Boolean)
            m_bEnableFontButtons = value
        End Set
    End Property

    Public Property DisableImageResize() As Boolean
        Get
            Return m_bDisableImageResize
        End Get
        Set(ByVal value As Boolean)
            m_bDisableImageResize = value
        End Set
    End Property

    Public Property RemoveStyles() As Boolean
        Get
            Return m_bRemoveStyles
        End Get
        Set(ByVal value As Boolean)
            m_bRemoveStyles = value
        End Set
    End Property


    Public Property PreserveWordStyles() As Boolean
        Get
            Return m_bPreserverWordStyles
        End Get
        Set(ByVal value As Boolean)
            m_bPreserverWordStyles = value
        End Set
    End Property

    Public Property PreserveWordClasses() As Boolean
        Get
            Return m_bPreserverWordClasses
        End Get
        Set(ByVal value As Boolean)
            m_bPreserverWordClasses = value
        End Set
    End Property

    Public Property ModuleLicense() As LicenseData()
        Get
            ' The getter returns the array reference itself, not a copy. Replacing an element
            ' through the returned array changes this object's licenses.
            Return m_ModuleLicense
        End Get
        Set(ByVal value As LicenseData())
            m_ModuleLicense = value
        End Set
    End Property

    Public Property IsAdInstalled() As Boolean
        Get
            Return m_bAdInstalled
        End Get
        Set(ByVal value As Boolean)
            m_bAdInstalled = value
        End Set
    End Property

    ''' <summary>
    ''' PublishPdfSupported and PublishPdfEnabled are set independently. Nothing here stops Enabled
    ''' from being True while Supported is False.
    ''' </summary>
    Public Property PublishPdfSupported() As Boolean
        Get
            Return m_bPdf
        End Get
        Set(ByVal Value As Boolean)
            m_bPdf = Value
        End Set
    End Property

    Public Property PublishPdfEnabled() As Boolean
        Get
            Return m_bPdfEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bPdfEnabled = Value
        End Set
    End Property

    Public Property VerifyUserOnAdd() As Boolean
        Get
            Return m_bVerifyUserOnAdd
        End Get
        Set(ByVal value As Boolean)
            m_bVerifyUserOnAdd = value
        End Set
    End Property 'VerifyUserOnAdd

    Public Property EnablePreApproval() As Boolean
        Get
            Return m_bEnablePreApproval
        End Get
        Set(ByVal Value As Boolean)
            m_bEnablePreApproval = Value
        End Set
    End Property

    ''' <summary>
    ''' AsynchronousLocation is free text with no format check.
    ''' </summary>
    Public Property AsynchronousLocation() As String
        Get
            Return m_strAsynchLocation
        End Get
        Set(ByVal value As String)
            m_strAsynchLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a String but stored as a Boolean. The getter returns "True" or "False". The
    ''' setter accepts "True", "False" or a number, where zero is False. Any other text throws
    ''' InvalidCastException.
    ''' </summary>
    Public Property AsynchronousStaging() As String
        Get
            ' The conversion between Boolean and String here is implicit and compiles only with
            ' Option Strict Off. Turning it on would stop this property and Accessibility from
            ' building.
            Return m_bAsynchStaging
        End Get
        Set(ByVal value As String)
            ' The text is converted before the field is assigned. If the conversion throws, the
            ' previous staging value is kept.
            m_bAsynchStaging = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as a String but stored as a Long. "3" stores 3. "2.5" rounds to even and stores
    ''' 2. Text that is not numeric, including an empty string, throws InvalidCastException.
    ''' </summary>
    Public Property Accessibility() As String
        Get
            ' The getter converts the Long to text on each read. For example, 3 becomes "3".
            Return m_lAccessibility
        End Get
        Set(ByVal value As String)
            ' As with AsynchronousStaging, a failed conversion throws before assignment and leaves
            ' the old value in place.
            m_lAccessibility = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as a new object, but the setter accepts Nothing, so it can become Nothing
    ''' afterwards. The same holds for PaymentSettings and PasswordRegexSettings.
    ''' </summary>
    Public Property LDAPSettings() As LDAPSettingsData
        Get
            ' The getter returns the held instance, not a copy, so changes made through it change
            ' this settings object.
            Return m_LDAPSettings
        End Get
        Set(ByVal value As LDAPSettingsData)
            m_LDAPSettings = value
        End Set
    End Property

    Public Property PaymentSettings() As PaymentSettingsData
        Get
            ' This has the same sharing as LDAPSettings: the returned object is the one this
            ' instance holds.
            Return m_PaymentSettings
        End Get
        Set(ByVal value As PaymentSettingsData)
            m_PaymentSettings = value
        End Set
    End Property

    Public Property PasswordRegexSettings() As PasswordRegexSettingsData
        Get
            Return m_PasswordRegexSettings
        End Get
        Set(ByVal Value As PasswordRegexSettingsData)
            m_PasswordRegexSettings = Value
        End Set
    End Property
End Class
