' Wraps the calendar event API for deleting, loading, saving and listing events. Every method
' keeps the same order of steps: it sets the calendarEvtAPI field from Me.CalendarEvtAPIInstance,
' forwards its arguments unchanged to the matching calendarEvtAPI method, and in a Finally block
' calls restoreActualUserID with InstanceType.CalendarEvt. Because there is no Catch, any
' exception from the wrapped call still propagates to the caller after that Finally step has run.
' Nothing here caches, validates or transforms data; results come straight from calendarEvtAPI.
Option Strict On
Option Explicit On

Imports System.Configuration


Namespace API.Calendar
        Public Class CalendarEvent
            Inherits Common

            ''' <summary>
            ''' Deletes Calendar event from ek_calendarEvent_tbl by clearing its metadata and setting its status to deleted.  
            ''' </summary>
            ''' <param name="EventID"></param>
            Public Overloads Sub DeleteEvent(ByVal EventID As Long)
                Try
                    ' The field is reassigned on each call rather than reused from an earlier one.
                    calendarEvtAPI = Me.CalendarEvtAPIInstance
                    calendarEvtAPI.DeleteEvent(EventID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvt)
                End Try
            End Sub

            ''' <summary>
            '''  Returns a CalendarEvent object
            ''' </summary>
            ''' <param name="EventID">Long</param>
            ''' <returns>CalendarEventData</returns>
            Public Overloads Function LoadEvent(ByVal EventID As Long) As CalendarEventData
                Try
                    calendarEvtAPI = Me.CalendarEvtAPIInstance
                    Return calendarEvtAPI.LoadEvent(EventID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvt)
                End Try
            End Function

            ''' <summary>
            ''' When associatedIDs is omitted it defaults to an empty string, which is forwarded as
            ''' is. The Long result is whatever calendarEvtAPI.SaveEvent returns.
            ''' </summary>
            Public Overloads Function SaveEvent(ByVal CalEvent As CalendarEventData, Optional ByVal associatedIDs As String = "") As Long
                Try
                    calendarEvtAPI = Me.CalendarEvtAPIInstance
                    Return calendarEvtAPI.SaveEvent(CalEvent, associatedIDs)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvt)
                End Try
            End Function

            ''' <summary>
            '''  Returns a List(of (Of (CalendarEventData)))
            ''' </summary>
            ''' <param name="calendarID">long of the id to load</param>
            ''' <returns>List(of (Of (CalendarEventData)))</returns>
            Public Overloads Function LoadAllEvents(ByVal calendarID As Long) As List(Of CalendarEventData)
                Try
                    calendarEvtAPI = Me.CalendarEvtAPIInstance
                    Return calendarEvtAPI.LoadAllEvents(calendarID)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvt)
                End Try
            End Function

            ''' <summary>
            ''' This overload narrows the listing by startDate and endDate, passing both DateTime
            ''' values through without trimming them to day boundaries or converting time zones;
            ''' that is left to calendarEvtAPI.LoadAllEvents.
            ''' </summary>
            Public Overloads Function LoadAllEvents(ByVal calendarID As Long, ByVal startDate As DateTime, ByVal endDate As DateTime) As List(Of CalendarEventData)
                Try
                    calendarEvtAPI = Me.CalendarEvtAPIInstance
                    Return calendarEvtAPI.LoadAllEvents(calendarID, startDate, endDate)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.CalendarEvt)
                End Try
            End Function

        End Class
End Namespace
