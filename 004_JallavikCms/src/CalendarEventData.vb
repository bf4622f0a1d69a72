''' <summary>
''' Holds the fields of one calendar event as plain get/set properties with no validation or derived
''' values, so whatever a caller assigns is returned unchanged. The event date is kept in two forms:
''' separate day, month and year integers, and start and end DateTime values. Preformatted display
''' strings and flags for whether each time is shown are stored beside them, and nothing here keeps
''' these forms in step, so a caller that sets one must set the others. IDs default to 0, strings to
''' empty, times to DateTime.MinValue and the owning CalendarData to Nothing, so those values mark
''' members that were never assigned.
''' </summary>
Public Class CalendarEventData

    Private m_intEventID As Long = 0
    Private m_strEventTitle As String = ""
    Private m_intCalendarID As Long = 0
    Private m_strEventLocation As String = ""
    ''' <summary>
    ''' Day, month and year are stored apart from EventStartTime and EventEndTime, and neither form
    ''' is derived from the other. A 0 in any of the three means it was never set, not a real
    ''' calendar date.
    ''' </summary>
    Private m_intEventDay As Integer = 0
    Private m_intEventMonth As Integer = 0
    Private m_intEventYear As Integer = 0
    Private m_strEventDescription As String = ""
    ''' <summary>
    ''' DateTime.MinValue stands for an unset time. The matching show flag defaults to True and only
    ''' records whether the time is to be displayed; it never changes this value.
    ''' </summary>
    Private m_dtEventStartTime As DateTime = DateTime.MinValue
    Private m_bEventShowStartTime As Boolean = True
    Private m_dtEventEndTime As DateTime = DateTime.MinValue
    Private m_bEventShowEndTime As Boolean = True
    Private m_intContentID As Long = 0
    Private m_intContentLanguage As Integer = 0
    ''' <summary>
    ''' UseQLink, QLink and LaunchNewBrowser are independent fields, so a QLink string can be held
    ''' while UseQLink stays False.
    ''' </summary>
    Private m_bUseQLink As Boolean = False
    Private m_strQLink As String = ""
    Private m_bLaunchNewBrowser As Boolean = False
    Private m_strAuthorLastName As String = ""
    Private m_strAuthorFirstName As String = ""
    Private m_intEventRecursionID As Long = 0
    ''' <summary>
    ''' This field has no initializer, so it starts at the zero value of
    ''' CalendarEventAPI.RecursionType until EventRecursionType is assigned.
    ''' </summary>
    Private m_intEventRecursionType As CalendarEventAPI.RecursionType
    Private m_strEventLongDescription As String = ""
    ''' <summary>
    ''' Holds a reference to the owning calendar's data and is Nothing until assigned. It is kept
    ''' separately from CalendarID, and setting one does not update the other.
    ''' </summary>
    Private m_Calendar As CalendarData = Nothing
    ''' <summary>
    ''' The display strings are held apart from the DateTime fields, so assigning EventStartTime or
    ''' EventEndTime leaves them as they were.
    ''' </summary>
    Private m_strEventStartTimeDisplay As String = ""
    Private m_strEventEndTimeDisplay As String = ""

    Public Property EventID() As Long
        Get
            Return m_intEventID
        End Get
        Set(ByVal Value As Long)
            m_intEventID = Value
        End Set
    End Property
    Public Property EventTitle() As String
        Get
            Return m_strEventTitle
        End Get
        Set(ByVal Value As String)
            m_strEventTitle = Value
        End Set
    End Property
    Public Property CalendarID() As Long
        Get
            Return m_intCalendarID
        End Get
        Set(ByVal Value As Long)
            m_intCalendarID = Value
        End Set
    End Property
    Public Property EventLocation() As String
        Get
            Return m_strEventLocation
        End Get
        Set(ByVal Value As String)
            m_strEventLocation = Value
        End Set
    End Property
    Public Property EventDay() As Integer
        Get
            Return m_intEventDay
        End Get
        Set(ByVal Value As Integer)
            m_intEventDay = Value
        End Set
    End Property
    Public Property EventMonth() As Integer
        Get
            Return m_intEventMonth
        End Get
        Set(ByVal Value As Integer)
            m_intEventMonth = Value
        End Set
    End Property
    Public Property EventYear() As Integer
        Get
            Return m_intEventYear
        End Get
        Set(ByVal Value As Integer)
            m_intEventYear = Value
        End Set
    End Property
    Public Property EventDescription() As String
        Get
            Return m_strEventDescription
        End Get
        Set(ByVal Value As String)
            m_strEventDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored value as is, so reading it on an event that was never filled
    ''' in gives DateTime.MinValue rather than raising an error.
    ''' </summary>
    Public Property EventStartTime() As DateTime
        Get
            Return m_dtEventStartTime
        End Get
        Set(ByVal Value As DateTime)
            m_dtEventStartTime = Value
        End Set
    End Property
    Public Property EventStartTimeDisplay() As String
        Get
            Return m_strEventStartTimeDisplay
        End Get
        Set(ByVal Value As String)
            m_strEventStartTimeDisplay = Value
        End Set
    End Property
    Public Property EventShowStartTime() As Boolean
        Get
            Return m_bEventShowStartTime
        End Get
        Set(ByVal Value As Boolean)
            m_bEventShowStartTime = Value
        End Set
    End Property
    Public Property EventEndTime() As DateTime
        Get
            Return m_dtEventEndTime
        End Get
        Set(ByVal Value As DateTime)
            m_dtEventEndTime = Value
        End Set
    End Property
    Public Property EventEndTimeDisplay() As String
        Get
            Return m_strEventEndTimeDisplay
        End Get
        Set(ByVal Value As String)
            m_strEventEndTimeDisplay = Value
        End Set
    End Property
    Public Property EventShowEndTime() As Boolean
        Get
            Return m_bEventShowEndTime
        End Get
        Set(ByVal Value As Boolean)
            m_bEventShowEndTime = Value
        End Set
    End Property
    Public Property ContentID() As Long
        Get
            Return m_intContentID
        End Get
        Set(ByVal Value As Long)
            m_intContentID = Value
        End Set
    End Property
    Public Property ContentLanguage() As Integer
        Get
            Return m_intContentLanguage
        End Get
        Set(ByVal Value As Integer)
            m_intContentLanguage = Value
        End Set
    End Property
    Public Property UseQLink() As Boolean
        Get
            Return m_bUseQLink
        End Get
        Set(ByVal Value As Boolean)
            m_bUseQLink = Value
        End Set
    End Property
    Public Property QLink() As String
        Get
            Return m_strQLink
        End Get
        Set(ByVal Value As String)
            m_strQLink = Value
        End Set
    End Property
    Public Property LaunchNewBrowser() As Boolean
        Get
            Return m_bLaunchNewBrowser
        End Get
        Set(ByVal Value As Boolean)
            m_bLaunchNewBrowser = Value
        End Set
    End Property
    Public Property AuthorLastName() As String
        Get
            Return m_strAuthorLastName
        End Get
        Set(ByVal Value As String)
            m_strAuthorLastName = Value
        End Set
    End Property
    Public Property AuthorFirstName() As String
        Get
            Return m_strAuthorFirstName
        End Get
        Set(ByVal Value As String)
            m_strAuthorFirstName = Value
        End Set
    End Property
    Public Property EventRecursionID() As Long
        Get
            Return m_intEventRecursionID
        End Get
        Set(ByVal Value As Long)
            m_intEventRecursionID = Value
        End Set
    End Property
    Public Property EventRecursionType() As CalendarEventAPI.RecursionType
        Get
            Return m_intEventRecursionType
        End Get
        Set(ByVal Value As CalendarEventAPI.RecursionType)
            m_intEventRecursionType = Value
        End Set
    End Property
    Public Property EventLongDescription() As String
        Get
            Return m_strEventLongDescription
        End Get
        Set(ByVal Value As String)
            m_strEventLongDescription = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the reference it is given, so changes made through it to the CalendarData
    ''' object are shared with every other holder of that object.
    ''' </summary>
    Public Property Calendar() As CalendarData
        Get
            Return m_Calendar
        End Get
        Set(ByVal Value As CalendarData)
            m_Calendar = Value
        End Set
    End Property
    Private m_EventTypeArr() As System.Array
End Class
