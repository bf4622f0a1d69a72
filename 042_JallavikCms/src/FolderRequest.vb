''' <summary>
''' Carries the settings of a folder as one serializable bag of values: identity and parent, name
''' and description, template and style sheet, domain hosts, and type flags. For several features
''' (site map path, XML configuration, metadata, taxonomy, flags, aliasing, content search and
''' display settings) it pairs a value with an inherited flag and a from-id. Each property simply
''' reads or writes its own private field, and MetaInherited adds a conversion. There is no
''' validation and no cross-field logic, so nothing keeps a flag and its from-id consistent, and
''' callers must set each related member themselves. Any member a caller does not assign keeps the
''' default from its field initializer.
''' </summary>
<Serializable()> _
Public Class FolderRequest
    ''' <summary>
    ''' This field has no initializer, so a new request has FolderId 0, the same as the default of
    ''' ParentId.
    ''' </summary>
    Private m_intFolderId As Long
    Public Property FolderId() As Long
        Get
            Return m_intFolderId
        End Get
        Set(ByVal value As Long)
            m_intFolderId = value
        End Set
    End Property

    ''' <summary>
    ''' Name, description, template and style sheet start as empty strings. ImageDirectory,
    ''' FileDirectory, PublishActive, XmlConfiguration, FolderCfldAssignments and
    ''' ContentSubAssignments have no initializer and start as Nothing, so string calls on those
    ''' need a Nothing check first.
    ''' </summary>
    Private m_strFolderName As String = ""
    Public Property FolderName() As String
        Get
            Return m_strFolderName
        End Get
        Set(ByVal value As String)
            m_strFolderName = value
        End Set
    End Property

    Private m_strFolderDescription As String = ""
    Public Property FolderDescription() As String
        Get
            Return m_strFolderDescription
        End Get
        Set(ByVal value As String)
            m_strFolderDescription = value
        End Set
    End Property

    Private m_intParentId As Long = 0
    Public Property ParentId() As Long
        Get
            Return m_intParentId
        End Get
        Set(ByVal value As Long)
            m_intParentId = value
        End Set
    End Property

    Private m_strTemplateFileName As String = ""
    Public Property TemplateFileName() As String
        Get
            Return m_strTemplateFileName
        End Get
        Set(ByVal value As String)
            m_strTemplateFileName = value
        End Set
    End Property

    Private m_strStyleSheet As String = ""
    Public Property StyleSheet() As String
        Get
            Return m_strStyleSheet
        End Get
        Set(ByVal value As String)
            m_strStyleSheet = value
        End Set
    End Property

    ''' <summary>
    ''' This starts True, as do XmlInherited and IsContentSearchableInherited. Every other Boolean
    ''' in this class starts False.
    ''' </summary>
    Private m_bSiteMapPathInherited As Boolean = True
    Public Property SiteMapPathInherit() As Boolean
        Get
            Return m_bSiteMapPathInherited
        End Get
        Set(ByVal value As Boolean)
            m_bSiteMapPathInherited = value
        End Set
    End Property

    ''' <summary>
    ''' This starts as Nothing rather than an empty array, so check it before reading Length or
    ''' looping. The getter returns the stored array itself, so changing its elements changes this
    ''' request.
    ''' </summary>
    Private m_strSiteMapPath() As Jallavik.Cms.Common.SitemapPath = Nothing
    Public Property SiteMapPath() As Jallavik.Cms.Common.SitemapPath()
        Get
            Return m_strSiteMapPath
        End Get
        Set(ByVal value As Jallavik.Cms.Common.SitemapPath())
            m_strSiteMapPath = value
        End Set
    End Property

    Private m_strImageDirectory As String
    Public Property ImageDirectory() As String
        Get
            Return m_strImageDirectory
        End Get
        Set(ByVal value As String)
            m_strImageDirectory = value
        End Set
    End Property

    Private m_strFileDirectory As String
    Public Property FileDirectory() As String
        Get
            Return m_strFileDirectory
        End Get
        Set(ByVal value As String)
            m_strFileDirectory = value
        End Set
    End Property

    Private m_strDomainStaging As String = ""
    Public Property DomainStaging() As String
        Get
            Return m_strDomainStaging
        End Get
        Set(ByVal value As String)
            m_strDomainStaging = value
        End Set
    End Property

    ''' <summary>
    ''' DomainStaging and DomainProduction start empty, and no code here ties them to
    ''' IsDomainFolder.
    ''' </summary>
    Private m_strDomainProduction As String = ""
    Public Property DomainProduction() As String
        Get
            Return m_strDomainProduction
        End Get
        Set(ByVal value As String)
            m_strDomainProduction = value
        End Set
    End Property

    ''' <summary>
    ''' FolderType is a bare Integer that starts at 0, and this class gives no meaning to its
    ''' values.
    ''' </summary>
    Private m_ifoldertype As Integer = 0
    Public Property FolderType() As Integer
        Get
            Return m_ifoldertype
        End Get
        Set(ByVal value As Integer)
            m_ifoldertype = value
        End Set
    End Property

    Private m_bIsDomainFolder As Boolean = False
    Public Property IsDomainFolder() As Boolean
        Get
            Return m_bIsDomainFolder
        End Get
        Set(ByVal value As Boolean)
            m_bIsDomainFolder = value
        End Set
    End Property

    Private m_bXmlInherited As Boolean = True
    Public Property XmlInherited() As Boolean
        Get
            Return m_bXmlInherited
        End Get
        Set(ByVal value As Boolean)
            m_bXmlInherited = value
        End Set
    End Property

    Private m_bEnableReplication As Boolean
    Public Property EnableReplication() As Boolean
        Get
            Return m_bEnableReplication
        End Get
        Set(ByVal value As Boolean)
            m_bEnableReplication = value
        End Set
    End Property

    Private m_strPublishActive As String
    Public Property PublishActive() As String
        Get
            Return m_strPublishActive
        End Get
        Set(ByVal value As String)
            m_strPublishActive = value
        End Set
    End Property

    Private m_strXMlConfiguration As String
    Public Property XmlConfiguration() As String
        Get
            Return m_strXMlConfiguration
        End Get
        Set(ByVal value As String)
            m_strXMlConfiguration = value
        End Set
    End Property

    ''' <summary>
    ''' BreakInheritButton and FolderCfldAssignments use a different field naming style from the
    ''' rest but behave the same way: plain storage that defaults to False and Nothing.
    ''' </summary>
    Private break_inherit_button As Boolean
    Public Property BreakInheritButton() As Boolean
        Get
            Return break_inherit_button
        End Get
        Set(ByVal value As Boolean)
            break_inherit_button = value
        End Set
    End Property

    Private folder_cfld_assignments As String
    Public Property FolderCfldAssignments() As String
        Get
            Return folder_cfld_assignments
        End Get
        Set(ByVal value As String)
            folder_cfld_assignments = value
        End Set
    End Property
    ''' <summary>
    ''' This is Nothing until assigned. The getter returns the same object, so edits made through it
    ''' change this request's subscription settings. When the request is serialized, this object is
    ''' serialized along with it if it is set.
    ''' </summary>
    Private m_objSubscriptionProperty As SubscriptionPropertiesData
    Public Property SubscriptionProperties() As SubscriptionPropertiesData
        Get
            Return m_objSubscriptionProperty
        End Get
        Set(ByVal Value As SubscriptionPropertiesData)
            m_objSubscriptionProperty = Value
        End Set
    End Property


    Private m_bSuppressNotification As Boolean
    Public Property suppressNotification() As Boolean
        Get
            Return m_bSuppressNotification
        End Get
        Set(ByVal Value As Boolean)
            m_bSuppressNotification = Value
        End Set
    End Property


    Private m_strContentSubAssignments As String
    Public Property ContentSubAssignments() As String
        Get
            Return m_strContentSubAssignments
        End Get
        Set(ByVal Value As String)
            m_strContentSubAssignments = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as a Long but written only through the Integer setter, so the CInt in
    ''' the getter always fits. For example, setting 1 stores 1L and reads back as 1.
    ''' </summary>
    Private m_inheritMetadata As Long = 0
    Public Property MetaInherited() As Integer
        Get
            Return CInt(m_inheritMetadata)
        End Get
        Set(ByVal Value As Integer)
            m_inheritMetadata = Value
        End Set
    End Property

    ''' <summary>
    ''' The from-ids for metadata, taxonomy and flags start at -1, while those for aliasing, content
    ''' search and display settings start at 0. Code that compares a from-id against its starting
    ''' value must use -1 or 0 as the feature requires.
    ''' </summary>
    Private m_inheritMetadataFrom As Long = -1
    Public Property MetaInheritedFrom() As Long
        Get
            Return m_inheritMetadataFrom
        End Get
        Set(ByVal Value As Long)
            m_inheritMetadataFrom = Value
        End Set
    End Property

    ''' <summary>
    ''' Despite its prefix, this field is a Long. TaxonomyInherited and TaxonomyInheritedFrom are
    ''' separate values, and an untouched pair reads False and -1.
    ''' </summary>
    Private m_strTaxonomyInheritedFrom As Long = -1
    Private m_bTaxonomyInherited As Boolean = False
    Public Property TaxonomyInherited() As Boolean
        Get
            Return m_bTaxonomyInherited
        End Get
        Set(ByVal Value As Boolean)
            m_bTaxonomyInherited = Value
        End Set
    End Property

    Public Property TaxonomyInheritedFrom() As Long
        Get
            Return m_strTaxonomyInheritedFrom
        End Get
        Set(ByVal Value As Long)
            m_strTaxonomyInheritedFrom = Value
        End Set
    End Property

    Private m_intFlagInheritedFrom As Long = -1
    Private m_bFlagInherited As Boolean = False
    Public Property FlagInherited() As Boolean
        Get
            Return m_bFlagInherited
        End Get
        Set(ByVal Value As Boolean)
            m_bFlagInherited = Value
        End Set
    End Property

    Public Property FlagInheritedFrom() As Long
        Get
            Return m_intFlagInheritedFrom
        End Get
        Set(ByVal Value As Long)
            m_intFlagInheritedFrom = Value
        End Set
    End Property

    ''' <summary>
    ''' CategoryRequired reads and writes m_bCatSelectionRequired. Because the property and field
    ''' names differ, search for both when changing it.
    ''' </summary>
    Private m_bCatSelectionRequired As Boolean = False
    Public Property CategoryRequired() As Boolean
        Get
            Return m_bCatSelectionRequired
        End Get
        Set(ByVal Value As Boolean)
            m_bCatSelectionRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' TaxonomyIdList and FlagDefIdList are single strings that start empty. Any list format is
    ''' left to the code that fills and reads them.
    ''' </summary>
    Private m_strTaxonomyId As String = ""
    Public Property TaxonomyIdList() As String
        Get
            Return m_strTaxonomyId
        End Get
        Set(ByVal Value As String)
            m_strTaxonomyId = Value
        End Set
    End Property


    Private m_strFlagIdList As String = ""
    Public Property FlagDefIdList() As String
        Get
            Return m_strFlagIdList
        End Get
        Set(ByVal Value As String)
            m_strFlagIdList = Value
        End Set
    End Property

    ''' <summary>
    ''' This only stores a flag that starts False, and nothing in this class reads it.
    ''' </summary>
    Private m_byPassMetadataUpateforFolder As Boolean = False
    Public Property ByPassMetadataUpateforFolder() As Boolean
        Get
            Return m_byPassMetadataUpateforFolder
        End Get
        Set(ByVal Value As Boolean)
            m_byPassMetadataUpateforFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Despite its prefix, this field is a Long that starts at 0. AliasInherited and AliasRequired
    ''' have separate fields, so setting one never changes the others.
    ''' </summary>
    Private m_strAliasInheritedFrom As Long = 0
    Private m_bAliasRequired As Boolean = False
    Private m_bAliasingInherited As Boolean = False
    Public Property AliasInheritedFrom() As Long
        Get
            Return m_strAliasInheritedFrom
        End Get
        Set(ByVal Value As Long)
            m_strAliasInheritedFrom = Value
        End Set
    End Property

    Public Property AliasInherited() As Boolean
        Get
            Return m_bAliasingInherited
        End Get
        Set(ByVal Value As Boolean)
            m_bAliasingInherited = Value
        End Set
    End Property

    Public Property AliasRequired() As Boolean
        Get
            Return m_bAliasRequired
        End Get
        Set(ByVal Value As Boolean)
            m_bAliasRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' Despite its b prefix, this field holds a Long that starts at 0.
    ''' </summary>
    Private m_bIscontentSearchableInheritedFrom As Long = 0
    Public Property IsContentSearchableInheritedFrom() As Long
        Get
            Return m_bIscontentSearchableInheritedFrom
        End Get
        Set(ByVal Value As Long)
            m_bIscontentSearchableInheritedFrom = Value
        End Set
    End Property

    ''' <summary>
    ''' A fresh request has the searchable value False and the inherited flag True, because the two
    ''' fields have separate initializers.
    ''' </summary>
    Private m_bIscontentSearchable As Boolean = False
    Private m_bIscontentSearchableInherited As Boolean = True
    Public Property IsContentSearchableInherited() As Boolean
        Get
            Return m_bIscontentSearchableInherited
        End Get
        Set(ByVal Value As Boolean)
            m_bIscontentSearchableInherited = Value
        End Set
    End Property

    Public Property IscontentSearchable() As Boolean
        Get
            Return m_bIscontentSearchable
        End Get
        Set(ByVal Value As Boolean)
            m_bIscontentSearchable = Value
        End Set
    End Property

    ''' <summary>
    ''' Despite the b prefixes, DisplaySettings is an Integer and its from-id is a Long, both
    ''' starting at 0. The inherited flag starts False.
    ''' </summary>
    Private m_bDisplaySettings As Integer = 0
    Private m_bIsDisplaySettingInherited As Boolean = False
    Private m_bDisplaySettingsFrom As Long = 0
    Public Property DisplaySettings() As Integer
        Get
            Return m_bDisplaySettings
        End Get
        Set(ByVal value As Integer)
            m_bDisplaySettings = value
        End Set
    End Property

    Public Property DisplaySettingsInheritedFrom() As Long
        Get
            Return m_bDisplaySettingsFrom
        End Get
        Set(ByVal value As Long)
            m_bDisplaySettingsFrom = value
        End Set
    End Property

    Public Property IsDisplaySettingsInherited() As Boolean
        Get
            Return m_bIsDisplaySettingInherited
        End Get
        Set(ByVal value As Boolean)
            m_bIsDisplaySettingInherited = value
        End Set
    End Property

End Class
