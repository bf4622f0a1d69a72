Imports System
Imports System.DateTime
Imports System.Xml.Serialization

Imports Jallavik.Cms.Common.EkEnumeration

''' <summary>
''' Container for a checkout audit trail record
''' </summary>
<Serializable()> _
Public Class ContentHistoryData
    Private m_intId As Int64
    ''' <summary>
    ''' Int32 here, whereas MetaTypeBaseData holds language as Long. Assigning a Long language
    ''' to this property needs a narrowing conversion, which can overflow.
    ''' </summary>
    Private m_intLangId As Int32
    Private m_strTitle As String
    Private m_strComment As String
    Private m_strStatus As String
    ''' <summary>
    ''' DateTime is a structure, so DateInserted is never Nothing; see the constructor for its
    ''' unset value.
    ''' </summary>
    Private m_dtDateInserted As DateTime
    ''' <summary>
    ''' Kept separate from DateInserted. Setting one does not update the other, so both must be
    ''' set to stay consistent.
    ''' </summary>
    Private m_strDisplayDateInserted As String
    Private m_strUserName As String
    ''' <summary>
    ''' Image and ImageThumbnail are independent paths. Neither is derived from the other or
    ''' from UserName.
    ''' </summary>
    Private m_image As String
    Private m_imageThumbnail As String
    ''' <summary>
    ''' DisplayName and UserName are separate fields and may differ, so set both.
    ''' </summary>
    Private m_strDisplayName As String

    ''' <summary>
    ''' Empty constructor
    ''' </summary>
    Public Sub New()
        ' Strings start as "", so they can be read without a Nothing check unless a caller
        ' assigns Nothing.
        m_intId = 0
        m_intLangId = 0
        m_strTitle = ""
        m_strComment = ""
        m_strStatus = ""
        ' Assigning Nothing to a DateTime gives DateTime.MinValue, not null. An unset insert
        ' date therefore reads as MinValue, and checks for an unset date must compare against
        ' that.
        m_dtDateInserted = Nothing
        m_strDisplayDateInserted = ""
        m_strUserName = ""
        m_image = ""
        m_imageThumbnail = ""
        m_strDisplayName = ""

    End Sub

    ''' <summary>
    ''' Gets or sets the users display name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DisplayName() As String
        Get
            Return (m_strDisplayName)
        End Get
        Set(ByVal Value As String)
            m_strDisplayName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the image path
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Image() As String
        Get
            Return (m_image)
        End Get
        Set(ByVal Value As String)
            m_image = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the image thumbnail path
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ImageThumbnail() As String
        Get
            Return (m_imageThumbnail)
        End Get
        Set(ByVal Value As String)
            m_imageThumbnail = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the content ID
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Id() As Int64
        Get
            Return (m_intId)
        End Get
        Set(ByVal Value As Int64)
            m_intId = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the language
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property LanguageId() As Int32
        Get
            Return (m_intLangId)
        End Get
        Set(ByVal Value As Int32)
            m_intLangId = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the title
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
    ''' Gets or sets the comments logged at the checkin
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Comment() As String
        Get
            Return (m_strComment)
        End Get
        Set(ByVal Value As String)
            m_strComment = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the status of the content after the checkin
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Status() As String
        Get
            Return (m_strStatus)
        End Get
        Set(ByVal Value As String)
            m_strStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the date of the checkin
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DateInserted() As DateTime
        Get
            Return (m_dtDateInserted)
        End Get
        Set(ByVal Value As DateTime)
            m_dtDateInserted = Value
        End Set
    End Property

    ''' <summary>
    ''' Displayable date of checkin
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DisplayDateInserted() As String
        Get
            Return (m_strDisplayDateInserted)
        End Get
        Set(ByVal Value As String)
            m_strDisplayDateInserted = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the user who made the checkin
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property UserName() As String
        Get
            Return (m_strUserName)
        End Get
        Set(ByVal Value As String)
            m_strUserName = Value
        End Set
    End Property

End Class
