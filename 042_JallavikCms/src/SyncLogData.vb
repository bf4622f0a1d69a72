''' <summary>
'''  Class used to hold sync log information
''' </summary>
<Serializable()> _
Public Class SyncLogData

#Region "Members"
    ''' <summary>
    ''' ProfileId is a Long while LogId is an Integer, so a log identifier above Integer.MaxValue
    ''' cannot be held here.
    ''' </summary>
    Private m_intProfileId As Long = 0
    Private m_intLogId As Integer = 0
    Private m_strSyncType As String = String.Empty
    Private m_strProfileName As String = String.Empty
    ''' <summary>
    ''' With no initializer, SyncDate starts at Date.MinValue until it is set.
    ''' </summary>
    Private m_dtSyncDate As Date
    ''' <summary>
    ''' TotalChanges, AppliedChanges and SkippedChanges are stored independently, and nothing here
    ''' checks that applied plus skipped equals the total.
    ''' </summary>
    Private m_intTotalChanges As Integer = 0
    Private m_intAppliedChanges As Integer = 0
    Private m_intSkippedChanges As Integer = 0
    Private m_lngUserId As Long = 0
    ''' <summary>
    ''' Start and end times also default to DateTime.MinValue, so a duration computed from an unset
    ''' pair is zero, and nothing here ensures the end falls after the start.
    ''' </summary>
    Private m_SyncStartTime As DateTime
    Private m_SyncEndTime As DateTime
    ''' <summary>
    ''' SyncScopeId has no initializer and so starts as Nothing, unlike SyncType and ProfileName,
    ''' which start as String.Empty.
    ''' </summary>
    Private m_SyncScopeId As String
    Private m_SyncScopePosition As Integer
    ''' <summary>
    ''' SyncDirection is a plain Integer, and no enumeration limits its values.
    ''' </summary>
    Private m_SyncDirection As Integer
    ''' <summary>
    ''' Typed as Object, so any value can be stored; because the class is Serializable, binary
    ''' serialization throws a SerializationException if the stored object's type is not itself
    ''' serializable.
    ''' </summary>
    Private m_SyncScopeConflict As Object
#End Region

#Region "Properties"
    Public Property ProfileId() As Long
        Get
            Return m_intProfileId
        End Get
        Set(ByVal value As Long)
            m_intProfileId = value
        End Set
    End Property

    Public Property LogId() As Integer
        Get
            Return m_intLogId
        End Get
        Set(ByVal value As Integer)
            m_intLogId = value
        End Set
    End Property

    Public Property SyncType() As String
        Get
            Return m_strSyncType
        End Get
        Set(ByVal value As String)
            m_strSyncType = value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return m_strProfileName
        End Get
        Set(ByVal value As String)
            m_strProfileName = value
        End Set
    End Property

    Public Property SyncDate() As Date
        Get
            Return m_dtSyncDate
        End Get
        Set(ByVal value As Date)
            m_dtSyncDate = value
        End Set
    End Property

    Public Property TotalChanges() As Integer
        Get
            Return m_intTotalChanges
        End Get
        Set(ByVal value As Integer)
            m_intTotalChanges = value
        End Set
    End Property

    Public Property AppliedChanges() As Integer
        Get
            Return m_intAppliedChanges
        End Get
        Set(ByVal value As Integer)
            m_intAppliedChanges = value
        End Set
    End Property

    Public Property SkippedChanges() As Integer
        Get
            Return m_intSkippedChanges
        End Get
        Set(ByVal value As Integer)
            m_intSkippedChanges = value
        End Set
    End Property

    Public Property UserId() As Long
        Get
            Return m_lngUserId
        End Get
        Set(ByVal value As Long)
            m_lngUserId = value
        End Set
    End Property


    Public Property SyncStartTime() As DateTime
        Get
            Return m_SyncStartTime
        End Get
        Set(ByVal value As DateTime)
            m_SyncStartTime = value
        End Set
    End Property

    Public Property SyncEndTime() As DateTime
        Get
            Return m_SyncEndTime
        End Get
        Set(ByVal value As DateTime)
            m_SyncEndTime = value
        End Set
    End Property

    Public Property SyncScopeId() As String
        Get
            Return m_SyncScopeId
        End Get
        Set(ByVal value As String)
            m_SyncScopeId = value
        End Set
    End Property

    Public Property SyncScopePosition() As Integer
        Get
            Return m_SyncScopePosition
        End Get
        Set(ByVal value As Integer)
            m_SyncScopePosition = value
        End Set
    End Property

    Public Property SyncDirection() As Integer
        Get
            Return m_SyncDirection
        End Get
        Set(ByVal value As Integer)
            m_SyncDirection = value
        End Set
    End Property

    Public Property SyncScopeConflict() As Object
        Get
            Return m_SyncScopeConflict
        End Get
        Set(ByVal value As Object)
            m_SyncScopeConflict = value
        End Set
    End Property


#End Region

End Class
