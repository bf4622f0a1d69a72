' Reads and writes calendar records and their event types in calendar_tbl and
' calendar_ev_type_tbl, using parameterized SQL run through the inherited ExecSQL and
' ExecSQLReturnDR helpers. The constructor captures the request information, and its
' ContentLanguage and DefaultContentLanguage settings decide which language rows each query sees.
' Calendars travel in and out as VB Collections keyed by names such as "CalendarID" and
' "RootFolderID". GetCalendarById falls back to the default content language when the request
' language has no row, and it can attach the list built by GetEventTypesByCalID. Every method
' catches exceptions and hands them to EkException.ThrowException, and readers are closed in
' Finally blocks.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web
Imports Jallavik.Cms.API
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.SettingsConfig
Imports IdealCommerce.ProductCatalog
Imports Jallavik.Cms.Sfdc.WebLib

#End Region
Partial Public Class EkModuleRW
    Inherits EkLibraryRW

    ''' <summary>
    ''' Two separate ordinal sets: the Histo group runs from 0 to 4 and the FDesg group starts again
    ''' at 0 and runs to 3, so the same number means a different slot in each group.
    ''' </summary>
    Private Const c_HistoChoiceName As Integer = 0
    Private Const c_HistoChoiceDesc As Integer = 1
    Private Const c_HistoChoiceHitCount As Integer = 2
    Private Const c_HistoChoiceSubmits As Integer = 3
    Private Const c_HistoQuestionName As Integer = 4
    Private Const c_FDesgChoiceName As Integer = 0
    Private Const c_FDesgChoiceDesc As Integer = 1
    Private Const c_FDesgQuestionName As Integer = 2
    Private Const c_FDesgQuestionDataType As Integer = 3
    ''' <summary>
    ''' Set once by the constructor. The calendar queries read ContentLanguage and
    ''' DefaultContentLanguage straight from this object rather than from the cached
    ''' m_iContentLanguage copy.
    ''' </summary>
    Private m_RequestInfo As EkRequestInformation = Nothing
    Private m_iCallerId As Long = 0
    Private m_strSite As String = ""
    Private m_iContentLanguage As Integer = 0
    Private m_iFilterByLanguage As Integer = 0
    Private m_intUserLanguage As Integer = 0
    ''' <summary>
    ''' The constructor leaves this at 0. GetCalendarById reports this value as "ContentLanguage"
    ''' when a calendar row's content_language column is NULL.
    ''' </summary>
    Private m_intDefaultLang As Integer = 0
    Private m_intDisplayType As Integer = 0
    Private Const m_cstrTblTasks_ColTaskTypeID As String = "task_type_id"

    ''' <summary>
    ''' The request info goes to the base class and is stored before validation. The caller id, site
    ''' path and language settings are copied from it only after EkRequestInformation.ValidateRI has
    ''' run on it.
    ''' </summary>
    Sub New(ByVal Requestinfo As EkRequestInformation)
        MyBase.New(Requestinfo)
        m_RequestInfo = Requestinfo
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        m_iContentLanguage = m_RequestInfo.ContentLanguage
        m_iFilterByLanguage = m_RequestInfo.FilterByLanguage

    End Sub

#Region "Calendar Functions"

    ''' <summary>
    ''' Returns True only when a row exists for the calendar in the request's content language and
    ''' its ev_type_avail equals 1. A missing row, a NULL value or any other number gives False; for
    ''' example, 0 or 2 both give False.
    ''' </summary>
    Private Function ReturnAvailEvTypes(ByVal InCalID As Long) As Boolean
        Dim strSql As String
        Dim tmpVal As Boolean
        Dim dr As IDataReader = Nothing
        Try
            strSql = "SELECT ev_type_avail from calendar_tbl WHERE calendar_id = @calendarId AND content_language = @contentLanguage"
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.Add(SqlDbParameter.SqlInParameter("calendarId", InCalID, System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, System.Data.DbType.Int64, 8))
            dr = Me.ExecSQLReturnDR(strSql, parameters)
            tmpVal = False
            If dr.Read() Then
                If IsDBNull(dr("ev_type_avail")) Then
                    tmpVal = False
                Else
                    If (dr("ev_type_avail") = 1) Then
                        tmpVal = True
                    End If
                End If
            End If
            Return tmpVal
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If
            dr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' calObj must hold every key read below. Returns the calendar id used. When "CalendarID" is 0,
    ''' a new id comes from GetTableMaxID. Any other value is inserted as given, which adds a row in
    ''' the request's content language under an existing calendar id.
    ''' </summary>
    Public Function AddNewCalendar(ByVal calObj As Collection) As Long
        Dim strSql As String
        Dim objID As Long
        Dim iShowWeekEnd As Integer
        Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
        Try
            ' Zero asks for a freshly allocated id; the 1 passed to GetTableMaxID is forwarded
            ' unchanged.
            If calObj("CalendarID") = 0 Then
                objID = GetTableMaxID("calendar_tbl", 1)
            Else
                objID = calObj("CalendarID")
            End If
            iShowWeekEnd = calObj("ShowWeekEnd")
            strSql = "INSERT INTO calendar_tbl(calendar_id,content_language,calendar_title,calendar_description,show_weekend,root_folder_id,table_height,table_width,location_label,start_label,end_label,forward_only, ev_type_avail, ev_type_req, ev_type_label, long_desc_avail, ev_type_instruct, ev_type_showall)"
            strSql = strSql & " VALUES(@calendar_id, @content_language, @calendar_title, @calendar_description, @show_weekend, @root_folder_id,@table_height, @table_width, @location_label, @start_label, @end_label, @forward_only, @ev_type_avail, @ev_type_req, @ev_type_label, @long_desc_avail, @ev_type_instruct, @ev_type_showall)"
            parameters.Add(SqlDbParameter.SqlInParameter("calendar_id", Convert.ToInt64(objID), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("content_language", m_RequestInfo.ContentLanguage, System.Data.DbType.Int64, 4))
            ' Free-text parameters are sized to the length of the same converted string that is
            ' passed as the value, so the size always matches the text being sent.
            parameters.Add(SqlDbParameter.SqlInParameter("calendar_title", EkFunctions.GetDbString(calObj("CalendarTitle"), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(calObj("CalendarTitle"), -1, True).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("calendar_description", EkFunctions.GetDbString(calObj("CalendarDescription"), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(calObj("CalendarDescription"), -1, True).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("show_weekend", Convert.ToInt64(iShowWeekEnd), System.Data.DbType.Int64, 4))
            parameters.Add(SqlDbParameter.SqlInParameter("root_folder_id", Convert.ToInt64(calObj("RootFolderID")), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("table_height", EkFunctions.GetDbString(calObj("TableHeight"), -1, True), System.Data.DbType.String, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("table_width", EkFunctions.GetDbString(calObj("TableWidth"), -1, True), System.Data.DbType.String, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("location_label", EkFunctions.GetDbString(calObj("LocationLabel"), -1, True), System.Data.DbType.String, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("start_label", EkFunctions.GetDbString(calObj("StartLabel"), -1, True), System.Data.DbType.String, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("end_label", EkFunctions.GetDbString(calObj("EndLabel"), -1, True), System.Data.DbType.String, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("forward_only", CInt(calObj("ForwardOnly")), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("ev_type_avail", CLng(calObj("AvailEvType")), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("ev_type_req", CLng(calObj("ReqEvType")), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("ev_type_label", EkFunctions.GetDbString(calObj("EventTypeLabel"), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(calObj("EventTypeLabel"), -1, True).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("long_desc_avail", CInt(calObj("LongDescriptionAvail")), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("ev_type_instruct", EkFunctions.GetDbString(calObj("EvTypeInstruct"), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(calObj("EvTypeInstruct"), -1, True).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("ev_type_showall", EkFunctions.GetDbString(calObj("EvTypeShowAll"), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(calObj("EvTypeShowAll"), -1, True).Length))
            ExecSQL(strSql, parameters)
            ' This second statement matches on calendar_id alone, so the root folder is written to
            ' every language row of this calendar, not just the row inserted above. That keeps all
            ' language versions of the calendar under one folder.
            strSql = "update calendar_tbl set root_folder_id = @folderId where calendar_id = @calendarId"
            parameters = New List(Of SqlParameter)
            parameters.Add(SqlDbParameter.SqlInParameter("folderId", Convert.ToInt64(calObj("RootFolderID")), System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("calendarId", objID, System.Data.DbType.Int64, 8))
            ExecSQL(strSql, parameters)
            Return objID
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' True as soon as any calendar row, in any language, has this folder as its root. Only the
    ''' first row is read, so duplicates do not change the result.
    ''' </summary>
    Public Function CheckCalendarsForFolderID(ByVal FolderID As Long) As Boolean
        Dim strSql As String
        Dim dr As IDataReader = Nothing
        Try
            strSql = "SELECT calendar_id FROM calendar_tbl WHERE root_folder_id = @folderId"
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.Add(SqlDbParameter.SqlInParameter("folderId", FolderID, System.Data.DbType.Int64, 8))
            dr = Me.ExecSQLReturnDR(strSql, parameters)
            If dr.Read() Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Re-points every calendar row in every language whose root is the old folder. When the update
    ''' completes, the function returns False.
    ''' </summary>
    Public Function UpdateCalendarFolderID(ByVal lngOldFolderID As Long, ByVal lngNewFolderID As Long) As Boolean
        Dim strSql As String
        Try
            UpdateCalendarFolderID = True
            strSql = "UPDATE calendar_tbl SET root_folder_id = @newRootFolderId WHERE root_folder_id = @oldRootFolderId"
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.Add(SqlDbParameter.SqlInParameter("newRootFolderId", lngNewFolderID, System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("oldRootFolderId", lngOldFolderID, System.Data.DbType.Int64, 8))
            ExecSQL(strSql, parameters)
            UpdateCalendarFolderID = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the calendar first in the request language, then in the default content language.
    ''' When neither query finds a row, an empty Collection is returned rather than Nothing, and
    ''' indexing a key such as "CalendarID" on it will throw.
    ''' </summary>
    Public Function GetCalendarById(ByVal cId As Long, Optional ByVal ExtendedMode As Boolean = False) As Collection
        Dim sSql As String = ""
        Dim sWhere As String = ""

        Dim dr As IDataReader = Nothing
        Dim newColc As New Collection
        Dim dataFound As Boolean = False

        Try
            sSql = "SELECT calendar_id,calendar_title,calendar_description,show_weekend,root_folder_id " &
                   ",table_height,table_width, content_language " &
                   ",location_label,start_label,end_label,forward_only, ev_type_avail, ev_type_req, ev_type_label " &
                   ", long_desc_avail, ev_type_instruct, ev_type_showall " &
                   "FROM calendar_tbl "
            ' The IS NULL branch lets a row with no recorded language match whatever language the
            ' request uses.
            sWhere = " WHERE calendar_id = @calendarId and (content_language=@contentLanguage OR content_language IS NULL)"
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.Add(SqlDbParameter.SqlInParameter("calendarId", cId, System.Data.DbType.Int64, 8))
            parameters.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, System.Data.DbType.Int64, 8))
            dr = ExecSQLReturnDR(sSql & sWhere, parameters)
            If (dr.Read()) Then
                dataFound = True
                newColc.Add(Convert.ToInt64(dr("calendar_id")), "CalendarID")
                newColc.Add(EkFunctions.ReadDbString(dr("calendar_title")), "CalendarTitle")
                newColc.Add(EkFunctions.ReadDbString(dr("calendar_description")), "CalendarDescription")
                newColc.Add(EkFunctions.ReadDbString(dr("show_weekend")), "ShowWeekEnd")
                newColc.Add(Convert.ToInt64(dr("root_folder_id")), "RootFolderID")
                newColc.Add(CInt(dr("table_height")), "TableHeight")
                newColc.Add(CInt(dr("table_width")), "TableWidth")
                newColc.Add(EkFunctions.ReadDbString(dr("location_label")), "LocationLabel")
                newColc.Add(EkFunctions.ReadDbString(dr("start_label")), "StartLabel")
                newColc.Add(EkFunctions.ReadDbString(dr("end_label")), "EndLabel")
                newColc.Add(CInt(dr("forward_only")), "ForwardOnly")
                newColc.Add(EkFunctions.ReadDbWholeNumber(dr("ev_type_avail")), "AvailEvType")
                newColc.Add(EkFunctions.ReadDbWholeNumber(dr("ev_type_req")), "ReqEvType")
                newColc.Add(EkFunctions.ReadDbString(dr("ev_type_label")), "EventTypeLabel")
                ' A NULL language is reported as m_intDefaultLang, so callers always find a
                ' "ContentLanguage" key whenever a row was found.
                If (Not IsDBNull(dr("content_language"))) Then
                    newColc.Add(EkFunctions.ReadDbWholeNumber(dr("content_language")), "ContentLanguage")
                Else
                    newColc.Add(m_intDefaultLang, "ContentLanguage")
                End If
                newColc.Add(EkFunctions.ReadDbWholeNumber(dr("long_desc_avail")), "LongDescriptionAvail")
                newColc.Add(EkFunctions.ReadDbString(dr("ev_type_instruct")), "EvTypeInstruct")
                newColc.Add(EkFunctions.ReadDbString(dr("ev_type_showall")), "EvTypeShowall")
                'The EventTypes have to be retrieved here
                If ExtendedMode Then
                    newColc.Add(GetEventTypesByCalID(newColc("CalendarID")), "EventTypes")
                Else
                    newColc.Add(Nothing, "EventTypes")
                End If
            End If

            ' Example: calendar 12 stored only in language 1 while the request language is 2. The
            ' first read misses, the reader is closed, and the same query runs again with the
            ' default content language 1 and fills the collection.
            If (dataFound = False) Then
                'Lets try again to see if there is content in the default language
                dr.Close()
                sWhere = " WHERE calendar_id = @calendarId and (content_language=@contentLanguage OR content_language IS NULL)"
                parameters = New List(Of SqlParameter)
                parameters.Add(SqlDbParameter.SqlInParameter("calendarId", Convert.ToInt64(cId), System.Data.DbType.Int64, 8))
                ' Only the language value differs from the first query; the SQL text and the
                ' calendar id are the same.
                parameters.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.DefaultContentLanguage, System.Data.DbType.Int64, 8))
                dr = ExecSQLReturnDR(sSql & sWhere, parameters)
                If (dr.Read()) Then
                    dataFound = True
                    newColc.Add(Convert.ToInt64(dr("calendar_id")), "CalendarID")
                    newColc.Add(EkFunctions.ReadDbString(dr("calendar_title")), "CalendarTitle")
                    newColc.Add(EkFunctions.ReadDbString(dr("calendar_description")), "CalendarDescription")
                    newColc.Add(EkFunctions.ReadDbString(dr("show_weekend")), "ShowWeekEnd")
                    newColc.Add(Convert.ToInt64(dr("root_folder_id")), "RootFolderID")
                    newColc.Add(CInt(dr("table_height")), "TableHeight")
                    newColc.Add(CInt(dr("table_width")), "TableWidth")
                    newColc.Add(EkFunctions.ReadDbString(dr("location_label")), "LocationLabel")
                    newColc.Add(EkFunctions.ReadDbString(dr("start_label")), "StartLabel")
                    newColc.Add(EkFunctions.ReadDbString(dr("end_label")), "EndLabel")
                    newColc.Add(CInt(dr("forward_only")), "ForwardOnly")
                    newColc.Add(EkFunctions.ReadDbWholeNumber(dr("ev_type_avail")), "AvailEvType")
                    newColc.Add(EkFunctions.ReadDbWholeNumber(dr("ev_type_req")), "ReqEvType")
                    newColc.Add(EkFunctions.ReadDbString(dr("ev_type_label")), "EventTypeLabel")
                    If (Not IsDBNull(dr("content_language"))) Then
                        newColc.Add(EkFunctions.ReadDbWholeNumber(dr("content_language")), "ContentLanguage")
                    Else
                        newColc.Add(m_intDefaultLang, "ContentLanguage")
                    End If
                    newColc.Add(EkFunctions.ReadDbWholeNumber(dr("long_desc_avail")), "LongDescriptionAvail")
                    newColc.Add(EkFunctions.ReadDbString(dr("ev_type_instruct")), "EvTypeInstruct")
                    newColc.Add(EkFunctions.ReadDbString(dr("ev_type_showall")), "EvTypeShowall")
                    'The EventTypes have to be retrieved here
                    If ExtendedMode Then
                        newColc.Add(GetEventTypesByCalID(newColc("CalendarID")), "EventTypes")
                    Else
                        newColc.Add(Nothing, "EventTypes")
                    End If
                End If
            End If


            Return newColc
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Closes whichever reader is current. After the fallback this is the second reader,
            ' because the first one was closed explicitly before dr was reassigned.
            If (Not (IsNothing(dr))) Then
                dr.Close()
                dr = Nothing
            End If
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Renames every row carrying this ev_type_id, whatever its language. Returns False once the
    ''' update has executed.
    ''' </summary>
    Public Function UpdateCalendarEventType(ByVal EvTypeObj As Collection) As Boolean
        Dim strSql As String
        Try
            strSql = "UPDATE calendar_ev_type_tbl set ev_type_name = @eventTypeName where ev_type_id = @eventTypeId"
            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            parameters.Add(SqlDbParameter.SqlInParameter("eventTypeName", EkFunctions.GetDbString(EvTypeObj("EventTypeName"), -1, True), System.Data.DbType.String, EkFunctions.GetDbString(EvTypeObj("EventTypeName"), -1, True).Length))
            parameters.Add(SqlDbParameter.SqlInParameter("eventTypeId", EvTypeObj("EventTypeID"), System.Data.DbType.Int64, 8))
            ExecSQL(strSql, parameters)
            UpdateCalendarEventType = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function


    ''' <summary>
    ''' CalendarID is declared ByRef but is only read. The result is Nothing when no rows match, not
    ''' an empty collection. Otherwise it holds one unkeyed Collection per event type, each with
    ''' "EventTypeID", "EventTypeName" and "ContentLanguage", sorted by name and reached by 1-based
    ''' position.
    ''' </summary>
    Public Function GetEventTypesByCalID(ByRef CalendarID As Long) As Collection
        Dim strSql As String
        Dim dr As IDataReader = Nothing
        Dim EvTypeColc As Collection
        Dim EvTypesAllColc As New Collection
        Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)

        Try
            strSql = "select ev_type_id, ev_type_name, content_language, calendar_id from calendar_ev_type_tbl where calendar_id = @calendarId"
            ' A request language of -1 drops the language filter, so event types in all languages
            ' are returned. Any other value filters by DefaultContentLanguage rather than by the
            ' request's own ContentLanguage.
            If m_RequestInfo.ContentLanguage <> -1 Then
                strSql = strSql & " and content_language = @contentLanguage"
                parameters.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.DefaultContentLanguage, System.Data.DbType.Int64, 8))
            End If
            strSql = strSql & " order by ev_type_name asc"
            parameters.Add(SqlDbParameter.SqlInParameter("calendarId", CalendarID, System.Data.DbType.Int64, 8))

            dr = ExecSQLReturnDR(strSql, parameters)

            ' The first Read both detects the empty case and positions the reader on the first
            ' row. Do...Loop While then processes that row before reading again, so no row is
            ' skipped.
            If (dr.Read() = True) Then
                Do
                    EvTypeColc = New Collection
                    ' A new Collection is built for each row, so the entries added to
                    ' EvTypesAllColc never share one object.
                    EvTypeColc.Add(EkFunctions.ReadDbLongNumber(dr("ev_type_id"), 0), "EventTypeID")
                    EvTypeColc.Add(EkFunctions.ReadDbString(dr("ev_type_name")), "EventTypeName")
                    EvTypeColc.Add(EkFunctions.ReadDbWholeNumber(dr("content_language")), "ContentLanguage")
                    EvTypesAllColc.Add(EvTypeColc)
                Loop While dr.Read()
            Else
                EvTypesAllColc = Nothing
            End If
            Return EvTypesAllColc
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not (dr Is Nothing)) Then
                dr.Close()
            End If
            dr = Nothing
            EvTypeColc = Nothing
        End Try
        Return Nothing
    End Function


#End Region

End Class
