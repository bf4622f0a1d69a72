''' <summary>
''' Stores an email address together with a numeric id.
''' </summary>
<Serializable()> _
Public Class EmailFromData
    'Constructors
    Public Sub New()
    End Sub

    'Properties
    Private m_intId As Long = 0
    Public Property Id() As Long
        Get
            Return m_intId
        End Get
        Set(ByVal value As Long)
            m_intId = value
        End Set
    End Property

    ''' <summary>
    ''' Email starts as Nothing rather than an empty string, so check it before calling string
    ''' members on it.
    ''' </summary>
    Private m_strEmail As String = Nothing
    Public Property Email() As String
        Get
            Return m_strEmail
        End Get
        Set(ByVal value As String)
            m_strEmail = value
        End Set
    End Property

End Class
