''' <summary>
''' Stores four strings that describe a domain: a full name, a short name, a path and a NETBIOS
''' name.
''' </summary>
<Serializable()> _
Public Class DomainData
    ''' <summary>
    ''' All four start as empty strings. The properties store whatever is assigned, including
    ''' Nothing, without trimming or checking it, and nothing here derives ShortName or NETBIOSName
    ''' from Name.
    ''' </summary>
    Private m_strShortName As String = ""
    Private m_strName As String = ""
    Private m_strPath As String = ""
    Private m_strNetbiosName As String = ""

    Public Sub New()
    End Sub

    Public Property Name() As String
        Get
            Return m_strName
        End Get
        Set(ByVal Value As String)
            m_strName = Value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            Return m_strShortName
        End Get
        Set(ByVal Value As String)
            m_strShortName = Value
        End Set
    End Property


    Public Property Path() As String
        Get
            Return m_strPath
        End Get
        Set(ByVal Value As String)
            m_strPath = Value
        End Set
    End Property

    Public Property NETBIOSName() As String
        Get
            Return m_strNetbiosName
        End Get
        Set(ByVal Value As String)
            m_strNetbiosName = Value
        End Set
    End Property

End Class
