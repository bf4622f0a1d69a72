''' <summary>
''' Holds a discussion category's id, the id of its board, its name and a sort position. The sort
''' position can be changed only through SetSortOrder.
''' </summary>
<Serializable()> _
Public Class DiscussionCategory

    Public Sub New()

    End Sub

    Private m_iCategoryID As Long = 0
    Private m_iBoardID As Long = 0
    Private m_sName As String = ""
    Private m_iSortOrder As Int32 = 0

    Public Property CategoryID() As Long
        Get
            Return m_iCategoryID
        End Get
        Set(ByVal Value As Long)
            m_iCategoryID = Value
        End Set
    End Property

    Public Property BoardID() As Long
        Get
            Return m_iBoardID
        End Get
        Set(ByVal Value As Long)
            m_iBoardID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    Public ReadOnly Property SortOrder() As Int32
        Get
            Return m_iSortOrder
        End Get
    End Property

    ''' <summary>
    ''' Ignores zero and negative values and keeps the previous one. For example, SetSortOrder(3)
    ''' followed by SetSortOrder(-1) leaves SortOrder at 3, and a new category stays at 0 until it
    ''' is given a positive value.
    ''' </summary>
    Public Sub SetSortOrder(ByVal sortorder As Int32)
        If sortorder > 0 Then
            m_iSortOrder = sortorder
        End If
    End Sub

End Class
