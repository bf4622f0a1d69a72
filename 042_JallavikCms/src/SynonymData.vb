''' <summary>
''' Describes one synonym set: its id and name, the term it belongs to by id and by name, a keywords
''' string, a language id and a modification time. The fields have no initializers, so strings start
''' as Nothing, Guids as Guid.Empty, LanguageID as 0 and DateModified as DateTime.MinValue.
''' </summary>
<Serializable()> _
Public Class SynonymData
    Private m_ID As Guid
    Private m_Name As String
    Private m_TermName As String
    ''' <summary>
    ''' TermID and TermName are stored separately, and nothing keeps them pointing at the same term.
    ''' </summary>
    Private m_TermID As Guid
    ''' <summary>
    ''' TermsKeywords is a single string, and any splitting into separate keywords happens outside
    ''' this class.
    ''' </summary>
    Private m_TermsKeywords As String
    Private m_DateModified As DateTime
    Private m_LanguageID As Int32

    Public Property ID() As Guid
        Get
            Return m_ID
        End Get
        Set(ByVal value As Guid)
            m_ID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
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

    Public Property TermID() As Guid
        Get
            Return m_TermID
        End Get
        Set(ByVal value As Guid)
            m_TermID = value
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

    Public Property TermsKeywords() As String
        Get
            Return m_TermsKeywords
        End Get
        Set(ByVal value As String)
            m_TermsKeywords = value
        End Set
    End Property

    Public Property LanguageID() As Int32
        Get
            Return m_LanguageID
        End Get
        Set(ByVal value As Int32)
            m_LanguageID = value
        End Set
    End Property
End Class
