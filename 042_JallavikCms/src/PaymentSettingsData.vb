''' <summary>
''' Holds three serializable settings bags: directory-server connection settings, two
''' payment-provider switches, and a password pattern with its error text. Every member is a plain
''' field behind a get/set property with no validation, conversion or cross-field checks, so values
''' come back exactly as assigned. Field initializers supply the defaults, so a new LDAP object
''' already has port 389, attribute "uid" and no encryption, and its strings are empty rather than
''' Nothing. The classes share no state and need no call order. Because they are marked
''' Serializable, binary serialization stores the private fields by name, so renaming a field
''' changes the stored shape.
''' </summary>
<Serializable()> Public Class LDAPSettingsData
    ''' <summary>Server type enumeration property.</summary> 
    Private m_serverType As Jallavik.Cms.Common.EkEnumeration.LDAPServerType = Jallavik.Cms.Common.EkEnumeration.LDAPServerType.Novell
    ''' <summary>Server.</summary> 
    Private m_server As String = ""
    ''' <summary>Port.</summary> 
    Private m_port As Integer = 389
    ''' <summary>Base.</summary> 
    Private m_base As String = ""
    ''' <summary>Base Type enumeration property.</summary> 
    Private m_baseType As Jallavik.Cms.Common.EkEnumeration.LDAPBaseType = Jallavik.Cms.Common.EkEnumeration.LDAPBaseType.Domain
    ''' <summary>Attribute.</summary> 
    Private m_attribute As String = "uid"
    ''' <summary>Encryption Type enum.</summary> 
    Private m_encryptionType As Jallavik.Cms.Common.EkEnumeration.LDAPEncryptionType = Jallavik.Cms.Common.EkEnumeration.LDAPEncryptionType.None
    ''' <summary>List of paths.</summary> 
    Private m_paths As List(Of String) = New List(Of String)
    ''' <summary>Connection string.</summary> 
    Private m_unserialized As String = ""

    Public Property ServerType() As Jallavik.Cms.Common.EkEnumeration.LDAPServerType
        Get
            Return m_serverType
        End Get
        Set(value As Jallavik.Cms.Common.EkEnumeration.LDAPServerType)
            m_serverType = value
        End Set
    End Property

    Public Property Server() As String
        Get
            Return m_server
        End Get
        Set(value As String)
            m_server = value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made, so zero or negative values are stored as given.
    ''' </summary>
    Public Property Port() As Integer
        Get
            Return m_port
        End Get
        Set(value As Integer)
            m_port = value
        End Set
    End Property

    Public Property Base() As String
        Get
            Return m_base
        End Get
        Set(value As String)
            m_base = value
        End Set
    End Property

    Public Property BaseType() As Jallavik.Cms.Common.EkEnumeration.LDAPBaseType
        Get
            Return m_baseType
        End Get
        Set(value As Jallavik.Cms.Common.EkEnumeration.LDAPBaseType)
            m_baseType = value
        End Set
    End Property

    Public Property Attribute() As String
        Get
            Return m_attribute
        End Get
        Set(value As String)
            m_attribute = value
        End Set
    End Property

    Public Property EncryptionType() As Jallavik.Cms.Common.EkEnumeration.LDAPEncryptionType
        Get
            Return m_encryptionType
        End Get
        Set(value As Jallavik.Cms.Common.EkEnumeration.LDAPEncryptionType)
            m_encryptionType = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands out the live list, so callers that add or remove entries change this
    ''' object's state directly. The setter replaces the reference rather than copying the contents.
    ''' </summary>
    Public Property Paths() As List(Of String)
        Get
            Return m_paths
        End Get
        Set(value As List(Of String))
            m_paths = value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return m_unserialized
        End Get
        Set(value As String)
            m_unserialized = value
        End Set
    End Property
End Class

''' <summary>
''' The two provider flags are independent and both start False. Nothing here stops both from being
''' True at once.
''' </summary>
<Serializable()> Public Class PaymentSettingsData
    ''' <summary> PaypalPrivider. </summary> 
    Private m_PayPal As Boolean = False
    ''' <summary> GoogleCheckout. </summary> 
    Private m_GoogleCheckout As Boolean = False

    Public Property PayPal() As Boolean
        Get
            Return m_PayPal
        End Get
        Set(value As Boolean)
            m_PayPal = value
        End Set
    End Property
    Public Property GoogleCheckout() As Boolean
        Get
            Return m_GoogleCheckout
        End Get
        Set(value As Boolean)
            m_GoogleCheckout = value
        End Set
    End Property

End Class

''' <summary> PasswordRegexSettingsData. </summary>
<Serializable()> Public Class PasswordRegexSettingsData

    ''' <summary> PasswordRegex. </summary>
    Private m_passregex As String = ""
    ''' <summary> Flag indicating whether custom. </summary>
    Private m_passregex_iscustom As Boolean = False
    ''' <summary> Password regex error message. </summary>
    Private m_passregex_errormsg As String = ""

    ''' <summary>
    ''' Gets or sets a value indicating the password regex.
    ''' </summary>
    ''' <value> The password regex. </value>
    Public Property PasswordRegex() As String
        Get
            ' The pattern is kept as text and is never compiled or checked by this class, so an
            ' invalid expression is not caught when it is assigned.
            Return m_passregex
        End Get
        Set(value As String)
            m_passregex = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether custom or default.
    ''' </summary>
    ''' <value> Flag indicating whether custom. </value>
    Public Property IsCustom() As Boolean
        Get
            Return m_passregex_iscustom
        End Get
        Set(value As Boolean)
            m_passregex_iscustom = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the password error message.
    ''' </summary>
    ''' <value> The password error message. </value>
    Public Property PasswordRegexErrorMsg() As String
        Get
            Return m_passregex_errormsg
        End Get
        Set(value As String)
            m_passregex_errormsg = value
        End Set
    End Property
End Class
