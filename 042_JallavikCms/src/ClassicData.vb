''' <summary>
''' Serializable records for domain and directory mapping. ADDomain describes one domain: an id,
''' short name, path, DNS name, NetBIOS name, account name and password, server IP and an Exists
''' flag. AdMappingData pairs a CMS name with an AD name plus an Editable flag. AdSyncData holds
''' boolean switches for syncing and de-syncing users, groups and relationships. AdDeSyncUserData
''' and AdDeSyncGroupData each record an id with its old name, old domain and new name, and the user
''' form also carries a membership flag. No class validates values or refers to another, and every
''' field is private, so data moves only through the property getters and setters.
''' </summary>
<Serializable()> _
Public Class ADDomain

    Private m_idomainid As Long = 0
    Private m_sdomainshortname As String = ""
    Private m_sdomainpath As String = ""
    Private m_sdomaindns As String = ""
    Private m_snetbios As String = ""
    Private m_susername As String = ""
    Private m_spassword As String = ""
    Private m_sserverIP As String = ""
    ''' <summary>
    ''' Exists starts False, and the class never sets it itself; only a caller's assignment changes
    ''' it.
    ''' </summary>
    Private m_bExists As Boolean = False

#Region "constructor"

    ''' <summary>
    ''' The constructor does nothing, so the id starts at 0, every string at "" and Exists at False.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

#Region "setter / getter functions"
    Public Property ID() As Long
        Get
            Return m_idomainid
        End Get
        Set(ByVal Value As Long)
            m_idomainid = Value
        End Set
    End Property

    Public Property DomainShortName() As String
        Get
            Return m_sdomainshortname
        End Get
        Set(ByVal Value As String)
            m_sdomainshortname = Value
        End Set
    End Property

    Public Property DomainPath() As String
        Get
            Return m_sdomainpath
        End Get
        Set(ByVal Value As String)
            m_sdomainpath = Value
        End Set
    End Property

    Public Property DomainDNS() As String
        Get
            Return m_sdomaindns
        End Get
        Set(ByVal Value As String)
            m_sdomaindns = Value
        End Set
    End Property

    Public Property NetBIOS() As String
        Get
            Return m_snetbios
        End Get
        Set(ByVal Value As String)
            m_snetbios = Value
        End Set
    End Property

    Public Property Username() As String
        Get
            Return m_susername
        End Get
        Set(ByVal Value As String)
            m_susername = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_spassword
        End Get
        Set(ByVal Value As String)
            m_spassword = Value
        End Set
    End Property

    Public Property ServerIP() As String
        Get
            Return m_sserverIP
        End Get
        Set(ByVal Value As String)
            m_sserverIP = Value
        End Set
    End Property

    Public Property Exists() As Boolean
        Get
            Return m_bExists
        End Get
        Set(ByVal value As Boolean)
            m_bExists = value
        End Set
    End Property
#End Region

End Class

<Serializable()> _
Public Class AdMappingData
    ''' <summary>
    ''' Both names start as Nothing rather than "", so a fresh mapping returns Nothing from CmsName
    ''' and AdName, unlike ADDomain's empty-string defaults.
    ''' </summary>
    Private m_strCmsName As String = Nothing
    Private m_strAdName As String = Nothing
    Private m_bEditable As Boolean = False
    Public Sub New()
    End Sub
    Public Property CmsName() As String
        Get
            Return m_strCmsName
        End Get
        Set(ByVal Value As String)
            m_strCmsName = Value
        End Set
    End Property
    Public Property AdName() As String
        Get
            Return m_strAdName
        End Get
        Set(ByVal Value As String)
            m_strAdName = Value
        End Set
    End Property
    Public Property Editable() As Boolean
        Get
            Return m_bEditable
        End Get
        Set(ByVal Value As Boolean)
            m_bEditable = Value
        End Set
    End Property
End Class

<Serializable()> _
Public Class AdSyncData
    ''' <summary>
    ''' All five switches start False, so every property of a new AdSyncData reads False until a
    ''' caller turns it on.
    ''' </summary>
    Private m_bSyncUsers As Boolean = False
    Private m_bSyncGroups As Boolean = False
    Private m_bSyncRelationships As Boolean = False
    ''' <summary>
    ''' This field backs the DeSyncUsers property.
    ''' </summary>
    Private m_DeSynchUsers As Boolean = False
    Private m_bDeSyncGroups As Boolean = False
    Public Sub New()
    End Sub
    Public Property SyncUsers() As Boolean
        Get
            Return m_bSyncUsers
        End Get
        Set(ByVal Value As Boolean)
            m_bSyncUsers = Value
        End Set
    End Property
    Public Property DeSyncUsers() As Boolean
        Get
            Return m_DeSynchUsers
        End Get
        Set(ByVal Value As Boolean)
            m_DeSynchUsers = Value
        End Set
    End Property

    Public Property SyncRelationships() As Boolean
        Get
            Return m_bSyncRelationships
        End Get
        Set(ByVal Value As Boolean)
            m_bSyncRelationships = Value
        End Set
    End Property

    Public Property SyncGroups() As Boolean
        Get
            Return m_bSyncGroups
        End Get
        Set(ByVal Value As Boolean)
            m_bSyncGroups = Value
        End Set
    End Property
    Public Property DeSyncGroups() As Boolean
        Get
            Return m_bDeSyncGroups
        End Get
        Set(ByVal Value As Boolean)
            m_bDeSyncGroups = Value
        End Set
    End Property
End Class

<Serializable()> _
Public Class AdDeSyncUserData
    ''' <summary>
    ''' UserId starts at 0 and the three name strings start as Nothing. Callers reading OldUserName,
    ''' OldUserDomain or NewUserName before setting them get Nothing.
    ''' </summary>
    Private m_intUserId As Long = 0
    Private m_strOldUserName As String = Nothing
    Private m_strOldUserDomain As String = Nothing
    Private m_strNewUserName As String = Nothing
    ''' <summary>
    ''' This field backs IsMemberShipUser and starts False.
    ''' </summary>
    Private m_bMembershipuser As Boolean = False

    Public Sub New()

    End Sub
    Public Property UserId() As Long
        Get
            Return m_intUserId
        End Get
        Set(ByVal Value As Long)
            m_intUserId = Value
        End Set
    End Property
    Public Property OldUserName() As String
        Get
            Return m_strOldUserName
        End Get
        Set(ByVal Value As String)
            m_strOldUserName = Value
        End Set
    End Property
    Public Property OldUserDomain() As String
        Get
            Return m_strOldUserDomain
        End Get
        Set(ByVal Value As String)
            m_strOldUserDomain = Value
        End Set
    End Property
    Public Property NewUserName() As String
        Get
            Return m_strNewUserName
        End Get
        Set(ByVal Value As String)
            m_strNewUserName = Value
        End Set
    End Property

    Public Property IsMemberShipUser() As Boolean
        Get
            Return m_bMembershipuser
        End Get
        Set(ByVal value As Boolean)
            m_bMembershipuser = value
        End Set
    End Property

End Class

''' <summary>
''' This has the same shape as AdDeSyncUserData, keyed by a group id, but has no membership flag.
''' The id starts at 0 and the names start as Nothing.
''' </summary>
<Serializable()> _
Public Class AdDeSyncGroupData

    Private m_intGroupId As Long = 0
    Private m_strOldGroupName As String = Nothing
    Private m_strOldGroupDomain As String = Nothing
    Private m_strNewGroupName As String = Nothing
    Public Sub New()

    End Sub
    Public Property GroupId() As Long
        Get
            Return m_intGroupId
        End Get
        Set(ByVal Value As Long)
            m_intGroupId = Value
        End Set
    End Property
    Public Property OldGroupName() As String
        Get
            Return m_strOldGroupName
        End Get
        Set(ByVal Value As String)
            m_strOldGroupName = Value
        End Set
    End Property
    Public Property OldGroupDomain() As String
        Get
            Return m_strOldGroupDomain
        End Get
        Set(ByVal Value As String)
            m_strOldGroupDomain = Value
        End Set
    End Property
    Public Property NewGroupName() As String
        Get
            Return m_strNewGroupName
        End Get
        Set(ByVal Value As String)
            m_strNewGroupName = Value
        End Set
    End Property
End Class
