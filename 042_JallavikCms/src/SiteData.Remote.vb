''' <summary>
''' Adds a remote address, starting as an empty string, to the inherited site paths. SyncSitesData
''' uses this type for the remote side.
''' </summary>
<Serializable()> _
Public Class Remote_SiteData
    Inherits SiteData
    Private m_RemoteAddress As String = String.Empty

    Public Property RemoteAddress() As String
        Get
            Return m_RemoteAddress
        End Get
        Set(ByVal value As String)
            m_RemoteAddress = value
        End Set
    End Property
End Class
