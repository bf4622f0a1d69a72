' Carries asset update requests and small asset records as serializable property bags with no
' logic. AssetUpdateData holds an asset's identity (content, folder, external type, asset id,
' language), its title, teaser, comment and file name, and go-live and end-date strings with an
' end-date action. It also holds an array of AssetUpdateMetaData entries, each pairing a metadata
' type id with its text for a content id. AssetFileData pairs an asset id with a file name, and
' AssetConfigInfo pairs a Cms.AsetConfigType tag with a string value and a description. Nothing
' here validates ids or parses the date strings.
Imports Jallavik.Cms.Common

<Serializable()> _
Public Class AssetUpdateData

    Private m_intContentId As Long = 0
    Private m_folderId As Long = 0
    Private m_externaltypeid As Long = 0
    Private m_strAssetId As String = ""
    Private m_intLanguageId As Int32 = 0
    Private m_strTitle As String = String.Empty
    Private m_strTeaser As String = String.Empty
    Private m_strComment As String = ""
    ''' <summary>
    ''' GoLive and the end date are kept as strings, not DateTime, so no parsing or format check
    ''' happens here. Whatever text the caller sets is exactly what is serialized and read back.
    ''' </summary>
    Private m_strGoLive As String = ""
    ''' <summary>
    ''' The default is Archive_Expire, so an instance that never sets EndDateAction still carries
    ''' that enum member rather than the enum's zero value.
    ''' </summary>
    Private m_EndDateAction As EkEnumeration.CMSEndDateAction = EkEnumeration.CMSEndDateAction.Archive_Expire
    Private m_strDisplayEndDate As String = ""
    Private m_strFileName As String = ""
    ''' <summary>
    ''' This starts as Nothing, not as an empty array, so readers must check MetaData for Nothing
    ''' before looping. The setter stores the caller's array reference itself, so later changes to
    ''' that array's elements show through this property.
    ''' </summary>
    Private m_objMetaData As AssetUpdateMetaData() = Nothing
    ''' <summary>
    ''' All taxonomy ids are held in a single string, which this class neither splits nor checks.
    ''' </summary>
    Private m_strTaxonomyTreeIdList As String = ""

    ''' <summary>
    ''' The constructor does nothing, so every field takes its declared default.
    ''' </summary>
    Public Sub New()

    End Sub


    Public Property ContentId() As Long
        Get
            Return m_intContentId
        End Get
        Set(ByVal value As Long)
            m_intContentId = value
        End Set
    End Property
    Public Property AssetId() As String
        Get
            Return m_strAssetId
        End Get
        Set(ByVal value As String)
            m_strAssetId = value
        End Set
    End Property
    Public Property ExternalTypeId() As Long
        Get
            Return m_externaltypeid
        End Get
        Set(ByVal value As Long)
            m_externaltypeid = value
        End Set
    End Property
    Public Property FolderId() As Long
        Get
            Return m_folderId
        End Get
        Set(ByVal value As Long)
            m_folderId = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return m_strFileName
        End Get
        Set(ByVal value As String)
            m_strFileName = value
        End Set
    End Property
    Public Property LanguageId() As Int32
        Get
            Return m_intLanguageId
        End Get
        Set(ByVal value As Int32)
            m_intLanguageId = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_strTitle
        End Get
        Set(ByVal value As String)
            m_strTitle = value
        End Set
    End Property
    Public Property Teaser() As String
        Get
            Return m_strTeaser
        End Get
        Set(ByVal value As String)
            m_strTeaser = value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return m_strComment
        End Get
        Set(ByVal value As String)
            m_strComment = value
        End Set
    End Property
    Public Property GoLive() As String
        Get
            Return m_strGoLive
        End Get
        Set(ByVal value As String)
            m_strGoLive = value
        End Set
    End Property
    Public Property EndDate() As String
        Get
            Return m_strDisplayEndDate
        End Get
        Set(ByVal value As String)
            m_strDisplayEndDate = value
        End Set
    End Property
    Public Property EndDateAction() As EkEnumeration.CMSEndDateAction
        Get
            Return m_EndDateAction
        End Get
        Set(ByVal value As EkEnumeration.CMSEndDateAction)
            m_EndDateAction = value
        End Set
    End Property
    Public Property MetaData() As AssetUpdateMetaData()
        Get
            Return m_objMetaData
        End Get
        Set(ByVal value As AssetUpdateMetaData())
            m_objMetaData = value
        End Set
    End Property
    Public Property TaxonomyTreeIds() As String
        Get
            Return m_strTaxonomyTreeIdList
        End Get
        Set(ByVal value As String)
            m_strTaxonomyTreeIdList = value
        End Set
    End Property
End Class

''' <summary>
''' Each entry links one metadata type id to its text. Its ContentId is a separate field from
''' AssetUpdateData.ContentId, and nothing here keeps the two equal.
''' </summary>
<Serializable()> _
Public Class AssetUpdateMetaData
    Private m_intTypeId As Long = 0
    Private m_intContentId As Long = 0
    Private m_strText As String = ""

    Public Sub New()

    End Sub

    Public Property TypeId() As Long
        Get
            Return m_intTypeId
        End Get
        Set(ByVal value As Long)
            m_intTypeId = value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return m_strText
        End Get
        Set(ByVal value As String)
            m_strText = value
        End Set
    End Property
    Public Property ContentId() As Long
        Get
            Return m_intContentId
        End Get
        Set(ByVal value As Long)
            m_intContentId = value
        End Set
    End Property
End Class

''' <summary>
''' Neither field has an initializer, so both properties return Nothing until set, unlike the
''' empty-string defaults in AssetUpdateData.
''' </summary>
<Serializable()> _
Public Class AssetFileData

    Private m_AssetId As String
    Private m_FileName As String

    Public Sub New()

    End Sub


    Public Property AssetId() As String
        Get
            Return m_AssetId
        End Get
        Set(ByVal value As String)
            m_AssetId = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal value As String)
            m_FileName = value
        End Set
    End Property

End Class
''' <summary>
''' The backing fields are declared after the properties, which VB allows. Tag starts at the enum's
''' zero value, while Value and Description start as Nothing.
''' </summary>
<Serializable()> _
Public Class AssetConfigInfo
    Public Property Tag() As Cms.AsetConfigType
        Get
            Return prop
        End Get
        Set(ByVal value As Cms.AsetConfigType)
            prop = value
        End Set
    End Property
    ''' <summary>
    ''' Inside this setter, the parameter named value is distinct from the property Value only by
    ''' role. The assignment stores the incoming argument into the data field.
    ''' </summary>
    Public Property Value() As String
        Get
            Return data
        End Get
        Set(ByVal value As String)
            data = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return desc
        End Get
        Set(ByVal value As String)
            desc = value
        End Set
    End Property

    Private prop As Cms.AsetConfigType
    Private data As String
    Private desc As String
End Class
