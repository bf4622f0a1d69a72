''' <summary>
''' Stores a font's numeric id and its face name.
''' </summary>
<Serializable()> _
Public Class FontData
    'Constructors
    Public Sub New()
    End Sub

    'Properties
    Private m_intFontId As Long = 0
    Public Property Id() As Long
        Get
            Return m_intFontId
        End Get
        Set(ByVal value As Long)
            m_intFontId = value
        End Set
    End Property

    ''' <summary>
    ''' Face starts as Nothing rather than an empty string, while Id starts at 0.
    ''' </summary>
    Private m_strFontFace As String = Nothing
    Public Property Face() As String
        Get
            Return m_strFontFace
        End Get
        Set(ByVal value As String)
            m_strFontFace = value
        End Set
    End Property

End Class
