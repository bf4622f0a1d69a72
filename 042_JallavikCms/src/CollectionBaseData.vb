' Serializable base record with the id, title and description shared by collection types.
' CollectionListData inherits it and adds folder, template, status and approval fields.
Imports System.Web

''' <summary>
''' Contains properties inherited to CollectionListData and Page request.
''' </summary>
<Serializable()>
Public Class CollectionBaseData

    Private m_intId As Int64
    Private m_strTitle As String
    Private m_strDescription As String

    ''' <summary>
    ''' Title and description start as empty strings rather than Nothing, so string operations on a
    ''' new instance work before any values are loaded; a setter can still put Nothing back.
    ''' </summary>
    Public Sub New()
        m_intId = 0
        m_strTitle = ""
        m_strDescription = ""
    End Sub

    Public Property Id() As Int64
        Get
            Return (m_intId)
        End Get
        Set(ByVal value As Int64)
            m_intId = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return (m_strTitle)
        End Get
        Set(ByVal Value As String)
            m_strTitle = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return (m_strDescription)
        End Get
        Set(ByVal Value As String)
            m_strDescription = Value
        End Set
    End Property

End Class
