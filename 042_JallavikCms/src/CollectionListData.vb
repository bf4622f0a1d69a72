Imports System.Web

''' <summary>
''' Contains properties that define collection meta data
''' </summary>
<Serializable()> Public Class CollectionListData
    Inherits CollectionBaseData
    Private m_intFolderId As Int64
    ''' <summary>
    ''' This field holds a String despite its prefix, and so does m_intFolderPath below.
    ''' </summary>
    Private m_intTemplate As String
    Private m_intFolderPath As String
    Private m_Status As String
    Private m_approvalRequired As Boolean

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' VB runs the base constructor first, so Id, Title and Description are already 0 and
        ' "" before these fields are set.
        m_intFolderId = 0
        m_intTemplate = ""
        m_intFolderPath = ""
        ' New collections start with Status "A". The setter accepts any string, including
        ' Nothing, without validation.
        m_Status = "A"
        ' A new collection does not require approval until ApprovalRequired is set.
        m_approvalRequired = False
    End Sub
    ''' <summary>
    ''' The collection folder ID.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FolderId() As Int64
        Get
            Return (m_intFolderId)
        End Get
        Set(ByVal Value As Int64)
            m_intFolderId = Value
        End Set
    End Property
    ''' <summary>
    ''' The collection template.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Template() As String
        Get
            Return (m_intTemplate)
        End Get
        Set(ByVal Value As String)
            m_intTemplate = Value
        End Set
    End Property
    ''' <summary>
    ''' The collection path.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FolderPath() As String
        Get
            Return (m_intFolderPath)
        End Get
        Set(ByVal Value As String)
            m_intFolderPath = Value
        End Set
    End Property
    ''' <summary>
    ''' The collection status.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Status() As String
        Get
            Return (m_Status)
        End Get
        Set(ByVal Value As String)
            m_Status = Value
        End Set
    End Property

    ''' <summary>
        ''' Gets or sets whether approval is required.
    ''' </summary>
    ''' <value></value>
        ''' <returns>True if approval is required, false otherwise</returns>
    ''' <remarks></remarks>
    Public Property ApprovalRequired() As Boolean
        Get
            Return (m_approvalRequired)
        End Get
        Set(ByVal Value As Boolean)
            m_approvalRequired = Value
        End Set
    End Property
End Class
