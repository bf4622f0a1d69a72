Imports System.Globalization
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site

''' <summary>
''' What the other EkModule files use and no file held: the constructor, the permission checks
''' of forms, calendars and tasks, and the calendar's display helpers.
''' </summary>
Partial Public Class EkModule

    ''' <summary>The recurrence kinds, numbered as ConvertRecursToInt numbers their names.</summary>
    Private Enum Frequencies
        Daily = 0
        Weekly = 1
        MonthlyByDay = 2
        MonthlyByWeekday = 3
        YearlyByMonthDay = 4
        YearlyByMonthWeekDay = 5
    End Enum

    Public Sub New(ByVal RequestInfo As EkRequestInformation)
        m_RequestInfo = RequestInfo
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        m_strHttps = m_RequestInfo.HttpsProtocol
        m_strPort = m_RequestInfo.HostPort
        m_strHostServer = m_RequestInfo.HostUrl
    End Sub

#Region "Permissions"

    ''' <summary>
    ''' Whether the user has the permission (Add, Edit, ReadOnly, IsLoggedIn, IsAdmin, ... as the
    ''' site's permission list names them) on the item (content, folder, ...) in the content
    ''' language.
    ''' </summary>
    Private Function IsAllowedv2_0(ByVal UserId As Long, ByVal ItemId As Long, ByVal RequestType As String, ByVal PermissionType As String) As Boolean
        Dim permissions As Hashtable = New EkSite(m_RequestInfo).GetPermissions(UserId, ItemId, m_RequestInfo.ContentLanguage, RequestType)
        For Each key As String In permissions.Keys
            If String.Equals(key, PermissionType, StringComparison.OrdinalIgnoreCase) Then
                Return CBool(permissions(key))
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A calendar permission of the user: IsAdmin (Id 0) is the admin right; Edit (Id an event)
    ''' is edit permission on the event's folder (its content's, or the calendar's root folder);
    ''' EventTypes (Id a calendar) is edit permission on the calendar's root folder; CalendarID and
    ''' NewEvent (Id a calendar) are add permission there. An unknown calendar or event, or a user
    ''' who is not logged in (0), gives False.
    ''' </summary>
    Private Function DoesUserHavePermissions(ByVal Id As Long, ByVal PermissionType As String, ByVal UserId As Long) As Boolean
        If UserId <= 0 Then Return False
        Dim moduleData As New EkModuleRW(m_RequestInfo)
        Select Case LCase(PermissionType)
            Case "isadmin"
                Return IsAllowedv2_0(UserId, 0, "content", "IsAdmin")
            Case "edit"
                Dim calendarEvent As Collection = moduleData.GetEventByID(Id)
                If Not EkFunctions.DoesKeyExist(calendarEvent, "FolderID") Then Return False
                Return IsAllowedv2_0(UserId, CLng(calendarEvent("FolderID")), "folder", "Edit")
            Case Else
                Dim calendar As Collection = moduleData.GetCalendarById(Id)
                If calendar.Count = 0 Then Return False
                Return IsAllowedv2_0(UserId, CLng(calendar("RootFolderID")), "folder", If(LCase(PermissionType) = "eventtypes", "Edit", "Add"))
        End Select
    End Function

    ''' <summary>
    ''' Whether the user may see and change the task: an admin, the user who assigned it, the
    ''' assignee, a member of the assigned group, or an editor of the task's content.
    ''' </summary>
    Private Function bTaskPermission(ByVal UserId As Long, ByVal Task As Collection) As Boolean
        If UserId = CLng(Task("AssignedByUserID")) OrElse UserId = CLng(Task("AssignedToUserID")) Then Return True
        If CLng(Task("AssignedToUserGroupID")) > 0 AndAlso New EkUserRW(m_RequestInfo).IsAGroupMember(UserId, CLng(Task("AssignedToUserGroupID"))) Then Return True
        If CLng(Task("ContentID")) > 0 AndAlso IsAllowedv2_0(UserId, CLng(Task("ContentID")), "content", "Edit") Then Return True
        Return IsAllowedv2_0(UserId, 0, "content", "IsAdmin")
    End Function

#End Region

#Region "Mail"

    ''' <summary>Mails the message to the user, as the content module mails its notices.</summary>
    Private Function peMailUserMessage(ByVal UserID As Long, ByVal body As String, ByVal subject As String) As Boolean
        Return New EkContent(m_RequestInfo).peMailUserMessage(UserID, body, subject)
    End Function

#End Region

#Region "Calendar display"

    ''' <summary>
    ''' Splits a time (or, WithDate, a date and time) into the parts the calendar shows:
    ''' timeDisplay(1) the hour of the 12-hour clock, (2) the minutes, (3) AM or PM and (4) the
    ''' short date. Gives True, leaving timeDisplay as it is, when Value is no time, so the caller
    ''' shows Value unchanged.
    ''' </summary>
    Private Function processTimeDisplay(ByVal timeDisplay() As String, ByVal Value As Object, ByVal WithDate As Boolean) As Boolean
        Dim time As DateTime
        If TypeOf Value Is DateTime Then
            time = CType(Value, DateTime)
        ElseIf Not DateTime.TryParse(Convert.ToString(Value), time) Then
            Return True
        End If
        timeDisplay(1) = time.ToString("%h", CultureInfo.InvariantCulture)
        timeDisplay(2) = time.ToString("mm", CultureInfo.InvariantCulture)
        timeDisplay(3) = time.ToString("tt", CultureInfo.InvariantCulture)
        timeDisplay(4) = If(WithDate, time.ToString("d"), "")
        Return False
    End Function

    ''' <summary>
    ''' An event's quick link as it is stored: without "http://", which the calendar puts before
    ''' every link that is not site-relative ("/...").
    ''' </summary>
    Private Function processHyperlink(ByVal Link As String) As String
        If String.IsNullOrEmpty(Link) Then Return ""
        Link = Link.Trim()
        If Link.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then Link = Link.Substring(7)
        Return Link
    End Function

    ''' <summary>
    ''' Copies each day's event HTML of GetAllEventsForTheMonthDisplay ("Day_1" to "Day_31") into
    ''' arrDayData(1) to (31); True when any day has an event.
    ''' </summary>
    Private Function daydata(ByVal AllEventsDataView As Object, ByVal arrDayData() As String) As Boolean
        Dim anyEvent As Boolean = False
        Dim days As Collection = TryCast(AllEventsDataView, Collection)
        If days Is Nothing Then Return False
        For index As Integer = 1 To 31
            If EkFunctions.DoesKeyExist(days, "Day_" & index) Then
                Dim dayEvents As Collection = CType(days("Day_" & index), Collection)
                arrDayData(index) = CStr(dayEvents("Event"))
                anyEvent = anyEvent OrElse CBool(dayEvents("EventExist"))
            End If
        Next
        Return anyEvent
    End Function

    Private Function PrevMonthIndex(ByVal MonthIndex As Integer) As Integer
        Return If(MonthIndex <= 1, 12, MonthIndex - 1)
    End Function

    Private Function NextMonthIndex(ByVal MonthIndex As Integer) As Integer
        Return If(MonthIndex >= 12, 1, MonthIndex + 1)
    End Function

    ''' <summary>
    ''' The add-event button of a day cell: it opens the calendar's add-event page for that day
    ''' (in the work area itself, or in a pop-up window on a site page).
    ''' </summary>
    Private Function ProduceHref(ByVal AppPath As String, ByVal ImagesPath As String, ByVal CalendarID As Long, ByVal IsWorkspace As Boolean, ByVal CalendarYear As Integer, ByVal CalendarMonth As Integer, ByVal CalendarDay As Integer) As String
        Dim url As String = AppPath & "cmscalendar.aspx?action=AddEvent&calendar_id=" & CalendarID & "&year=" & CalendarYear & "&month=" & CalendarMonth & "&day=" & CalendarDay
        Dim image As String = "<img src=""" & ImagesPath & "btn_add_event.gif"" alt=""Add Event"" title=""Add Event"" border=""0"">"
        If IsWorkspace Then
            Return "&nbsp;<a href=""" & System.Net.WebUtility.HtmlEncode(url) & """>" & image & "</a>"
        End If
        Return "&nbsp;<a href=""#"" onclick=""javascript:ecmPopUpWindow('" & System.Net.WebUtility.HtmlEncode(url) & "', 'AddEvent', 790, 580, 1, 1);return false;"">" & image & "</a>"
    End Function

#End Region

End Class
