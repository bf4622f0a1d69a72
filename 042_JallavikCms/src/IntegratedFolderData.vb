Imports System



''' <summary>
''' Contains properties for Integrated Folder information
''' </summary>
<Serializable()> _
Public Class IntegratedFolderData
    Private m_intTypeId As Integer
    Private m_strDirectoryName As String
    Private m_strExcludeFiles As String
    Private m_strIncludeFiles As String
    Private m_bRecursive As Boolean
    Private m_absolutePath As String
    Private m_strExcludeDirs As String
    Private m_UserName As String
    Private m_Password As String

    ''' <summary>
    ''' Every string starts as "" or a fixed default, never Nothing, until a caller assigns
    ''' Nothing.
    ''' </summary>
    Public Sub New()

        m_intTypeId = 0
        m_strDirectoryName = ""
        ' A comma-separated list of wildcard patterns with no spaces. Assigning ExcludeFiles
        ' replaces the whole list, so to add a pattern, append it to the current value, e.g.
        ' ExcludeFiles & ",*.config".
        m_strExcludeFiles = "*.exe,*.dll,*.aspx.cs,*.ascx.cs,*.aspx.vb,*.ascx.vb,*.cs,*.vb"
        ' IncludeFiles starts empty. Nothing here makes it override ExcludeFiles, or the
        ' reverse.
        m_strIncludeFiles = ""
        ' Recursive is on by default; it is the only Boolean here that starts True.
        m_bRecursive = True
        m_absolutePath = ""
        ' A comma-separated list of directory names with no paths or wildcards. Assigning
        ' ExcludeDirs replaces these defaults, so to keep them and add one, append it, e.g.
        ' ExcludeDirs & ",Temp".
        m_strExcludeDirs = "WorkArea,Assets,PrivateAssets,App_Code,App_WebReferences,Developer,images,js,StarterApps,xmlfiles,AssetManagement,bin,uploadedfiles,uploadedimages"
        m_UserName = ""
        m_Password = ""
    End Sub
    ''' <summary>
    ''' Gets or sets the integrated folder id
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TypeId() As Integer
        Get
            Return m_intTypeId
        End Get
        Set(ByVal value As Integer)
            m_intTypeId = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the integrated folder name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DirectoryName() As String
        Get
            Return (m_strDirectoryName)
        End Get
        Set(ByVal Value As String)
            m_strDirectoryName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the folder's exclude files
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ExcludeFiles() As String
        Get
            Return (m_strExcludeFiles)
        End Get
        Set(ByVal Value As String)
            m_strExcludeFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the folder's include files
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property IncludeFiles() As String
        Get
            Return (m_strIncludeFiles)
        End Get
        Set(ByVal Value As String)
            m_strIncludeFiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the absolute path
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property AbsolutePath() As String
        Get
            Return (m_absolutePath)
        End Get
        Set(ByVal Value As String)
            m_absolutePath = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the folder's recursive value
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Recursive() As Boolean
        Get
            Return (m_bRecursive)
        End Get
        Set(ByVal Value As Boolean)
            m_bRecursive = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the folder's exclude directories
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property ExcludeDirs() As String
        Get
            Return (m_strExcludeDirs)
        End Get
        Set(ByVal Value As String)
            m_strExcludeDirs = Value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return (m_UserName)
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return (m_Password)
        End Get
        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

End Class
