' Holds one node of a search condition tree: a comparison type that starts as Equals, a variable
' and a value, plus child conditions that callers append one at a time and read back as an array.
Imports Jallavik.Cms.Common.EkEnumeration

Public MustInherit Class SearchCondition
    Protected m_strType As SearchType = SearchType.Equals
    Protected m_strVariable As Object = Nothing
    Protected m_strSetValue As Object = Nothing
    Protected m_arrCondition As SearchCondition() = Nothing
    Protected m_intCount As Integer = 0

    Public Property setType() As SearchType
        Get
            Return m_strType
        End Get
        Set(ByVal Value As SearchType)
            m_strType = Value
        End Set
    End Property

    Public Overridable Property setVariable() As Object
        Get
            Return m_strVariable
        End Get
        Set(ByVal value As Object)
            m_strVariable = value
        End Set
    End Property

    Public Property setValue() As Object
        Get
            Return m_strSetValue
        End Get
        Set(ByVal value As Object)
            m_strSetValue = value
        End Set
    End Property

    Public Sub AddCondition(ByVal condition As SearchCondition)
        ' Each call grows the array by exactly one slot, so m_intCount always equals the array
        ' length. For example, the first call does ReDim (0), which gives one slot, and the count
        ' becomes 1. GetCondition returns Nothing until the first call.
        ReDim Preserve m_arrCondition(m_intCount)
        m_arrCondition(m_intCount) = condition
        m_intCount += 1
    End Sub

    Public ReadOnly Property GetCondition() As SearchCondition()
        Get
            Return m_arrCondition
        End Get
    End Property
End Class
