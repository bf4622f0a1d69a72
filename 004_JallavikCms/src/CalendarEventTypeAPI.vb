' Loads, saves and deletes calendar event types by filling and reading keyed VB Collections that
' are exchanged with the EkModuleRef object inherited from CommonApi. Each load copies the
' EventTypeID, EventTypeName, CalendarID and ContentLanguage entries into CalendarEventTypeData
' objects, resolving the language ID through the SiteAPI instance that each API object creates.
' SaveEventTypes passes each non-null element to SaveEventType, which chooses between add and
' update by whether the id is 0. Every public method catches any exception and throws a new one
' whose message is prefixed with the class and method name, so the original exception type and
' stack trace are not passed on.
Imports Jallavik.Cms.Common

Public Class CalendarEventTypeAPI
    Inherits CommonApi
    ''' <summary>
    ''' Created once for each API instance and used only to turn ContentLanguage IDs into language
    ''' objects.
    ''' </summary>
    Private m_siteRef As New SiteAPI()
    Private m_RequestInfo As Common.EkRequestInformation

    Public Sub New()
        MyBase.New()
    End Sub
    Public Function LoadEventTypeById(ByVal eventTypeId As Long) As CalendarEventTypeData
        Dim objCalendarEventType As New CalendarEventTypeData()
        Dim itmColl As New Collection

        Try
            itmColl = EkModuleRef.GetEventTypeByID(eventTypeId)
            ' An empty result keeps the defaults of the new CalendarEventTypeData, so an unknown
            ' ID returns an object rather than Nothing.
            If itmColl.Count > 0 Then
                objCalendarEventType.id = itmColl.Item("EventTypeID")
                objCalendarEventType.Name = itmColl.Item("EventTypeName")
                objCalendarEventType.CalendarId = itmColl.Item("CalendarID")
                objCalendarEventType.Language = m_siteRef.GetLanguageById(itmColl.Item("ContentLanguage"))
            End If

            Return objCalendarEventType
        Catch ex As Exception
            Throw New Exception("CalendarEventTypeAPI->LoadEventTypeById" & ex.Message)
        End Try
    End Function
    Public Function LoadEventTypesByCalendarId(ByVal calendarId As Long) As CalendarEventTypeData()

        Try
            Dim ary() As CalendarEventTypeData
            Dim itmColl As New Collection()
            Dim objTempColl As New Collection

            ' The result is a Collection of per-row Collections, and the loop reads each row's
            ' entries by key.
            objTempColl = EkModuleRef.GetEventTypesByCalendarID(calendarId)

            If Not objTempColl Is Nothing Then
                ' Collection indexes start at 1 and array indexes at 0, so row i goes into slot i
                ' - 1. For 3 rows the array runs 0 to 2, and rows 1, 2 and 3 fill slots 0, 1 and
                ' 2. An empty Collection gives ReDim ary(-1), which is an array of length zero.
                ReDim ary(objTempColl.Count - 1)
                Dim i As Integer
                For i = 1 To objTempColl.Count
                    ary(i - 1) = New CalendarEventTypeData
                    ary(i - 1).id = objTempColl.Item(i).Item("EventTypeID")
                    ary(i - 1).Language = m_siteRef.GetLanguageById(objTempColl.Item(i).Item("ContentLanguage"))
                    ary(i - 1).Name = objTempColl.Item(i).Item("EventTypeName")
                    ' CalendarId is taken from the argument rather than from the row data.
                    ary(i - 1).CalendarId = calendarId
                Next
            Else
                ' The Catch below catches this exception and wraps it again, so callers see the
                ' outer prefix followed by this message.
                Throw New Exception("CalendarEventTypeAPI->LoadEventTypesByCalendarId - no event types for calendar ID " & calendarId)
            End If
            Return ary
        Catch ex As Exception
            Throw New Exception("CalendarEventTypeAPI->LoadEventTypesByCalendarId" & ex.Message)
        End Try
    End Function
    Public Function SaveEventType(ByVal eventType As CalendarEventTypeData) As CalendarEventTypeData
        Dim objCalendarEventType As New CalendarEventTypeData()

        Try
            Dim itmColl = New Collection()
            Dim errorCode As Boolean = True
            itmColl.Add(eventType.CalendarId, "CalendarID", Nothing, Nothing)
            itmColl.Add(eventType.Name, "EventTypeName", Nothing, Nothing)

            ' An id of 0 marks a new event type, for which only CalendarID and EventTypeName are
            ' sent to the add call. An update also sends EventTypeID.
            If eventType.id = 0 Then
                errorCode = EkModuleRef.AddCalendarEventType(itmColl)
            Else
                itmColl.Add(eventType.id, "EventTypeID", Nothing, Nothing)
                errorCode = EkModuleRef.UpdateCalendarEventType(itmColl)
            End If
            ' The Boolean returned by the module call is read as an error flag. Only False copies
            ' entries from itmColl into the result; otherwise the empty CalendarEventTypeData
            ' created at the top is returned.
            If (errorCode = False) Then
                objCalendarEventType.id = itmColl.Item("EventTypeID")
                objCalendarEventType.Name = itmColl.Item("EventTypeName")
                objCalendarEventType.CalendarId = itmColl.Item("CalendarID")
                objCalendarEventType.Language = m_siteRef.GetLanguageById(itmColl.Item("ContentLanguage"))
            End If
        Catch ex As Exception
            Throw New Exception("CalendarEventTypeAPI->SaveEventType: " & ex.Message)
        End Try
        Return objCalendarEventType
    End Function
    Public Sub SaveEventTypes(ByVal eventTypes As CalendarEventTypeData())
        Try
            Dim eventTypeToSave As CalendarEventTypeData = Nothing
            ' Entries that are Nothing are skipped, and the saved objects that SaveEventType
            ' returns are discarded. The first failing save ends the loop, so earlier items stay
            ' saved and later ones are never tried.
            For Each eventTypeToSave In eventTypes
                If Not eventTypeToSave Is Nothing Then
                    SaveEventType(eventTypeToSave)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("CalendarEventTypeAPI->SaveEventTypes: " & ex.Message)
        End Try
    End Sub
    Public Sub DeleteEventTypeById(ByVal eventTypeId As Long, ByVal calendarId As Long)
        Try
            Dim itmColl = New Collection()
            itmColl.Add(eventTypeId, "EventTypeID", Nothing, Nothing)
            itmColl.Add(calendarId, "CalendarID", Nothing, Nothing)
            ' Both IDs are sent together in one keyed Collection, and the call's result is not
            ' used.
            EkModuleRef.DeleteCalendarEventType(itmColl)

        Catch ex As Exception
            Throw New Exception("CalendarEventTypeAPI->DeleteEventTypeById: " & ex.Message)
        End Try
    End Sub

End Class
