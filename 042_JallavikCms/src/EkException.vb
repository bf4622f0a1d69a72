Option Strict On
Option Explicit On
Option Infer Off
Imports System.Collections.Concurrent
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
''' <summary>
''' Logs exceptions, SQL errors and plain messages through Instrumentation.Log. Exception
''' entries also carry the request URL, when one can be read, and the most recent user events
''' from a queue shared by every request in the application domain.
''' </summary>
<Serializable()> _
Public Class EkException
    Private Const QueueSize As Integer = 10
    ''' <summary>
    ''' Shared by all threads and requests, so events from different users are mixed.
    ''' ConcurrentQueue lets requests add and snapshot entries without a lock.
    ''' </summary>
    Private Shared eventObject As New ConcurrentQueue(Of LogEventEntry)()

#Region "Public Shared Methods"

    Public Shared Sub ThrowException(ByVal ex As Exception)
        ThrowException(ex, EventLogEntryType.Error)
    End Sub

    ''' <summary>
    ''' The entry is written before the rethrow, so it is logged even if no caller catches the
    ''' exception.
    ''' </summary>
    Public Shared Sub ThrowException(ByVal ex As Exception, ByVal EventType As EventLogEntryType)
        ' Log the exception
        EkException.LogException(ex, EventType)

        ' throw back to the user
        Throw ex
    End Sub


    ''' <summary>
    ''' logs an exception to the event log. it does not throw the exception to the user
    ''' </summary>
    ''' 
    ''' <param name="ex"></param>
    ''' <remarks>Does not throw the exception to the user.</remarks>
    Public Shared Sub LogException(ByVal ex As Exception)
        LogException(ex, EventLogEntryType.Error)
    End Sub
    ''' <summary>
    ''' Just works with the mesage that is a string entry and is not a subset of an error type
    ''' </summary>
    ''' <param name="message"></param>
    Public Shared Sub LogException(ByVal Message As String)
        ' This is the only overload that swallows a failure from the log writer; the others
        ' let it propagate.
        Try
            EkException.WriteToEventLog(Message, EventLogEntryType.Error)
        Catch ex As Exception
            ' do nothing, we don't want to throw an error IF logging fails.
        End Try
    End Sub

    ''' <summary>
    ''' Loop through all the exceptions that are thrown if connect to SQL command throws an exception if there are more than 1 errors within the command.
    ''' </summary>
    ''' 
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Public Shared Sub LogException(ByVal ex As SqlClient.SqlException)
        ' Number, Procedure and LineNumber on a SqlException come from the first item in
        ' Errors. That error is therefore logged once on its own and again in this summary.
        Dim sb As New StringBuilder()
        sb.Append(ex.Message & " . ")
        sb.Append(" Error Number : " & ex.Number.ToString & " . ")
        sb.Append(" Procedure : " & ex.Procedure & " . ")
        sb.Append(" Line Number : " & ex.LineNumber.ToString & " . ")

        Dim sqlErr As SqlClient.SqlError
        ' Each SqlError becomes its own log entry, and these are written before the summary
        ' entry.
        For Each sqlErr In ex.Errors
            EkException.LogException(sqlErr)
        Next
        EkException.WriteToEventLog(sb.ToString(), EventLogEntryType.Error)
    End Sub

    ''' <summary>
    ''' Writes one entry per error, in the same format as the SqlException summary.
    ''' </summary>
    Public Shared Sub LogException(ByVal sqlerror As SqlClient.SqlError)
        Dim sb As New StringBuilder()
        sb.Append(sqlerror.Message & " . ")
        sb.Append(" Error Number : " & sqlerror.Number.ToString & " . ")
        sb.Append(" Procedure : " & sqlerror.Procedure & " . ")
        sb.Append(" Line Number : " & sqlerror.LineNumber.ToString & " . ")
        EkException.WriteToEventLog(sb.ToString(), EventLogEntryType.Error)
    End Sub

    ''' <summary>
    ''' Writes one entry for this exception and, through recursion, one for each inner
    ''' exception. Every entry repeats the recent-events list.
    ''' </summary>
    Public Shared Sub LogException(ByVal ex As Exception, ByVal EventType As EventLogEntryType)
        Dim sb As New StringBuilder()

        Dim msg As New StringBuilder()
        Dim appName As String = String.Empty
        Dim requestParams As String = String.Empty

        ' Reading Request can throw when no request is available in the current context. The
        ' empty Catch then leaves the URL out rather than losing the log entry.
        Try
            If (Not HttpContext.Current Is Nothing) Then
                If (Not HttpContext.Current.Request Is Nothing) Then
                    requestParams = HttpContext.Current.Request.RawUrl.ToString()
                End If
            End If
        Catch
        End Try

        If Not String.IsNullOrEmpty(requestParams) Then
            sb.AppendLine("Exception thrown from: " & requestParams)
        End If


        sb.Append(ex.Message)
        ' add error information
        sb.Append(ErrorLine(ex))

        ' remove that tricky manifest from below
        sb.Append(" " & ex.StackTrace)
        msg.Append(sb.ToString())

        ' The inner exception is logged before the outer entry is written, so in a chain the
        ' innermost entry appears first.
        If Not (ex.InnerException Is Nothing) Then
            EkException.LogException(ex.InnerException, EventType)
        End If

        ' The queue can hold QueueSize + 1 entries or more, because AddEventEntry trims only
        ' after the count exceeds QueueSize.
        If eventObject.Count > 0 Then
            ' Works on a snapshot, so events added by other requests while formatting don't
            ' change the loop.
            Dim aryEvents As LogEventEntry() = eventObject.ToArray()
            msg.Append(vbCrLf & "Last " & aryEvents.Length & " events" & vbCrLf)
            msg.Append("[EventName]: [Timestamp] - ([UserID],[VisitorID])" & vbCrLf)

            Dim evnt As LogEventEntry
            For Each evnt In aryEvents
                msg.Append(evnt.EventName & ": ")
                msg.Append(evnt.Timestamp.ToString() & " - ")
                msg.Append("(" & evnt.UserID & ", " & evnt.VisitorID & ")" & vbCrLf)
            Next
        End If

        EkException.WriteToEventLog(msg.ToString(), EventType)
    End Sub

    Public Shared Function ErrorLine(ByVal ex As Exception) As String
        Dim pStackTrace As String
        pStackTrace = ex.StackTrace
        Dim sBuffer As New StringBuilder()

        ' The last group captures Class.Method, and ".*?" stops at the first ":line" after the
        ' argument list.
        Dim matchPattern As String = "at Jallavik.(\w+\.)*(\w+\.\w+)\(.*?\:line \d+"
        Dim lineNumberPattern As String = ":line \d+"
        Dim eLogMessage As String = ""
        Dim line As String = ""

        If (Not pStackTrace Is Nothing) Then
            Dim re As System.Text.RegularExpressions.Regex
            Dim m As System.Text.RegularExpressions.MatchCollection
            Dim m2 As System.Text.RegularExpressions.Match
            re = New System.Text.RegularExpressions.Regex(matchPattern)
            m = re.Matches(pStackTrace)
            If (Not m Is Nothing) AndAlso (m.Count > 0) Then
                sBuffer.Append(" [")
                ' Frames are matched in stack-trace order, so the last match is the outermost
                ' matching frame.
                m2 = m(m.Count - 1)
                If (m2.Success) Then
                    eLogMessage = m2.Groups(m2.Groups.Count - 1).Value
                    sBuffer.Append(eLogMessage)
                End If
                re = New System.Text.RegularExpressions.Regex(lineNumberPattern)
                ' The line number is taken from the matched frame text only, not from the
                ' whole trace.
                m2 = re.Match(m2.Value)

                If (m2.Success) Then
                    line = m2.Value
                    sBuffer.Append(line)
                End If
                sBuffer.Append("]")
            Else
                ' With no matching frame, the full trace is returned; LogException also
                ' appends ex.StackTrace after this.
                sBuffer.Append(pStackTrace)
            End If
        End If
        Return sBuffer.ToString()
    End Function

    ''' <summary>
    ''' Always returns False, so the result cannot show whether the write succeeded.
    ''' </summary>
    Public Shared Function WriteToEventLog(ByVal Entry As String, Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information) As Boolean
        Dim level As Instrumentation.LogLevel
        ' map EventType to CMS log level
        Select Case EventType
            Case EventLogEntryType.[Error]
                level = Instrumentation.LogLevel.[Error]
            Case EventLogEntryType.Warning
                level = Instrumentation.LogLevel.Warning
            Case EventLogEntryType.Information
                level = Instrumentation.LogLevel.Info
            Case EventLogEntryType.SuccessAudit
                level = Instrumentation.LogLevel.Trace
            Case EventLogEntryType.FailureAudit
            ' FailureAudit and unknown values assign nothing, so level keeps the default value
            ' of LogLevel.
            Case Else
                Exit Select
        End Select

        Instrumentation.Log.WriteMessage(Entry, level)
        Return False
    End Function

#Region "User Events"

    ''' <summary>
    ''' Adds the log event object to the Event object FIFO queue
    ''' </summary>
    ''' <param name="entry">The event entry to add</param>
    ''' <remarks>The Event object is used when logging exceptions</remarks>
    Public Shared Sub AddEventEntry(ByVal entry As LogEventEntry)
        ' dummy only serves as the TryDequeue target; the removed entry is discarded.
        Dim dummy As New LogEventEntry()
        ' Checking Count and dequeuing are separate steps, so the size bound is approximate
        ' under concurrent calls. Sequentially the queue settles at QueueSize + 1 entries: at
        ' 10 nothing is removed, and the 11th is added.
        If (eventObject.Count > EkException.QueueSize) Then
            eventObject.TryDequeue(dummy)
        End If
        eventObject.Enqueue(entry)
    End Sub

    ''' <summary>
    ''' Adds a new event entry to the Event object FIFO queue 
    ''' </summary>
    ''' <param name="VisitorID">The visitor's identifier</param>
    ''' <param name="UserID">The user's identifier</param>
    ''' <param name="EventName">The name of the event</param>
    ''' <param name="Timestamp">The timestamp of the event</param>
    ''' <remarks></remarks>
    Public Shared Sub AddEventEntry(ByVal VisitorID As String, ByVal UserID As Long, ByVal EventName As String, ByVal Timestamp As Date)
        AddEventEntry(BuildLogEventEntry(VisitorID, UserID, EventName, Timestamp))
    End Sub

    ''' <summary>
    ''' Adds a new event entry to the Event object FIFO queue 
    ''' </summary>
    ''' <param name="RequestInfo">The request information object that resides on the page object</param>
    ''' <param name="EventName">The name of the event</param>
    ''' <param name="Timestamp">The timestamp of the event</param>
    ''' <remarks></remarks>
    Public Shared Sub AddEventEntry(ByVal RequestInfo As Common.EkRequestInformation, ByVal EventName As String, ByVal Timestamp As Date)
        ' RequestInfo must not be Nothing. ClientTellaraGUID is recorded as the visitor ID.
        AddEventEntry(BuildLogEventEntry(RequestInfo.ClientTellaraGUID, RequestInfo.UserId, EventName, Timestamp))
    End Sub

    ''' <summary>
    ''' Creates a LogEventEntry from provided arguments
    ''' </summary>
    ''' <param name="VisitorID">The visitor's identifier</param>
    ''' <param name="UserID">The user's identifier (-1 if not logged in)</param>
    ''' <param name="EventName">The name of the current event</param>
    ''' <param name="Timestamp">The date/time the event occurred</param>
    ''' <returns>A log entry</returns>
    ''' <remarks></remarks>
    Public Shared Function BuildLogEventEntry(ByVal VisitorID As String, ByVal UserID As Long, ByVal EventName As String, ByVal Timestamp As Date) As LogEventEntry
        ' No argument is checked; Nothing strings print as empty text in the event list.
        Return New LogEventEntry() With {.VisitorID = VisitorID, .UserID = UserID, .EventName = EventName, .Timestamp = Timestamp}
    End Function

#End Region

#End Region

End Class
