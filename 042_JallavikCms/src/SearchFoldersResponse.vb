''' <summary>
''' Declares serializable data holders for asset type information and folder domains, each a set of
''' fields exposed through plain properties. AssetInfoData inherits the common name, connection
''' info, plugin type and id of AssetSuperTypeData, and adds an array of AssetTypeData plus a
''' capabilities string. The asset string fields start as Nothing, while Capabilities and the
''' FolderDomainData strings start as empty strings, so readers must handle both. FolderDomainData
''' stands apart from the asset classes.
''' </summary>
<Serializable()> _
Public Class AssetInfoData
    Inherits AssetSuperTypeData

#Region " Members "

    ''' <summary>
    ''' Starts as Nothing rather than an empty array, so code that loops over AssetTypeData must
    ''' check for Nothing first.
    ''' </summary>
    Private m_objAssetTypeData As AssetTypeData() = Nothing
    Private m_strCapabilities As String = ""

#End Region

#Region " Properties "

    ''' <summary>
    ''' The getter hands back the stored array itself, so assigning an element through it changes
    ''' this object.
    ''' </summary>
    Public Property AssetTypeData() As AssetTypeData()
        Get
            Return m_objAssetTypeData
        End Get
        Set(ByVal value As AssetTypeData())
            m_objAssetTypeData = value
        End Set
    End Property

    Public Property Capabilities() As String
        Get
            Return m_strCapabilities
        End Get
        Set(ByVal value As String)
            m_strCapabilities = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Describes one asset type. Its SuperTypeId is a plain integer, not a reference to an
''' AssetSuperTypeData object.
''' </summary>
<Serializable()> _
Public Class AssetTypeData

#Region " Members "

    Private m_intTypeId As Integer = 0
    Private m_intSuperTypeId As Integer = 0
    ''' <summary>
    ''' These strings default to Nothing, so a new instance returns Nothing for its names, MIME
    ''' type, extension and image URL.
    ''' </summary>
    Private m_strCommonName As String = Nothing
    Private m_strMimeType As String = Nothing
    Private m_strFileExtension As String = Nothing
    Private m_strImageUrl As String = Nothing

#End Region

#Region " Properties "

    Public Property TypeId() As Integer
        Get
            Return m_intTypeId
        End Get
        Set(ByVal value As Integer)
            m_intTypeId = value
        End Set
    End Property

    Public Property SuperTypeId() As Integer
        Get
            Return m_intSuperTypeId
        End Get
        Set(ByVal value As Integer)
            m_intSuperTypeId = value
        End Set
    End Property

    Public Property CommonName() As String
        Get
            Return m_strCommonName
        End Get
        Set(ByVal value As String)
            m_strCommonName = value
        End Set
    End Property

    Public Property MimeType() As String
        Get
            Return m_strMimeType
        End Get
        Set(ByVal value As String)
            m_strMimeType = value
        End Set
    End Property

    Public Property FileExtension() As String
        Get
            Return m_strFileExtension
        End Get
        Set(ByVal value As String)
            m_strFileExtension = value
        End Set
    End Property


    Public Property ImageUrl() As String
        Get
            Return m_strImageUrl
        End Get
        Set(ByVal value As String)
            m_strImageUrl = value
        End Set
    End Property

#End Region

End Class

<Serializable()> _
Public Class AssetSuperTypeData

#Region " Members "

    Private m_strCommonName As String = Nothing
    Private m_strConnectionInfo As String = Nothing
    Private m_intId As Integer = 0
    Private m_strPluginType As String = Nothing

#End Region

#Region " Properties "

    Public Property CommonName() As String
        Get
            Return m_strCommonName
        End Get
        Set(ByVal value As String)
            m_strCommonName = value
        End Set
    End Property

    Public Property ConnectionInfo() As String
        Get
            Return m_strConnectionInfo
        End Get
        Set(ByVal value As String)
            m_strConnectionInfo = value
        End Set
    End Property

    Public Property PluginType() As String
        Get
            Return m_strPluginType
        End Get
        Set(ByVal value As String)
            m_strPluginType = value
        End Set
    End Property

    ''' <summary>
    ''' TypeId is backed by m_intId, and AssetInfoData inherits it under the same name.
    ''' </summary>
    Public Property TypeId() As Integer
        Get
            Return m_intId
        End Get
        Set(ByVal value As Integer)
            m_intId = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Unlike the asset classes, its strings start as empty strings, so a new instance returns ""
''' rather than Nothing until they are set.
''' </summary>
<Serializable()> _
Public Class FolderDomainData

#Region " Members "

    Private m_strName As String = ""
    Private m_strDomainProduction As String = ""
    Private m_strDomainStaging As String = ""

#End Region

#Region " Properties "

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal value As String)
            m_strName = value
        End Set
    End Property

    Public Property DomainProduction() As String
        Get
            Return m_strDomainProduction
        End Get
        Set(ByVal value As String)
            m_strDomainProduction = value
        End Set
    End Property

    Public Property DomainStaging() As String
        Get
            Return m_strDomainStaging
        End Get
        Set(ByVal value As String)
            m_strDomainStaging = value
        End Set
    End Property

#End Region
End Class
