' Creates a calendar event, either as a single record or as one record per date of a recurrence.
' The end time is adjusted, the input is validated and the caller's permission is checked before
' anything is written. Fields are copied from the caller's collection into a fresh Collection,
' together with the author's name read from the user store. When a recursion type is present, a
' date list is generated and each date gets its own collection passed to
' EkModuleRW.AddCalendarEventRecursive. Otherwise one EkModuleRW.AddCalendarEvent call stores the
' event, and created IDs come back through returnID.
Option Explicit On

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework.Settings.Display
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Events

'Webinterface specific Imports
Imports Jallavik.Cms.Site

Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Framework.Context

Partial Public Class EkModule
    ''' <summary>
    ''' Returns the Boolean reported by the data layer. Any exception inside is routed to
    ''' EkException.ThrowException. For recurring events, returnID ends up as a comma-separated list
    ''' of the IDs read from TopRecurrID, and any nonzero value passed in stays at its front.
    ''' </summary>
    Public Function AddCalendarEvent(ByVal EvtDict, Optional ByRef returnID = 0)
        Const LONG_DESCRIPTION As String = "LongDescription"
        Dim TopRecurrID As Object = Nothing
        Dim CurrEvtCol = New Collection
        Dim EvtRecurrDict As New Collection
        Dim k As Integer
        Dim myUser As Collection
        Dim CallerID As Long = m_RequestInfo.CallerId, RecurrString As String
        Dim EvtRW As EkModuleRW

        Dim RecurrType As Integer, RecurrID As Object
        Dim RtnBool As Boolean
        Try
            'Constrain end times at midnight to 23:55 or equiv.
            Dim EndDate As New DateTime
            EndDate = Convert.ToDateTime(EvtDict("EndTime"))
            ' A midnight end would fall on the start of the same day, so it is replaced by 23:55
            ' on that day. The date part is the "g" text up to its first space, with " 23:55"
            ' appended.
            If (EndDate.ToString("HH:mm").Trim() = "00:00") Then
                EndDate = Convert.ToDateTime(EndDate.ToString("g").Substring(0, EndDate.ToString("g").IndexOf(" ")) & " 23:55")
                ' Collection items cannot be overwritten in place, so the old entry is removed and
                ' the new value is re-added under the same key.
                EvtDict.Remove("EndTime")
                EvtDict.Add(EndDate, "EndTime")
            End If
            ' Validation runs after the end-time adjustment, so it sees the 23:55 value rather
            ' than midnight.
            ValidateCalendarEvent(EvtDict)
            'Check Permissions
            If Not DoesUserHavePermissions(EvtDict("CalendarID"), "NewEvent", m_RequestInfo.CallerId) Then 'Permission Check
                ' The calendar-admin role is checked only when the calendar-level "NewEvent"
                ' permission fails. Either one is enough to continue.
                If Not pIsARoleMember_CalendarAdmin(0) Then
                    Throw New Exception("The current user does not have permissions for this request") 'Error
                End If
            End If 'Permission Check

            'Declare Objects
            Dim UserRW As New EkUserRW(m_RequestInfo)
            ' The same EkModuleRW instance serves every insert in the recurrence loop, or the
            ' single insert.
            EvtRW = New EkModuleRW(m_RequestInfo)

            'Get User Information
            myUser = UserRW.GetUserByID(CallerID, False, False)

            'Collect Calendar Event Information for Single Event Creation
            CurrEvtCol.Add(EvtDict("CalendarID"), "CalendarID")
            CurrEvtCol.Add(EvtDict("EventTitle"), "EventTitle")
            CurrEvtCol.Add(EvtDict("EventLocation"), "EventLocation")
            CurrEvtCol.Add(EvtDict("Year"), "Year")
            CurrEvtCol.Add(EvtDict("Month"), "Month")
            CurrEvtCol.Add(EvtDict("Day"), "Day")
            CurrEvtCol.Add(EvtDict("StartTime"), "StartTime")
            CurrEvtCol.Add(EvtDict("ShowStartTime"), "ShowStartTime")
            CurrEvtCol.Add(EvtDict("EndTime"), "EndTime")
            CurrEvtCol.Add(EvtDict("ShowEndTime"), "ShowEndTime")
            CurrEvtCol.Add(EvtDict("ContentID"), "ContentID")
            CurrEvtCol.Add(EvtDict("UseQLink"), "UseQLink")
            CurrEvtCol.Add(EvtDict("LaunchNewBrowser"), "LaunchNewBrowser")

            'Process the QLink to add appropriate prefixes
            CurrEvtCol.Add(processHyperlink(LCase(EvtDict("QLink"))), "QLink")
            CurrEvtCol.Add(myUser.Item("LastName"), "AuthorsLastName")
            CurrEvtCol.Add(myUser.Item("FirstName"), "AuthorsFirstName")

            ' Allow for xml wdsl calls that don't support long text description fields
            If EkFunctions.DoesKeyExist(EvtDict, LONG_DESCRIPTION) Then
                CurrEvtCol.Add(EvtDict("LongDescription"), LONG_DESCRIPTION)
            Else
                CurrEvtCol.Add("", LONG_DESCRIPTION)
            End If

            ' RecursionID is read even for non-recurring events. It is passed unchanged to every
            ' recursive insert.
            RecurrID = EvtDict("RecursionID")
            If EkFunctions.DoesKeyExist(EvtDict, "RecursionType") Then
                ' The converted integer chooses the date-list generator below. Any value outside
                ' the six handled frequencies throws, and that exception goes through the Catch.
                CurrEvtCol.Add(ConvertRecursToInt(EvtDict("RecursionType")), "RecursionType")
                RecurrType = CInt(CurrEvtCol("RecursionType"))

                Select Case RecurrType
                    Case Frequencies.Daily
                        ' Each generator receives the full start and end date-times and returns a
                        ' comma-separated string of dates, which is split below.
                        RecurrString = DateList_Daily(CDate(CurrEvtCol("StartTime")), CDate(CurrEvtCol("EndTime")))
                    Case Frequencies.Weekly
                        RecurrString = DateList_Weekly(CDate(CStr(CurrEvtCol("StartTime"))), CDate(CStr(CurrEvtCol("EndTime"))))
                    Case Frequencies.MonthlyByDay
                        RecurrString = DateList_MonthlyByDay(CDate(CStr(CurrEvtCol("StartTime"))), CDate(CStr(CurrEvtCol("EndTime"))))
                    Case Frequencies.MonthlyByWeekday
                        RecurrString = DateList_MonthlyByWeekday(CDate(CStr(CurrEvtCol("StartTime"))), CDate(CStr(CurrEvtCol("EndTime"))))
                    Case Frequencies.YearlyByMonthDay
                        RecurrString = DateList_YearlyByMonthDay(CDate(CStr(CurrEvtCol("StartTime"))), CDate(CStr(CurrEvtCol("EndTime"))))
                    Case Frequencies.YearlyByMonthWeekDay
                        RecurrString = DateList_YearlyByMonthWeekDay(CDate(CStr(CurrEvtCol("StartTime"))), CDate(CStr(CurrEvtCol("EndTime"))))
                    Case Else
                        'Throw error is we step away from the available range
                        Throw New Exception("Could not find recursion type.")
                End Select

                'grab the array
                Dim RecurrDatesArray As Object = Split(RecurrString, ",")

                'gather the times -- Array passes back start and end times and where as times 
                'are stored with only start times. Therefore, we remove the end times of from
                'the dates for frequencies other than daily and build the recurring time frame
                'on the front end.
                Dim StrStartTime As String = Format(Convert.ToDateTime(CurrEvtCol("StartTime")), "HH:mm:ss").ToString.Trim, _
                    StrEndTime As String = Format(Convert.ToDateTime(CurrEvtCol("EndTime")), "HH:mm:ss").ToString.Trim

                'start populating a new collection
                For k = 0 To UBound(RecurrDatesArray)
                    ' A new collection is built for each date because the previous one has already
                    ' been handed to the data layer, and Collection keys cannot be added twice.
                    EvtRecurrDict = New Collection
                    EvtRecurrDict.Add(CurrEvtCol("CalendarID"), "CalendarID")
                    EvtRecurrDict.Add(CurrEvtCol("EventTitle"), "EventTitle")
                    EvtRecurrDict.Add(CurrEvtCol("EventLocation"), "EventLocation")
                    ' Year, month and day come from the recurrence date, not from the original
                    ' event, so each record is stored under its own day.
                    EvtRecurrDict.Add(DatePart("yyyy", EkFunctions.ReadDbDate(RecurrDatesArray(k))), "Year")
                    EvtRecurrDict.Add(DatePart("m", EkFunctions.ReadDbDate(RecurrDatesArray(k))), "Month")
                    EvtRecurrDict.Add(DatePart("d", EkFunctions.ReadDbDate(RecurrDatesArray(k))), "Day")
                    ' Each start combines the recurrence date with the original time of day. For
                    ' example, a 09:30 event gives "dd-MMM-yyyy 09:30:00" for every date in the
                    ' list.
                    EvtRecurrDict.Add(Format(EkFunctions.ReadDbDate(RecurrDatesArray(k)), "dd-MMM-yyyy") & " " & StrStartTime, "StartTime")
                    EvtRecurrDict.Add(CurrEvtCol("ShowStartTime"), "ShowStartTime")
                    EvtRecurrDict.Add(Format(EkFunctions.ReadDbDate(RecurrDatesArray(k)), "dd-MMM-yyyy") & " " & StrEndTime, "EndTime")
                    EvtRecurrDict.Add(CurrEvtCol("ShowEndTime"), "ShowEndTime")

                    'more fields
                    EvtRecurrDict.Add(CurrEvtCol("ContentID"), "ContentID")
                    EvtRecurrDict.Add(CurrEvtCol("UseQLink"), "UseQLink")
                    EvtRecurrDict.Add(CurrEvtCol("LaunchNewBrowser"), "LaunchNewBrowser")
                    EvtRecurrDict.Add(processHyperlink(LCase(CurrEvtCol("QLink"))), "QLink")
                    EvtRecurrDict.Add(CurrEvtCol("AuthorsLastName"), "AuthorsLastName")
                    EvtRecurrDict.Add(CurrEvtCol("AuthorsFirstName"), "AuthorsFirstName")
                    EvtRecurrDict.Add(CurrEvtCol("RecursionType"), "RecursionType")
                    ' Allow for xml wdsl calls that don't support long text description fields
                    If EkFunctions.DoesKeyExist(CurrEvtCol, LONG_DESCRIPTION) Then
                        EvtRecurrDict.Add(CurrEvtCol(LONG_DESCRIPTION), LONG_DESCRIPTION)
                    Else
                        EvtRecurrDict.Add("", LONG_DESCRIPTION)
                    End If

                    ' The same TopRecurrID variable is passed on every iteration. Its value after
                    ' the call is what gets appended to returnID.
                    RtnBool = EvtRW.AddCalendarEventRecursive(EvtRecurrDict, TopRecurrID, RecurrID)
                    ' A Nothing returnID is treated as 0, so the ToString calls below do not fail.
                    If returnID Is Nothing Then
                        returnID = 0
                    End If
                    ' With returnID starting at 0, the first date yields "id1" and the second
                    ' yields "id1,id2". A nonzero starting value is kept in front of the list.
                    If (returnID.ToString() <> "") And (returnID.ToString() <> "0") Then
                        returnID = returnID & "," & TopRecurrID
                    Else
                        returnID = TopRecurrID.ToString()
                    End If
                Next
            Else
                ' For a single event, returnID is handed straight to the data layer, and
                ' CurrEvtCol is stored as built.
                RtnBool = EvtRW.AddCalendarEvent(CurrEvtCol, returnID)
            End If
            Return RtnBool
        Catch ex As Exception
            ' Return Nothing below is the result only if ThrowException returns instead of
            ' throwing.
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            ' The references are cleared on every path, including after an exception.
            myUser = Nothing
            EvtRW = Nothing
            CurrEvtCol = Nothing
        End Try
    End Function
End Class
