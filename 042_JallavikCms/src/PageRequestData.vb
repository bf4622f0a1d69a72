''' <summary>
''' utilized in (non-Fabric) framework APIs that support Paging.
''' </summary>    
<Serializable()> _
Public Class PageRequestData
    ''' <summary>
    ''' Zero by default, which makes TotalPages skip its calculation and return its stored page
    ''' count.
    ''' </summary>
    Private m_intPageSize As Integer = 0
    Private m_intCurrentPage As Integer = 1
    ''' <summary>
    ''' Starts at -1, so TotalPages keeps its starting value of 1 until a positive count and page
    ''' size are both set.
    ''' </summary>
    Private m_intRecordsAffected As Integer = -1
    Private m_intTotalPages As Integer = 1
    Private m_DMSLastPageIndex As Integer = 0
    Private m_arySearchResults() As SearchCacheData = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property PageSize() As Integer
        Get
            Return m_intPageSize
        End Get
        Set(ByVal value As Integer)
            m_intPageSize = value
        End Set
    End Property

    Public Property DMSLastPageIndex() As Integer
        Get
            Return m_DMSLastPageIndex
        End Get
        Set(ByVal value As Integer)
            m_DMSLastPageIndex = value
        End Set
    End Property

    Public Property CurrentPage() As Integer
        Get
            Return m_intCurrentPage
        End Get
        Set(ByVal value As Integer)
            m_intCurrentPage = value
        End Set
    End Property

    Public Property RecordsAffected() As Integer
        Get
            Return m_intRecordsAffected
        End Get
        Set(ByVal value As Integer)
            m_intRecordsAffected = value
        End Set
    End Property

    Public ReadOnly Property TotalPages() As Integer
        Get
            ' Rounds up: 45 records at 20 a page gives Floor 2, and since 2*20 is not 45 the
            ' result is 3; 40 records gives exactly 2. When either value is zero or less, the
            ' getter returns whatever the last calculation stored, initially 1.
            If Me.RecordsAffected > 0 AndAlso Me.PageSize > 0 Then
                m_intTotalPages = CInt(System.Math.Floor(Me.RecordsAffected / Me.PageSize))
                If Me.RecordsAffected <> m_intTotalPages * Me.PageSize Then
                    m_intTotalPages += 1
                End If
            End If
            Return m_intTotalPages
        End Get
    End Property 'TotalPages

    Public Property SearchResults() As SearchCacheData()
        Get
            Return m_arySearchResults
        End Get
        Set(ByVal value As SearchCacheData())
            m_arySearchResults = value
        End Set
    End Property
End Class
