' Two serializable records. SiteAliasData ties a site id and site name to an alias name.
' UrlAliasInfo carries an alias id with previous and current alias names and extensions, so one
' object can describe an alias before and after a change. Every string starts as String.Empty and
' every id at 0, so unset fields read as empty rather than Nothing unless a caller assigns
' Nothing.
Namespace Common
    <Serializable()> _
    Public Class SiteAliasData
        ''' <summary>
        ''' SiteId starts at 0.
        ''' </summary>
        Private _SiteId As Long
        Private _SiteName As String = String.Empty
        Private _SiteAliasName As String = String.Empty

        Public Property SiteId() As Long
            Get
                Return _SiteId
            End Get
            Set(ByVal Value As Long)
                _SiteId = Value
            End Set
        End Property

        Public Property SiteAliasName() As String
            Get
                Return _SiteAliasName
            End Get
            Set(ByVal Value As String)
                _SiteAliasName = Value
            End Set
        End Property

        Public Property SiteName() As String
            Get
                Return _SiteName
            End Get
            Set(ByVal Value As String)
                _SiteName = Value
            End Set
        End Property
    End Class

    <Serializable()> _
    Public Class UrlAliasInfo
        'These members are used for url alias renaming
        Private m_AliasID As Long = 0
        ''' <summary>
        ''' The previous and current name and extension are four independent fields. Nothing here
        ''' checks that they differ or that a name and its extension change together.
        ''' </summary>
        Private m_PrevAliasName As String = String.Empty
        Private m_CurrAliasName As String = String.Empty
        Private m_PrevAliasExt As String = String.Empty
        Private m_CurrAliasExt As String = String.Empty

        Public Property PreviousAliasName() As String
            Get
                Return m_PrevAliasName
            End Get
            Set(ByVal Value As String)
                m_PrevAliasName = Value
            End Set
        End Property

        Public Property CurrentAliasName() As String
            Get
                Return m_CurrAliasName
            End Get
            Set(ByVal Value As String)
                m_CurrAliasName = Value
            End Set
        End Property

        Public Property PreviousAliasExtension() As String
            Get
                Return m_PrevAliasExt
            End Get
            Set(ByVal Value As String)
                m_PrevAliasExt = Value
            End Set
        End Property

        Public Property CurrentAliasExtension() As String
            Get
                Return m_CurrAliasExt
            End Get
            Set(ByVal Value As String)
                m_CurrAliasExt = Value
            End Set
        End Property

        Public Property AliasId() As Long
            Get
                Return m_AliasID
            End Get
            Set(ByVal Value As Long)
                m_AliasID = Value
            End Set
        End Property
    End Class
End Namespace
