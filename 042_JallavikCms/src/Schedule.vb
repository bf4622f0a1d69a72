''' <summary>
''' Holds one schedule entry: identifiers, name and description, start and run times, and a trigger
''' made of an interval character, a frequency string and an action string. It also holds a status
''' and creation and modification times. Each property is plain storage without validation, so
''' nothing here computes NextRunTime from StartTime and the trigger, or checks that the times are
''' in order. SyncRelationData uses this type both for a sync relation and for its array of
''' profiles.
''' </summary>
<Serializable()>
Public Class Schedule
    Private m_scheduleId As Long = 0
    Private m_parentSyncId As Long = 0
    ''' <summary>
    ''' Name, description, frequency, action and last result start as String.Empty rather than
    ''' Nothing.
    ''' </summary>
    Private m_scheduleName As String = String.Empty
    Private m_scheduleDesc As String = String.Empty
    ''' <summary>
    ''' StartTime, LastRunTime and NextRunTime start at DateTime.MinValue explicitly. DateCreated
    ''' and DateModified have no initializer but get the same value, because that is the default of
    ''' a DateTime field. So any of the five still equal to DateTime.MinValue may never have been
    ''' assigned.
    ''' </summary>
    Private m_starttime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' This starts False until set. No property here converts or reinterprets the stored times
    ''' based on it.
    ''' </summary>
    Private m_utc As Boolean
    Private m_lastruntime As DateTime = DateTime.MinValue
    Private m_lastrunresult As String = String.Empty
    ''' <summary>
    ''' A Char field with no initializer starts as the character with code 0, not a space or a
    ''' letter. Compare against ChrW(0) where the interval may be unset.
    ''' </summary>
    Private m_triggerInterval As Char
    Private m_triggerFrequency As String = String.Empty
    Private m_triggerAction As String = String.Empty
    Private m_dateCreated As DateTime
    Private m_dateModified As DateTime
    Private m_nextruntime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' New schedules start as ScheduleStatus.Enabled unless a caller sets Status.
    ''' </summary>
    Private m_status As ScheduleStatus = ScheduleStatus.Enabled

    Public Property ScheduleId() As Long
        Get
            Return m_scheduleId
        End Get
        Set(ByVal value As Long)
            m_scheduleId = value
        End Set
    End Property

    Public Property ParentSyncId() As Long
        Get
            Return m_parentSyncId
        End Get
        Set(ByVal value As Long)
            m_parentSyncId = value
        End Set
    End Property

    Public Property ScheduleName() As String
        Get
            Return m_scheduleName
        End Get
        Set(ByVal value As String)
            m_scheduleName = value
        End Set
    End Property

    Public Property ScheduleDesc() As String
        Get
            Return m_scheduleDesc
        End Get
        Set(ByVal value As String)
            m_scheduleDesc = value
        End Set
    End Property

    Public Property StartTime() As DateTime
        Get
            Return m_starttime
        End Get
        Set(ByVal value As DateTime)
            m_starttime = value
        End Set
    End Property

    Public Property Utc() As Boolean
        Get
            Return m_utc
        End Get
        Set(ByVal value As Boolean)
            m_utc = value
        End Set
    End Property

    Public Property TriggerInterval() As Char
        Get
            Return m_triggerInterval
        End Get
        Set(ByVal value As Char)
            m_triggerInterval = value
        End Set
    End Property

    Public Property TriggerFrequency() As String
        Get
            Return m_triggerFrequency
        End Get
        Set(ByVal value As String)
            m_triggerFrequency = value
        End Set
    End Property

    Public Property TriggerAction() As String
        Get
            Return m_triggerAction
        End Get
        Set(ByVal value As String)
            m_triggerAction = value
        End Set
    End Property

    Public Property LastRunTime() As DateTime
        Get
            Return m_lastruntime
        End Get
        Set(ByVal value As DateTime)
            m_lastruntime = value
        End Set
    End Property

    Public Property NextRunTime() As DateTime
        Get
            Return m_nextruntime
        End Get
        Set(ByVal value As DateTime)
            m_nextruntime = value
        End Set
    End Property

    Public Property LastRunResult() As String
        Get
            Return m_lastrunresult
        End Get
        Set(ByVal value As String)
            m_lastrunresult = value
        End Set
    End Property

    Public Property DateCreated() As DateTime
        Get
            Return m_dateCreated
        End Get
        Set(ByVal value As DateTime)
            m_dateCreated = value
        End Set
    End Property

    Public Property DateModified() As DateTime
        Get
            Return m_dateModified
        End Get
        Set(ByVal value As DateTime)
            m_dateModified = value
        End Set
    End Property

    Public Property Status() As ScheduleStatus
        Get
            Return m_status
        End Get
        Set(ByVal value As ScheduleStatus)
            m_status = value
        End Set
    End Property
End Class
