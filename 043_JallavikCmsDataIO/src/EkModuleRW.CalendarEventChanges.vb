' Writes calendar data to the database for EkModuleRW: it updates one event, inserts single or
' recurring events, and deletes events or whole calendars. Each method reads its values from a
' Collection keyed by names such as "StartTime" or "EventTitle". It builds a parameterized SQL
' statement and hands it, with a list of SqlParameter objects, to the base class ExecSQL helpers.
' On SQL Server the long description is written inside the main statement; other providers handle
' it after the main statement, through UpdateClobFields. The update, insert and event delete
' methods return False once their statements have run, and DeleteCalendarByID relies on that
' result from DeleteAllEvtsByCalID before it removes the calendar row.
#Region "Imports"

Option Explicit On
Imports System.Web
Imports System.Drawing
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms
#End Region

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

#Region "Member Variables"

#End Region

#Region "Calendar"
    ''' <summary>
    ''' This function is used to update the selected event information by Event ID.
    ''' </summary>
    ''' <param name="EvtObj"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Function UpdateCalendarEvent(ByVal EvtObj As Collection) As Boolean
        ' Builds one UPDATE for calendar_event_tbl from EvtObj, matching the row by "EventID" and
        ' the request's content language, and adds optional columns only when the matching keys
        ' carry values. The keys StartTime, EventTitle, EventLocation, ShowStartTime, ShowEndTime,
        ' ContentID, UseQLink, LaunchNewBrowser, QLink, AuthorsFirstName, AuthorsLastName, EventID
        ' and LongDescription are read on every path. A missing key or a non-numeric value for a
        ' converted one therefore throws inside the Try.
        Dim SQLString As String
        Dim logcollection As Hashtable
        ' Parameters are matched to the SQL text by name, so the order they are added in does not
        ' need to follow the order of the SET list.
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)()

        ' event_year, event_month and event_day are taken from the parsed StartTime rather than
        ' from separate keys, so the three date columns match event_start_time; for example a
        ' start time on the 5th day of month 3 writes event_month 3 and event_day 5.
        Try
            ''Changes to remedy the issue where event dates were not consistent when updating the date for a recurring event.
            Dim eventDate As Date = Convert.ToDateTime(EvtObj("StartTime"))

            ' The SET list is assembled in pieces because event_end_time, event_recur_type and
            ' event_recur_id are included only conditionally, and the WHERE clause and long
            ' description handling depend on the database provider.
            SQLString = "UPDATE calendar_event_tbl "

            ''Parameters are needed for 2 queries, as such split parameter list out.

            SQLString &= " Set event_title = @event_title," _
            & "event_location = @event_location," _
            & "event_year = @event_year," _
            & "event_month = @event_month," _
            & "event_day = @event_day," _
            & "event_start_time = @event_start_time," _
            & "show_start_time= @show_start_time,"

            ' Len returns 0 for Nothing or an empty string, so a blank EndTime leaves
            ' event_end_time out of the SET list and the stored end time is kept; its parameter is
            ' added only in this branch so the SQL names and the list stay matched.
            If Len(EvtObj("EndTime")) <> 0 Then
                'EndTime in future may not have value
                SQLString &= "event_end_time = @event_end_time,"
                parameters.Add(SqlDbParameter.SqlInParameter("event_end_time", EvtObj("EndTime"),
                                                             DbType.DateTime, 8))
            End If

            ' content_language is set from @set_content_language, a name separate from the
            ' @content_language used in the WHERE clause, because the non-SQL Server path reuses
            ' that WHERE text with a fresh list holding only event_id and content_language.
            SQLString &= "show_end_time = @show_end_time," _
            & "content_id = @content_id," _
            & "content_language = @set_content_language," _
            & "use_qlink = @use_qlink," _
            & "launch_new_browser = @launch_new_browser," _
            & "qlink = @qlink," _
            & "authors_first_name = @authors_first_name," _
            & "authors_last_name = @authors_last_name"

            ' Recurrence columns are touched only when the key exists in EvtObj; a present but
            ' blank value passes Nothing as the value, while anything else goes through CInt, so
            ' "2" binds 2 and non-numeric text throws.
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(EvtObj, "RecursionTypeInt")) Then
                SQLString &= ",event_recur_type = @event_recur_type"
                If Trim(CStr(EvtObj("RecursionTypeInt"))) = "" Then
                    parameters.Add(
                        SqlDbParameter.SqlInParameter("event_recur_type", Nothing, DbType.Int32, 8))
                Else
                    parameters.Add(
                        SqlDbParameter.SqlInParameter("event_recur_type", CInt(EvtObj("RecursionTypeInt")),
                                                      DbType.Int32, 8))
                End If
            End If
            ' RecursionID follows the same rule as RecursionTypeInt: an absent key leaves
            ' event_recur_id unchanged, blank passes Nothing, and otherwise the CInt of the value
            ' is bound.
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(EvtObj, "RecursionID")) Then
                SQLString &= ",event_recur_id = @event_recur_id"
                If Trim(CStr(EvtObj("RecursionID"))) = "" Then
                    parameters.Add(
                        SqlDbParameter.SqlInParameter("event_recur_id", Nothing, DbType.Int32, 8))
                Else
                    parameters.Add(
                        SqlDbParameter.SqlInParameter("event_recur_id", CInt(EvtObj("RecursionID")), DbType.Int32,
                                                      8))
                End If
            End If

            Dim extraWhere As String = ""

            ' Kept as its own string because it is appended to the UPDATE in both provider
            ' branches and is also passed by itself to UpdateClobFields.
            extraWhere = " WHERE event_id = @event_id and content_language = @content_language"

            ' Each text parameter's size is the length of the GetDbString result, obtained by
            ' calling GetDbString a second time on the same CStr value.
            parameters.Add(SqlDbParameter.SqlInParameter("event_title",
                                                         EkFunctions.GetDbString(CStr(EvtObj("EventTitle"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("EventTitle"))).
                                                             Length))
            parameters.Add(
                SqlDbParameter.SqlInParameter("event_location", EkFunctions.GetDbString(CStr(EvtObj("EventLocation"))
                    ),
                                              DbType.String,
                                              EkFunctions.GetDbString(CStr(EvtObj("EventLocation"))).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("event_year", eventDate.Year, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_month", eventDate.Month, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_day", eventDate.Day, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_start_time", EvtObj("StartTime"), DbType.DateTime,
                                                         8))
            ' ShowStartTime, ShowEndTime, UseQLink and LaunchNewBrowser go through CInt and bind
            ' as Int32; numeric text such as "1" works, and a Boolean True becomes -1 under Visual
            ' Basic conversion rules.
            parameters.Add(SqlDbParameter.SqlInParameter("show_start_time", CInt(EvtObj("ShowStartTime")),
                                                         DbType.Int32, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("show_end_time", CInt(EvtObj("ShowEndTime")),
                                                         DbType.Int32, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("content_id", Convert.ToInt64(EvtObj("ContentID")),
                                                         DbType.Int64, 8))
            ' The language written to the row comes from the request, not from EvtObj, and is the
            ' same value the WHERE clause filters on.
            parameters.Add(SqlDbParameter.SqlInParameter("set_content_language", m_RequestInfo.ContentLanguage,
                                                         DbType.Int32, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("use_qlink", CInt(EvtObj("UseQLink")), DbType.Int32, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("launch_new_browser", CInt(EvtObj("LaunchNewBrowser")),
                                                         DbType.Int32, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("qlink",
                                                         EkFunctions.GetDbString(CStr(EvtObj("QLink"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("QLink"))).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("authors_first_name",
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsFirstName"))
                                                             ),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsFirstName"))).
                                                             Length))
            parameters.Add(SqlDbParameter.SqlInParameter("authors_last_name",
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsLastName"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsLastName"))).
                                                             Length))
            ' event_id and content_language feed the WHERE clause, so only this event's row in the
            ' current request language is updated; rows with the same event_id in other languages
            ' are left alone.
            parameters.Add(SqlDbParameter.SqlInParameter("event_id", Convert.ToInt64(EvtObj("EventID")),
                                                         DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage,
                                                         DbType.Int32, 8))

            ' On SQL Server the long description is one more SET column, appended before
            ' extraWhere so the WHERE clause stays at the end of the statement.
            If (m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.SqlServer) Then
                SQLString &= ", event_longdesc = @eventLongDesc"
                SQLString &= extraWhere
                ' Unlike the other text fields, GetDbString is called here with the extra
                ' arguments -1 and False, and the size is again the length of its result.
                parameters.Add(SqlDbParameter.SqlInParameter("eventLongDesc",
                                                             EkFunctions.GetDbString(CStr(EvtObj("LongDescription")), -1, False),
                                                             DbType.String,
                                                             EkFunctions.GetDbString(CStr(EvtObj("LongDescription")), -1, False).
                                                                 Length))
                MyBase.ExecSQL(SQLString, parameters)
            Else
                ' Any other provider first runs the UPDATE without event_longdesc, then writes
                ' that column in a second call.
                SQLString &= extraWhere

                MyBase.ExecSQL(SQLString, parameters)

                ' UpdateClobFields receives a Hashtable that maps the column name to the raw
                ' LongDescription text, the same WHERE text, and a new list holding just the two
                ' names that clause uses.
                logcollection = New Hashtable()
                EkFunctions.AddParamToHash(logcollection, "event_longdesc", CStr(EvtObj("LongDescription")))
                parameters = New System.Collections.Generic.List(Of SqlParameter)()
                parameters.Add(SqlDbParameter.SqlInParameter("event_id", Convert.ToInt64(EvtObj("EventID")),
                                                             DbType.Int64, 8))
                parameters.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage,
                                                             DbType.Int32, 8))
                ' Both statements address the same row, since the WHERE text and its values are
                ' identical.
                MyBase.UpdateClobFields("calendar_event_tbl", extraWhere, logcollection, parameters)
            End If


            ' False is the result on every path that completes; no branch returns True.
            Return (False)

        Catch ex As Exception
            ' Any failure, whether a missing key, a bad conversion or a database error, is handed
            ' to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary> 
    ''' finds max events id, and ADDs a calendar event to the table
    ''' </summary>
    ''' <param name="EvtObj"></param>
    ''' <returns>boolean</returns>
    Public Function AddCalendarEventRecursive(ByVal EvtObj As Collection, _
                                Optional ByRef returnID As Object = Nothing, _
                                Optional ByRef RecursID As Object = Nothing) As Boolean
        ' Inserts one calendar_event_tbl row belonging to a recurrence and hands back, ByRef, the
        ' new event_id in returnID and the recurrence id in RecursID. Unlike AddCalendarEvent, it
        ' derives year, month and day from StartTime and also writes event_recur_id,
        ' event_recur_type and event_longdesc.
        Dim SQLString As String
        Dim logcollection As Hashtable
        Dim Src As String
        Dim MyID As Long
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)()

        ' As in UpdateCalendarEvent, the date columns come from StartTime so they agree with
        ' event_start_time.
        Try
            ''Changes to remedy the issue where event dates were not consistent  when adding a recurring event.
            Dim eventDate As Date = Convert.ToDateTime(EvtObj("StartTime"))

            Src = "calendar_event_tbl"

            ' Passing -1 fetches a new recurrence id from GetTableMaxID("event_recur_id", 1); any
            ' other value is kept. Repeated calls that pass back the RecursID set by the first
            ' call therefore insert further rows under the same event_recur_id.
            If RecursID = -1 Then
                RecursID = GetTableMaxID("event_recur_id", 1)
            Else
                'RecursID does not change
            End If

            ' MyID becomes the new row's event_id and is handed back through returnID at the end.
            MyID = GetTableMaxID(Src, 1)

            ' All 21 columns are listed, so each of the 21 named parameters below has to be added
            ' on every path before ExecSQL; the end-time and long description branches each supply
            ' their parameters either way.
            SQLString = "INSERT INTO calendar_event_tbl(" & _
                    "event_id," & _
                    "calendar_id," & _
                    "event_title," & _
                    "event_location," & _
                    "event_year," & _
                    "event_month," & _
                    "event_day," & _
                    "event_start_time," & _
                    "show_start_time," & _
                    "event_end_time," & _
                    "show_end_time," & _
                    "content_id," & _
                    "content_language," & _
                    "use_qlink," & _
                    "launch_new_browser," & _
                    "qlink," & _
                    "authors_last_name," & _
                    "authors_first_name," & _
                    "event_recur_id," & _
                    "event_recur_type," & _
                    "event_longdesc" & _
                    ")VALUES(" & _
                    "@event_id, @calendar_id, @event_title, @event_location, @event_year, @event_month, @event_day, " & _
                    "@event_start_time, @show_start_time, @event_end_time, @show_end_time, @content_id, @content_language, @use_qlink, @launch_new_browser," & _
                    "@qlink, @authors_last_name, @authors_first_name, @event_recur_id, @event_recur_type, @event_longdesc)"

            parameters.Add(SqlDbParameter.SqlInParameter("event_id", MyID, DbType.Int64, 8))

            ' calendar_id ties the event to its calendar; DeleteAllEvtsByCalID removes events by
            ' this column.
            parameters.Add(
                SqlDbParameter.SqlInParameter("calendar_id", Convert.ToInt64(EvtObj("CalendarID")), DbType.Int64,
                                              8))

            parameters.Add(
                SqlDbParameter.SqlInParameter("event_title", EkFunctions.GetDbString(EvtObj("EventTitle")),
                                              DbType.String, EkFunctions.GetDbString(EvtObj("EventTitle")).Length))
            parameters.Add(
                SqlDbParameter.SqlInParameter("event_location", EkFunctions.GetDbString(EvtObj("EventLocation")),
                                              DbType.String,
                                              EkFunctions.GetDbString(CStr(EvtObj("EventLocation"))).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("event_year", eventDate.Year, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_month", eventDate.Month, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_day", eventDate.Day, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_start_time", EvtObj("StartTime"), DbType.DateTime,
                                                         8))
            ' Here the show flags bind as Int64, and ContentID, UseQLink and LaunchNewBrowser are
            ' passed unconverted, unlike the CInt Int32 values in UpdateCalendarEvent.
            parameters.Add(SqlDbParameter.SqlInParameter("show_start_time", CLng(EvtObj("ShowStartTime")),
                                                         DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("content_id", EvtObj("ContentID"), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("use_qlink", EvtObj("UseQLink"), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("launch_new_browser", EvtObj("LaunchNewBrowser"),
                                                         DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("qlink",
                                                         EkFunctions.GetDbString(CStr(EvtObj("QLink"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("QLink"))).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("authors_last_name",
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsLastName"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsLastName"))).
                                                             Length))
            parameters.Add(SqlDbParameter.SqlInParameter("authors_first_name",
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsFirstName"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsFirstName"))
                                                             ).Length))
            ' event_recur_id uses RecursID after the -1 substitution above; event_recur_type reads
            ' the RecursionType key, not the RecursionTypeInt key used by the update.
            parameters.Add(SqlDbParameter.SqlInParameter("event_recur_id", RecursID, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_recur_type", EvtObj("RecursionType"), DbType.Int64,
                                                         8))

            ' Without an EndTime the insert still names both end columns, so event_end_time gets
            ' Nothing and show_end_time gets 0; ShowEndTime is read and converted with CLng only
            ' when EndTime has a value.
            If Len(EvtObj("EndTime")) <> 0 Then
                parameters.Add(SqlDbParameter.SqlInParameter("event_end_time", EvtObj("EndTime"), DbType.DateTime,
                                                             8))
                parameters.Add(SqlDbParameter.SqlInParameter("show_end_time", CLng(EvtObj("ShowEndTime")),
                                                             DbType.Int64, 8))
            Else
                parameters.Add(SqlDbParameter.SqlInParameter("event_end_time", Nothing, DbType.DateTime, 8))
                parameters.Add(SqlDbParameter.SqlInParameter("show_end_time", 0, DbType.Int64, 8))
            End If
            ' A request ContentLanguage of -1 falls back to DefaultContentLanguage, and either
            ' value is passed through GetValidLanguage before binding.
            If (m_RequestInfo.ContentLanguage = -1) Then
                parameters.Add(
                    SqlDbParameter.SqlInParameter("content_language", GetValidLanguage(m_RequestInfo.DefaultContentLanguage), DbType.Int64, 8))
            Else
                parameters.Add(
                    SqlDbParameter.SqlInParameter("content_language", GetValidLanguage(m_RequestInfo.ContentLanguage), DbType.Int64, 8))
            End If

            ' SQL Server receives the long description directly in the INSERT; any other provider
            ' binds the string "empty_clob()" with size 15 here instead.
            If (m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.SqlServer) Then
                parameters.Add(SqlDbParameter.SqlInParameter("event_longdesc",
                                                             EkFunctions.GetDbString(CStr(EvtObj("LongDescription")), -1, False),
                                                             DbType.String,
                                                             EkFunctions.GetDbString(CStr(EvtObj("LongDescription")), -1, False).
                                                                 Length))
            Else
                parameters.Add(
                    SqlDbParameter.SqlInParameter("event_longdesc", "empty_clob()", DbType.String, 15))
            End If
            MyBase.ExecSQL(SQLString, parameters)

            ' Only Oracle gets the follow-up UpdateClobFields call, which writes LongDescription
            ' to the row matched by both the new event_id and its event_recur_id; the parameter
            ' names in this list carry a leading @, unlike the other lists.
            If (m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.Oracle) Then
                logcollection = New Hashtable()
                EkFunctions.AddParamToHash(logcollection, "event_longdesc", EvtObj("LongDescription"))
                parameters = New System.Collections.Generic.List(Of SqlClient.SqlParameter)
                parameters.Add(SqlDbParameter.SqlInParameter("@event_id", MyID, DbType.Int64, 8))
                parameters.Add(SqlDbParameter.SqlInParameter("@event_recur_id", RecursID, DbType.Int64, 8))
                Call UpdateClobFields("calendar_event_tbl", " where event_id=@event_id and event_recur_id=@event_recur_id", logcollection, parameters)
            End If
            ' returnID is set only after the insert and any Oracle text update finish without an
            ' exception, while RecursID may already hold a newly fetched id by then.
            returnID = MyID
            Return (False)

        Catch ex As Exception
            ' Failures from the id lookups, conversions or SQL calls are handed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' finds max events id, and ADDs a calendar event to the table
    ''' </summary>
    ''' <param name="EvtObj"></param>
    ''' <returns></returns>
    Public Function AddCalendarEvent(ByVal EvtObj As Collection, ByRef ReturnId As Long) As Boolean
        ' Inserts a single calendar event without recurrence or long description columns, handing
        ' the new event_id back through ReturnId. The date columns come from separate Year, Month
        ' and Day keys rather than from StartTime, so their agreement with event_start_time
        ' depends on the caller.
        Dim SQLString As String
        Dim Src As String
        Dim MyID As Long
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)()

        Try
            Src = "calendar_event_tbl"
            ' The new row's event_id comes from GetTableMaxID for calendar_event_tbl.
            MyID = GetTableMaxID(Src, 1)

            ' 18 columns are listed, and each has a matching named parameter added below; the
            ' end-time branch supplies both end parameters either way.
            SQLString = "INSERT INTO calendar_event_tbl(" & _
                    "event_id," & _
                    "calendar_id," & _
                    "event_title," & _
                    "event_location," & _
                    "event_year," & _
                    "event_month," & _
                    "event_day," & _
                    "event_start_time," & _
                    "show_start_time," & _
                    "event_end_time," & _
                    "show_end_time," & _
                    "content_id," & _
                    "content_language," & _
                    "use_qlink," & _
                    "launch_new_browser," & _
                    "qlink," & _
                    "authors_last_name," & _
                    "authors_first_name" & _
                    ") VALUES(" & _
                    "@event_id, @calendar_id, @event_title, @event_location, @event_year, @event_month, @event_day," & _
                    " @event_start_time, @show_start_time, @event_end_time, @show_end_time, @content_id, @content_language, @use_qlink, @launch_new_browser, " & _
                    "@qlink, @authors_last_name, @authors_first_name)"
            parameters.Add(SqlDbParameter.SqlInParameter("event_id", MyID, DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("calendar_id", CLng(EvtObj("CalendarID")), DbType.Int64, 8))
            parameters.Add(
                SqlDbParameter.SqlInParameter("event_title", EkFunctions.GetDbString(EvtObj("EventTitle")),
                                              DbType.String, EkFunctions.GetDbString(EvtObj("EventTitle")).Length))
            parameters.Add(
                SqlDbParameter.SqlInParameter("event_location", EkFunctions.GetDbString(EvtObj("EventLocation")),
                                              DbType.String,
                                              EkFunctions.GetDbString(CStr(EvtObj("EventLocation"))).Length))
            ' CInt on Year, Month and Day throws if a key is missing or its value is not numeric;
            ' a Month of "3" binds 3.
            parameters.Add(
                SqlDbParameter.SqlInParameter("event_year", CInt(EvtObj("Year")), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_month", CInt(EvtObj("Month")), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_day", CInt(EvtObj("Day")), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("event_start_time", EvtObj("StartTime"), DbType.DateTime,
                                                         8))
            parameters.Add(SqlDbParameter.SqlInParameter("show_start_time", CLng(EvtObj("ShowStartTime")),
                                                         DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("content_id", EvtObj("ContentID"), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("use_qlink", EvtObj("UseQLink"), DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("launch_new_browser", EvtObj("LaunchNewBrowser"),
                                                         DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("qlink",
                                                         EkFunctions.GetDbString(CStr(EvtObj("QLink"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("QLink"))).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("authors_last_name",
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsLastName"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsLastName"))).
                                                             Length))
            parameters.Add(SqlDbParameter.SqlInParameter("authors_first_name",
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsFirstName"))),
                                                         DbType.String,
                                                         EkFunctions.GetDbString(CStr(EvtObj("AuthorsFirstName"))
                                                             ).Length))

            ' The end-time handling matches AddCalendarEventRecursive: with a blank EndTime,
            ' event_end_time gets Nothing and show_end_time gets 0, and ShowEndTime is read only
            ' when EndTime has a value.
            If Len(EvtObj("EndTime")) <> 0 Then
                parameters.Add(SqlDbParameter.SqlInParameter("event_end_time", EvtObj("EndTime"), DbType.DateTime,
                                                             8))
                parameters.Add(SqlDbParameter.SqlInParameter("show_end_time", CLng(EvtObj("ShowEndTime")),
                                                             DbType.Int64, 8))
            Else
                parameters.Add(SqlDbParameter.SqlInParameter("event_end_time", Nothing, DbType.DateTime, 8))
                parameters.Add(SqlDbParameter.SqlInParameter("show_end_time", 0, DbType.Int64, 8))
            End If
            ' A language of -1 in the request falls back to DefaultContentLanguage, and both paths
            ' go through GetValidLanguage.
            If (m_RequestInfo.ContentLanguage = -1) Then
                parameters.Add(
                    SqlDbParameter.SqlInParameter("content_language", GetValidLanguage(m_RequestInfo.DefaultContentLanguage), DbType.Int64, 8))
            Else
                parameters.Add(
                    SqlDbParameter.SqlInParameter("content_language", GetValidLanguage(m_RequestInfo.ContentLanguage), DbType.Int64, 8))
            End If

            MyBase.ExecSQL(SQLString, parameters)
            ' ReturnId is assigned only after ExecSQL returns without an exception.
            ReturnId = MyID
            Return (False)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Removes a calendar's events and then the calendar row, returning False when a calendar row
    ''' was deleted and True otherwise. DeleteAllEvtsByCalID runs first, and its False result lets
    ''' the calendar delete go ahead. For example, an id whose calendar row is found returns False,
    ''' while an id with no matching row, or none in the current language, returns True.
    ''' </summary>
    Public Function DeleteCalendarByID(ByVal CalendarID As Long) As Boolean
        Dim SQLString As String
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)()

        Try
            'delete all events first
            If Not (DeleteAllEvtsByCalID(CalendarID)) Then
                ' The calendar DELETE is narrowed by language only when the request language is
                ' positive; a value of 0 or below removes the calendar row in every language,
                ' whereas the events were already deleted for all languages.
                SQLString = "DELETE FROM calendar_tbl WHERE calendar_id = @calendarId"
                'Adding check for content_language
                If m_objRI.ContentLanguage > 0 Then
                    SQLString &= " and content_language = @contentLanguage"
                    parameters.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_objRI.ContentLanguage,
                                                                 DbType.Int64, 8))
                End If

                ' calendarId is added after the optional contentLanguage, which works because
                ' parameters are matched by name.
                parameters.Add(SqlDbParameter.SqlInParameter("calendarId", CalendarID, DbType.Int64, 8))

                ' ExecSQLReturnRowChanged gives the affected row count; more than zero means the
                ' calendar row existed and was removed, which yields False.
                If MyBase.ExecSQLReturnRowChanged(SQLString, parameters) > 0 Then
                    DeleteCalendarByID = False
                Else
                    DeleteCalendarByID = True
                End If
            Else
                'has events, don't delete calendar
                DeleteCalendarByID = True
            End If

        Catch ex As Exception
            ' Errors from either delete are handed to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' calls ExecSQL to delete all events from table for specific calendar. Returns boolean
    ''' </summary>
    ''' <param name="CalendarID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeleteAllEvtsByCalID(ByVal CalendarID As Long) As Boolean
        ' Deletes every event row with the given calendar_id, in all languages, and returns False
        ' once ExecSQL completes, even when no rows matched; DeleteCalendarByID treats that False
        ' as permission to delete the calendar itself.
        Dim SQLString As String
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)()

        Try
            SQLString = "DELETE FROM calendar_event_tbl WHERE calendar_id = @calendarId"
            parameters.Add(SqlDbParameter.SqlInParameter("calendarId", Convert.ToInt64(CalendarID), DbType.Int64,
                                                         8))

            MyBase.ExecSQL(SQLString, parameters)
            DeleteAllEvtsByCalID = False

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Deletes every row with the given event_id regardless of content_language, unlike the update,
    ''' which filters by language, and returns False after ExecSQL completes whether or not a row
    ''' matched.
    ''' </summary>
    Public Function DeleteEventByID(ByVal EventID As Long) As Boolean
        Dim SQLString As String
        Dim parameters As New System.Collections.Generic.List(Of SqlParameter)()

        Try
            SQLString = "DELETE FROM calendar_event_tbl WHERE event_id = @eventId"
            parameters.Add(SqlDbParameter.SqlInParameter("eventId", Convert.ToInt64(EventID), DbType.Int64, 8))

            MyBase.ExecSQL(SQLString, parameters)
            DeleteEventByID = False

        Catch ex As Exception
            ' A database error during the delete is handed to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Function

#End Region

End Class
