Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Serialization

''' <summary>
''' Contains members which deall with collection page request
''' </summary>
<Serializable()>
Public Class CollectionRequest
    Inherits PageRequestData

    Private m_intColId As Int64
    Private m_strColTitle As String
    Private m_bRandom As Boolean
    Private m_bHtml As Boolean
    Private m_intLanguage As Integer
    Private m_bPreview As Boolean
    Private m_bEnablePaging As Boolean
    Private m_bPrivateExists As Boolean
    Private m_bItems As Boolean
    Private m_bStaging As Boolean
    Private m_intFolderId As Int64
    Private m_strDomain As String
    ''' <summary>
    ''' Holds the live ASP.NET Page for the current request. XmlIgnore keeps it out of XML
    ''' output, so after an XML round trip it is Nothing and has to be set again.
    ''' </summary>
    <NonSerialized()>
    Private m_objPage As Page = Nothing
    Private m_bGetAnalyticsData As Boolean

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' Every Retrieve flag starts False. A request built with only an id asks for no HTML,
        ' no items and no staging list until those flags are set.
        m_intColId = 0
        m_strColTitle = ""
        m_bRandom = False
        m_bHtml = False
        ' Language defaults to 1033, not 0, so a request that never sets it still carries that
        ' language.
        m_intLanguage = 1033
        m_bPreview = False
        m_bEnablePaging = False
        ' PrivateExists starts False and is stored as given. Nothing here sets it from the
        ' collection's contents.
        m_bPrivateExists = False
        m_bItems = False
        m_bStaging = False
        ' Unlike CollectionId, FolderId starts at -1, so a test for 0 will not catch an unset
        ' folder.
        m_intFolderId = -1
        ' Domain starts as an empty string, but the setter also accepts Nothing, so readers
        ' cannot rely on it being non-null.
        m_strDomain = ""
        m_objPage = Nothing
        m_bGetAnalyticsData = False
    End Sub

    ''' <summary>
    ''' Gets or sets a Jallavik Collection Id from the database
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CollectionId() As Int64
        Get
            Return (m_intColId)
        End Get
        Set(ByVal Value As Int64)
            m_intColId = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a Jallavik Collection Title to return from the database
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CollectionTitle() As String
        Get
            Return (m_strColTitle)
        End Get
        Set(ByVal Value As String)
            m_strColTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the language for data retrieved from the database
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Language() As Integer
        Get
            Return m_intLanguage
        End Get
        Set(ByVal Value As Integer)
            m_intLanguage = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a Jallavik Collection Folder Id from the database
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property FolderId() As Int64
        Get
            Return (m_intFolderId)
        End Get
        Set(ByVal Value As Int64)
            m_intFolderId = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets whether preview exists or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Preview() As Boolean
        Get
            Return m_bPreview
        End Get
        Set(ByVal Value As Boolean)
            m_bPreview = Value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether we need collection html or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RetrieveHtml() As Boolean
        Get
            Return m_bHtml
        End Get
        Set(ByVal Value As Boolean)
            m_bHtml = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to False, like the other retrieval flags.
    ''' </summary>
    Public Property GetAnalyticsData() As Boolean
        Get
            Return m_bGetAnalyticsData
        End Get
        Set(ByVal Value As Boolean)
            m_bGetAnalyticsData = Value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether we need collection items or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RetrieveItems() As Boolean
        Get
            Return m_bItems
        End Get
        Set(ByVal Value As Boolean)
            m_bItems = Value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether we need collection staging list or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RetrieveStaging() As Boolean
        Get
            Return m_bStaging
        End Get
        Set(ByVal Value As Boolean)
            m_bStaging = Value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether collection control data should be randomized
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Random() As Boolean
        Get
            Return m_bRandom
        End Get
        Set(ByVal Value As Boolean)
            m_bRandom = Value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether collection control data should contain paging
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property EnablePaging() As Boolean
        Get
            Return m_bEnablePaging
        End Get
        Set(ByVal Value As Boolean)
            m_bEnablePaging = Value
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether collection control has private content
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PrivateExists() As Boolean
        Get
            Return m_bPrivateExists
        End Get
        Set(ByVal Value As Boolean)
            m_bPrivateExists = Value
        End Set
    End Property
    Public Property Domain() As String
        Get
            Return m_strDomain
        End Get
        Set(ByVal Value As String)
            m_strDomain = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the System.Web.UI.Page object reference
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <XmlIgnore()>
    Public Property Page() As Page
        Get
            Return m_objPage
        End Get
        Set(ByVal value As Page)
            m_objPage = value
        End Set
    End Property
End Class
