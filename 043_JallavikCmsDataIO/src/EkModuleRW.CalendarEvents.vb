' Reads calendar events from the calendar tables and returns them as VB Collections keyed by fixed
' string names such as "EventID", "StartTime" and "FolderID"; callers read the data back through
' those keys. GetEventByID loads one event in the request's content language and closes its
' reader. It can then attach type information through GetEventTypesForEventID and
' ReturnReqEvTypes, and it resolves a FolderID from either the linked content item or the
' calendar. GetAllEventsForTheMonth builds one such collection per event row of a calendar month,
' optionally calling GetEventTypesForEventID for each. Every query is parameterized, and each
' method closes its reader in a Finally block and passes errors to EkException.ThrowException.
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common

Partial Public Class EkModuleRW
    Inherits EkLibraryRW

    ''' <summary>
    ''' Returns an empty Collection when no row matches the ID in the request's content language.
    ''' For a found event, it holds the row's fields under fixed keys plus EventTypes, ReqEvType and
    ''' AvailEvType, and usually FolderID. ExtendedMode only decides whether the three type entries
    ''' are looked up or stored as Nothing, so callers can read those keys in both modes.
    ''' </summary>
    Public Function GetEventByID(ByVal EvtID As Int64, Optional ByVal ExtendedMode As Boolean = False) As Collection

        Dim strSql As String
        Dim dr As IDataReader = Nothing
        Dim Events As New Collection
        ' Set only when the first Read succeeds; it gates the follow-up lookups that run after the
        ' reader has been closed.
        Dim fRowsFound As Boolean
        Dim catColl As Collection
        Dim sqlParams As New List(Of SqlClient.SqlParameter)

        Try
            ' The time columns are wrapped by GetDateRequest for the current provider, and the row
            ' is later read as event_start_time_date and event_end_time_date, so those are the
            ' column names the emitted expressions have to produce.
            strSql = "SELECT event_id, calendar_id, event_title, event_location, event_year, event_month, event_day," &
                "event_description, authors_last_name, authors_first_name, " & _
                EkFunctions.GetDateRequest("event_start_time", "", m_RequestInfo.ProviderInvariantName) & "," &
                " show_start_time, " & _
                EkFunctions.GetDateRequest("event_end_time", "", m_RequestInfo.ProviderInvariantName) & "," &
                " show_end_time, content_id, content_language," &
                "use_qlink, launch_new_browser, qlink, event_recur_id, event_recur_type, event_longdesc " &
                " FROM calendar_event_tbl" & _
                " WHERE event_id = @eventId and content_language = @contentLanguageId"

            sqlParams.Add(SqlDbParameter.SqlInParameter("eventId", System.Convert.ToInt64(EvtID), DbType.Int64, 8))
            ' The language comes from the current request, so an event stored only under another
            ' language is not found here.
            sqlParams.Add(SqlDbParameter.SqlInParameter("contentLanguageId", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
            dr = ExecSQLReturnDR(strSql, sqlParams)
            ' Only the first matching row is read; any further rows are ignored.
            If (dr.Read()) Then
                fRowsFound = True
                Events.Add(System.Convert.ToInt64(dr.Item("event_id")), "EventID")
                Events.Add(System.Convert.ToInt64(dr.Item("calendar_id")), "CalendarID")
                Events.Add(EkFunctions.ReadDbString(dr.Item("event_title")), "EventTitle")
                Events.Add(EkFunctions.ReadDbString(dr.Item("event_location")), "EventLocation")
                Events.Add(CInt(dr.Item("event_year")), "Year")
                Events.Add(CInt(dr.Item("event_month")), "Month")
                Events.Add(CInt(dr.Item("event_day")), "Day")
                Events.Add(EkFunctions.ReadDbString(dr.Item("event_description")), "EventDescription")
                Events.Add(EkFunctions.ReadDbString(dr.Item("authors_last_name")), "AuthorsLastName")
                Events.Add(EkFunctions.ReadDbString(dr.Item("authors_first_name")), "AuthorsFirstName")
                Events.Add(EkFunctions.FormatDBDate(dr.Item("event_start_time_date")), "StartTime")
                Events.Add(CBool(dr.Item("show_start_time")), "ShowStartTime")
                ' Builds the display form from the StartTime value already stored in the
                ' collection, using the valid content language and the user's time zone, so
                ' StartTime must be added before this line.
                Events.Add(EkFunctions.FormatDisplayDate(Events("StartTime"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayStartTime")
                ' A null end time gives empty EndTime and DisplayEndTime and forces ShowEndTime to
                ' False whatever show_end_time holds, so callers can rely on the flag alone.
                If (IsDBNull(dr.Item("event_end_time_date"))) Then
                    Events.Add("", "EndTime")
                    Events.Add("", "DisplayEndTime")
                    Events.Add(False, "ShowEndTime")
                Else
                    Events.Add(EkFunctions.FormatDBDate(dr.Item("event_end_time_date")), "EndTime")
                    Events.Add(EkFunctions.FormatDisplayDate(Events("EndTime"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndTime")
                    Events.Add(CBool(dr.Item("show_end_time")), "ShowEndTime")
                End If
                ' A null content_id becomes 0, which later selects the calendar root-folder branch
                ' instead of the content-folder branch.
                If (IsDBNull(dr.Item("content_id"))) Then
                    Events.Add(System.Convert.ToInt64(0), "ContentID")
                Else
                    Events.Add(System.Convert.ToInt64(dr.Item("content_id")), "ContentID")
                End If
                If (IsDBNull(dr.Item("content_language"))) Then
                    ' ContentLanguage is an empty string when null and the raw database value
                    ' otherwise; this value, not the request's language, is passed to the folder
                    ' queries below.
                    Events.Add("", "ContentLanguage")
                Else
                    Events.Add(dr.Item("content_language"), "ContentLanguage")
                End If
                Events.Add(CBool(dr.Item("use_qlink")), "UseQLink")
                If (IsDBNull(dr.Item("launch_new_browser"))) Then
                    Events.Add(False, "LaunchNewBrowser")
                Else
                    Events.Add(CBool(dr.Item("launch_new_browser")), "LaunchNewBrowser")
                End If
                Events.Add(EkFunctions.ReadDbString(dr.Item("qlink")), "QLink")

                ' Null recursion fields default to 0L so the keys are always present with a Long
                ' value.
                If (IsDBNull(dr.Item("event_recur_id"))) Then
                    Events.Add(0L, "RecursionID")
                Else
                    Events.Add(CType(dr.Item("event_recur_id"), Long), "RecursionID")
                End If
                If (IsDBNull(dr.Item("event_recur_type"))) Then
                    Events.Add(0L, "RecursionTypeInt")
                Else
                    Events.Add(CType(dr.Item("event_recur_type"), Long), "RecursionTypeInt")
                End If

                If (IsDBNull(dr.Item("event_longdesc"))) Then
                    Events.Add("", "LongDescription")
                Else
                    Events.Add(EkFunctions.ReadDbString(dr.Item("event_longdesc")), "LongDescription")
                End If
            End If
            ' Closed before the follow-up lookups, which open readers of their own; the Finally
            ' block still closes whatever reader dr holds when the method exits.
            dr.Close()
            If (fRowsFound) Then
                ' The three type entries are added in both branches, as Nothing when ExtendedMode
                ' is off, so the set of keys does not depend on the mode.
                If (ExtendedMode) Then
                    catColl = GetEventTypesForEventID(EvtID)
                    Events.Add(catColl, "EventTypes")
                    Events.Add(ReturnReqEvTypes(CType(Events("CalendarID"), Long)), "ReqEvType")
                    Events.Add(ReturnAvailEvTypes(CType(Events("CalendarID"), Long)), "AvailEvType")
                Else
                    catColl = Nothing
                    Events.Add(catColl, "EventTypes")
                    Events.Add(catColl, "ReqEvType")
                    Events.Add(catColl, "AvailEvType")
                End If
                If (EkFunctions.DoesKeyExist(Events, "ContentID") = True) Then
                    ' CBool turns the Int64 into True for any nonzero ID. A linked content item
                    ' supplies the folder; otherwise the calendar's root folder does. Example:
                    ' ContentID 0 and CalendarID 12 query calendar_tbl for calendar 12 and use its
                    ' root_folder_id.
                    If (CBool(Events("ContentID"))) Then
                        strSql = "SELECT folder_id from content WHERE content_id = @contentId AND content_language=@contentLanguageId"

                        sqlParams = New List(Of SqlClient.SqlParameter)
                        sqlParams.Add(SqlDbParameter.SqlInParameter("contentId", System.Convert.ToInt64(Events("ContentID")), DbType.Int64, 8))
                        ' Uses the event row's own language rather than the request's, so the
                        ' folder is looked up in the language the event was stored in.
                        sqlParams.Add(SqlDbParameter.SqlInParameter("contentLanguageId", Events("ContentLanguage"), DbType.Int64, 8))
                        dr = ExecSQLReturnDR(strSql, sqlParams)
                        ' When no content row exists, FolderID is set to 0 so the key is still
                        ' present for callers.
                        If (dr.Read()) Then
                            Do
                                Events.Add(System.Convert.ToInt64(dr.Item("folder_id")), "FolderID")
                            Loop While (dr.Read())
                        Else
                            Events.Add(0, "FolderID")
                        End If

                    Else
                        strSql = "SELECT root_folder_id from calendar_tbl WHERE calendar_id = @calendarId and content_language=@contentLanguageId"
                        sqlParams = New List(Of SqlClient.SqlParameter)
                        sqlParams.Add(SqlDbParameter.SqlInParameter("calendarId", System.Convert.ToInt64(Events("CalendarID")), DbType.Int64, 8))
                        sqlParams.Add(SqlDbParameter.SqlInParameter("contentLanguageId", Events("ContentLanguage"), DbType.Int64, 8))

                        dr = ExecSQLReturnDR(strSql, sqlParams)
                        ' Unlike the content branch, no default is added when the calendar row is
                        ' missing, so FolderID is absent in that case.
                        Do While (dr.Read())
                            Events.Add(System.Convert.ToInt64(dr.Item("root_folder_id")), "FolderID")
                        Loop
                    End If
                End If
            End If
            ' Events already holds every entry added above, including the optional FolderID.
            Return Events
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (IsNothing(dr))) Then
                dr.Close()
                dr = Nothing
            End If
            catColl = Nothing
        End Try
        ' Reached only if EkException.ThrowException returns instead of throwing; Events then
        ' holds whatever was added before the failure.
        Return Events
    End Function
    ''' <summary>
    ''' Reports whether the calendar requires event types: True only when ev_type_req is 1 for the
    ''' calendar in the request's content language. A missing row, a null, or any other value gives
    ''' False. Example: ev_type_req 0 or 2 returns False.
    ''' </summary>
    Private Function ReturnReqEvTypes(ByVal InCalID As Int64) As Boolean
        Dim strSql As String
        Dim dr As IDataReader = Nothing
        Dim ReturnValue As Boolean

        Try
            strSql = "SELECT ev_type_req from calendar_tbl WHERE calendar_id = @calendarId AND content_language = @contentLanguage"
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            sqlParams.Add(SqlDbParameter.SqlInParameter("calendarId", InCalID, DbType.Int64, 8))
            sqlParams.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
            dr = ExecSQLReturnDR(strSql, sqlParams)
            If dr.Read() Then
                If (IsDBNull(dr("ev_type_req"))) Then
                    ReturnValue = False
                Else
                    ' The comparison is late bound on the boxed database value, so numeric column
                    ' types are compared by value against 1.
                    If CType(dr("ev_type_req"), Object) = 1 Then
                        ReturnValue = True
                    Else
                        ReturnValue = False
                    End If
                End If
            Else
                ReturnValue = False
            End If

            Return ReturnValue
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If
            dr = Nothing
        End Try
        ' Reached only if EkException.ThrowException returns instead of throwing.
        Return False
    End Function
    ''' <summary>
    ''' Joins the event-to-type link table with the type table and returns one inner Collection per
    ''' type, each with EventTypeID and EventTypeName, ordered by type name. The query does not
    ''' filter by language. Returns Nothing rather than an empty Collection when the event has no
    ''' types, so callers must test for Nothing before counting or iterating.
    ''' </summary>
    Public Function GetEventTypesForEventID(ByRef EventID As Int64) As Collection
        Dim catColl As Collection
        Dim DR As IDataReader = Nothing
        Dim thiscat As Collection
        Dim strSQL As String

        catColl = Nothing
        catColl = New Collection

        Try
            strSQL = "select"
            strSQL = strSQL & " calendar_ev_to_ev_type_tbl.event_id,"
            strSQL = strSQL & " calendar_ev_to_ev_type_tbl.ev_type_id,"
            strSQL = strSQL & " calendar_ev_type_tbl.ev_type_name"
            strSQL = strSQL & " From"
            strSQL = strSQL & " calendar_ev_to_ev_type_tbl,"
            strSQL = strSQL & " calendar_ev_type_tbl"
            strSQL = strSQL & " Where"
            strSQL = strSQL & " calendar_ev_type_tbl.ev_type_id = calendar_ev_to_ev_type_tbl.ev_type_id"
            strSQL = strSQL & " and calendar_ev_to_ev_type_tbl.event_id = @eventId"
            strSQL = strSQL & " order by calendar_ev_type_tbl.ev_type_name"

            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            sqlParams.Add(SqlDbParameter.SqlInParameter("eventId", EventID, DbType.Int64, 8))
            DR = ExecSQLReturnDR(strSQL, sqlParams)
            ' The first Read decides between building the list and returning Nothing; the
            ' Do...Loop While then processes that already-read row before reading the next one.
            If DR.Read() = True Then
                Do
                    thiscat = New Collection
                    thiscat.Add(EkFunctions.ReadDbLongNumber(DR("ev_type_id"), 0L), "EventTypeID")
                    thiscat.Add(EkFunctions.ReadDbString(DR("ev_type_name")), "EventTypeName")
                    ' Items are added without keys, so callers reach them by position, which
                    ' follows the name order of the query.
                    catColl.Add(thiscat)
                Loop While (DR.Read())
            Else
                catColl = Nothing
            End If

            Return catColl
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (DR Is Nothing)) Then
                DR.Close()
            End If
            DR = Nothing
            thiscat = Nothing
        End Try
        ' Reached only if EkException.ThrowException returns instead of throwing.
        Return Nothing
    End Function
    ''' <summary>
    ''' Expects infoObj to carry "Year", "Month" and "CalendarID" keys; a missing key makes the
    ''' Collection lookup throw, which ends in the Catch. Returns a Collection of per-event
    ''' Collections, empty rather than Nothing when the month has no events.
    ''' </summary>
    Public Function GetAllEventsForTheMonth(ByVal infoObj As Collection, Optional ByVal ExtendedMode As Boolean = False) As Collection
        Dim SqlString As String
        Dim CurrentYear As Integer
        Dim CurrentMonth As Integer
        Dim CurrentCalID As Int64
        Dim DR As IDataReader = Nothing
        Dim thisEvCat As New Collection
        Dim thisCat As New Collection
        Dim sqlParams As New List(Of SqlClient.SqlParameter)

        Try
            CurrentYear = CInt(infoObj("Year"))
            CurrentMonth = CInt(infoObj("Month"))
            CurrentCalID = CLng(infoObj("CalendarID"))

            ' The same @calendarId is applied to both tables, so each row pairs an event with its
            ' own calendar's labels, forward_only flag and type settings, which are then copied
            ' into every event's collection.
            SqlString = "SELECT calendar_event_tbl.event_id,calendar_event_tbl.calendar_id,calendar_event_tbl.event_title,calendar_event_tbl.event_location," & _
               "calendar_event_tbl.event_year,calendar_event_tbl.event_month,calendar_event_tbl.event_day,calendar_event_tbl.event_description," & _
               "calendar_event_tbl.authors_last_name,calendar_event_tbl.authors_first_name,calendar_event_tbl.event_recur_id, " & _
                EkFunctions.GetDateRequest("calendar_event_tbl.event_start_time", "", m_RequestInfo.ProviderInvariantName) & "," & _
                " calendar_event_tbl.show_start_time," & _
                " calendar_tbl.ev_type_avail, calendar_tbl.ev_type_req, calendar_tbl.ev_type_label, " & _
               EkFunctions.GetDateRequest("calendar_event_tbl.event_end_time", "", m_RequestInfo.ProviderInvariantName) & "," & _
               " calendar_event_tbl.show_end_time,calendar_event_tbl.content_id,calendar_event_tbl.content_language,calendar_event_tbl.use_qlink,calendar_event_tbl.launch_new_browser,calendar_event_tbl.qlink , calendar_tbl.location_label ,calendar_tbl.start_label,calendar_tbl.end_label,calendar_tbl.forward_only " & _
               " FROM calendar_event_tbl, calendar_tbl " & _
               " WHERE calendar_event_tbl.calendar_id = @calendarId AND calendar_tbl.calendar_id = @calendarId AND calendar_event_tbl.event_year = @eventYear" & _
               " AND calendar_event_tbl.event_month = @eventMonth"
            ' A request language of -1 drops both language conditions, so events of every language
            ' for the calendar are returned; any other value filters both the event and the
            ' calendar table to that language.
            If m_RequestInfo.ContentLanguage <> -1 Then
                SqlString = SqlString & " and calendar_event_tbl.content_language = @contentLanguage"
                SqlString = SqlString & " AND calendar_tbl.content_language = @contentLanguage"
                sqlParams.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
            End If
            ' Events come out by day, then start, then end time. Example: two events on day 5 at
            ' 09:00 and 14:00 appear in that order, ahead of anything on day 6.
            SqlString = SqlString & " ORDER BY  calendar_event_tbl.event_day,calendar_event_tbl.event_start_time,calendar_event_tbl.event_end_time"
            sqlParams.Add(SqlDbParameter.SqlInParameter("calendarId", System.Convert.ToInt64(CurrentCalID), DbType.Int64, 8))
            sqlParams.Add(SqlDbParameter.SqlInParameter("eventYear", CurrentYear, DbType.Int64, 8))
            sqlParams.Add(SqlDbParameter.SqlInParameter("eventMonth", CurrentMonth, DbType.Int64, 8))

            DR = ExecSQLReturnDR(SqlString, sqlParams)
            Do While (DR.Read())
                thisEvCat.Add(System.Convert.ToInt64(DR.Item("event_id")), "EventID")
                thisEvCat.Add(System.Convert.ToInt64(DR.Item("calendar_id")), "CalendarID")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("event_title")), "EventTitle")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("event_location")), "EventLocation")
                thisEvCat.Add(CInt(DR.Item("event_year")), "Year")
                thisEvCat.Add(CInt(DR.Item("event_month")), "Month")
                thisEvCat.Add(CInt(DR.Item("event_day")), "Day")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("event_description")), "EventDescription")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("authors_last_name")), "AuthorsLastName")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("authors_first_name")), "AuthorsFirstName")
                thisEvCat.Add(EkFunctions.FormatDBDate(DR.Item("event_start_time_date")), "StartTime")
                thisEvCat.Add(CBool(DR.Item("show_start_time")), "ShowStartTime")
                ' Unlike GetEventByID, which stores a Boolean under ReqEvType and the result of
                ' ReturnAvailEvTypes under AvailEvType, these keys hold the calendar's
                ' whole-number columns, so the same keys carry different value types depending on
                ' which method filled them.
                thisEvCat.Add(EkFunctions.ReadDbWholeNumber(DR.Item("ev_type_avail")), "AvailEvType")
                thisEvCat.Add(EkFunctions.ReadDbWholeNumber(DR.Item("ev_type_req")), "ReqEvType")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("ev_type_label")), "EventTypeLabel")
                thisEvCat.Add(EkFunctions.ReadDbLongNumber(DR.Item("event_recur_id"), 0L), "RecursionID")
                ' Built from the StartTime entry added just above, so that entry must come first.
                thisEvCat.Add(EkFunctions.FormatDisplayDate(thisEvCat("StartTime"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayStartTime")
                ' Same end-time handling as in GetEventByID: a null end clears both end strings
                ' and forces ShowEndTime to False.
                If (IsDBNull(DR.Item("event_end_time_date"))) Then
                    thisEvCat.Add("", "EndTime")
                    thisEvCat.Add("", "DisplayEndTime")
                    thisEvCat.Add(False, "ShowEndTime")
                Else
                    thisEvCat.Add(EkFunctions.FormatDBDate(DR.Item("event_end_time_date")), "EndTime")
                    thisEvCat.Add(EkFunctions.FormatDisplayDate(thisEvCat("EndTime"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndTime")
                    thisEvCat.Add(CBool(DR.Item("show_end_time")), "ShowEndTime")
                End If
                If (IsDBNull(DR.Item("content_id"))) Then
                    thisEvCat.Add(System.Convert.ToInt64(0), "ContentID")
                Else
                    thisEvCat.Add(System.Convert.ToInt64(DR.Item("content_id")), "ContentID")
                End If
                ' As in GetEventByID, the language is an empty string when null and the raw value
                ' otherwise.
                If (IsDBNull(DR.Item("content_language"))) Then
                    thisEvCat.Add("", "ContentLanguage")
                Else
                    thisEvCat.Add(DR.Item("content_language"), "ContentLanguage")
                End If
                thisEvCat.Add(CBool(DR.Item("use_qlink")), "UseQLink")
                If (IsDBNull(DR.Item("launch_new_browser"))) Then
                    thisEvCat.Add(False, "LaunchNewBrowser")
                Else
                    thisEvCat.Add(CBool(DR.Item("launch_new_browser")), "LaunchNewBrowser")
                End If
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("qlink")), "QLink")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("location_label")), "LocationLabel")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("start_label")), "StartLabel")
                thisEvCat.Add(EkFunctions.ReadDbString(DR.Item("end_label")), "EndLabel")
                thisEvCat.Add(CBool(DR.Item("forward_only")), "ForwardOnly")
                If (ExtendedMode) Then
                    ' Runs a separate query per event while this month reader is still open;
                    ' events with no types get Nothing under EventTypes.
                    thisEvCat.Add(GetEventTypesForEventID(CLng(thisEvCat("EventID"))), "EventTypes")
                End If
                ' Added without a key, so events are reached by position in the query's day and
                ' time order.
                thisCat.Add(thisEvCat)
                ' A new Collection per row is needed because a keyed Add throws when the key is
                ' already present, and the previous collection now belongs to thisCat.
                thisEvCat = New Collection
            Loop

            Return thisCat
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (IsNothing(DR))) Then
                DR.Close()
                DR = Nothing
            End If
        End Try
        ' Reached only if EkException.ThrowException returns instead of throwing.
        Return Nothing

    End Function

End Class
