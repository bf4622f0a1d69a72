' Gathers trace lines in memory and writes them as one event log entry through
' EkException.WriteToEventLog. AddWarning and AddError only lower the numeric EventLogEntryType
' (Error 1, Warning 2, Information 4), so the entry keeps the most severe level reported.
' Disabling stops both collecting and writing.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.Diagnostics

Friend Class MenuTracing
    Private _enabled As Boolean = True
    Private _StartLine As String = String.Empty
    Private _Lines As New List(Of String)
    Private _logEntryType As EventLogEntryType = EventLogEntryType.Information
    Public Property EventType() As EventLogEntryType
        Set(ByVal value As EventLogEntryType)
            _logEntryType = value
        End Set
        Get
            Return _logEntryType
        End Get
    End Property
    Public Property Enabled() As Boolean
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
        Get
            Return _enabled
        End Get
    End Property
    Public Sub New(ByVal startLine As String)
        _StartLine = startLine
        ' The start line is added before Enabled can be changed, so it always heads the list.
        _Lines.Add(startLine)
    End Sub
    Public Sub AddLine(ByVal line As String)
        If Enabled Then
            _Lines.Add(line)
        End If
    End Sub
    Public Sub AddInfo(ByVal line As String)
        AddLine(line)
    End Sub
    Public Sub AddWarning(ByVal line As String)
        ' An Information entry (4) drops to Warning (2), while an existing Error (1) is kept.
        If EventType > EventLogEntryType.Warning Then
            EventType = EventLogEntryType.Warning
        End If
        AddLine(line)
    End Sub
    Public Sub AddError(ByVal line As String)
        If EventType > EventLogEntryType.Error Then
            EventType = EventLogEntryType.Error
        End If
        AddLine(line)
    End Sub
    Public Function GetLines() As List(Of String)
        ' The live list is returned, so a caller's changes alter what WriteToEventLog writes.
        Return _Lines
    End Function
    Public Sub WriteToEventLog()
        If Enabled Then
            Dim sb As New System.Text.StringBuilder
            For Each line As String In _Lines
                sb.AppendLine(line)
            Next
            ' Every collected line becomes one line of a single entry, at the severity gathered so
            ' far.
            EkException.WriteToEventLog(sb.ToString, _logEntryType)
        End If
    End Sub
End Class
