' Converts calendar event records from the module layer into typed CalendarEventData objects, and
' converts those objects back into name-keyed collections for saving. The constructor fixes a
' client date formatter from the request's content language. Every load method then uses that
' formatter to build the start and end display strings, in the long or short pattern chosen by the
' work area date format setting. LoadEvent reads one keyed record. The two LoadAllEvents overloads
' walk a 1-based collection of keyed rows, and the one-argument overload simply widens the date
' range. SaveEvent decides between add, update and recurring update, then parses an id out of the
' text the call leaves behind.
Option Strict Off
Option Explicit On

Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Framework.Calendar
Imports System.Globalization


Public Class CalendarEventAPI : Inherits CommonApi
    ''' <summary>
    ''' Holds the request passed to the constructor, which supplies the content language for the
    ''' client culture; the date format switch in the load methods reads the inherited
    ''' RequestInformationRef instead.
    ''' </summary>
    Private m_RequestInfo As Common.EkRequestInformation
    Private m_objModule As Modules.EkModule
    Private m_ServerDateFormatter As System.Globalization.DateTimeFormatInfo
    ''' <summary>
    ''' Every EventStartTimeDisplay and EventEndTimeDisplay string is formatted with this culture,
    ''' so display text follows the request's language rather than the server thread's culture.
    ''' </summary>
    Private m_ClientDateFormatter As System.Globalization.DateTimeFormatInfo

    Public Sub New(ByVal RequestInfo As Common.EkRequestInformation)
        m_RequestInfo = RequestInfo
        m_ServerDateFormatter = DateTimeFormatInfo.CurrentInfo
        Dim clientCulture As CultureInfo
        ' ContentLanguage is used as a numeric culture id; if it is not one the runtime
        ' recognises, the constructor throws and the fixed id 1033 is used instead. Passing False
        ' turns off user overrides, so the culture's stock patterns apply.
        Try
            clientCulture = New CultureInfo(m_RequestInfo.ContentLanguage, False)
        Catch
            clientCulture = New CultureInfo(1033, False)
        End Try
        m_ClientDateFormatter = clientCulture.DateTimeFormat
        m_objModule = EkModuleRef
    End Sub

    ''' <summary>
    ''' The numeric values are significant: LoadEvent casts the stored RecursionTypeInt number
    ''' straight into this enum, and SaveEvent writes the enum back under the "RecursionType" key.
    ''' </summary>
    Public Enum RecursionType
        Daily = 0
        Weekly = 1
        MonthlyByDay = 2
        MonthlyByWeekday = 3
        YearlyByMonthDay = 4
        YearlyByMonthWeekDay = 5
    End Enum
    ''' <summary>
    ''' Fills every field from a single keyed record, including the recursion id and type. A missing
    ''' key, or a value that Convert cannot turn into the target type, lands in the catch, so the
    ''' caller gets either a full object or an exception and never a partly filled one. Year, month
    ''' and day go through Int16, so values above 32767 throw.
    ''' </summary>
    Public Function LoadEvent(ByVal EventID As Long) As CalendarEventData
        Dim objResult As Collection = New Collection
        Dim objCalEvent As CalendarEventData = New CalendarEventData

        Try
            objResult = EkModuleRef.GetEventByID(EventID)
            objCalEvent.EventID = Convert.ToInt64(objResult.Item("EventID"))
            objCalEvent.CalendarID = Convert.ToInt64(objResult.Item("CalendarID"))
            objCalEvent.EventTitle = Convert.ToString(objResult.Item("EventTitle"))
            objCalEvent.EventLocation = Convert.ToString(objResult.Item("EventLocation"))
            objCalEvent.EventYear = Convert.ToInt16(objResult.Item("Year"))
            objCalEvent.EventMonth = Convert.ToInt16(objResult.Item("Month"))
            objCalEvent.EventDay = Convert.ToInt16(objResult.Item("Day"))
            objCalEvent.EventDescription = Convert.ToString(objResult.Item("EventDescription"))
            objCalEvent.EventLongDescription = Convert.ToString(objResult.Item("LongDescription"))
            objCalEvent.AuthorLastName = Convert.ToString(objResult.Item("AuthorsLastName"))
            objCalEvent.AuthorFirstName = Convert.ToString(objResult.Item("AuthorsFirstName"))

            objCalEvent.EventStartTime = Convert.ToDateTime(objResult.Item("StartTime"))
            

            If (LCase(RequestInformationRef.WorkAreaDateFormat) <> "short") Then
                ' Collection keys are case-insensitive, so "starttime" finds the same item as
                ' "StartTime". Any WorkAreaDateFormat other than "short", in any letter case, gets
                ' the long "D" pattern; that includes an empty setting.
                objCalEvent.EventStartTimeDisplay = Convert.ToDateTime(objResult.Item("starttime")).ToString("D", Me.m_ClientDateFormatter)
            Else
                objCalEvent.EventStartTimeDisplay = Convert.ToDateTime(objResult.Item("starttime")).ToString("d", Me.m_ClientDateFormatter)
            End If
            objCalEvent.EventShowStartTime = Convert.ToBoolean(objResult.Item("ShowStartTime"))
            objCalEvent.EventEndTime = Convert.ToDateTime(objResult.Item("EndTime"))


            If (LCase(RequestInformationRef.WorkAreaDateFormat) <> "short") Then
                objCalEvent.EventEndTimeDisplay = Convert.ToDateTime(objResult.Item("EndTime")).ToString("D", Me.m_ClientDateFormatter)
            Else
                objCalEvent.EventEndTimeDisplay = Convert.ToDateTime(objResult.Item("EndTime")).ToString("d", Me.m_ClientDateFormatter)
            End If
            

            objCalEvent.EventShowEndTime = Convert.ToBoolean(objResult.Item("ShowEndTime"))
            objCalEvent.ContentID = Convert.ToInt64(objResult.Item("ContentID"))
            objCalEvent.ContentLanguage = Convert.ToInt16(objResult.Item("ContentLanguage"))
            objCalEvent.UseQLink = Convert.ToBoolean(objResult.Item("UseQLink"))
            objCalEvent.LaunchNewBrowser = Convert.ToBoolean(objResult.Item("LaunchNewBrowser"))
            objCalEvent.QLink = Convert.ToString(objResult.Item("QLink"))
            objCalEvent.EventRecursionID = Convert.ToInt64(objResult.Item("RecursionID"))
            ' The enum cast does not range-check the value, so a stored number outside 0 to 5
            ' passes through as an unnamed enum value.
            objCalEvent.EventRecursionType = CType(Convert.ToInt16(objResult.Item("RecursionTypeInt")), CalendarEventAPI.RecursionType)
            Return objCalEvent
        Catch ex As Exception
            ' Only the inner message survives the rewrap; the original exception type and stack
            ' trace are dropped.
            Throw New Exception("CalendarEventAPI->LoadEvent: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns one CalendarEventData per row in the requested range. The recursion id and type are
    ''' not read here, so they keep whatever a new CalendarEventData holds. An empty result gives an
    ''' empty list. A bad row aborts the whole call, so no partial list is returned.
    ''' </summary>
    Public Function LoadAllEvents(ByVal calendarID As Long, startDate As DateTime, endDate As DateTime) As List(Of CalendarEventData)
        Dim objResult As Collection = New Collection
        Dim objCalEvent As CalendarEventData = New CalendarEventData
        Dim listCalEvents As List(Of CalendarEventData) = New List(Of CalendarEventData)
        Dim i As Integer

        Try

            objResult = EkModuleRef.GetAllEventsForDateRange(calendarID, startDate, endDate)
            ' The outer collection is 1-based. Each item is itself a keyed row, reached by late
            ' binding because Option Strict is off.
            For i = 1 To objResult.Count
                ' A fresh instance is needed for each row; reusing the object created above would
                ' leave the list holding the same reference over and over, with only the last
                ' row's values.
                objCalEvent = New CalendarEventData
                objCalEvent.EventID = Convert.ToInt64(objResult.Item(i)("EventID"))
                objCalEvent.CalendarID = Convert.ToInt64(objResult.Item(i)("CalendarID"))
                objCalEvent.EventTitle = Convert.ToString(objResult.Item(i)("EventTitle"))
                objCalEvent.EventLocation = Convert.ToString(objResult.Item(i)("EventLocation"))
                objCalEvent.EventYear = Convert.ToInt16(objResult.Item(i)("Year"))
                objCalEvent.EventMonth = Convert.ToInt16(objResult.Item(i)("Month"))
                objCalEvent.EventDay = Convert.ToInt16(objResult.Item(i)("Day"))
                objCalEvent.EventDescription = Convert.ToString(objResult.Item(i)("EventDescription"))
                objCalEvent.EventLongDescription = Convert.ToString(objResult.Item(i)("LongDescription"))
                objCalEvent.AuthorLastName = Convert.ToString(objResult.Item(i)("AuthorsLastName"))
                objCalEvent.AuthorFirstName = Convert.ToString(objResult.Item(i)("AuthorsFirstName"))

                objCalEvent.EventStartTime = Convert.ToDateTime(objResult.Item(i)("StartTime"))


                If (LCase(RequestInformationRef.WorkAreaDateFormat) <> "short") Then
                    objCalEvent.EventStartTimeDisplay = Convert.ToDateTime(objResult.Item(i)("starttime")).ToString("D", Me.m_ClientDateFormatter)
                Else
                    objCalEvent.EventStartTimeDisplay = Convert.ToDateTime(objResult.Item(i)("starttime")).ToString("d", Me.m_ClientDateFormatter)
                End If
                objCalEvent.EventShowStartTime = Convert.ToBoolean(objResult.Item(i)("ShowStartTime"))
                objCalEvent.EventEndTime = Convert.ToDateTime(objResult.Item(i)("EndTime"))

                If (LCase(RequestInformationRef.WorkAreaDateFormat) <> "short") Then
                    objCalEvent.EventEndTimeDisplay = Convert.ToDateTime(objResult.Item(i)("EndTime")).ToString("D", Me.m_ClientDateFormatter)
                Else
                    objCalEvent.EventEndTimeDisplay = Convert.ToDateTime(objResult.Item(i)("EndTime")).ToString("d", Me.m_ClientDateFormatter)
                End If

                objCalEvent.EventShowEndTime = Convert.ToBoolean(objResult.Item(i)("ShowEndTime"))
                objCalEvent.ContentID = Convert.ToInt64(objResult.Item(i)("ContentID"))
                objCalEvent.ContentLanguage = Convert.ToInt16(objResult.Item(i)("ContentLanguage"))
                objCalEvent.UseQLink = Convert.ToBoolean(objResult.Item(i)("UseQLink"))
                objCalEvent.LaunchNewBrowser = Convert.ToBoolean(objResult.Item(i)("LaunchNewBrowser"))
                objCalEvent.QLink = Convert.ToString(objResult.Item(i)("QLink"))
                listCalEvents.Add(objCalEvent)
            Next
        Catch ex As Exception
            Throw New Exception("CalendarEventAPI->LoadEvent: " & ex.Message)
        End Try
        Return listCalEvents
    End Function

    ''' <summary>
    ''' Loads every event of the calendar by querying from a fixed floor date up to
    ''' DateTime.MaxValue. The row mapping matches the ranged overload, so a change to one mapping
    ''' usually has to be copied to the other two.
    ''' </summary>
    Public Function LoadAllEvents(ByVal calendarID As Long) As List(Of CalendarEventData)
        Dim objResult As Collection = New Collection
        Dim objCalEvent As CalendarEventData = New CalendarEventData
        Dim listCalEvents As List(Of CalendarEventData) = New List(Of CalendarEventData)
        Dim i As Integer
        Dim minDate As DateTime = New DateTime
        ' The string is converted to a DateTime implicitly at run time, which compiles only
        ' because Option Strict is off.
        minDate = "1900-01-01 00:00:00"

        Try

            objResult = EkModuleRef.GetAllEventsForDateRange(calendarID, minDate, DateTime.MaxValue)
            For i = 1 To objResult.Count
                objCalEvent = New CalendarEventData
                objCalEvent.EventID = Convert.ToInt64(objResult.Item(i)("EventID"))
                objCalEvent.CalendarID = Convert.ToInt64(objResult.Item(i)("CalendarID"))
                objCalEvent.EventTitle = Convert.ToString(objResult.Item(i)("EventTitle"))
                objCalEvent.EventLocation = Convert.ToString(objResult.Item(i)("EventLocation"))
                objCalEvent.EventYear = Convert.ToInt16(objResult.Item(i)("Year"))
                objCalEvent.EventMonth = Convert.ToInt16(objResult.Item(i)("Month"))
                objCalEvent.EventDay = Convert.ToInt16(objResult.Item(i)("Day"))
                objCalEvent.EventDescription = Convert.ToString(objResult.Item(i)("EventDescription"))
                objCalEvent.EventLongDescription = Convert.ToString(objResult.Item(i)("LongDescription"))
                objCalEvent.AuthorLastName = Convert.ToString(objResult.Item(i)("AuthorsLastName"))
                objCalEvent.AuthorFirstName = Convert.ToString(objResult.Item(i)("AuthorsFirstName"))

                objCalEvent.EventStartTime = Convert.ToDateTime(objResult.Item(i)("StartTime"))


                If (LCase(RequestInformationRef.WorkAreaDateFormat) <> "short") Then
                    objCalEvent.EventStartTimeDisplay = Convert.ToDateTime(objResult.Item(i)("starttime")).ToString("D", Me.m_ClientDateFormatter)
                Else
                    objCalEvent.EventStartTimeDisplay = Convert.ToDateTime(objResult.Item(i)("starttime")).ToString("d", Me.m_ClientDateFormatter)
                End If
                objCalEvent.EventShowStartTime = Convert.ToBoolean(objResult.Item(i)("ShowStartTime"))
                objCalEvent.EventEndTime = Convert.ToDateTime(objResult.Item(i)("EndTime"))

                If (LCase(RequestInformationRef.WorkAreaDateFormat) <> "short") Then
                    objCalEvent.EventEndTimeDisplay = Convert.ToDateTime(objResult.Item(i)("EndTime")).ToString("D", Me.m_ClientDateFormatter)
                Else
                    objCalEvent.EventEndTimeDisplay = Convert.ToDateTime(objResult.Item(i)("EndTime")).ToString("d", Me.m_ClientDateFormatter)
                End If

                objCalEvent.EventShowEndTime = Convert.ToBoolean(objResult.Item(i)("ShowEndTime"))
                objCalEvent.ContentID = Convert.ToInt64(objResult.Item(i)("ContentID"))
                objCalEvent.ContentLanguage = Convert.ToInt16(objResult.Item(i)("ContentLanguage"))
                objCalEvent.UseQLink = Convert.ToBoolean(objResult.Item(i)("UseQLink"))
                objCalEvent.LaunchNewBrowser = Convert.ToBoolean(objResult.Item(i)("LaunchNewBrowser"))
                objCalEvent.QLink = Convert.ToString(objResult.Item(i)("QLink"))
                listCalEvents.Add(objCalEvent)
            Next
        Catch ex As Exception
            Throw New Exception("CalendarEventAPI->LoadEvent: " & ex.Message)
        End Try
        Return listCalEvents
    End Function

    ''' <summary>
    ''' Packs the event into a name-keyed collection for the module layer. Keys must be unique
    ''' within a Collection, and they compare case-insensitively. UseQLink and LaunchNewBrowser are
    ''' sent as 1 or 0, while the show-time flags go in as Booleans.
    ''' </summary>
    Public Function SaveEvent(ByVal CalEvent As CalendarEventData, Optional ByVal associatedIDs As String = "") As Long
        Dim pNVCollection As Collection = New Collection
        ' Starts as the text "0", which has no comma, so the parse below yields 0 unless the add
        ' call replaces this value.
        Dim intNewID As Object = "0"
        Dim result As Boolean


        Try

            pNVCollection.Add(CalEvent.EventID, "EventID", Nothing, Nothing)
            pNVCollection.Add(CalEvent.CalendarID, "CalendarID", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventTitle, "EventTitle", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventLocation, "EventLocation", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventYear, "Year", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventMonth, "Month", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventDay, "Day", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventStartTime, "StartTime", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventShowStartTime, "ShowStartTime", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventEndTime, "EndTime", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventShowEndTime, "ShowEndTime", Nothing, Nothing)
            pNVCollection.Add(CalEvent.ContentID, "ContentID", Nothing, Nothing)
            pNVCollection.Add(IIf(CalEvent.UseQLink, 1, 0), "UseQLink", Nothing, Nothing)
            pNVCollection.Add(IIf(CalEvent.LaunchNewBrowser, 1, 0), "LaunchNewBrowser", Nothing, Nothing)
            pNVCollection.Add(CalEvent.QLink, "QLink", Nothing, Nothing)
            pNVCollection.Add(CalEvent.AuthorLastName, "AuthorsLastName", Nothing, Nothing)
            pNVCollection.Add(CalEvent.AuthorFirstName, "AuthorsFirstName", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventRecursionID, "RecursionID", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventRecursionType, "RecursionType", Nothing, Nothing)
            pNVCollection.Add(CalEvent.ContentLanguage, "ContentLanguage", Nothing, Nothing)
            pNVCollection.Add(CalEvent.EventLongDescription, "LongDescription", Nothing, Nothing)

            ' A nonzero EventID means update and zero means add. A non-empty associatedIDs string
            ' sends the update down the recurring path, and the string is passed along unchanged.
            If CalEvent.EventID <> 0 Then
                If associatedIDs <> "" Then
                    result = EkModuleRef.UpdateRecurringCalendarEvent(pNVCollection, associatedIDs)
                Else
                    result = EkModuleRef.UpdateCalendarEvent(pNVCollection)
                End If

                If Not result Then
                    intNewID = CalEvent.EventID
                End If
            Else
                ' The new id is read back from intNewID after this call; the parse below expects
                ' it as comma-separated text.
                EkModuleRef.AddCalendarEvent(pNVCollection, intNewID)
            End If

            ' Only the text after the first comma is kept. For example, "5,123" gives 123, and
            ' "7,305,9" splits into three parts and gives 305. A value with no comma, such as "0",
            ' gives 0.
            Dim splitID() As String = intNewID.ToString().Split(","c)

            If splitID.Length >= 2 Then
                intNewID = splitID(1)
            Else
                intNewID = 0
            End If

            ' intNewID is an Object here, so it is converted to Long on return. Non-numeric text
            ' fails inside the Try and comes back as a SaveEvent exception.
            Return intNewID
        Catch ex As Exception
            Throw New Exception("CalendarEventAPI->SaveEvent: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the id straight to the module layer without checking it, and rewraps any failure with
    ''' the method prefix.
    ''' </summary>
    Public Sub DeleteEvent(ByVal EventID As Long)
        Try
            EkModuleRef.DeleteEventByID(EventID)
        Catch ex As Exception
            Throw New Exception("CalendarEventAPI->DeleteEvent: " & ex.Message)
        End Try
    End Sub

End Class
