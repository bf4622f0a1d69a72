''' <summary>
''' Pairs a Guid id with a name. SynonymsNotUsedComparer orders lists of these by Name. The fields
''' start as Guid.Empty and Nothing.
''' </summary>
<Serializable()> _
Public Class SynonymsNotUsed
    Private m_ID As Guid
    Private m_Name As String

    Public Property ID() As Guid
        Get
            Return m_ID
        End Get
        Set(ByVal value As Guid)
            m_ID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class
