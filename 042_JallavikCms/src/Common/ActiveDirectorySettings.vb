' Carries Active Directory options as a serializable set of flags and strings, read and written
' through plain properties whose setters do no checks. Every field has a default, so a new
' instance needs no setup. MemberwiseClone gives a field-by-field copy that is fully separate from
' the original, because every field is a Boolean, an enum or an immutable string.
Namespace Common

#Region "Active Directory Data Object"

    <Serializable()> _
    Public Class ActiveDirectorySettings
#Region "public properties"

        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal Value As Boolean)
                _enabled = Value
            End Set
        End Property
        ''' <summary>
        ''' Enabled is the only flag here that starts as True, so a new instance reports it on until
        ''' a caller sets it False.
        ''' </summary>
        Private _enabled As Boolean = True

        Public Property AdvancedConfig() As Boolean
            Get
                Return _advancedConfig
            End Get
            Set(ByVal Value As Boolean)
                _advancedConfig = Value
            End Set
        End Property
        Private _advancedConfig As Boolean = False

        Public Property Authentication() As Boolean
            Get
                Return _authentication
            End Get
            Set(ByVal Value As Boolean)
                _authentication = Value
            End Set
        End Property
        Private _authentication As Boolean = False

        Public Property Integration() As Boolean
            Get
                Return _integration
            End Get
            Set(ByVal Value As Boolean)
                _integration = Value
            End Set
        End Property
        Private _integration As Boolean = False

        Public Property AutoUserAdd() As Boolean
            Get
                Return _autoUserAdd
            End Get
            Set(ByVal Value As Boolean)
                _autoUserAdd = Value
            End Set
        End Property
        Private _autoUserAdd As Boolean = False
        Public Property AutoUserAddType() As EkEnumeration.AutoAddUserTypes
            Get
                Return _autoAddType
            End Get
            Set(ByVal Value As EkEnumeration.AutoAddUserTypes)
                _autoAddType = Value
            End Set
        End Property
        ''' <summary>
        ''' AutoUserAddType keeps its Author default even while AutoUserAdd is False; the two are
        ''' stored separately and nothing here ties one to the other.
        ''' </summary>
        Private _autoAddType As EkEnumeration.AutoAddUserTypes = EkEnumeration.AutoAddUserTypes.Author
        Public Property AutoUserToGroup() As Boolean
            Get
                Return _autoUserToGroup
            End Get
            Set(ByVal Value As Boolean)
                _autoUserToGroup = Value
            End Set
        End Property
        Private _autoUserToGroup As Boolean = False
        Public Property Username() As String
            Get
                Return _username
            End Get
            Set(ByVal Value As String)
                _username = Value
            End Set
        End Property
        ''' <summary>
        ''' Username and Password start as empty strings, not Nothing, so string methods called on a
        ''' new instance do not raise a null reference.
        ''' </summary>
        Private _username As String = ""
        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal Value As String)
                _password = Value
            End Set
        End Property
        Private _password As String = ""
        Public Property AuthenticationProtocol() As String
            Get
                Return _authProtocol
            End Get
            Set(ByVal Value As String)
                _authProtocol = Value
            End Set
        End Property
        ''' <summary>
        ''' The protocol is free text; any string is accepted and stored as given.
        ''' </summary>
        Private _authProtocol As String = "LDAP"


#End Region

#Region "Clone method"

        ''' <summary>
        ''' Shadows hides Object's protected MemberwiseClone behind a public one typed as this
        ''' class; the Object that MyBase returns is converted to ActiveDirectorySettings
        ''' implicitly.
        ''' </summary>
        Public Shadows Function MemberwiseClone() As ActiveDirectorySettings
            Return MyBase.MemberwiseClone
        End Function

#End Region
    End Class

#End Region

End Namespace
