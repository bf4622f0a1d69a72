' Reads and writes calendar, event and event-type rows with parameterized SQL sent through ExecSQL
' and ExecSQLReturnDR, which come from EkLibraryRW. Each query opens a data reader and folds its
' rows into a comma-separated string, a Long, or a VB Collection keyed by string names. A Finally
' block closes the reader. Writes take their values from keyed Collections or plain IDs, and event
' types are tied to events through the bridge table calendar_ev_to_ev_type_tbl. The calendar and
' event-type reads filter on m_RequestInfo.ContentLanguage unless it is -1, and
' GetAllCalendarsInfo repairs calendars whose language is null through FixCalendarContentLanguage.
' Exceptions are passed to EkException.ThrowException.
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

#Region "Calendars"
    ''' <summary>
    ''' Gets the start and end times of all events associated with a given recurrence ID.
    ''' </summary>
    ''' <param name="InpRecursID"></param>
    ''' <returns>A list of start and end times as string.</returns>
    ''' <remarks></remarks>
    Public Function GetDatesForRecursionID(ByVal InpRecursID As Long) As String
        ' The result alternates start and end values in start-time order, so two events give
        ' "s1,e1,s2,e2". When no event has this recurrence ID the result is "".
        Dim strSQL As String
        Dim dr As IDataReader = Nothing
        Dim tmpItem As String = ""

        Try
            strSQL = "select event_start_time, event_end_time from calendar_event_tbl where event_recur_id = @eventRecurId order by event_start_time "

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("eventRecurId", InpRecursID, DbType.Int64))

            dr = ExecSQLReturnDR(strSQL, param)

            tmpItem = ""
            If dr.Read() Then
                Do
                    ' Each row appends both times followed by a comma, and the & operator turns
                    ' each reader value into a string by default conversion.
                    tmpItem = tmpItem & dr("event_start_time") & "," & dr("event_end_time") & ","
                Loop While (dr.Read())
                ' Removes the single trailing comma left by the last row. This runs only when at
                ' least one row was read, so the string is never empty here.
                tmpItem = Strings.Left(tmpItem, Strings.Len(tmpItem) - 1)
            End If
            Return (tmpItem)
        Catch ex As Exception
            ' If ThrowException returns instead of throwing, execution reaches the final Return
            ' and yields whatever tmpItem held when the error occurred.
            EkException.ThrowException(ex)
        Finally
            ' Finally runs before the function exits, including after the Return above, so the
            ' reader is closed on every path.
            If Not dr Is Nothing Then
                dr.Close()
            End If
            dr = Nothing
        End Try
        Return tmpItem
    End Function
    ''' <summary>
    ''' Deletes the event type record from the database given the ID.
    ''' </summary>
    ''' <param name="EventTypeID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteEventTypeByID(ByVal EventTypeID As Long) As Boolean
        ' One parameter list carrying @eventTypeId serves both delete statements.
        Dim strSQL As String
        Dim param As List(Of SqlParameter) = New List(Of SqlParameter)()

        Try
            param.Add(SqlDbParameter.SqlInParameter("eventTypeId", EventTypeID, DbType.Int64))
            ' First, clear link table
            strSQL = "delete from calendar_ev_to_ev_type_tbl where ev_type_id=@eventTypeId"
            ' Bridge rows are deleted before the type row, so no link is left pointing at a
            ' removed event type.
            ExecSQL(strSQL, param)
            strSQL = "delete from calendar_ev_type_tbl where ev_type_id=@eventTypeId"
            ExecSQL(strSQL, param)


            ' Returns False even when both deletes succeed. Failures are reported only through
            ' ThrowException.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Deletes all events associated with a CalID and Recursion ID
    ''' </summary>
    ''' <param name="recurID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteEventsByRecurID(ByVal recurID As Long) As Boolean
        ' Only the recurrence ID filters this delete, so every event in the series is removed
        ' whatever calendar it belongs to. Rows in the bridge table are not touched.
        Try
            Dim strSQL As String = "DELETE FROM calendar_event_tbl WHERE event_recur_id = @eventRecurId"

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("eventRecurId", recurID, DbType.Int64))

            ExecSQL(strSQL, param)
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Adds an event type given the correct collection of properties.
    ''' </summary>
    ''' <param name="EvTypeObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddCalendarEventType(ByRef EvTypeObj As Collection) As Boolean

        Try
            ' The value from GetTableMaxID is used unchanged as the key of the new row, and it is
            ' later written back into EvTypeObj.
            Dim EventTypeID As Long = GetTableMaxID("calendar_ev_type_tbl")
            Dim strSQL As String = "INSERT INTO calendar_ev_type_tbl (ev_type_id, content_language, ev_type_name, calendar_id) "
            strSQL &= "values (@ev_type_id, @content_language, @ev_type_name, @calendar_id)"
            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("ev_type_id", EventTypeID, DbType.Int64))
            ' The language comes from the current request, not from EvTypeObj.
            param.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage, DbType.Int64))
            ' The name is passed through GetDbString, and the parameter is sized to the length of
            ' that result.
            param.Add(SqlDbParameter.SqlInParameter("ev_type_name", GetDbString(CStr(EvTypeObj("EventTypeName"))), DbType.String, GetDbString(CStr(EvTypeObj("EventTypeName"))).Length))
            param.Add(SqlDbParameter.SqlInParameter("calendar_id", EvTypeObj("CalendarID"), DbType.Int64))
            ExecSQL(strSQL, param)

            ' Collection.Add throws on a duplicate key, so any old EventTypeID entry is removed
            ' before the new ID is written back for the caller.
            If DoesKeyExist(EvTypeObj, "EventTypeID") Then
                EvTypeObj.Remove("EventTypeID")
            End If
            ' VB Collection.Add takes the item first and the key second. After this call the
            ' caller's collection carries the ID of the inserted row.
            EvTypeObj.Add(EventTypeID, "EventTypeID")

            ' The same remove-then-add step records the language actually stored. After it,
            ' EvTypeObj has the same keys GetEventTypeByID returns.
            If DoesKeyExist(EvTypeObj, "ContentLanguage") Then
                EvTypeObj.Remove("ContentLanguage")
            End If
            EvTypeObj.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")

            ' Returns False on success, in the same way as the other write methods here.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Clears the event types associated with a given event in calendar_ev_to_ev_type_tbl
    ''' </summary>
    ''' <param name="InEventID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ClearEvTypesForEvent(ByVal InEventID As Long) As Boolean
        ' Deletes every event-type link for the event. The event row and the event-type rows stay
        ' in place.
        Try
            Dim strSQL As String = "delete from calendar_ev_to_ev_type_tbl where event_id = @eventId"

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("eventId", InEventID, DbType.Int64))

            ExecSQL(strSQL, param)
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Adds an event type id to an event in the bridge table calendar_ev_to_ev_type_tbl
    ''' </summary>
    ''' <param name="InEvTypeID"></param>
    ''' <param name="InEventID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddEvTypeIDToEvent(ByVal InEvTypeID As Long, ByVal InEventID As Long) As Boolean
        ' Checks for an existing link before inserting, so a repeated call with the same pair adds
        ' no second bridge row.
        Dim strAddLink As Boolean
        Dim strSQL As String
        Dim dr As IDataReader = Nothing
        Dim param As List(Of SqlParameter) = New List(Of SqlParameter)

        Try
            strSQL = "select * from calendar_ev_to_ev_type_tbl where ev_type_id = @evTypeId and event_id = @eventId"

            param.Add(SqlDbParameter.SqlInParameter("evTypeId", InEvTypeID, DbType.Int64))
            param.Add(SqlDbParameter.SqlInParameter("eventId", InEventID, DbType.Int64))

            ' The reader stays open through the insert below and is closed only in Finally.
            dr = ExecSQLReturnDR(strSQL, param)

            ' Any row at all means the pair is already linked, so no insert is needed.
            If dr.Read() Then
                strAddLink = False
            Else
                strAddLink = True
            End If

            If strAddLink = True Then
                strSQL = "INSERT INTO calendar_ev_to_ev_type_tbl (ev_type_id, event_id) values (@evTypeId, @eventId)"
                ' The insert gets a new parameter list that holds the same two values, rather than
                ' reusing the list from the select.
                param = New List(Of SqlParameter)
                param.Add(SqlDbParameter.SqlInParameter("evTypeId", InEvTypeID, DbType.Int64))
                param.Add(SqlDbParameter.SqlInParameter("eventId", InEventID, DbType.Int64))


                ExecSQL(strSQL, param)
            End If

            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            dr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gets the RecurID associated with a given event.
    ''' </summary>
    ''' <param name="EventID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRecurIDByEventID(ByVal EventID As Long) As Long
        ' Returns 0 when the event does not exist. If several rows match, the loop keeps the last
        ' one.
        Dim dr As IDataReader = Nothing
        Dim RecurID As Long
        Dim strSQL As String
        Try
            strSQL = "select event_recur_id from calendar_event_tbl where event_id = @eventId"

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("eventId", EventID, DbType.Int64))

            dr = ExecSQLReturnDR(strSQL, param)

            RecurID = 0
            While dr.Read()
                ' CLng throws on a DBNull recurrence value, and that exception goes to
                ' ThrowException.
                RecurID = CLng(dr("event_recur_id"))
            End While
            Return (RecurID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If Not (dr Is Nothing) Then
                dr.Close()
            End If
            dr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gets the information associated with an event type ID.
    ''' </summary>
    ''' <param name="EventTypeID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEventTypeByID(ByRef EventTypeID As Long) As Collection
        ' EventTypeID is passed ByRef but is never assigned in this method.
        Dim strSQL As String
        Dim dr As IDataReader = Nothing
        Dim EventType As Collection = Nothing
        Dim param As List(Of SqlParameter) = New List(Of SqlParameter)

        Try
            strSQL = "select ev_type_id, ev_type_name, content_language, calendar_id from calendar_ev_type_tbl where ev_type_id = @eventTypeId"

            ' With ContentLanguage equal to -1 no language filter is added, so a type stored in
            ' several languages can match more than once.
            If m_RequestInfo.ContentLanguage <> -1 Then
                strSQL = strSQL & " and content_language = @contentLanguage"
                param.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64))
            End If
            param.Add(SqlDbParameter.SqlInParameter("eventTypeId", EventTypeID, DbType.Int64))
            dr = ExecSQLReturnDR(strSQL, param)

            If dr.Read Then
                ' Each row replaces EventType with a new Collection, so when several rows match
                ' only the last one is returned.
                Do
                    EventType = New Collection()
                    ' The keys EventTypeID, EventTypeName, CalendarID and ContentLanguage match
                    ' the ones AddCalendarEventType reads and writes back.
                    EventType.Add(ReadDbLongNumber(dr("ev_type_id"), 0), "EventTypeID")
                    EventType.Add(ReadDbString(dr("ev_type_name")), "EventTypeName")
                    EventType.Add(ReadDbLongNumber(dr("calendar_id"), 0), "CalendarID")
                    EventType.Add(ReadDbWholeNumber(dr("content_language")), "ContentLanguage")
                Loop While dr.Read
            Else
                ' The result is Nothing when no row matches, so callers must check before reading
                ' keys.
                EventType = Nothing
            End If
            Return EventType
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            dr = Nothing
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns all the currently used modules as calendars.
    ''' </summary>
    ''' <param name="orderByField"></param>
    ''' <returns>A collection of calendar collections.</returns>
    ''' <remarks></remarks>
    Public Function GetAllCalendarsInfo(Optional ByVal orderByField As String = "calendar_id", Optional ByVal ignoreLang As Boolean = False) As Collection
        ' Returns a Collection of per-calendar Collections, in the order given by orderByField. It
        ' is empty when no calendar matches.
        Dim strSQL As String
        Dim dr As IDataReader = Nothing
        Dim Calendars As New Collection
        Dim Calendar As New Collection
        Dim CalsFixContentLanguage As String = ""
        Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
        Try

            strSQL = "SELECT calendar_id,calendar_title,calendar_description,show_weekend,root_folder_id " & _
                ",table_height,table_width, content_language, location_label, start_label, end_label " & _
                ", forward_only, ev_type_avail, ev_type_req, ev_type_label , long_desc_avail, ev_type_instruct" & _
                    ", ev_type_showall FROM calendar_tbl"

            ' The language filter is skipped when the request language is -1 or when ignoreLang is
            ' True.
            If Not (m_RequestInfo.ContentLanguage = -1) And Not ignoreLang Then
                strSQL = strSQL & " where content_language = @contentLanguage"
                param.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64))
            End If
            If (orderByField = "") Then
                orderByField = "calendar_id"
            End If
            ' orderByField is joined into the SQL text directly, so only letters, digits,
            ' underscore, dot, comma and space are accepted. For example, "calendar_title desc"
            ' passes, while any value with a quote or a semicolon falls back to calendar_id.
            If Not System.Text.RegularExpressions.Regex.IsMatch(orderByField, "^[A-Za-z0-9_., ]*$") Then
                orderByField = "calendar_id"
            End If
            strSQL = strSQL + " order by " & orderByField

            dr = ExecSQLReturnDR(strSQL, param)

            ' A single Calendar collection is filled for each row, added to Calendars, and then
            ' replaced with a new one, so entries never share a collection.
            While (dr.Read())
                Calendar.Add(Convert.ToInt64(dr("calendar_id")), "CalendarID")
                ' A null language is not returned as-is. The calendar ID is queued for repair, and
                ' the request's default language stands in for it in the result.
                If (Not IsDBNull(dr("content_language"))) Then
                    Calendar.Add(CType(dr("content_language"), Integer), "ContentLanguage")
                Else
                    If CalsFixContentLanguage = "" Then
                        ' Calendar("CalendarID") is the Int64 added just above, and assigning it
                        ' to a String converts it. For example, null-language calendars 4 and 9
                        ' build the list "4,9".
                        CalsFixContentLanguage = Calendar("CalendarID")
                    Else
                        CalsFixContentLanguage = CalsFixContentLanguage & "," & Calendar("CalendarID")
                    End If
                    Calendar.Add(m_RequestInfo.DefaultContentLanguage, "ContentLanguage")
                End If
                Calendar.Add(ReadDbString(dr("calendar_title")), "CalendarTitle")
                Calendar.Add(ReadDbString(dr("calendar_description")), "CalendarDescription")
                Calendar.Add(CType(dr("show_weekend"), Boolean), "ShowWeekend")
                Calendar.Add(Convert.ToInt64(dr("root_folder_id")), "RootFolderID")
                Calendar.Add(CType(dr("table_height"), Integer), "TableHeight")
                Calendar.Add(CType(dr("table_width"), Integer), "TableWidth")
                Calendar.Add(ReadDbString(dr("location_label")), "LocationLabel")
                ' Unlike the other keys, these two use the column names. UpdateCalendarById reads
                ' StartLabel and EndLabel instead.
                Calendar.Add(ReadDbString(dr("start_label")), "start_label")
                Calendar.Add(ReadDbString(dr("end_label")), "end_label")
                Calendar.Add(CType(dr("forward_only"), Integer), "ForwardOnly")
                Calendar.Add(ReadDbWholeNumber(dr("ev_type_avail")), "AvailEvType")
                Calendar.Add(ReadDbWholeNumber(dr("ev_type_req")), "ReqEvType")
                Calendar.Add(ReadDbString(dr("ev_type_label")), "EventTypeLabel")
                Calendars.Add(Calendar)
                Calendar = New Collection
            End While

            ' The repair runs once, after every row has been read, for all null-language calendars
            ' together. The reader is still open at this point and is closed only in Finally.
            If (CalsFixContentLanguage.Trim <> String.Empty) Then
                FixCalendarContentLanguage(CalsFixContentLanguage)
            End If

            Return Calendars
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If Not (IsNothing(dr)) Then
                dr.Close()
                dr = Nothing
            End If
            Calendar = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Sets content_language to the request's default language for every calendar ID in the
    ''' comma-separated list. Any exception is swallowed, so a failed repair does not change what
    ''' GetAllCalendarsInfo returns.
    ''' </summary>
    Private Sub FixCalendarContentLanguage(ByVal CalsFixContentLanguage As String)
        Try
            Dim strSQL As String
            strSQL = "UPDATE calendar_tbl SET content_language = @contentLanguage"
            ' The ID list is inserted into the IN clause as text, after GetDbString, because a
            ' single parameter cannot carry a list of values.
            strSQL &= " WHERE calendar_id in (" & GetDbString(CalsFixContentLanguage) & ")"

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.DefaultContentLanguage, DbType.Int64))

            ExecSQL(strSQL, param)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Updates the calendar information to the chosen calendar.
    ''' </summary>
    ''' <param name="calObj"></param>
    ''' <returns>The ID of the updated calendar.</returns>
    ''' <remarks></remarks>
    Public Function UpdateCalendarById(ByVal calObj As Collection) As Long
        ' The main update matches on both calendar ID and the request's content language, so only
        ' the row for that language is changed.
        Try
            Dim strSQL As String
            strSQL = "UPDATE calendar_tbl " & _
                     " Set calendar_title = " & _
                     "@calendarTitle" & _
                     ", calendar_description = @calendarDescription" & _
                     ", root_folder_id = @rootFolderId" & _
                     ", show_weekend= @showWeekend" & _
                     ", table_height = @tableHeight" & _
                     ", table_width = @tableWidth" & _
                     ", location_label = @locationLabel" & _
                     ", start_label = @startLabel" & _
                     ", end_label = @endLabel" & _
                     ", forward_only = @forwardOnly" & _
                     ", ev_type_avail = @evTypeAvail" & _
                     ", ev_type_req = @evTypeReq" & _
                     ", ev_type_label = @evTypeLabel" & _
                     ", long_desc_avail = @longDescAvail" & _
                     ", ev_type_instruct = @evTypeInstruct" & _
                     ", ev_type_showall = @evTypeShowall" & _
                     " WHERE calendar_id = @calendarId and content_language = @contentLanguage"

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            ' Text values go through GetDbString. Some are sized to the resulting length, while
            ' the labels are sent without a size.
            param.Add(SqlDbParameter.SqlInParameter("calendarTitle", GetDbString(CStr(calObj("CalendarTitle"))), DbType.String, GetDbString(CStr(calObj("CalendarTitle"))).Length))
            param.Add(SqlDbParameter.SqlInParameter("calendarDescription", GetDbString(CStr(calObj("CalendarDescription"))), DbType.String, GetDbString(CStr(calObj("CalendarDescription"))).Length))
            ' A key missing from calObj throws at its lookup, and that exception reaches
            ' ThrowException before any statement runs.
            param.Add(SqlDbParameter.SqlInParameter("rootFolderId", Convert.ToInt64(calObj("RootFolderID")), DbType.Int64))
            param.Add(SqlDbParameter.SqlInParameter("showWeekend", calObj("ShowWeekEnd"), DbType.String))
            param.Add(SqlDbParameter.SqlInParameter("tableHeight", CInt(calObj("TableHeight")), DbType.String))
            param.Add(SqlDbParameter.SqlInParameter("tableWidth", calObj("TableWidth"), DbType.String))
            param.Add(SqlDbParameter.SqlInParameter("locationLabel", GetDbString(CStr(calObj("LocationLabel"))), DbType.String))
            param.Add(SqlDbParameter.SqlInParameter("startLabel", GetDbString(CStr(calObj("StartLabel"))), DbType.String))
            param.Add(SqlDbParameter.SqlInParameter("endLabel", GetDbString(CStr(calObj("EndLabel"))), DbType.String))
            param.Add(SqlDbParameter.SqlInParameter("forwardOnly", CInt(calObj("ForwardOnly")), DbType.Int32))
            param.Add(SqlDbParameter.SqlInParameter("evTypeAvail", CInt(calObj("AvailEvType")), DbType.Int32))
            param.Add(SqlDbParameter.SqlInParameter("evTypeReq", CInt(calObj("ReqEvType")), DbType.Int32))
            param.Add(SqlDbParameter.SqlInParameter("evTypeLabel", GetDbString(CStr(calObj("EventTypeLabel"))), DbType.String, GetDbString(CStr(calObj("EventTypeLabel"))).Length))
            param.Add(SqlDbParameter.SqlInParameter("longDescAvail", CInt(calObj("LongDescriptionAvail")), DbType.Int64))
            param.Add(SqlDbParameter.SqlInParameter("evTypeInstruct", GetDbString(CStr(calObj("EvTypeInstruct"))), DbType.String, GetDbString(CStr(calObj("EvTypeInstruct"))).Length))
            param.Add(SqlDbParameter.SqlInParameter("evTypeShowall", GetDbString(CStr(calObj("EvTypeShowAll"))), DbType.String, GetDbString(CStr(calObj("EvTypeShowAll"))).Length))
            param.Add(SqlDbParameter.SqlInParameter("calendarId", Convert.ToInt64(calObj("CalendarID")), DbType.Int64))
            param.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))

            ExecSQL(strSQL, param)
            ' This second update matches on calendar ID alone, so the root folder is applied to
            ' the rows for every language of the calendar.
            strSQL = "update calendar_tbl set root_folder_id = @rootFolderId where calendar_id = @calendarId"

            param = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("rootFolderId", CLng(calObj("RootFolderID")), DbType.Int64))
            param.Add(SqlDbParameter.SqlInParameter("calendarId", calObj("CalendarID"), DbType.Int64))

            ExecSQL(strSQL, param)
            ' Returns the ID read from calObj, not a value read back from the database.
            Return CLng(calObj("CalendarID"))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Gets a list of all the ids of associated events given a recurrence ID
    ''' </summary>
    ''' <param name="InpRecursID"></param>
    ''' <returns>A list of Ids as string.</returns>
    ''' <remarks></remarks>
    Public Function GetAssociatedByRecursionID(ByVal InpRecursID As Long) As String
        ' Joins the event IDs of the series with commas, for example "12,15,18", or returns ""
        ' when none exist. There is no ORDER BY, so the ID order is whatever the database returns.
        Dim strSQL As String
        Dim dr As IDataReader = Nothing
        Dim tmpItem As String = ""

        Try
            strSQL = "select event_id from calendar_event_tbl where event_recur_id = @eventRecurId"

            Dim param As List(Of SqlParameter) = New List(Of SqlParameter)
            param.Add(SqlDbParameter.SqlInParameter("eventRecurId", InpRecursID, DbType.Int64))

            dr = ExecSQLReturnDR(strSQL, param)

            tmpItem = ""
            If dr.Read() Then
                Do
                    tmpItem = tmpItem & dr("event_id") & ","
                Loop While (dr.Read())
                ' Removes the trailing comma added after the last ID. This runs only when at least
                ' one row was read.
                tmpItem = Strings.Left(tmpItem, Strings.Len(tmpItem) - 1)
            End If
            Return (tmpItem)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
            dr = Nothing
        End Try
        Return tmpItem
    End Function

#End Region
End Class
