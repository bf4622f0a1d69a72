Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Text

Namespace Instrumentation

''' <summary>
''' Severity of a log entry. The lower the value, the more serious the entry; an entry is
''' written when its level is at or below Log.Level.
''' </summary>
Public Enum LogLevel
    [Error] = 1
    Warning = 2
    Info = 3
    [Protected] = 4
    Debug = 5
    Trace = 6
    Verbose = 7
End Enum

''' <summary>
''' A log writer that can be handed in (for example through the object factory) in place of
''' the shared Log class.
''' </summary>
Public Interface ILogWriter
    Sub WriteError(ByVal message As String)
    Sub WriteError(ByVal ex As Exception)
    Sub WriteWarning(ByVal message As String)
    Sub WriteStartMethod()
    Sub WriteEndMethod()
End Interface

''' <summary>
''' The ILogWriter that writes through the shared Log class.
''' </summary>
Public Class LogWriter
    Implements ILogWriter

    Public Sub WriteError(ByVal message As String) Implements ILogWriter.WriteError
        Log.WriteError(message)
    End Sub
    Public Sub WriteError(ByVal ex As Exception) Implements ILogWriter.WriteError
        Log.WriteError(ex)
    End Sub
    Public Sub WriteWarning(ByVal message As String) Implements ILogWriter.WriteWarning
        Log.WriteWarning(message)
    End Sub
    ''' <summary>As Log.WriteStartMethod, naming the method that called this writer.</summary>
    Public Sub WriteStartMethod() Implements ILogWriter.WriteStartMethod
        If Log.IsEnabled(LogLevel.Trace) Then Log.Write(LogLevel.Trace, "Trace", "Start " & Log.CallerName(2), Nothing)
    End Sub
    Public Sub WriteEndMethod() Implements ILogWriter.WriteEndMethod
        If Log.IsEnabled(LogLevel.Trace) Then Log.Write(LogLevel.Trace, "Trace", "End " & Log.CallerName(2), Nothing)
    End Sub
End Class

''' <summary>
''' The CMS log. Entries go to System.Diagnostics.Trace (so the listeners of the application's
''' configuration receive them), each line carrying its level and category. The appSetting
''' "ek_LogLevel" (a LogLevel name or number) sets the most detailed level written; Info when
''' it is missing.
''' </summary>
Public NotInheritable Class Log

    Private Shared _level As Nullable(Of LogLevel)

    Private Sub New()
    End Sub

    Public Shared Property Level() As LogLevel
        Get
            If Not _level.HasValue Then
                Dim setting As String = Nothing
                Try
                    setting = System.Configuration.ConfigurationManager.AppSettings("ek_LogLevel")
                Catch
                End Try
                Dim parsed As LogLevel = LogLevel.Info
                If String.IsNullOrEmpty(setting) OrElse Not [Enum].TryParse(setting, True, parsed) Then
                    parsed = LogLevel.Info
                End If
                _level = parsed
            End If
            Return _level.Value
        End Get
        Set(ByVal value As LogLevel)
            _level = value
        End Set
    End Property

    Public Shared Function IsEnabled(ByVal level As LogLevel) As Boolean
        Return level <= Log.Level
    End Function

    Public Shared Sub WriteError(ByVal message As String)
        Write(LogLevel.Error, "Error", message, Nothing)
    End Sub

    Public Shared Sub WriteError(ByVal ex As Exception)
        If ex IsNot Nothing Then Write(LogLevel.Error, "Error", ex.ToString(), Nothing)
    End Sub

    Public Shared Sub WriteWarning(ByVal message As String)
        Write(LogLevel.Warning, "Warning", message, Nothing)
    End Sub

    Public Shared Sub WriteInfo(ByVal message As String)
        Write(LogLevel.Info, "Info", message, Nothing)
    End Sub

    Public Shared Sub WriteVerbose(ByVal message As String)
        Write(LogLevel.Verbose, "Verbose", message, Nothing)
    End Sub

    Public Shared Sub WriteMessage(ByVal message As String, ByVal level As LogLevel)
        Write(level, level.ToString(), message, Nothing)
    End Sub

    Public Shared Sub WriteMessage(ByVal message As String, ByVal category As String)
        Write(LogLevel.Info, category, message, Nothing)
    End Sub

    Public Shared Sub WriteMessage(ByVal message As String, ByVal categories As IEnumerable(Of String), ByVal properties As IDictionary(Of String, Object))
        Dim category As String = If(categories Is Nothing, "", String.Join(",", categories))
        Write(LogLevel.Info, If(category.Length > 0, category, "Info"), message, properties)
    End Sub

    Public Shared Sub WriteMessage(ByVal message As String, ByVal category As String, ByVal properties As IDictionary(Of String, Object))
        Write(LogLevel.Info, category, message, properties)
    End Sub

    ''' <summary>Writes "Start" and the name of the calling method at Trace level.</summary>
    Public Shared Sub WriteStartMethod()
        If IsEnabled(LogLevel.Trace) Then Write(LogLevel.Trace, "Trace", "Start " & CallerName(2), Nothing)
    End Sub

    ''' <summary>Writes "End" and the name of the calling method at Trace level.</summary>
    Public Shared Sub WriteEndMethod()
        If IsEnabled(LogLevel.Trace) Then Write(LogLevel.Trace, "Trace", "End " & CallerName(2), Nothing)
    End Sub

    Friend Shared Function CallerName(ByVal skipFrames As Integer) As String
        Dim method As System.Reflection.MethodBase = New StackFrame(skipFrames, False).GetMethod()
        If method Is Nothing Then Return String.Empty
        If method.DeclaringType Is Nothing Then Return method.Name
        Return method.DeclaringType.FullName & "." & method.Name
    End Function

    Friend Shared Sub Write(ByVal level As LogLevel, ByVal category As String, ByVal message As String, ByVal properties As IDictionary(Of String, Object))
        If Not IsEnabled(level) Then Return
        Dim line As New StringBuilder()
        line.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")).Append(" [").Append(level.ToString()).Append("] ").Append(message)
        If properties IsNot Nothing Then
            For Each item As KeyValuePair(Of String, Object) In properties
                line.Append(" ").Append(item.Key).Append("=").Append(Convert.ToString(item.Value))
            Next
        End If
        Try
            Trace.WriteLine(line.ToString(), category)
        Catch
            ' A failing listener must not break the caller.
        End Try
    End Sub

End Class

End Namespace
