Imports System

Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Common


''' <summary>
''' Contains properties required for content Meta type data.
''' </summary>
<Serializable()> _
Public Class MetaTypeBaseData

    ''' <summary>
    ''' Fields are Protected so derived types can set them directly. This field has no
    ''' initializer, so Id is 0 until set.
    ''' </summary>
    Protected m_intTypeId As Int64
    ''' <summary>
    ''' Gets or sets the metadata id
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Id() As Int64
        Get
            Return (m_intTypeId)
        End Get
        Set(ByVal Value As Int64)
            m_intTypeId = Value
        End Set
    End Property
    ''' <summary>
    ''' This field has no property in this class, so only derived types can read or set it.
    ''' </summary>
    Protected m_strText As String = ""
    Protected m_strTypeName As String = ""
    ''' <summary>
    ''' Gets or sets the metadata name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TypeName() As String
        Get
            Return m_strTypeName
        End Get
        Set(ByVal value As String)
            m_strTypeName = value
        End Set
    End Property

    Protected m_strTitle As String = ""
    ''' <summary>
    ''' Gets or sets the metadata title
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Title() As String
        Get
            Return (m_strTitle)
        End Get
        Set(ByVal Value As String)
            m_strTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' DefaultText, TagType and the other strings in this class start as "" rather than
    ''' Nothing.
    ''' </summary>
    Protected m_strDefault As String = ""
    ''' <summary>
    ''' Gets or sets the metadata default value
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DefaultText() As String
        Get
            Return m_strDefault
        End Get
        Set(ByVal value As String)
            m_strDefault = value
        End Set
    End Property

    ''' <summary>
    ''' Every Boolean flag in this class starts False, so only flags that are explicitly turned
    ''' on take effect.
    ''' </summary>
    Protected m_bRequired As Boolean = False
    ''' <summary>
    ''' Gets or sets the metadata is compulsory field or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Required() As Boolean
        Get
            Return m_bRequired
        End Get
        Set(ByVal value As Boolean)

            m_bRequired = value
        End Set
    End Property

    Protected m_strTagType As String = ""
    ''' <summary>
    ''' Gets or sets the metadata tag type
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TagType() As String
        Get
            Return m_strTagType
        End Get
        Set(ByVal value As String)

            m_strTagType = value
        End Set
    End Property


    Protected m_bEditable As Boolean = False
    ''' <summary>
    ''' Gets or sets the metadata is editable or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Editable() As Boolean
        Get
            Return m_bEditable
        End Get
        Set(ByVal value As Boolean)

            m_bEditable = value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to a semicolon, while IntegratedFolderData separates its lists with commas. The
    ''' setter accepts any string, including "" or several characters.
    ''' </summary>
    Protected m_strSeparator As String = ";"
    ''' <summary>
    ''' Gets or sets the metadata separator if we have
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Separator() As String
        Get
            Return m_strSeparator
        End Get
        Set(ByVal value As String)

            m_strSeparator = value
        End Set
    End Property
    ''' <summary>
    ''' CaseSensitive and RemoveDuplicate are only stored here; no comparison or de-duplication
    ''' happens in this class.
    ''' </summary>
    Protected m_bCaseSensitive As Boolean = False
    ''' <summary>
    ''' Gets or sets the metadata is case sensitive or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CaseSensitive() As Boolean
        Get
            Return m_bCaseSensitive
        End Get
        Set(ByVal value As Boolean)

            m_bCaseSensitive = value
        End Set
    End Property

    Protected m_bRemoveDuplicate As Boolean = False
    ''' <summary>
    ''' Gets or sets the metadata to remove duplicate or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RemoveDuplicate() As Boolean
        Get
            Return m_bRemoveDuplicate
        End Get
        Set(ByVal value As Boolean)

            m_bRemoveDuplicate = value
        End Set
    End Property

    Protected m_bAllowSearch As Boolean = False
    ''' <summary>
    ''' Gets or sets metadata avail for search or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SearchAllowed() As Boolean
        Get
            Return m_bAllowSearch
        End Get
        Set(ByVal value As Boolean)
            m_bAllowSearch = value
        End Set
    End Property
    Protected m_bMetaDisplay As Boolean = False
    ''' <summary>
    ''' Gets or sets the whether metadat has to be display or not
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property MetaDisplay() As Boolean
        Get
            Return m_bMetaDisplay
        End Get
        Set(ByVal value As Boolean)
            m_bMetaDisplay = value
        End Set
    End Property
    ''' <summary>
    ''' SelectableText is independent of IsSelectableOnly; setting one does not change the
    ''' other.
    ''' </summary>
    Protected m_strSelectableText As String = ""
    ''' <summary>
    ''' Long here, whereas ContentHistoryData holds language as Int32. Copying a value from here
    ''' to there needs a narrowing conversion, which overflows above Int32.MaxValue.
    ''' </summary>
    Protected m_intLanguage As Long = 0
    ''' <summary>
    ''' Gets or sets the metadata language
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Language() As Long
        Get
            Return m_intLanguage
        End Get
        Set(ByVal value As Long)
            m_intLanguage = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the metadata default select value
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SelectableText() As String
        Get
            Return m_strSelectableText
        End Get
        Set(ByVal value As String)
            m_strSelectableText = value
        End Set
    End Property
    Protected m_bSelectableOnly As Boolean = False
    ''' <summary>
    ''' Gets or sets does this metadata value entries tie to a specific metadata name when used with a taxonomy feature?
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IsSelectableOnly() As Boolean
        Get
            Return m_bSelectableOnly
        End Get
        Set(ByVal value As Boolean)
            m_bSelectableOnly = value
        End Set
    End Property

    Protected m_bAllowMulti As Boolean = False
    ''' <summary>
    ''' Gets or sets the item type will allow multiple items to be selected
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AllowMulti() As Boolean
        Get
            Return (m_bAllowMulti)
        End Get
        Set(ByVal Value As Boolean)
            m_bAllowMulti = Value
        End Set
    End Property
    Protected m_bMetaDisplayEE As Boolean = False
    ''' <summary>
    ''' Gets or sets the metadata display in Edit in Place control
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property MetaDisplayEE() As Boolean
        Get
            Return m_bMetaDisplayEE
        End Get
        Set(ByVal value As Boolean)
            m_bMetaDisplayEE = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Normal. The field is Protected and Type has no setter, so only this class and
    ''' derived types can change it.
    ''' </summary>
    Protected m_intMetaType As EkEnumeration.MetaDataType = MetaDataType.Normal
    ''' <summary>
    ''' Gets or sets metdata cms type
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As Integer
        Get
            Return m_intMetaType
        End Get
    End Property
End Class
