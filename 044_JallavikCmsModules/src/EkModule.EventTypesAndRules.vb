#Region "Imports"
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
#End Region


Partial Public Class EkModule
#Region "Member Variables"
#End Region


    ''' <summary>
    ''' Creates a data-access EkModuleRW for the current request and returns its UpdateRule result
    ''' for RuleData, passed through unchanged. Any failure goes to EkException.ThrowException, and
    ''' the reference is cleared in Finally either way.
    ''' </summary>
    Public Function UpdateRule(ByVal RuleData As Object) As Boolean
        Dim refContentApi As Jallavik.Cms.DataIO.EkModuleRW
        Try
            refContentApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            UpdateRule = refContentApi.UpdateRule(RuleData)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            refContentApi = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches one event type as a Collection; the delete and update methods below read its
    ''' "CalendarID" entry to choose which calendar's permissions apply. Clearing CollData in
    ''' Finally does not affect the caller, because Return has already taken the reference before
    ''' Finally runs.
    ''' </summary>
    Public Function GetEventTypeByID(ByVal EventTypeID As Long) As Collection
        Dim CollData As Collection
        Dim EvTypeApi As Jallavik.Cms.DataIO.EkModuleRW
        Try
            EvTypeApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            CollData = EvTypeApi.GetEventTypeByID(EventTypeID)
            Return CollData
        Catch ex As Exception
            ' The function value is set to Nothing before the exception is passed on.
            GetEventTypeByID = Nothing
            EkException.ThrowException(ex)
        Finally
            EvTypeApi = Nothing
            CollData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Errors here are rethrown as a new plain Exception whose message is prefixed with the method
    ''' name, rather than through EkException.ThrowException as the neighbouring methods do.
    ''' </summary>
    Public Function GetEventTypesByCalendarID(ByVal CalendarId As Long) As Collection
        Dim CollData As Collection
        Dim EvTypeApi As Jallavik.Cms.DataIO.EkModuleRW
        Try
            EvTypeApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            CollData = EvTypeApi.GetEventTypesByCalID(CalendarId)
            Return CollData
        Catch ex As Exception
            Throw New Exception("EkModule->GetEventTypesByCalendarID: " & ex.Message)
        Finally
            EvTypeApi = Nothing
            CollData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expects EvtTypeDict to hold an "EventTypeID" entry; the same ID drives both the permission
    ''' lookup and the delete.
    ''' </summary>
    Public Function DeleteCalendarEventType(ByVal EvtTypeDict As Collection) As Boolean
        Dim bDataSaved As Boolean
        Dim EvTypeApi As Jallavik.Cms.DataIO.EkModuleRW
        Try
            'Check permissions before continuing, on the calendar that the event type belongs to
            Dim EvType As Collection = GetEventTypeByID(EvtTypeDict("EventTypeID"))
            ' The request is refused only when both checks fail: the caller lacks the "EventTypes"
            ' right on the event type's calendar and is not a calendar admin. For example, a
            ' calendar admin without that right on calendar 5 gets False from the first call and
            ' True from the second, so nothing is thrown. If the event type is not found, calendar
            ' 0 is checked instead.
            If DoesUserHavePermissions(If(EvType Is Nothing, 0, EvType("CalendarID")), "EventTypes", m_RequestInfo.CallerId) = False AndAlso pIsARoleMember_CalendarAdmin(0) = False Then
                Throw New Exception("The current user does not have permissions for this request")
            End If

            EvTypeApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ' The data layer's Boolean is returned directly as the function value.
            bDataSaved = EvTypeApi.DeleteEventTypeByID(EvtTypeDict("EventTypeID"))
            Return bDataSaved
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            EvTypeApi = Nothing
            ' EvtTypeDict is ByVal, so setting it to Nothing clears only the local reference; the
            ' caller's collection is untouched.
            EvtTypeDict = Nothing
        End Try
    End Function

    ''' <summary>
    ''' EvtTypeDict is ByRef: on success the caller's variable ends up pointing at the new
    ''' collection built below rather than the one passed in. The permission check follows the same
    ''' rule as DeleteCalendarEventType.
    ''' </summary>
    Public Function UpdateCalendarEventType(ByRef EvtTypeDict As Collection) As Boolean
        Dim bDataSaved As Boolean
        Dim EvTypeApi As Jallavik.Cms.DataIO.EkModuleRW
        Dim CollData As New Collection

        Try
            'Check permissions before continuing, on the calendar that the event type belongs to
            Dim EvType As Collection = GetEventTypeByID(EvtTypeDict("EventTypeID"))
            If DoesUserHavePermissions(If(EvType Is Nothing, 0, EvType("CalendarID")), "EventTypes", m_RequestInfo.CallerId) = False AndAlso pIsARoleMember_CalendarAdmin(0) = False Then
                Throw New Exception("The current user does not have permissions for this request")
            End If

            'Get DAL
            EvTypeApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)

            'Form Validation
            If EvtTypeDict("EventTypeName") = "" Or IsNothing(EvtTypeDict("EventTypeName")) Then
                ' A name that is empty or Nothing stops the method before the data layer's update
                ' is called.
                Throw New Exception("Event Title is a required field.")
            End If

            ' Only these four entries go to the data layer, so any other keys in the caller's
            ' collection are dropped.
            CollData.Add(EvtTypeDict("EventTypeID"), "EventTypeID")
            CollData.Add(EvtTypeDict("CalendarID"), "CalendarID")
            CollData.Add(EvtTypeDict("EventTypeName"), "EventTypeName")
            ' The language comes from the current request, not from the caller's collection.
            CollData.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")

            bDataSaved = EvTypeApi.UpdateCalendarEventType(CollData)

            ' After this assignment the caller holds the four-key collection; setting CollData to
            ' Nothing in Finally clears only the local variable, so the caller's reference stays
            ' valid.
            EvtTypeDict = CollData
            Return bDataSaved
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            EvTypeApi = Nothing
            CollData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike update and delete, the permission check uses the CalendarID the caller supplies,
    ''' because there is no stored event type to look up yet. On success the caller's ByRef
    ''' EvtTypeDict is replaced by the two-key collection passed to the data layer, which carries no
    ''' language entry.
    ''' </summary>
    Public Function AddCalendarEventType(ByRef EvtTypeDict As Collection) As Boolean
        Dim bDataSaved As Boolean
        Dim EvTypeApi As Jallavik.Cms.DataIO.EkModuleRW
        Dim CollData As New Collection

        Try
            'Check permissions before continuing
            If DoesUserHavePermissions(EvtTypeDict("CalendarID"), "EventTypes", m_RequestInfo.CallerId) = False AndAlso pIsARoleMember_CalendarAdmin(0) = False Then
                Throw New Exception("The current user does not have permissions for this request")
            End If

            'Get DAL
            EvTypeApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)

            'Form Validation
            If EvtTypeDict("EventTypeName") = "" Or IsNothing(EvtTypeDict("EventTypeName")) Then
                Throw New Exception("Event Title is a required field.")
            End If

            CollData.Add(EvtTypeDict("CalendarID"), "CalendarID")
            CollData.Add(EvtTypeDict("EventTypeName"), "EventTypeName")

            bDataSaved = EvTypeApi.AddCalendarEventType(CollData)

            EvtTypeDict = CollData
            Return bDataSaved
        Catch ex As Exception
            ' Every failure, including the permission and validation errors above, is rethrown as
            ' a plain Exception with the method name appended to the message.
            Throw New Exception(ex.Message & " EkModule->AddCalendarEventType")
        Finally
            EvTypeApi = Nothing
            CollData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The success path returns False whatever the data layer did, so callers learn of failure only
    ''' through an exception.
    ''' </summary>
    Public Function ClearEvTypesForEvent(ByVal inEventID As Long) As Boolean

        Try
            Dim refEvTypeApi As New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            refEvTypeApi.ClearEvTypesForEvent(inEventID)
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Links one event type to one event. Like ClearEvTypesForEvent, it returns False on success
    ''' and reports failure only by exception.
    ''' </summary>
    Public Function AddEvTypeIDToEvent(ByVal inEvTypeID As Long, ByVal inEventID As Long) As Boolean
        Try
            Dim refEvTypeApi As New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            refEvTypeApi.AddEvTypeIDToEvent(inEvTypeID, inEventID)
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' The permission check passes the event ID itself with the "Edit" right. Deletion happens only
    ''' when the event belongs to a recurrence: if GetRecurIDByEventID returns 0 or less, nothing is
    ''' deleted and the function falls through to its default value, False.
    ''' </summary>
    Public Function DeleteRecurEventsByEventID(ByVal EvntID As Long) As Boolean
        Dim refEvApi As Jallavik.Cms.DataIO.EkModuleRW

        Try
            'Check permissions before continuing
            If DoesUserHavePermissions(EvntID, "Edit", m_RequestInfo.CallerId) = False AndAlso pIsARoleMember_CalendarAdmin(0) = False Then
                Throw New Exception("The current user does not have permissions for this request")
            End If

            refEvApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            Dim RecurID As Long = refEvApi.GetRecurIDByEventID(EvntID)
            If RecurID > 0 Then
                ' Deletes every event that shares this recurrence ID, not just EvntID.
                Return refEvApi.DeleteEventsByRecurID(RecurID)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            refEvApi = Nothing
        End Try

    End Function

    ''' <summary>
    ''' The new event is added before the old ones are deleted, so if AddCalendarEvent throws, the
    ''' events listed in allEventIDs stay in place.
    ''' </summary>
    Public Function UpdateRecurringCalendarEvent(ByVal EvtDict As Collection, ByRef allEventIDs As String) As Boolean
        'add events with recur
        ' allEventIDs must be in format "1234,1235,1236..."

        Dim x As Integer
        Dim retBool As Boolean
        Dim eventID As Object = ""
        Dim theEventIDs() As String

        Try
            ' Equal start and end times pass; only a start strictly later than the end is
            ' rejected.
            If Convert.ToDateTime(EvtDict("StartTime")) > Convert.ToDateTime(EvtDict("EndTime")) Then
                ' blnIsUserError is object state. Setting it makes the Catch below rethrow the
                ' bare message without the method name.
                blnIsUserError = True
                Throw New Exception("Start Date and Time may be after End Date and Time")
            End If
            retBool = AddCalendarEvent(EvtDict, eventID)
            ' BEGIN DELETE existing events
            If allEventIDs <> "" Then
                ' For "1234,1235,1236", Split gives three elements and each is deleted in turn.
                theEventIDs = Split(allEventIDs, ",")
                For x = 0 To UBound(theEventIDs)
                    DeleteEventByID(theEventIDs(x))
                Next
            End If
            ' END DELETE
            allEventIDs = eventID
            Return retBool
        Catch ex As Exception
            If blnIsUserError Then
                Throw New Exception(ex.Message)
            Else
                Throw New Exception(ex.Message & " EkModule->UpdateRecurringCalendarEvent")
            End If
        End Try
    End Function

    Public Function GetAllValidationEnum(ByVal Element As Object, ByVal ElementType As Object, ByVal bOrLogic As Object) As Collection
        Dim CollData As Collection
        Dim refAnalysisApi As Jallavik.Cms.DataIO.EkModuleRW
        Try
            refAnalysisApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)

            ' Anonymous callers (CallerId 0) are refused with a localized message; m_refMsg is
            ' created on first use and kept on the object for later calls.
            If (Me.m_RequestInfo.CallerId = 0) Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw (New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            CollData = refAnalysisApi.GetAllValidationEnum(Element, ElementType, bOrLogic)

            Return (CollData)
        Catch ex As Exception
            GetAllValidationEnum = Nothing
            EkException.ThrowException(ex)
        Finally
            refAnalysisApi = Nothing
            CollData = Nothing
        End Try
    End Function

    Public Function GetAllRules(ByVal FormId As Long, ByVal RuleId As Long) As Collection
        Dim CollData As Collection
        Dim refAnalysisApi As Jallavik.Cms.DataIO.EkModuleRW
        Try
            Dim INFO As Long
            INFO = m_RequestInfo.CallerId
            refAnalysisApi = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)

            ' The caller's ID is passed as the first argument. Unlike GetAllValidationEnum, there
            ' is no check for anonymous callers here.
            CollData = refAnalysisApi.GetAllRules(INFO, FormId, RuleId, False)

            Return (CollData)
        Catch ex As Exception
            GetAllRules = Nothing
            EkException.ThrowException(ex)
        Finally
            refAnalysisApi = Nothing
            CollData = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Uses the current request's content language.
    ''' </summary>
    Public Function GetFormWithValidation(ByVal Id As Long) As FormData
        Return GetFormWithValidation(Id, m_RequestInfo.ContentLanguage)
    End Function

    ''' <summary>
    ''' Each filter below runs only while ret is still set, so a form is returned only if it passes
    ''' all three: private access, publish state and the end-date check.
    ''' </summary>
    Public Function GetFormWithValidation(ByVal Id As Long, ByVal LangId As Integer) As FormData
        Dim DAL As Jallavik.Cms.DataIO.EkModuleRW = Nothing
        Dim ret As FormData = Nothing
        Try
            DAL = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ret = DAL.GetFormWithValidation(Id, LangId)

            If ret IsNot Nothing AndAlso ret.IsPrivate Then
                ' Because of OrElse, IsAllowed is not called for anonymous callers, who lose
                ' private forms outright. A signed-in caller needs "ReadOnly" rights on the
                ' content ID.
                If m_RequestInfo.CallerId = 0 OrElse Not (New EkContent(m_RequestInfo).IsAllowed(Id, 0, "content", "ReadOnly", 0)) Then
                    ret = Nothing
                End If
            End If

            ' Preview mode is the only way an unpublished form gets through.
            If ret IsNot Nothing AndAlso Not ret.IsPublished AndAlso Not m_RequestInfo.PreviewMode Then
                ret = Nothing
            End If

            Dim refContent As New EkContent(m_RequestInfo)
            If (ret IsNot Nothing) Then
                ' These keys are the content fields pCheckEndDate_action receives; a True result
                ' from it hides the form.
                Dim parameters As New Collection
                parameters.Add(Id, "ContentID")
                parameters.Add(ret.EndDate, "EndDate")
                parameters.Add(ret.EndDateAction, "EndDateAction")
                parameters.Add(ret.Status, "ContentStatus")
                parameters.Add(ret.LanguageId, "ContentLanguage")
                parameters.Add(ret.FolderId, "FolderID")
                parameters.Add(ret.ContType, "ContentType")
                If (refContent.pCheckEndDate_action(parameters, False)) Then
                    ret = Nothing
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' ret is Nothing when any filter rejected the form.
        Return ret
    End Function


End Class
