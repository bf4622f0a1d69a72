''' <summary>
''' Describes one suggested search result. It holds the content it points to (id, folder, language,
''' title, summary, quick link, go-live and end dates) and the term that produced it (keyword id,
''' term name and type, search order). It also holds a row identity and a modification time. All
''' members are plain properties over private fields with no initializers, so each starts at its
''' type's default until assigned.
''' </summary>
<Serializable()> _
Public Class SuggestedResultData
    Private m_ContentID As Long
    Private m_ContentLanguage As Int32
    ''' <summary>
    ''' Title, QuickLink, Summary and TermName start as Nothing rather than empty, so string
    ''' operations on them need a Nothing check.
    ''' </summary>
    Private m_Title As String
    Private m_QuickLink As String
    Private m_Summary As String
    ''' <summary>
    ''' GoLiveDate, EndDate and DateModified start at DateTime.MinValue, and nothing here checks
    ''' that EndDate falls after GoLiveDate.
    ''' </summary>
    Private m_GoLiveDate As DateTime
    Private m_EndDate As DateTime
    Private m_FolderID As Long
    ''' <summary>
    ''' ID and KeywordID start as Guid.Empty, so two unassigned results compare equal on both.
    ''' </summary>
    Private m_ID As Guid
    Private m_KeywordID As Guid
    ''' <summary>
    ''' SearchOrder is only stored here, and ordering a set of results by it is left to the caller.
    ''' </summary>
    Private m_SearchOrder As Int32
    Private m_TermName As String
    ''' <summary>
    ''' This starts at the enum value whose underlying number is 0 until it is set.
    ''' </summary>
    Private m_TermType As Common.TermType
    Private m_DateModified As DateTime

    Public Property ContentID() As Long
        Get
            Return m_ContentID
        End Get
        Set(ByVal value As Long)
            m_ContentID = value
        End Set
    End Property

    Public Property FolderID() As Long
        Get
            Return m_FolderID
        End Get
        Set(ByVal value As Long)
            m_FolderID = value
        End Set
    End Property

    Public Property ID() As Guid
        Get
            Return m_ID
        End Get
        Set(ByVal value As Guid)
            m_ID = value
        End Set
    End Property

    Public Property ContentLanguage() As Int32
        Get
            Return m_ContentLanguage
        End Get
        Set(ByVal value As Int32)
            m_ContentLanguage = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal value As String)
            m_Title = value
        End Set
    End Property

    Public Property Summary() As String
        Get
            Return m_Summary
        End Get
        Set(ByVal value As String)
            m_Summary = value
        End Set
    End Property

    Public Property QuickLink() As String
        Get
            Return m_QuickLink
        End Get
        Set(ByVal value As String)
            m_QuickLink = value
        End Set
    End Property

    Public Property GoLiveDate() As DateTime
        Get
            Return m_GoLiveDate
        End Get
        Set(ByVal value As DateTime)
            m_GoLiveDate = value
        End Set
    End Property

    Public Property EndDate() As DateTime
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As DateTime)
            m_EndDate = value
        End Set
    End Property

    Public Property KeywordID() As Guid
        Get
            Return m_KeywordID
        End Get
        Set(ByVal value As Guid)
            m_KeywordID = value
        End Set
    End Property

    Public Property SearchOrder() As Int32
        Get
            Return m_SearchOrder
        End Get
        Set(ByVal value As Int32)
            m_SearchOrder = value
        End Set
    End Property

    Public Property TermName() As String
        Get
            Return m_TermName
        End Get
        Set(ByVal value As String)
            m_TermName = value
        End Set
    End Property

    ''' <summary>
    ''' Type is a reserved word in Visual Basic, so the brackets let it name a property. Callers
    ''' still write result.Type.
    ''' </summary>
    Public Property [Type]() As Common.TermType
        Get
            Return m_TermType
        End Get
        Set(ByVal value As Common.TermType)
            m_TermType = value
        End Set
    End Property

    Public Property DateModified() As DateTime
        Get
            Return m_DateModified
        End Get
        Set(ByVal value As DateTime)
            m_DateModified = value
        End Set
    End Property

End Class
