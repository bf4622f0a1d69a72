''' <summary>
''' Summary description for SearchCacheData.
''' </summary>
<Serializable()> _
Public Class SearchCacheData
    Private m_ID As String = ""
    Private m_Rank As Integer = 0
    ''' <summary>
    ''' Size starts at -1 rather than 0, so a caller can tell a size that was never set from a real
    ''' size of zero.
    ''' </summary>
    Private m_Size As Long = -1

    Public Sub New()
    End Sub

    Public Property ID() As String
        Get
            Return m_ID
        End Get
        Set(ByVal value As String)
            m_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Rank defaults to 0 and accepts any Integer. Nothing here orders or compares records by it.
    ''' </summary>
    Public Property Rank() As Integer
        Get
            Return m_Rank
        End Get
        Set(ByVal value As Integer)
            m_Rank = value
        End Set
    End Property

    Public Property Size() As Long
        Get
            Return m_Size
        End Get
        Set(ByVal value As Long)
            m_Size = value
        End Set
    End Property

End Class
