Option Strict On
Option Explicit On


Namespace API.Calendar
        ''' <summary>
        ''' Wraps the calendar event type API. The acting user is restored in Finally after every
        ''' call, including failed ones.
        ''' </summary>
        Public Class CalendarEventType
            Inherits Common


            ''' <summary>
            ''' Delete the calendar event type by update the status value from A to D
            ''' </summary>
            ''' <param name="eventTypeId">event type id</param>
            Public Overloads Sub DeleteEventTypeById(ByVal eventTypeId As Long, ByVal calendarId As Long)
                ' calendarId is passed along with the event type ID, so both must identify the
                ' same type.
                Try
                    calendarEvtTypeAPI = Me.CalendarEvtTypeAPIInstance
                    calendarEvtTypeAPI.DeleteEventTypeById(eventTypeId, calendarId)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvtType)
                End Try
            End Sub
            ''' <summary>
            ''' Get a calendar event type by its id
            ''' </summary>
            ''' <param name="eventTypeId">event type id</param>
            ''' <returns>CalendarEventTypeData</returns>
            Public Overloads Function GetEventTypeById(ByVal eventTypeId As Long) As CalendarEventTypeData
                Try
                    calendarEvtTypeAPI = Me.CalendarEvtTypeAPIInstance
                    ' Loads the event type by ID alone, with no calendar needed.
                    Return calendarEvtTypeAPI.LoadEventTypeById(eventTypeId)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvtType)
                End Try
            End Function

            ''' <summary>
            ''' Get a list of calendar event types by calendar  id
            ''' </summary>
            ''' <param name="calendarId">calendar id</param>
            ''' <returns>CalendarEventTypeData array</returns>
            Public Overloads Function GetEventTypesByCalendarId(ByVal calendarId As Long) As CalendarEventTypeData()
                Try
                    calendarEvtTypeAPI = Me.CalendarEvtTypeAPIInstance
                    ' Returns the event types of one calendar as an array.
                    Return calendarEvtTypeAPI.LoadEventTypesByCalendarId(calendarId)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvtType)
                End Try
            End Function


            ''' <summary>
            ''' save a calendar event type
            ''' </summary>
            ''' <returns>CalendarEventTypeData</returns>
            Public Overloads Function SaveEventType(ByVal eventType As CalendarEventTypeData) As CalendarEventTypeData
                Try
                    calendarEvtTypeAPI = Me.CalendarEvtTypeAPIInstance
                    ' Use the returned object, as it is the one the API saved.
                    Return calendarEvtTypeAPI.SaveEventType(eventType)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvtType)
                End Try
            End Function

            ''' <summary>
            ''' save a list of calendar event types
            ''' </summary>
            Public Overloads Sub SaveEventTypes(ByVal eventTypes As CalendarEventTypeData())
                ' Saves the whole array in one call, with nothing returned.
                Try
                    calendarEvtTypeAPI = Me.CalendarEvtTypeAPIInstance
                    calendarEvtTypeAPI.SaveEventTypes(eventTypes)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvtType)
                End Try
            End Sub


        End Class
End Namespace
