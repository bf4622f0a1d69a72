' Part of EkModule that turns a recurrence's start and end dates into a comma-separated list of
' occurrence dates, and that deletes calendars and events after a permission check. Each DateList
' function walks forward from the start by a day, a week, a month or a year, formats each
' occurrence as dd-MMM-yyyy and joins them with commas. The monthly and yearly lists use
' isLeapYear and a days-per-month table to clamp or locate the target day. The delete methods read
' the caller from m_RequestInfo, require either a permission check or the calendar-admin role, and
' then hand the work to EkModuleRW.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Site

Public Partial Class EkModule
    ''' <summary>
    ''' Request context that supplies CallerId and UserId and is passed to the EkContent and
    ''' EkModuleRW constructors.
    ''' </summary>
    Private m_RequestInfo As EkRequestInformation
    ''' <summary>
    ''' In DeleteEventByID this decides whether an error goes to EkException.ThrowException or is
    ''' rethrown as a plain Exception carrying only its message.
    ''' </summary>
    Private blnIsUserError As Boolean

    ''' <summary>
    ''' Yields the start's day of the month in the start's month each year, up to and including the
    ''' end date. dayNum is captured once, so a day missing in a later year is clamped to the
    ''' month's last day: a 29-Feb-2024 start yields 28-Feb-2025, 28-Feb-2026, 28-Feb-2027 and then
    ''' 29-Feb-2028 again.
    ''' </summary>
    Private Function DateList_YearlyByMonthDay(ByVal inpStartDate As Date, ByVal inpEndDate As Date) As String
        Dim accumDateStr As String, dateTypeVar As Date, accumDateVar As Date, dayNum As Integer, dteDateVar As Date
        ' Index 0 is a placeholder so that months 1 to 12 index directly; February is listed as 28
        ' and leap years go through isLeapYear. The entries stay strings and are converted when
        ' compared or passed to DateSerial.
        Dim daysInMo As String = "0,31,28,31,30,31,30,31,31,30,31,30,31"
        Dim daysInMoArr As Object = Split(daysInMo, ",")
        accumDateVar = inpStartDate
        dateTypeVar = inpEndDate
        accumDateStr = ""

        dayNum = DatePart(DateInterval.Day, accumDateVar)
        Do While accumDateVar <= dateTypeVar
            ' A wanted day longer than the month is replaced by the month's last day, e.g. day 31
            ' in April becomes 30.
            If dayNum > daysInMoArr(DatePart(DateInterval.Month, accumDateVar)) Then
                If DatePart(DateInterval.Month, accumDateVar) = 2 And isLeapYear(DatePart(DateInterval.Year, accumDateVar)) Then
                    dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                            DatePart(DateInterval.Month, accumDateVar), 29)
                Else
                    dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                            DatePart(DateInterval.Month, accumDateVar), _
                                            daysInMoArr(DatePart(DateInterval.Month, accumDateVar)))
                End If

            Else
                dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                        DatePart(DateInterval.Month, accumDateVar), _
                                        dayNum)
            End If
            ' The loop tests accumDateVar, which can fall behind the target day after clamping, so
            ' the built date is checked against the end again before it is added.
            If dteDateVar <= dateTypeVar Then accumDateStr = accumDateStr & Format(dteDateVar, "dd-MMM-yyyy") & ","
            accumDateVar = DateAdd(DateInterval.Year, 1, accumDateVar)

        Loop
        ' Drops the trailing comma. If nothing was added, Left receives a length of -1 and raises
        ' an exception.
        accumDateStr = Left(accumDateStr, Len(accumDateStr) - 1)
        DateList_YearlyByMonthDay = accumDateStr
    End Function
    ''' <summary>
    ''' Yields, in the start's month each year, the date with the start's weekday and week ordinal
    ''' (e.g. the second Tuesday). A start on day 29 or later means the last such weekday of the
    ''' month instead.
    ''' </summary>
    Private Function DateList_YearlyByMonthWeekDay(ByVal inpStartDate As Date, ByVal inpEndDate As Date) As String
        Dim accumDateStr As String, dateTypeVar As Date, accumDateVar As Date, dteDateVar As Date
        Dim daysInMo As String = "0,31,28,31,30,31,30,31,31,30,31,30,31"
        Dim daysInMoArr As Object = Split(daysInMo, ",")
        Dim dateTypeVarLastDay As Date, accumDateVarLastDay As Date, yrMoWkNum As Integer, dayNum As Integer, oneTimePerGen As Boolean
        yrMoWkNum = 0
        accumDateVar = inpStartDate
        dateTypeVar = inpEndDate
        accumDateVarLastDay = accumDateVar
        dateTypeVarLastDay = accumDateVarLastDay

        ' CInt rounds, and the check below adds one when rounding went down, so together they give
        ' the ceiling of day / 7: day 10 gives 1 then 2, day 11 gives 2 directly, and day 29 gives
        ' 4 then 5.
        yrMoWkNum = CInt(accumDateVar.Day / 7)
        If accumDateVar.Day > yrMoWkNum * 7 Then
            yrMoWkNum = yrMoWkNum + 1
        End If

        ' Ordinals 1 to 4 land on day 28 at the latest, so they exist in every month. A fifth does
        ' not always exist, so ordinal 5 switches to last-weekday-of-month mode.
        If yrMoWkNum > 4 Then oneTimePerGen = True
        accumDateStr = ""
        If oneTimePerGen Then

            Do While accumDateVar <= dateTypeVar
                If DatePart(DateInterval.Month, accumDateVar) = 2 And isLeapYear(DatePart(DateInterval.Year, accumDateVar)) Then
                    dayNum = 29
                Else
                    dayNum = daysInMoArr(DatePart(DateInterval.Month, accumDateVar))
                End If

                dateTypeVarLastDay = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                                DatePart(DateInterval.Month, accumDateVar), _
                                                dayNum)
                ' Steps back from the month's last day to the start's weekday. A weekday
                ' difference lies between -6 and 6, so 7 minus it is 1 to 13 and Mod stays
                ' non-negative: a Wednesday start (4) in a month ending on a Friday (6) gives (7 -
                ' (-2)) Mod 7 = 2, which is two days before the last day.
                dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                        DatePart(DateInterval.Month, accumDateVar), _
                                        dayNum - ((7 - (DatePart(DateInterval.Weekday, inpStartDate) - DatePart(DateInterval.Weekday, dateTypeVarLastDay))) Mod 7))


                If dteDateVar <= dateTypeVar Then accumDateStr = accumDateStr & Format(dteDateVar, "dd-MMM-yyyy") & ","
                accumDateVar = DateAdd(DateInterval.Year, 1, accumDateVar)
            Loop
        Else
            Do While accumDateVar <= dateTypeVar
                ' Despite its name, this holds the first day of the month, the anchor for counting
                ' the nth weekday.
                accumDateVarLastDay = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                                 DatePart(DateInterval.Month, accumDateVar), _
                                                 1)
                ' Adds the offset from the 1st to the first matching weekday, plus one week per
                ' ordinal: a Tuesday start (3) in a month that begins on a Saturday (7) gives (7 +
                ' (-4)) Mod 7 + 1 = 4. The first Tuesday is therefore the 4th, and the second is
                ' the 11th.
                dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                        DatePart(DateInterval.Month, accumDateVar), _
                                        ((7 + (DatePart(DateInterval.Weekday, inpStartDate) - DatePart(DateInterval.Weekday, accumDateVarLastDay))) Mod 7) + 1 + 7 * (yrMoWkNum - 1))
                If dteDateVar <= dateTypeVar Then accumDateStr = accumDateStr & Format(dteDateVar, "dd-MMM-yyyy") & ","
                accumDateVar = DateAdd(DateInterval.Year, 1, accumDateVar)
            Loop
        End If
        accumDateStr = Left(accumDateStr, Len(accumDateStr) - 1)
        DateList_YearlyByMonthWeekDay = accumDateStr
    End Function

    ''' <summary>
    ''' Lists every day from the start to the end inclusive. inpStartDate is ByVal, so advancing it
    ''' leaves the caller's value unchanged.
    ''' </summary>
    Private Function DateList_Daily(ByVal inpStartDate As Date, ByVal inpEndDate As Date) As String
        Dim accumDateStr As String, dateVar As Date
        accumDateStr = ""
        Do While inpStartDate <= inpEndDate
            accumDateStr = accumDateStr & Format(inpStartDate, "dd-MMM-yyyy") & ","
            inpStartDate = DateAdd(DateInterval.Day, 1, inpStartDate)
        Loop
        accumDateStr = Left(accumDateStr, Len(accumDateStr) - 1)
        DateList_Daily = accumDateStr
    End Function
    ''' <summary>
    ''' Lists every seventh day from the start up to the end inclusive, so all results share the
    ''' start's weekday.
    ''' </summary>
    Private Function DateList_Weekly(ByVal inpStartDate As Date, ByVal inpEndDate As Date) As String
        Dim accumDateStr As String, dateVar As Date
        accumDateStr = ""
        Do While inpStartDate <= inpEndDate
            accumDateStr = accumDateStr & Format(inpStartDate, "dd-MMM-yyyy") & ","
            inpStartDate = DateAdd(DateInterval.Day, 7, inpStartDate)
        Loop
        accumDateStr = Left(accumDateStr, Len(accumDateStr) - 1)
        DateList_Weekly = accumDateStr
    End Function
    ''' <summary>
    ''' Uses the same clamping as the yearly-by-day list, one month at a time. DateAdd turns 31-Jan
    ''' into 28-Feb and later steps keep the 28, which is why the original day is held in dayNum: a
    ''' 31-Jan start yields 31-Jan, 28-Feb (29 in a leap year), 31-Mar, 30-Apr and so on.
    ''' </summary>
    Private Function DateList_MonthlyByDay(ByVal inpStartDate As Date, ByVal inpEndDate As Date) As String
        Dim accumDateStr As String, dateTypeVar As Date, accumDateVar As Date, dayNum As Integer, dteDateVar As Date
        Dim daysInMo As String = "0,31,28,31,30,31,30,31,31,30,31,30,31"
        Dim daysInMoArr As Object = Split(daysInMo, ",")
        accumDateVar = inpStartDate
        dateTypeVar = inpEndDate
        accumDateStr = ""

        dayNum = DatePart(DateInterval.Day, accumDateVar)
        Do While accumDateVar <= dateTypeVar
            If dayNum > daysInMoArr(DatePart(DateInterval.Month, accumDateVar)) Then
                If DatePart(DateInterval.Month, accumDateVar) = 2 And isLeapYear(DatePart(DateInterval.Year, accumDateVar)) Then
                    dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                            DatePart(DateInterval.Month, accumDateVar), 29)
                Else
                    dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                            DatePart(DateInterval.Month, accumDateVar), _
                                            daysInMoArr(DatePart(DateInterval.Month, accumDateVar)))
                End If

            Else
                dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                        DatePart(DateInterval.Month, accumDateVar), _
                                        dayNum)
            End If
            ' accumDateVar can sit on the 28th while the built date is the 31st, so the built date
            ' gets its own check against the end.
            If dteDateVar <= dateTypeVar Then accumDateStr = accumDateStr & Format(dteDateVar, "dd-MMM-yyyy") & ","
            accumDateVar = DateAdd(DateInterval.Month, 1, accumDateVar)

        Loop
        accumDateStr = Left(accumDateStr, Len(accumDateStr) - 1)
        DateList_MonthlyByDay = accumDateStr
    End Function
    ''' <summary>
    ''' The monthly counterpart of the yearly weekday list gives the nth weekday of each month, or
    ''' the last such weekday when the start is on day 29 or later. In either mode the first date
    ''' produced is the start itself.
    ''' </summary>
    Private Function DateList_MonthlyByWeekday(ByVal inpStartDate As Date, ByVal inpEndDate As Date) As String
        Dim accumDateStr As String, dateTypeVar As Date, accumDateVar As Date, dteDateVar As Date
        Dim daysInMo As String = "0,31,28,31,30,31,30,31,31,30,31,30,31"
        Dim daysInMoArr As Object = Split(daysInMo, ",")
        Dim dateTypeVarLastDay As Date, accumDateVarLastDay As Date, moWkNum As Integer, dayNum As Integer, oneTimePerGen As Boolean
        moWkNum = 0
        accumDateVar = inpStartDate
        dateTypeVar = inpEndDate
        accumDateVarLastDay = accumDateVar
        dateTypeVarLastDay = accumDateVarLastDay

        ' This computes the same ceiling of day / 7 as in the yearly weekday list.
        moWkNum = CInt(accumDateVar.Day / 7)
        If accumDateVar.Day > moWkNum * 7 Then
            moWkNum = moWkNum + 1
        End If

        If moWkNum > 4 Then oneTimePerGen = True
        accumDateStr = ""
        If oneTimePerGen Then

            Do While accumDateVar <= dateTypeVar
                If DatePart(DateInterval.Month, accumDateVar) = 2 And isLeapYear(DatePart(DateInterval.Year, accumDateVar)) Then
                    dayNum = 29
                Else
                    dayNum = daysInMoArr(DatePart(DateInterval.Month, accumDateVar))
                End If

                dateTypeVarLastDay = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                                DatePart(DateInterval.Month, accumDateVar), _
                                                dayNum)
                dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                        DatePart(DateInterval.Month, accumDateVar), _
                                        dayNum - ((7 - (DatePart(DateInterval.Weekday, inpStartDate) - DatePart(DateInterval.Weekday, dateTypeVarLastDay))) Mod 7))


                If dteDateVar <= dateTypeVar Then accumDateStr = accumDateStr & Format(dteDateVar, "dd-MMM-yyyy") & ","
                accumDateVar = DateAdd(DateInterval.Month, 1, accumDateVar)
            Loop
        Else
            Do While accumDateVar <= dateTypeVar
                accumDateVarLastDay = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                                 DatePart(DateInterval.Month, accumDateVar), _
                                                 1)
                dteDateVar = DateSerial(DatePart(DateInterval.Year, accumDateVar), _
                                        DatePart(DateInterval.Month, accumDateVar), _
                                        ((7 + (DatePart(DateInterval.Weekday, inpStartDate) - DatePart(DateInterval.Weekday, accumDateVarLastDay))) Mod 7) + 1 + 7 * (moWkNum - 1))
                If dteDateVar <= dateTypeVar Then accumDateStr = accumDateStr & Format(dteDateVar, "dd-MMM-yyyy") & ","
                accumDateVar = DateAdd(DateInterval.Month, 1, accumDateVar)
            Loop
        End If
        accumDateStr = Left(accumDateStr, Len(accumDateStr) - 1)
        DateList_MonthlyByWeekday = accumDateStr
    End Function

    ''' <summary>
    ''' Builds the current culture's abbreviated month names by formatting the 1st of each month,
    ''' with a placeholder at index 0 so that the index equals the month number. Matching ignores
    ''' case, and an unknown abbreviation returns 0.
    ''' </summary>
    Private Function cvtMoAbToNum(ByVal inpMoAbrev As String) As Integer
        Dim accumMoStr As String, monthsArray As Object, i As Integer, dtevar As Date
        accumMoStr = "Empty,"
        For i = 1 To 12
            dtevar = DateSerial(1990, i, 1)
            accumMoStr = accumMoStr & Format(dtevar, "MMM") & ","
        Next i
        accumMoStr = Left(accumMoStr, Len(accumMoStr) - 1)
        monthsArray = Split(accumMoStr, ",")

        For i = 1 To UBound(monthsArray)

            If LCase(monthsArray(i)) = LCase(inpMoAbrev) Then
                cvtMoAbToNum = i
                Exit Function
            End If
        Next i
        cvtMoAbToNum = 0
    End Function

    ''' <summary>
    ''' Maps 1 to 7 onto Sun to Sat, which matches DatePart's default Sunday-first weekday numbers;
    ''' the names are fixed text, not the culture's. 0 returns the placeholder, and any index
    ''' outside 0 to 7 raises an exception.
    ''' </summary>
    Private Function cvtDayNumToDayAb(ByVal inpDayNum As Object) As String
        Dim accumdayStr As String, dayArray As Object, i As Integer
        accumdayStr = "Empty,Sun,Mon,Tue,Wed,Thu,Fri,Sat"

        dayArray = Split(accumdayStr, ",")
        cvtDayNumToDayAb = dayArray(inpDayNum)

    End Function


    ''' <summary>
    ''' Returns True only when the text for 29 February of that year parses as a date, so the result
    ''' depends on the culture's date parsing accepting this text.
    ''' </summary>
    Private Function isLeapYear(ByVal inpYear As Integer) As Boolean
        If IsDate("29-Feb-" & inpYear) Then isLeapYear = True Else isLeapYear = False
    End Function
    ''' <summary>
    ''' Case-insensitive recurrence names map to 0 to 5, from daily through yearly by month and
    ''' weekday. Other text that EkFunctions.IsNumeric accepts goes through Convert.ToInt16 and must
    ''' fit in 16 bits; everything else gives -1.
    ''' </summary>
    Private Function ConvertRecursToInt(ByVal inpRecurTypeStr As String) As Integer
        Select Case LCase(inpRecurTypeStr)
            Case "daily"
                ConvertRecursToInt = 0
            Case "weekly"
                ConvertRecursToInt = 1
            Case "monthlybyday"
                ConvertRecursToInt = 2
            Case "monthlybyweekday"
                ConvertRecursToInt = 3
            Case "yearlybymonthbyday"
                ConvertRecursToInt = 4
            Case "yearlybymonthbyweekday"
                ConvertRecursToInt = 5
            Case Else
                If EkFunctions.IsNumeric(inpRecurTypeStr) Then
                    ConvertRecursToInt = Convert.ToInt16(inpRecurTypeStr)
                Else
                    ConvertRecursToInt = -1
                End If
                Exit Select
        End Select
    End Function

    ''' <summary>
    ''' Asks an EkContent built on the current request whether the user holds the role, passing
    ''' GroupFlag through. Exceptions go to EkException.ThrowException, and the Finally block sets
    ''' the return value, so the result is False if that call returns.
    ''' </summary>
    Private Function pIsARoleMember( _
                                   ByVal RoleId As Long, _
                                   ByVal UserId As Long, _
                                   Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim FunctionResult As Boolean = False
        Dim o_EKC As Jallavik.Cms.Content.EkContent
        Try
            o_EKC = New Jallavik.Cms.Content.EkContent(m_RequestInfo)
            FunctionResult = o_EKC.IsARoleMember(RoleId, UserId, GroupFlag)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            pIsARoleMember = FunctionResult
            o_EKC = Nothing
        End Try

    End Function
    ''' <summary>
    ''' A user ID of 0 means the request's UserId. Only positive IDs are checked against the
    ''' calendar-admin role; zero, a negative ID or missing request information yields False.
    ''' </summary>
    Private Function pIsARoleMember_CalendarAdmin( _
                                Optional ByVal nUserId As Long = 0) As Boolean
        If nUserId = 0 AndAlso Not m_RequestInfo Is Nothing Then
            nUserId = m_RequestInfo.UserId
        End If
        If nUserId > 0 Then
            pIsARoleMember_CalendarAdmin = pIsARoleMember(CmsRoleIds.AdminCalendar, nUserId, False)
        Else
            pIsARoleMember_CalendarAdmin = False
        End If
    End Function
    ''' <summary>
    ''' Deletes a calendar only for a caller who passes the IsAdmin permission check or holds the
    ''' calendar-admin role. The permission check uses CallerId, while the role check uses the
    ''' request's UserId. A refusal is thrown inside Try, so it goes through
    ''' EkException.ThrowException like any other error.
    ''' </summary>
    Public Function DeleteCalendarByID(ByVal CalID) As Object
        Dim RetVal As Boolean
        ' This is read before Try, so m_RequestInfo must be set before the method is called.
        Dim currUsrID As Long = m_RequestInfo.CallerId

        Dim ModDataRW As Jallavik.Cms.DataIO.EkModuleRW
        Try
            If DoesUserHavePermissions(0, "IsAdmin", m_RequestInfo.CallerId) = False AndAlso pIsARoleMember_CalendarAdmin(0) = False Then
                Throw (New Exception("The current user does not have permissions for this request"))
            End If

            ModDataRW = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            RetVal = ModDataRW.DeleteCalendarByID(CalID)
            Return CType(RetVal, [Object])
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        Finally
            ModDataRW = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes an event when the caller has Edit permission on that event ID or holds the
    ''' calendar-admin role.
    ''' </summary>
    Public Function DeleteEventByID(ByVal EvntID As Long) As Object
        Dim RetVal As Boolean
        Dim nTemUsrID As Long = m_RequestInfo.CallerId

        Dim ModDataRW As Jallavik.Cms.DataIO.EkModuleRW
        Try
            If DoesUserHavePermissions(EvntID, "Edit", m_RequestInfo.CallerId) = False AndAlso pIsARoleMember_CalendarAdmin(0) = False Then
                Throw ((New System.Exception("The current user does not have permissions for this request")))
            End If

            ModDataRW = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            RetVal = ModDataRW.DeleteEventByID(EvntID)
            Return CType(RetVal, [Object])
        Catch ex As Exception
            ' The return value is set first. blnIsUserError then decides whether the error goes to
            ' EkException.ThrowException or is rethrown as a plain Exception that keeps only the
            ' message, losing the original type and stack trace.
            DeleteEventByID = False
            If blnIsUserError = False Then
                EkException.ThrowException(ex)
            Else
                Throw (New Exception(ex.Message))
            End If
        Finally
            ModDataRW = Nothing
        End Try
    End Function
End Class
