' Loads replication and ID-allocation settings from the application's appSettings into one shared
' object. The private constructor reads each key once, and getInstance builds that object on its
' first call and returns it thereafter, so callers see the values as they stood at first use.
Imports System.Configuration
''' <summary>This is the CMS Dynamic Replication class. Its primary role is to hold server and module based
'''    parameters that are stored in each server's Web.config file.
''' </summary>
''' <remarks>
''' This class is a singleton.
''' </remarks>
Public Class DynReplicationClass
    Public ReplicationDebug As Boolean = False
    Public ReplicationURL As String = Nothing
    Private ReplicationURLs As String() = Nothing
    Friend ReplicationPassword As String = Nothing
    Private ReplicationLogfile As String = Nothing
    Public IDAllocationURL As String = Nothing

    Private Sub New()
        ' Each key is applied only when present and non-empty; otherwise the field keeps its
        ' declared default.
        If Not ConfigurationManager.AppSettings("ek_ReplicationWS") Is Nothing And ConfigurationManager.AppSettings("ek_ReplicationWS") <> "" Then
            Me.ReplicationURL = ConfigurationManager.AppSettings("ek_ReplicationWS")
            ' A comma-separated value is split, e.g. "a,b" keeps both entries in ReplicationURLs
            ' while ReplicationURL becomes "a".
            Me.ReplicationURLs = Me.ReplicationURL.Split(",")
            Me.ReplicationURL = Me.ReplicationURLs(0)
        End If
        If Not ConfigurationManager.AppSettings("ek_ReplLogFileName") Is Nothing And ConfigurationManager.AppSettings("ek_ReplLogFileName") <> "" Then
            Me.ReplicationLogfile = ConfigurationManager.AppSettings("ek_ReplLogFileName")
        End If
        If Not ConfigurationManager.AppSettings("ek_ReplPassword") Is Nothing And ConfigurationManager.AppSettings("ek_ReplPassword") <> "" Then
            Me.ReplicationPassword = ConfigurationManager.AppSettings("ek_ReplPassword")
        End If
        If Not ConfigurationManager.AppSettings("ek_ReplDebug") Is Nothing And ConfigurationManager.AppSettings("ek_ReplDebug") <> "" Then
            ' The text converts implicitly to Boolean, so a value other than true or false text
            ' throws here.
            Me.ReplicationDebug = ConfigurationManager.AppSettings("ek_ReplDebug")
        End If
        If Not ConfigurationManager.AppSettings("ek_IDAllocWS") Is Nothing And ConfigurationManager.AppSettings("ek_IDAllocWS") <> "" Then
            Me.IDAllocationURL = ConfigurationManager.AppSettings("ek_IDAllocWS")
        End If
    End Sub
    Private Shared _instance As DynReplicationClass = Nothing
    Public Shared Function getInstance() As DynReplicationClass
        If (_instance Is Nothing) Then
            _instance = New DynReplicationClass
        End If
        getInstance = _instance
    End Function
End Class
