' Reads calendar and form data for a partial class that extends EkLibraryRW, using m_RequestInfo
' as shared state for the connection string, request and default content language, database
' provider name and application path. Calendar code returns either the languages a calendar exists
' in, as a joined string, or the events of a calendar within a date range. Each event is a keyed
' Collection, and the events are gathered into an outer Collection. Form code deletes a form
' through a stored procedure, lists forms as keyed Collections, and loads a form's submitted data
' into a DataSet. Every reader and connection opened here is closed or disposed before the method
' returns.
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common.EkFunctions

Partial Public Class EkModuleRW
    Inherits EkLibraryRW
#Region "Calendar"

    ''' <summary>
    ''' Joins the distinct content_language values of a calendar with commas. For example, rows 1033
    ''' and 1036 give "1033,1036". A calendar with no rows gives an empty string.
    ''' </summary>
    Public Function GetCalendarLangsByCalID(ByVal cid As Int64) As String
        Dim sql As String
        Dim ids As String = ""
        Dim rdr As IDataReader

        sql = "select distinct content_language from calendar_tbl where calendar_id = @calendarId"

        Dim parameterList As List(Of SqlClient.SqlParameter) = New List(Of System.Data.SqlClient.SqlParameter)
        parameterList.Add(SqlDbParameter.SqlInParameter("calendarId", cid, DbType.Int64, 8))

        rdr = MyBase.ExecSQLReturnDR(sql, parameterList)
        ' The Do...Loop While form is needed because this first Read has already moved onto a row,
        ' and a plain While loop would skip that row.
        If rdr.Read Then
            Do
                ids &= rdr("content_language") & ","
            Loop While rdr.Read
            ' This only runs when at least one row was read, so there is always a trailing comma
            ' to drop.
            ids = ids.Substring(0, ids.Length - 1)
        End If
        If Not IsNothing(rdr) Then
            rdr.Close()
        End If
        Return (ids)
    End Function
#End Region

#Region "Forms"
    ''' <summary>
    ''' Returns one keyed Collection per event of the calendar whose start time falls within the
    ''' range. Rows come from a UNION ALL of two SELECTs. The first takes events tied to a content
    ''' item and joins content to get its content_type. The second takes events with no content and
    ''' reports content_type as 0. The combined result is ordered by date and time.
    ''' </summary>
    Function GetAllEventsForDateRange(ByVal calendarID As Int64, ByVal startDate As Date, ByVal endDate As Date) As Collection
        Dim sql As String
        Dim calendarEventDataRecord As IDataReader = Nothing
        Dim calendarEventsCollection As New Collection
        Dim calendarEventCollection2 As New Collection

        Dim startDateString As String = ""
        Dim endDateString As String = ""

        Dim dateInsertstring As String = ""
        Dim parameterList As List(Of SqlClient.SqlParameter) = New List(Of System.Data.SqlClient.SqlParameter)
        Try
            Dim myCulture As System.Globalization.CultureInfo
            Dim temp_DateTimeFormat As System.Globalization.DateTimeFormatInfo
            Dim qLink As String
            Dim contentType As Integer
            Dim contentId As Int64
            Dim contentLanguage As Integer
            Dim launchNewBrowser As Boolean
            Try
                myCulture = New System.Globalization.CultureInfo(Me.m_RequestInfo.ContentLanguage, False)
            Catch ex As Exception
                myCulture = New System.Globalization.CultureInfo(1033, False)
            End Try
            temp_DateTimeFormat = New System.Globalization.DateTimeFormatInfo
            temp_DateTimeFormat = myCulture.DateTimeFormat
            ' The reader below reads event_start_time_date and event_end_time_date, and no other
            ' item in this select list has those names. Both halves of the UNION must keep the
            ' same column count and order, because ORDER BY uses ordinal positions.
            sql = "SELECT calendar_event_tbl.event_start_time,calendar_event_tbl.event_end_time,calendar_event_tbl.event_id,calendar_event_tbl.calendar_id,calendar_event_tbl.event_title,calendar_event_tbl.event_location,calendar_event_tbl.event_year,calendar_event_tbl.event_month,calendar_event_tbl.event_day,calendar_event_tbl.event_description,calendar_event_tbl.authors_last_name,calendar_event_tbl.authors_first_name," & EkFunctions.GetDateRequest("calendar_event_tbl.event_start_time", "", m_RequestInfo.ProviderInvariantName) & ", calendar_event_tbl.show_start_time, calendar_tbl.ev_type_avail, calendar_tbl.ev_type_req, calendar_tbl.ev_type_label, " & EkFunctions.GetDateRequest("calendar_event_tbl.event_end_time", "", m_RequestInfo.ProviderInvariantName) & ", calendar_event_tbl.show_end_time,calendar_event_tbl.content_id,calendar_event_tbl.content_language,content.content_type,calendar_event_tbl.use_qlink,calendar_event_tbl.launch_new_browser,calendar_event_tbl.qlink " & _
                    ", calendar_tbl.location_label, calendar_event_tbl.event_longdesc " & _
                    ",calendar_tbl.start_label,calendar_tbl.end_label,calendar_tbl.forward_only, calendar_tbl.long_desc_avail " & _
                    " FROM calendar_event_tbl, calendar_tbl,content "
            ' A ContentLanguage of -1 removes the language filter, so events and calendar rows of
            ' every language are returned. Any other value restricts both tables to that language.
            If Me.m_RequestInfo.ContentLanguage <> -1 Then
                sql = sql & " WHERE calendar_event_tbl.calendar_id = @calendarId and calendar_event_tbl.content_language = @contentLanguage AND calendar_tbl.calendar_id = @calendarId and calendar_tbl.content_language = @contentLanguage"
            Else
                sql = sql & " WHERE calendar_event_tbl.calendar_id = @calendarId AND calendar_tbl.calendar_id = @calendarId"
            End If

            ' Builds a provider-specific start-time filter that is shared by both halves. The
            ' range covers the whole start day from 00:00:00 and the whole end day up to 23:59:59,
            ' so a start and end on the same day return that entire day. If the provider is
            ' neither MSSQL nor Oracle, dateInsertstring stays empty and no date filter is
            ' applied.
            If Me.m_RequestInfo.ProviderInvariantName = Common.EkEnumeration.Database.MSSQL Then
                ' CONVERT style 120 reads the yyyy-MM-dd HH:mm:ss text produced on the next two
                ' lines.
                dateInsertstring = " AND calendar_event_tbl.event_start_time between( " & "CONVERT(datetime, @startDate, 120)" & ") AND  (" & "CONVERT(datetime, @endDate, 120)" & ") "
                ' The invariant culture keeps the digits and separators independent of the server
                ' culture, so CONVERT can parse the string.
                startDateString = EkFunctions.ReadDbDate(startDate).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat) & " 00:00:00"
                endDateString = EkFunctions.ReadDbDate(endDate).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat) & " 23:59:59"
            ElseIf Me.m_RequestInfo.ProviderInvariantName = Common.EkEnumeration.Database.Oracle Then
                dateInsertstring = " AND calendar_event_tbl.event_start_time between(" & "TO_DATE(@startDate, 'YYYY-MM-DD HH24:MI:SS')" & ") AND  (" & "TO_DATE(@endDate, 'YYYY-MM-DD HH24:MI:SS')" & ") "
                startDateString = Format(EkFunctions.ReadDbDate(startDate), "yyyy-MM-dd") & " 00:00:00"
                endDateString = Format(EkFunctions.ReadDbDate(endDate), "yyyy-MM-dd") & " 23:59:59"
            End If
            sql = sql & dateInsertstring

            'Treat content type matters
            sql = sql & " AND (calendar_event_tbl.content_id=content.content_id and calendar_event_tbl.content_language=content.content_language) "

            ' The second half selects events with no content link. Since there is no content row
            ' to join, 0 stands in for content_type, and these rows never receive the asset-link
            ' handling below.
            sql = sql & " UNION ALL SELECT calendar_event_tbl.event_start_time,calendar_event_tbl.event_end_time,calendar_event_tbl.event_id,calendar_event_tbl.calendar_id,calendar_event_tbl.event_title,calendar_event_tbl.event_location,calendar_event_tbl.event_year,calendar_event_tbl.event_month,calendar_event_tbl.event_day,calendar_event_tbl.event_description,calendar_event_tbl.authors_last_name,calendar_event_tbl.authors_first_name," & EkFunctions.GetDateRequest("calendar_event_tbl.event_start_time", "", m_RequestInfo.ProviderInvariantName) & ", calendar_event_tbl.show_start_time, calendar_tbl.ev_type_avail, calendar_tbl.ev_type_req, calendar_tbl.ev_type_label, " & EkFunctions.GetDateRequest("calendar_event_tbl.event_end_time", "", m_RequestInfo.ProviderInvariantName) & ", calendar_event_tbl.show_end_time,calendar_event_tbl.content_id,calendar_event_tbl.content_language,0 as content_type,calendar_event_tbl.use_qlink,calendar_event_tbl.launch_new_browser,calendar_event_tbl.qlink " & _
                    ", calendar_tbl.location_label, calendar_event_tbl.event_longdesc " & _
                    ",calendar_tbl.start_label,calendar_tbl.end_label,calendar_tbl.forward_only, calendar_tbl.long_desc_avail " & _
                    " FROM calendar_event_tbl, calendar_tbl "
            If Me.m_RequestInfo.ContentLanguage <> -1 Then
                sql = sql & " WHERE calendar_event_tbl.calendar_id = @calendarId and calendar_event_tbl.content_language = @contentLanguage AND calendar_tbl.calendar_id = @calendarId and calendar_tbl.content_language = @contentLanguage"
                ' The contentLanguage parameter is added only once, here, yet it serves both
                ' halves because both use the same @contentLanguage name in one command. When
                ' ContentLanguage is -1, neither half references it.
                parameterList.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
            Else
                sql = sql & " WHERE calendar_event_tbl.calendar_id = @calendarId AND calendar_tbl.calendar_id = @calendarId"
            End If
            sql = sql & dateInsertstring

            'Treat content type matters
            sql = sql & " AND (calendar_event_tbl.content_id IS NULL OR calendar_event_tbl.content_id = 0) "
            ' These are ordinal positions in the select list: 7 is event_year, 8 is event_month,
            ' 9 is event_day, 1 is event_start_time and 2 is event_end_time. Reordering the
            ' columns changes the sort.
            sql = sql & " ORDER BY  7, 8, 9 , 1, 2"
            ' One @calendarId parameter serves all four references in the query. The date
            ' parameters are sent even when no date filter was added.
            parameterList.Add(SqlDbParameter.SqlInParameter("calendarId", calendarID, DbType.Int64, 8))
            parameterList.Add(SqlDbParameter.SqlInParameter("startDate", startDateString, DbType.String, 50))
            parameterList.Add(SqlDbParameter.SqlInParameter("endDate", endDateString, DbType.String, 50))
            calendarEventDataRecord = MyBase.ExecSQLReturnDR(sql, parameterList)
            qLink = ""
            contentType = 0
            contentId = 0
            contentLanguage = 0
            launchNewBrowser = False
            While calendarEventDataRecord.Read
                calendarEventsCollection.Add(Convert.ToInt64(calendarEventDataRecord("event_id")), "EventID", , )
                calendarEventsCollection.Add(Convert.ToInt64(calendarEventDataRecord("calendar_id")), "CalendarID", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("event_title")), "EventTitle", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("event_location")), "EventLocation", , )
                calendarEventsCollection.Add(CInt(calendarEventDataRecord("event_year")), "Year", , )
                calendarEventsCollection.Add(CInt(calendarEventDataRecord("event_month")), "Month", , )
                calendarEventsCollection.Add(CInt(calendarEventDataRecord("event_day")), "Day", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("event_description")), "EventDescription", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("authors_last_name")), "AuthorsLastName", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("authors_first_name")), "AuthorsFirstName", , )
                calendarEventsCollection.Add(FormatDBDate(calendarEventDataRecord("event_start_time_date")), "StartTime", , )
                calendarEventsCollection.Add(CBool(calendarEventDataRecord("show_start_time")), "ShowStartTime", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbWholeNumber(calendarEventDataRecord("ev_type_avail")), "AvailEvType", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbWholeNumber(calendarEventDataRecord("ev_type_req")), "ReqEvType", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("ev_type_label")), "EventTypeLabel", , )
                ' DisplayStartTime converts the formatted StartTime string back into a DateTime.
                ' It therefore depends on Convert.ToDateTime accepting whatever FormatDBDate
                ' produced.
                calendarEventsCollection.Add(Convert.ToDateTime(calendarEventsCollection("StartTime")), "DisplayStartTime", , )
                ' A null end time yields empty EndTime and DisplayEndTime and forces ShowEndTime
                ' to False, whatever show_end_time holds.
                If IsDBNull(calendarEventDataRecord("event_end_time_date")) Then
                    calendarEventsCollection.Add("", "EndTime", , )
                    calendarEventsCollection.Add("", "DisplayEndTime", , )
                    calendarEventsCollection.Add(False, "ShowEndTime", , )
                Else
                    calendarEventsCollection.Add(EkFunctions.FormatDBDate(calendarEventDataRecord("event_end_time_date")), "EndTime", , )
                    calendarEventsCollection.Add(Convert.ToDateTime(calendarEventsCollection("EndTime")), "DisplayEndTime", , )
                    calendarEventsCollection.Add(CBool(calendarEventDataRecord("show_end_time")), "ShowEndTime", , )
                End If
                ' The local contentId is kept in step with the ContentID entry because the
                ' download link below is built from it. A null content_id becomes 0.
                If IsDBNull(calendarEventDataRecord("content_id")) Then
                    calendarEventsCollection.Add(0, "ContentID", , )
                    contentId = 0
                Else
                    contentId = Convert.ToInt64(calendarEventDataRecord("content_id"))
                    calendarEventsCollection.Add(contentId, "ContentID", , )
                End If
                ' For a null language, ContentLanguage holds an empty string instead of a number,
                ' so callers may receive either type under this key.
                If IsDBNull(calendarEventDataRecord("content_language")) Then
                    calendarEventsCollection.Add("", "ContentLanguage", , )
                    contentLanguage = 0
                Else
                    contentLanguage = CInt(calendarEventDataRecord("content_language"))
                    calendarEventsCollection.Add(contentLanguage, "ContentLanguage", , )
                End If
                calendarEventsCollection.Add(CBool(calendarEventDataRecord("use_qlink")), "UseQLink", , )
                ' launch_new_browser is nullable, and null is treated as False.
                If (Not IsDBNull(calendarEventDataRecord("launch_new_browser"))) Then
                    launchNewBrowser = CBool(calendarEventDataRecord("launch_new_browser"))
                Else
                    launchNewBrowser = False
                End If

                qLink = EkFunctions.ReadDbString(calendarEventDataRecord("qlink"))
                contentType = CInt(calendarEventDataRecord("content_type"))
                ' Content types 100 through 1099 are given a link to DownloadAsset.aspx and never
                ' open a new browser. For example, type 101 with content id 42 and an empty qlink
                ' becomes ApplicationPath & "DownloadAsset.aspx?id=42". A qlink that already
                ' contains downloadasset.aspx, in any letter case, is kept as it is.
                If ((contentType >= 100) And (contentType <= 1099)) Then
                    If (qLink.ToLower().IndexOf("downloadasset.aspx") = -1) Then
                        qLink = Me.m_RequestInfo.ApplicationPath & "DownloadAsset.aspx?id=" & contentId
                    End If
                    launchNewBrowser = False
                End If

                calendarEventsCollection.Add(qLink, "QLink", , )
                calendarEventsCollection.Add(launchNewBrowser, "LaunchNewBrowser", , )

                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("location_label")), "LocationLabel", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("start_label")), "StartLabel", , )
                calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("end_label")), "EndLabel", , )
                calendarEventsCollection.Add(CBool(calendarEventDataRecord("forward_only")), "ForwardOnly", , )
                If IsDBNull(calendarEventDataRecord("event_longdesc")) Then
                    calendarEventsCollection.Add("", "LongDescription", , )
                Else
                    calendarEventsCollection.Add(EkFunctions.ReadDbString(calendarEventDataRecord("event_longdesc")), "LongDescription", , )
                End If

                If IsDBNull(calendarEventDataRecord("long_desc_avail")) Then
                    calendarEventsCollection.Add(0, "LongDescriptionAvail", , )
                Else
                    calendarEventsCollection.Add(CInt(calendarEventDataRecord("long_desc_avail")), "LongDescriptionAvail", , )
                End If
                ' GetEventTypesForEventID runs once per row while this reader is still open.
                calendarEventsCollection.Add(Me.GetEventTypesForEventID(calendarEventsCollection("EventID")), "EventTypes", , )
                calendarEventCollection2.Add(calendarEventsCollection)
                calendarEventsCollection = New Collection
            End While

            Return (calendarEventCollection2)
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception whose message is the original message
            ' followed by the method name.
            Throw New System.Exception(ex.Message & "EkModuleRW->GetAllEventsForDateRange")
        Finally
            ' The finally block closes the reader whether the loop finished or threw.
            If Not IsNothing(calendarEventDataRecord) Then
                calendarEventDataRecord.Close()
                calendarEventDataRecord = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the cms_delete_form_by_id procedure for one form in one language. Errors are passed to
    ''' EkException.ThrowException. When the procedure completes, the method returns False.
    ''' </summary>
    Public Function DeleteFormByID(ByVal FormID As Int64, ByVal FormLanguages As Int64) As Boolean
        Try
            Using con As New SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("dbo.cms_delete_form_by_id", con)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@form_id", SqlDbType.BigInt).Value = Convert.ToInt64(FormID)

                    ' A positive FormLanguages selects that language. Zero or a negative value
                    ' falls back to the request's content language.
                    If (FormLanguages > 0) Then
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = FormLanguages
                    Else
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                    End If

                    con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to pGetFormsDataById with 0 as the third argument. If EkException.ThrowException
    ''' returns instead of throwing, the caller receives the empty Collection assigned just before
    ''' it.
    ''' </summary>
    Function GetSortedFormDataById(ByVal cId As Int64, ByVal OrderBy As String) As Collection
        Try
            Return (pGetFormsDataById(cId, OrderBy, 0))
        Catch ex As Exception
            GetSortedFormDataById = New Collection
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Lists form information of every get type, in the given order, through pGetAllFormsInfo with
    ''' 0 as the first argument. It follows the same fallback pattern as GetSortedFormDataById.
    ''' </summary>
    Function GetAllFormsInfo(ByVal OrderBy As String) As Collection
        Try
            Return pGetAllFormsInfo(0, Common.EkEnumeration.CMSFormGetType.All, OrderBy)
        Catch ex As Exception
            GetAllFormsInfo = New Collection
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' This overload queries form_tbl directly across all languages without an ORDER BY, so rows
    ''' come back in whatever order the database returns. Each form becomes a Collection keyed
    ''' FormID, ContentLanguage, FormTitle and FormDescription.
    ''' </summary>
    Function GetAllFormsInfo() As Collection
        Dim FormsCollection As New Collection
        Dim FormsData As New Collection

        Try
            Using con As New SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT form_id,content_language,form_title,form_description FROM form_tbl", con)
                    cmd.CommandType = CommandType.Text

                    con.Open()
                    Dim sdr As SqlDataReader = cmd.ExecuteReader()
                    Do While (sdr.Read)
                        ' A new inner Collection is needed for each row, because its keys would
                        ' collide if the previous one were reused.
                        FormsData = New Collection
                        FormsData.Add(Convert.ToInt64(sdr("form_id")), "FormID")
                        FormsData.Add(CLng(sdr("content_language")), "ContentLanguage")
                        FormsData.Add(EkFunctions.ReadDbString(sdr("form_title")), "FormTitle")
                        FormsData.Add(EkFunctions.ReadDbString(sdr("form_description")), "FormDescription")
                        FormsCollection.Add(FormsData)
                    Loop
                End Using
            End Using
            Return FormsCollection
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Loads a form's submitted data through the cms_getallformdata procedure. FormData must hold
    ''' FORM_ID, START_DATE and END_DATE, while Field_Name and Query_Language are optional. Every
    ''' result set the procedure returns is filled into the DataSet.
    ''' </summary>
    Function GetAllFormRawData(ByVal FormData As Collection) As DataSet
        Dim da As System.Data.Common.DbDataAdapter
        Dim ds As New DataSet
        Dim field_name As String = ""
        Dim langauge As Integer = 0

        ' A missing or empty Field_Name leaves field_name as an empty string, which is passed on
        ' to the procedure as form_field_name.
        If DoesKeyExist(FormData, "Field_Name") Then
            If FormData("Field_Name") <> "" Then
                field_name = FormData("Field_Name")
            End If
        End If
        If DoesKeyExist(FormData, "Query_Language") Then
            If FormData("Query_Language") <> "" Then
                langauge = FormData("Query_Language")
            End If
        End If
        ' Query_Language matters here only as a -1 flag. With a request language of 1033, a
        ' Query_Language of 1036 still yields 1033, while a Query_Language of -1 yields
        ' DefaultContentLanguage. A request language of -1 also yields DefaultContentLanguage.
        If (Me.m_RequestInfo.ContentLanguage <> -1) And (langauge <> -1) Then
            langauge = Me.m_RequestInfo.ContentLanguage
        Else
            langauge = Me.m_RequestInfo.DefaultContentLanguage
        End If
        ' The adapter comes from the configured provider, and its SelectCommand is set to the
        ' procedure command just before Fill.
        da = Provider.CreateDataAdapter()
        Using spConnection As System.Data.Common.DbConnection = MyBase.GetDBConnection()
            Using spCommand As System.Data.Common.DbCommand = MyBase.GetDBCommand(spConnection, "dbo.cms_getallformdata")
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("form_id", FormData("FORM_ID"), DbType.Int64, 8))
                ' The time of day is appended before GetStartDate and GetEndDate, so the range
                ' runs from the start of START_DATE to the last second of END_DATE.
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("dtDateStart", GetStartDate(FormData("START_DATE") & " 00:00:00.000"), DbType.DateTime, 4))
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("dtDateEnd", GetEndDate(FormData("END_DATE") & " 23:59:59.000"), DbType.DateTime, 4))
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("content_language", langauge, DbType.Int32, 4))
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("user_id", 0, DbType.Int64, 8))
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("form_field_name", field_name, DbType.String, 50))
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", 1, DbType.Int32, 4))
                spCommand.Parameters.Add(SqlDbParameter.SqlInParameter("pageindex", 9999, DbType.Int32, 4))
                spCommand.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", 0, DbType.Int32, 4))
                ' The connection is opened explicitly before Fill, and the Using blocks close it
                ' afterwards.
                spConnection.Open()
                da.SelectCommand = spCommand
                da.Fill(ds)
            End Using
        End Using
        Return (ds)


    End Function

#End Region

End Class
