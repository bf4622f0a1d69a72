' Carries approval-chain entries as plain serializable values. ApprovalData holds who approves: a
' user or group id and name, their domains and display names, a current-approver flag and an
' opaque LegacyData object. ApprovalItemData inherits all of that and adds where the approver
' applies: content id, folder id, language and an approval order number. Neither class computes or
' validates anything. Every property reads or writes exactly one backing field, so callers may
' fill and read them in any order.
Imports Jallavik.Cms.Common.EkEnumeration

''' <summary>
''' Serializable makes a formatter copy every field below, including whatever object sits in
''' LegacyData. That object must therefore be of a serializable type too, or serializing the whole
''' entry fails.
''' </summary>
<Serializable()> _
Public Class ApprovalData

    Private m_intId As Long = 0
    Private m_strName As String = ""
    Private m_strType As String = ""
    ''' <summary>
    ''' This is a plain stored flag that starts False. Nothing in this class derives it from the
    ''' order or any other field.
    ''' </summary>
    Private m_bIsCurrentApprover As Boolean = False
    Private m_strUserDomain As String = ""
    ''' <summary>
    ''' This is typed Object, so any value can be stored and callers must cast when reading it back.
    ''' </summary>
    Private m_objLegacyData As Object = Nothing
    Private m_strDisplayUserGroupName As String = ""
    Private m_strDisplayUserName As String = ""
    Private m_intGroupId As Long = 0
    ''' <summary>
    ''' Unlike the private string fields above, which start as empty strings, this field and the
    ''' next start as Nothing. On a fresh instance, GroupName and UserGroupDomain therefore return
    ''' Nothing while UserName and UserDomain return "". Test them with String.IsNullOrEmpty rather
    ''' than comparing to "". Being Protected, both can also be read or written directly by
    ''' subclasses such as ApprovalItemData.
    ''' </summary>
    Protected m_strGroupName As String = Nothing
    Protected m_strUserGroupDomain As String = Nothing

    Public Property UserId() As Long
        Get
            Return m_intId
        End Get
        Set(ByVal Value As Long)
            m_intId = Value
        End Set
    End Property
    Public Property GroupId() As Long
        Get
            Return m_intGroupId
        End Get
        Set(ByVal Value As Long)
            m_intGroupId = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return m_strGroupName
        End Get
        Set(ByVal Value As String)
            m_strGroupName = Value
        End Set
    End Property

    Public Property DisplayUserName() As String
        Get
            Return m_strDisplayUserName
        End Get
        Set(ByVal Value As String)
            m_strDisplayUserName = Value
        End Set
    End Property
    Public Property DisplayUserGroupName() As String
        Get
            Return m_strDisplayUserGroupName
        End Get
        Set(ByVal Value As String)
            m_strDisplayUserGroupName = Value
        End Set
    End Property

    Public Property UserDomain() As String
        Get
            Return m_strUserDomain
        End Get
        Set(ByVal Value As String)
            m_strUserDomain = Value
        End Set
    End Property
    Public Property UserGroupDomain() As String
        Get
            Return m_strUserGroupDomain
        End Get
        Set(ByVal Value As String)
            m_strUserGroupDomain = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return m_strType
        End Get
        Set(ByVal Value As String)
            m_strType = Value
        End Set
    End Property

    Public Property IsCurrentApprover() As Boolean
        Get
            Return m_bIsCurrentApprover
        End Get
        Set(ByVal Value As Boolean)
            m_bIsCurrentApprover = Value
        End Set
    End Property

    Public Property LegacyData() As Object
        Get
            Return m_objLegacyData
        End Get
        Set(ByVal Value As Object)
            m_objLegacyData = Value
        End Set
    End Property

End Class

''' <summary>
''' This inherits every ApprovalData field, so one instance carries both the approver identity and
''' its placement, and serializes both levels together.
''' </summary>
<Serializable()> _
Public Class ApprovalItemData
    Inherits ApprovalData

    ''' <summary>
    ''' The order is an Integer while the ids below are Long. All four fields start at 0 until set.
    ''' </summary>
    Private m_intOrder As Integer = 0
    Private m_intContentId As Long = 0
    Private m_intFolderId As Long = 0
    Private m_intApprovalLanguage As Integer = 0

    Public Property ApprovalOrder() As Integer
        Get
            Return m_intOrder
        End Get
        Set(ByVal Value As Integer)
            m_intOrder = Value
        End Set
    End Property
    Public Property ContentId() As Long
        Get
            Return m_intContentId
        End Get
        Set(ByVal Value As Long)
            m_intContentId = Value
        End Set
    End Property
    Public Property FolderId() As Long
        Get
            Return m_intFolderId
        End Get
        Set(ByVal Value As Long)
            m_intFolderId = Value
        End Set
    End Property
    Public Property ApprovalLangauge() As Integer
        Get
            Return m_intApprovalLanguage
        End Get
        Set(ByVal Value As Integer)
            m_intApprovalLanguage = Value
        End Set
    End Property

End Class
