''' <summary>
''' Records one object that a synchronization reported as a conflict: its id, name, conflict type
''' and whether it has been reviewed. All four values arrive through the constructor and can later
''' be changed through the properties.
''' </summary>
<Serializable()> _
Public Class SyncResolveData
    ''' <summary>
    ''' The constructor overwrites these initial values, so callers never see them.
    ''' </summary>
    Private m_objectId As Long = 0
    Private m_objectName As String = String.Empty
    Private m_objectTYpe As Common.EkEnumeration.SyncConflictTypes
    Private m_reviewed As Boolean = False

    Public Property ObjectId() As Long
        Get
            Return m_objectId
        End Get
        Set(ByVal value As Long)
            m_objectId = value
        End Set
    End Property

    Public Property ObjectName() As String
        Get
            Return m_objectName
        End Get
        Set(ByVal value As String)
            m_objectName = value
        End Set
    End Property

    Public Property ObjectType() As Common.EkEnumeration.SyncConflictTypes
        Get
            Return m_objectTYpe
        End Get
        Set(ByVal value As Common.EkEnumeration.SyncConflictTypes)
            m_objectTYpe = value
        End Set
    End Property

    Public Property Reviewed() As Boolean
        Get
            Return m_reviewed
        End Get
        Set(ByVal value As Boolean)
            m_reviewed = value
        End Set
    End Property

    ''' <summary>
    ''' As the only constructor, it removes the implicit parameterless one, so every instance needs
    ''' all four values. Note the parameter order: id, type, name, reviewed.
    ''' </summary>
    Public Sub New(ByVal objectId As Long, ByVal objectType As Common.EkEnumeration.SyncConflictTypes, ByVal objectName As String, ByVal reviewed As Boolean)
        m_objectId = objectId
        m_objectTYpe = objectType
        m_reviewed = reviewed
        m_objectName = objectName
    End Sub
End Class
