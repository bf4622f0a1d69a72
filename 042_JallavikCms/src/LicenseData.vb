''' <summary>
''' Summary description for LicenseData.
''' </summary>
<Serializable()> _
Public Class LicenseData
    ''' <summary>
    ''' Id is a Long here.
    ''' </summary>
    Private m_intId As Long = 0
    ''' <summary>
    ''' Type and License start as Nothing, not as an empty string, so a new instance returns Nothing
    ''' from both until they are set. Callers should test for Nothing before calling string methods
    ''' on them.
    ''' </summary>
    Private m_strType As String = Nothing
    Private m_strLicense As String = Nothing

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The setter stores any Long, including zero or a negative number.
    ''' </summary>
    Public Property Id() As Long
        Get
            Return m_intId
        End Get
        Set(ByVal value As Long)
            m_intId = value
        End Set
    End Property 'Id

    Public Property Type() As String
        Get
            Return m_strType
        End Get
        Set(ByVal value As String)
            m_strType = value
        End Set
    End Property 'Type

    Public Property License() As String
        Get
            Return m_strLicense
        End Get
        Set(ByVal value As String)
            m_strLicense = value
        End Set
    End Property 'License


End Class
