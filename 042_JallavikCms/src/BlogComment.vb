''' <summary>
''' Holds one blog comment as a serializable record: author display name, email and URI, a title and
''' message, the comment's own ID, the PostID and UserID it refers to, its creation time and a
''' pending flag. Each is exposed by a property that reads or writes a single private field.
''' </summary>
<Serializable()> _
Public Class BlogComment
    Private m_sDisplayName As String = ""
    Private m_sEmail As String = ""
    Private m_sURI As String = ""
    Private m_sMessage As String = ""
    ''' <summary>
    ''' This field is exposed as the ID property and starts at 0.
    ''' </summary>
    Private m_iCommentID As Long = 0
    ''' <summary>
    ''' There is no initializer, so DateCreated returns DateTime.MinValue until set. The property's
    ''' Date type is the same type as DateTime, so no conversion occurs.
    ''' </summary>
    Private m_dtDateCreated As DateTime
    Private m_sTitle As String = ""
    Private m_iPostID As Long = 0
    Private m_iUserID As Long = 0
    ''' <summary>
    ''' This starts False, so a new comment reads as not pending unless a caller sets it.
    ''' </summary>
    Private m_isPending As Boolean = False


    Public Property Title() As String
        Get
            Return m_sTitle
        End Get
        Set(ByVal value As String)
            m_sTitle = value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return m_sDisplayName
        End Get
        Set(ByVal value As String)
            m_sDisplayName = value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return m_sEmail
        End Get
        Set(ByVal value As String)
            m_sEmail = value
        End Set
    End Property

    Public Property URI() As String
        Get
            Return m_sURI
        End Get
        Set(ByVal value As String)
            m_sURI = value
        End Set
    End Property

    Public Property Message() As String
        Get
            Return m_sMessage
        End Get
        Set(ByVal value As String)
            m_sMessage = value
        End Set
    End Property

    Public Property ID() As Long
        Get
            Return m_iCommentID
        End Get
        Set(ByVal value As Long)
            m_iCommentID = value
        End Set
    End Property

    Public Property DateCreated() As Date
        Get
            Return m_dtDateCreated
        End Get
        Set(ByVal value As Date)
            m_dtDateCreated = value
        End Set
    End Property

    Public Property PostID() As Long
        Get
            Return m_iPostID
        End Get
        Set(ByVal value As Long)
            m_iPostID = value
        End Set
    End Property

    Public Property UserID() As Long
        Get
            Return m_iUserID
        End Get
        Set(ByVal value As Long)
            m_iUserID = value
        End Set
    End Property

    Public Property IsPending() As Boolean
        Get
            Return m_isPending
        End Get
        Set(ByVal value As Boolean)
            m_isPending = value
        End Set
    End Property
End Class
