Imports System

''' <summary>
''' Contains properites for comment data
''' </summary>
<Serializable()>
Public Class CommentData
    ''' <summary>
    ''' CommentKeyId and CommentId are separate values. Neither is derived from the other, so
    ''' each must be set on its own.
    ''' </summary>
    Private m_intKeyId As Int64
    Private m_intCommentId As Int64
    ''' <summary>
    ''' RefId is 0 until set, and nothing here checks that it points at an existing item.
    ''' </summary>
    Private m_intRefId As Int64
    ''' <summary>
    ''' Language starts at 0, not the 1033 that CollectionRequest uses, so an unset comment
    ''' language reads as 0.
    ''' </summary>
    Private m_refLanguage As Integer
    Private m_strText As String
    Private m_intUserId As Int64
    Private m_strFirstName As String
    Private m_strLastName As String
    ''' <summary>
    ''' Dates are held as String, not DateTime. Nothing here parses or formats them, so their
    ''' format is whatever the setter was given, and comparing them as strings may not order
    ''' them by time.
    ''' </summary>
    Private m_DateModified As String
    Private m_DateCreated As String
    '
    ' Constructor
    '
    Public Sub New()
        ' Strings start as Nothing here, unlike most data classes in this namespace, which use
        ' "". Text, names and dates therefore need a Nothing check before any string member is
        ' called on them.
        m_intKeyId = 0
        m_intCommentId = 0
        m_intRefId = 0
        m_refLanguage = 0
        m_strText = Nothing
        ' UserId is 0 until set. FirstName and LastName are stored independently of it.
        m_intUserId = 0
        m_strFirstName = Nothing
        m_strLastName = Nothing
        m_DateModified = Nothing
        m_DateCreated = Nothing
    End Sub

    ''' <summary>
    ''' Gets or sets the Comment Key Id.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommentKeyId() As Int64
        Get
            Return (m_intKeyId)
        End Get
        Set(ByVal Value As Int64)
            m_intKeyId = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Comment Id.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommentId() As Int64
        Get
            Return (m_intCommentId)
        End Get
        Set(ByVal Value As Int64)
            m_intCommentId = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RefId.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RefId() As Int64
        Get
            Return (m_intRefId)
        End Get
        Set(ByVal Value As Int64)
            m_intRefId = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the language.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Language() As Integer
        Get
            Return (m_refLanguage)
        End Get
        Set(ByVal Value As Integer)
            m_refLanguage = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Comment Text.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CommentText() As String
        Get
            Return (m_strText)
        End Get
        Set(ByVal Value As String)
            m_strText = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the User Id.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserId() As Int64
        Get
            Return (m_intUserId)
        End Get
        Set(ByVal Value As Int64)
            m_intUserId = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the user first name.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FirstName() As String
        Get
            Return (m_strFirstName)
        End Get
        Set(ByVal Value As String)
            m_strFirstName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the user last name.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LastName() As String
        Get
            Return (m_strLastName)
        End Get
        Set(ByVal Value As String)
            m_strLastName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the comment date of modification
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DateModified() As String
        Get
            Return (m_DateModified)
        End Get
        Set(ByVal Value As String)
            m_DateModified = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the comment date of creation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DateCreated() As String
        Get
            Return (m_DateCreated)
        End Get
        Set(ByVal Value As String)
            m_DateCreated = Value
        End Set
    End Property
End Class
