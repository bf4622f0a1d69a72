''' <summary>
''' Describes an attached file: its reply id, name, path, size, MIME type and an existence flag. ID
''' is read-only and is set only through SetID.
''' </summary>
<Serializable()> _
Public Class FileAttachment

    Private m_iID As Long = 0

    Public ReadOnly Property ID() As Long
        Get
            Return m_iID
        End Get
    End Property

    Public Sub SetID(ByVal id As Long)
        m_iID = id
    End Sub

    Public ReplyID As Long = -1
    Public Filename As String = ""
    Public Filepath As String = ""
    Public FileSize As Integer = -1
    Public MimeType As String = ""
    Public DoesExist As Boolean = False
End Class
