' Holds data for searching community users. UserSearchData carries one result's identity, profile,
' tag and location fields, and UserSearchRequestData carries a query's search type, text and tags.
' Neither class computes anything: Distance, Latitude and Longitude are stored exactly as set.
' Both constructors are empty, so callers that want the defaults must call Initialize after New;
' otherwise strings stay Nothing, booleans False and numbers zero. All state lives in Protected
' fields, so derived classes can read and write it directly.
Imports System.ServiceModel
Imports Jallavik.Cms.Common

<Serializable()> _
Public Class UserSearchData
    ''' <summary>
    ''' Leaves every field at its type default; Initialize is the step that sets usable defaults.
    ''' </summary>
    Public Sub New()

    End Sub
    Protected m_userName As String
    Protected m_displayName As String
    Protected m_firstName As String
    Protected m_lastName As String
    Protected m_avatar As String
    Protected m_userId As Int64
    ''' <summary>
    ''' The array is kept by reference through PersonalTags, so later changes to the caller's array
    ''' show here too.
    ''' </summary>
    Protected m_personalTags() As String
    Protected m_emailAddress As String
    Protected m_privateProfile As Boolean
    ''' <summary>
    ''' An integer flag with no named values in this class; Initialize sets it to 1, while a bare
    ''' New leaves it 0.
    ''' </summary>
    Protected m_isUserOrGroup As Integer

    ''' <summary>
    ''' Resets every field, including the location fields declared further down, so one instance can
    ''' be reused between results. Strings become empty rather than Nothing, but PersonalTags
    ''' becomes Nothing, so callers must null-check it before looping.
    ''' </summary>
    Public Sub Initialize()
        m_userName = String.Empty
        m_displayName = String.Empty
        m_firstName = String.Empty
        m_lastName = String.Empty
        m_avatar = String.Empty
        m_userId = 0
        m_personalTags = Nothing

        m_city = String.Empty
        m_state = String.Empty
        m_country = String.Empty
        m_zipcode = String.Empty
        m_latitude = 0
        m_longitude = 0
        m_address = String.Empty
        Me.m_distance = 0
        m_emailAddress = String.Empty
        ' After Initialize, profiles default to private, the opposite of the False that a bare New
        ' leaves.
        m_privateProfile = True
        m_isUserOrGroup = 1
    End Sub
    Public Property UserName() As String
        Get
            Return (m_userName)
        End Get
        Set(ByVal Value As String)
            m_userName = Value
        End Set
    End Property
    Public Property IsUserOrGroup() As Integer
        Get
            Return m_isUserOrGroup
        End Get
        Set(ByVal value As Integer)
            m_isUserOrGroup = value
        End Set
    End Property
    Public Property DisplayName() As String
        Get
            Return (m_displayName)
        End Get
        Set(ByVal Value As String)
            m_displayName = Value
        End Set
    End Property
    Public Property FirstName() As String
        Get
            Return (m_firstName)
        End Get
        Set(ByVal Value As String)
            m_firstName = Value
        End Set
    End Property
    Public Property LastName() As String
        Get
            Return (m_lastName)
        End Get
        Set(ByVal Value As String)
            m_lastName = Value
        End Set
    End Property
    Public Property Avatar() As String
        Get
            Return (m_avatar)
        End Get
        Set(ByVal Value As String)
            m_avatar = Value
        End Set
    End Property
    Public Property UserID() As Int64
        Get
            Return (m_userId)
        End Get
        Set(ByVal Value As Int64)
            m_userId = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored array itself, not a copy, so a caller that edits the result changes this
    ''' object.
    ''' </summary>
    Public Property PersonalTags() As String()
        Get
            Return (m_personalTags)
        End Get
        Set(ByVal Value As String())
            m_personalTags = Value
        End Set
    End Property

    Protected m_city As String
    Public Property City() As String
        Get
            Return (m_city)
        End Get
        Set(ByVal Value As String)
            m_city = Value
        End Set
    End Property

    Protected m_state As String
    ''' <summary>
    ''' This property has no access modifier, so by VB rules it is Public like the others.
    ''' </summary>
    Property State() As String
        Get
            Return (m_state)
        End Get
        Set(ByVal Value As String)
            m_state = Value
        End Set
    End Property

    Protected m_country As String
    Public Property Country() As String
        Get
            Return (m_country)
        End Get
        Set(ByVal Value As String)
            m_country = Value
        End Set
    End Property

    Protected m_zipcode As String
    Public Property Zipcode() As String
        Get
            Return (m_zipcode)
        End Get
        Set(ByVal Value As String)
            m_zipcode = Value
        End Set
    End Property

    Protected m_latitude As Double
    Public Property Latitude() As Double
        Get
            Return (m_latitude)
        End Get
        Set(ByVal Value As Double)
            m_latitude = Value
        End Set
    End Property

    Protected m_longitude As Double
    Public Property Longitude() As Double
        Get
            Return (m_longitude)
        End Get
        Set(ByVal Value As Double)
            m_longitude = Value
        End Set
    End Property

    Protected m_distance As Double
    ''' <summary>
    ''' Only stored here; nothing in this class derives it from Latitude and Longitude.
    ''' </summary>
    Public Property Distance() As Double
        Get
            Return (m_distance)
        End Get
        Set(ByVal Value As Double)
            m_distance = Value
        End Set
    End Property

    Protected m_address As String
    Public Property Address() As String
        Get
            Return (m_address)
        End Get
        Set(ByVal Value As String)
            m_address = Value
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return m_emailAddress
        End Get
        Set(ByVal value As String)
            m_emailAddress = value
        End Set
    End Property

    Public Property PrivateProfile() As Boolean
        Get
            Return m_privateProfile
        End Get
        Set(ByVal value As Boolean)
            m_privateProfile = value
        End Set
    End Property
End Class
<Serializable()> _
Public Class UserSearchRequestData
    ''' <summary>
    ''' Leaves SearchType at the enum's zero value and the strings at Nothing until Initialize runs.
    ''' </summary>
    Public Sub New()

    End Sub
    Protected m_searchType As EkEnumeration.CommunityUserSearchType
    Protected m_searchText As String
    Protected m_personalTags() As String

    ''' <summary>
    ''' Makes a personal-tag search the default, with empty text and no tag array. PersonalTags is
    ''' Nothing, not an empty array.
    ''' </summary>
    Public Sub Initialize()
        m_searchType = EkEnumeration.CommunityUserSearchType.PersonalTags
        m_searchText = String.Empty
        m_personalTags = Nothing
    End Sub
    Public Property SearchType() As EkEnumeration.CommunityUserSearchType
        Get
            Return (m_searchType)
        End Get
        Set(ByVal Value As EkEnumeration.CommunityUserSearchType)
            m_searchType = Value
        End Set
    End Property
    Public Property SearchText() As String
        Get
            Return (m_searchText)
        End Get
        Set(ByVal Value As String)
            m_searchText = Value
        End Set
    End Property
    ''' <summary>
    ''' Hands back the stored array itself, so a caller that edits it changes this request.
    ''' </summary>
    Public Property PersonalTags() As String()
        Get
            Return (m_personalTags)
        End Get
        Set(ByVal Value As String())
            m_personalTags = Value
        End Set
    End Property
End Class
