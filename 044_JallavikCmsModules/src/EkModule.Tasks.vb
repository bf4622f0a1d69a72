' Adds, reads and deletes workflow tasks, and builds the list of users and groups a task can be
' assigned to, with rights checks before task data is returned or changed. AddTask saves the task
' and then builds a plain-text notice from the task fields, the linked content's page address and
' the assigner's display name. It mails that notice to the assignee, to a group's members or to
' the content's editors, and skips the assigner. AddTask and GetUsersForTask format names the same
' way: name@domain only when directory integration is on for the site and a domain is present.
' GetTaskByID and DeleteTasks load the task first so that bTaskPermission can judge the caller
' against it.
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web
Imports System.Collections.Specialized.NameValueCollection
Imports System.Web.Caching
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Reflection
Imports System.Web.UI

Imports Jallavik.Cms.Search
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.ApplicationAPI
Imports EkDS = Jallavik.Cms.DataIO.LicenseManager.EkLicenseDataService
Imports Jallavik.Cms.DataIO.LicenseManager

Partial Public Class EkModule
    ''' <summary>
    ''' Site path segment that AddTask puts between host and port and the page file name when it
    ''' builds the content address.
    ''' </summary>
    Private m_strSite As String


    Private m_strHttps As String
    ''' <summary>
    ''' Port text; "80" is left out of the address, and any other value is appended as ":port".
    ''' </summary>
    Private m_strPort As String
    Private m_strHostServer As String
    ''' <summary>
    ''' Saves the task before anything else, so the notice can carry the new TaskID. Returns the
    ''' result of the last mail sent. It stays False when nobody is mailed, for example when the
    ''' only recipient is the assigner.
    ''' </summary>
    Public Function AddTask(ByVal TaskObj As Collection) As Boolean
        'Used for Tasks module
        Dim ADIntegration As String
        Dim ObjEkContent As Jallavik.Cms.DataIO.EkContentRW
        Dim ObjEkUser As Jallavik.Cms.DataIO.EkUserRW
        Dim AssignedByUserRs As Collection
        Dim ContentRs As Collection = Nothing
        Dim LibRs As Collection
        Dim Users As Collection
        Dim UserRs As New Collection
        Dim ObjEkModule As Jallavik.Cms.DataIO.EkModuleRW
        Dim TaskID As Long
        Dim retval As Boolean
        Dim EMail As String
        Dim SiteId As Long
        Dim ObjEkSite As Jallavik.Cms.Site.EkSite
        Dim SiteVars As Hashtable
        Dim AssignedByUser As String
        Dim PriorityDesc As String = ""
        Dim StatusDesc As String = ""
        SiteId = m_RequestInfo.CallerId
        Dim PageUrl As String
        Dim SerPort As String
        Dim Proto As String

        Try
            ' The login check comes before the insert, so a caller who is not logged in stores
            ' nothing.
            If Not (IsAllowedv2_0(SiteId, 0, "content", "IsLoggedIn")) Then
                If (m_refMsg Is Nothing) Then
                    ' The message helper is created on first need and kept on the instance for
                    ' later failures.
                    m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If
            ObjEkContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ObjEkModule = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ' The insert happens before the lookups below, so a failure later in this method
            ' leaves the task stored but with no notice sent.
            TaskID = ObjEkModule.AddTask(TaskObj)
            Dim strSubject As String
            strSubject = "A task has been assigned to you."
            EMail = "Task Title: " & TaskObj("TaskTitle")
            EMail = EMail & ControlChars.CrLf & "Task ID: " & CStr(TaskID)
            ' ContentID is optional. Only a numeric value loads the content row. Otherwise
            ' ContentRs stays Nothing, and the editor branch further down also requires a numeric
            ' ContentID before it reads it.
            If EkFunctions.IsNumeric(TaskObj("ContentID")) Then
                ContentRs = ObjEkContent.GetContentByID(TaskObj("ContentID"), False, False, True)
                If LCase(m_strHttps) = "on" Then
                    Proto = "https://"
                Else
                    Proto = "http://"
                End If
                If (m_strPort <> "80") Then
                    SerPort = ":" & m_strPort
                Else
                    SerPort = ""
                End If
                ' A quicklinks library entry for the content wins and its stored file name is
                ' used. Otherwise the folder's template file gets an id query string.
                LibRs = ObjEkContent.GetLibItemByContentAndParentv2_0("quicklinks", ContentRs("ContentID"), ContentRs("FolderID"))
                If LibRs.Count Then
                    PageUrl = Proto & m_strHostServer & SerPort & m_strSite & Replace(LibRs(1)("LibraryFilename"), " ", "%20") 'This case is required for Calendar event
                Else
                    Dim folderTemplate As TemplateData = ObjEkContent.GetTemplateByFolderId(ContentRs("FolderID"))
                    ' Example: template "my page.aspx" and content 42 give "my%20page.aspx?id=42".
                    ' Only spaces are escaped.
                    PageUrl = Proto & m_strHostServer & SerPort & m_strSite & Replace(folderTemplate.FileName, " ", "%20") & "?id=" & CStr(CLng(ContentRs("ContentID")))
                End If
                EMail = EMail & ControlChars.CrLf & "Associated Content: (" & CStr(ContentRs("ContentID")) & ") " & CStr(ContentRs("ContentTitle"))
                EMail = EMail & ControlChars.CrLf & "Content URL: " & PageUrl
            End If
            ObjEkUser = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            AssignedByUserRs = ObjEkUser.GetUserByID(TaskObj("AssignedByUserID"), False, False)
            ObjEkSite = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
            SiteVars = ObjEkSite.GetSiteVariables(SiteId, False)
            ' This site variable decides whether user names get their domain appended.
            ADIntegration = CLng(SiteVars.Item("ADIntegration"))

            ' VB's Or evaluates both sides. With integration on and domain "CORP", user "user1" is
            ' shown as "user1@CORP". Otherwise only the plain name is used.
            If ADIntegration = 0 Or AssignedByUserRs("Domain") = "" Then
                AssignedByUser = AssignedByUserRs("UserName")
            Else
                AssignedByUser = CStr(AssignedByUserRs("UserName")) & "@" & CStr(AssignedByUserRs("Domain"))
            End If
            EMail = EMail & ControlChars.CrLf & "Assigned By: " & AssignedByUser

            ' Priority codes "1" to "3" map to text. Any other value leaves the text empty, so the
            ' line reads "Priority: ".
            Select Case TaskObj("Priority")
                Case "1"
                    PriorityDesc = "Low"
                Case "2"
                    PriorityDesc = "Normal"
                Case "3"
                    PriorityDesc = "High"
            End Select
            EMail = EMail & ControlChars.CrLf & "Priority: " & PriorityDesc

            ' Status codes "1" to "5" map to text. Any other value leaves the status line blank
            ' after the label.
            Select Case TaskObj("Status")
                Case "1"
                    StatusDesc = "Not Started"
                Case "2"
                    StatusDesc = "In Progress"
                Case "3"
                    StatusDesc = "Completed"
                Case "4"
                    StatusDesc = "Waiting on Someone Else"
                Case "5"
                    StatusDesc = "Deferred"
            End Select
            EMail = EMail & ControlChars.CrLf & "Status: " & StatusDesc

            ' Empty optional fields are written as "[Not Specified]" so every notice has the same
            ' set of lines.
            If TaskObj("StartDate") <> "" Then
                EMail = EMail & ControlChars.CrLf & "Start Date: " & TaskObj("StartDate")
            Else
                EMail = EMail & ControlChars.CrLf & "Start Date: [Not Specified]"
            End If
            If TaskObj("DueDate") <> "" Then
                EMail = EMail & ControlChars.CrLf & "Due Date: " & TaskObj("DueDate")
            Else
                EMail = EMail & ControlChars.CrLf & "Due Date: [Not Specified]"
            End If
            If TaskObj("Description") <> "" Then
                EMail = EMail & ControlChars.CrLf & "Description: " & ControlChars.CrLf & TaskObj("Description")
            Else
                EMail = EMail & ControlChars.CrLf & "Description: [Not Specified]"
            End If
            ' Recipients are chosen in this order: a numeric single user, else a nonzero group,
            ' else the editors of the linked content. In each case the assigner is not mailed.
            If EkFunctions.IsNumeric(TaskObj("AssignedToUserID")) Then
                If TaskObj("AssignedToUserID") <> TaskObj("AssignedByUserID") Then
                    retval = peMailUserMessage(TaskObj("AssignedToUserID"), EMail, strSubject)
                End If
            ElseIf EkFunctions.IsNumeric(TaskObj("AssignedToUserGroupID")) Then
                If TaskObj("AssignedToUserGroupID") <> 0 Then
                    ' Every member of the group gets the same subject and body. retval ends up
                    ' holding only the last send's result.
                    Users = ObjEkUser.GetUsersByGroupv2_0(TaskObj("AssignedToUserGroupID"), "")
                    For Each UserRs In Users
                        If UserRs.Item("UserID") <> TaskObj("AssignedByUserID") Then
                            retval = peMailUserMessage(UserRs("UserID"), EMail, strSubject)
                        End If
                        UserRs = Nothing
                        UserRs = New Collection
                    Next
                ElseIf EkFunctions.IsNumeric(TaskObj("ContentID")) Then
                    ' Editors come from the folder that the content inherits its permissions from,
                    ' or from the content itself. GetUsersForTask uses the same rule.
                    If ContentRs("Inherited") Then
                        Users = ObjEkContent.GetUsersWithPermission(ContentRs("InheritedFrom"), "folder", "edit")
                    Else
                        Users = ObjEkContent.GetUsersWithPermission(TaskObj("ContentID"), "content", "edit")
                    End If
                    For Each UserRs In Users
                        ' IDs are compared as strings. Rows with an empty UserID are skipped.
                        If CStr(UserRs.Item("UserID")) <> "" And CStr(UserRs.Item("UserID")) <> CStr(TaskObj("AssignedByUserID")) Then
                            retval = peMailUserMessage(UserRs("UserID"), EMail, strSubject)
                        End If
                        UserRs = Nothing
                        UserRs = New Collection
                    Next
                End If
            End If
            Return retval
        Catch ex As Exception
            ' Errors are passed to EkException. The Finally block only drops local references.
            EkException.ThrowException(ex)
        Finally
            ObjEkModule = Nothing
            ObjEkSite = Nothing
            SiteVars = Nothing
            Users = Nothing
            UserRs = Nothing
            ContentRs = Nothing
            AssignedByUserRs = Nothing
            LibRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns one flat Collection of rows, each holding the user keys and the group keys plus
    ''' DisplayUserName and DisplayUserGroupName. For a content ID it lists that content's editors.
    ''' For 0 it lists all users and then all groups. Setting AllUsers to Nothing in Finally does
    ''' not affect the caller, because the returned reference is taken before Finally runs.
    ''' </summary>
    Public Function GetUsersForTask(ByVal ContentID As Long) As Collection
        'Used for Tasks module
        Dim siteVars As Hashtable
        Dim ObjEkSite As Jallavik.Cms.Site.EkSite
        Dim ObjEkModule As Jallavik.Cms.DataIO.EkModuleRW
        Dim SiteId As Long
        Dim UserGroups As Collection
        Dim UserGroup As New Collection
        Dim Users As Collection
        Dim User As New Collection
        Dim SiteUsers As Collection
        Dim SiteUser As New Collection
        Dim AllUsers As New Collection
        Dim ObjEkContent As Jallavik.Cms.DataIO.EkContentRW
        Dim ContentRs As Collection
        SiteId = m_RequestInfo.CallerId
        Try
            ObjEkContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Dim ObjEkUser As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            ' The permission check comes after the data objects are built, but before any query
            ' runs.
            If Not (IsAllowedv2_0(SiteId, 0, "content", "IsLoggedIn")) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If
            ObjEkModule = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ObjEkSite = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
            siteVars = ObjEkSite.GetSiteVariables(SiteId, False)
            Dim ADIntegration As Long = CLng(siteVars.Item("ADIntegration"))
            ' A ContentID of 0 means no content, and the picker then offers every user and group
            ' instead of the editors.
            If EkFunctions.IsNumeric(ContentID) And CStr(ContentID) <> "0" Then
                ContentRs = ObjEkContent.GetContentByID(ContentID, False, False, True)
                If ContentRs("Inherited") Then
                    Users = ObjEkContent.GetUsersWithPermission(ContentRs("InheritedFrom"), "folder", "edit")
                Else
                    Users = ObjEkContent.GetUsersWithPermission(ContentID, "content", "edit")
                End If
                For Each User In Users
                    ' Display names are added as new keys on each row. The original UserName and
                    ' Domain keys are kept.
                    If ADIntegration = 0 Or (User.Item("Domain") = "") Then
                        User.Add(CStr(User.Item("UserName")), "DisplayUserName")
                    Else
                        User.Add((CStr(User.Item("UserName")) & "@" & CStr(User.Item("Domain"))), "DisplayUserName")
                    End If

                    ' The group label is built from the group columns of the same permission row,
                    ' with the same integration rule.
                    If ADIntegration = 0 Or (User.Item("UserGroupDomain") = "") Then
                        User.Add(CStr(User.Item("UserGroupName")), "DisplayUserGroupName")
                    Else
                        User.Add((CStr(User.Item("UserGroupName")) & "@" & CStr(User.Item("UserGroupDomain"))), "DisplayUserGroupName")
                    End If
                    AllUsers.Add(User)
                    User = Nothing
                    User = New Collection
                Next
            Else
                ' Only personalization users are listed, sorted by the username key passed to the
                ' data layer.
                SiteUsers = ObjEkUser.GetAllUsersv2_0("username", UserTypes.Personalization)
                For Each SiteUser In SiteUsers
                    If (ADIntegration = 0) Or (SiteUser.Item("Domain") = "") Then
                        SiteUser.Add(CStr(SiteUser.Item("UserName")), "DisplayUserName")
                    Else
                        SiteUser.Add((CStr(SiteUser.Item("UserName")) & "@" & CStr(SiteUser.Item("Domain"))), "DisplayUserName")
                    End If

                    ' Blank group keys give user rows the same shape as group rows, so callers can
                    ' read any key from any row.
                    SiteUser.Add("", "UserGroupID")
                    SiteUser.Add("", "UserGroupName")
                    SiteUser.Add("", "UserGroupDomain")
                    AllUsers.Add(SiteUser)
                Next
                UserGroups = ObjEkUser.GetAllUserGroupsv2_0("GroupName", UserTypes.Personalization)
                For Each UserGroup In UserGroups
                    If (ADIntegration = 0) Or (UserGroup.Item("GroupDomain") = "") Then
                        UserGroup.Add(CStr(UserGroup.Item("GroupName")), "DisplayUserGroupName")
                    Else
                        UserGroup.Add((CStr(UserGroup.Item("GroupName")) & "@" & CStr(UserGroup.Item("GroupDomain"))), "DisplayUserGroupName")
                    End If

                    ' Each key is renamed by adding it first and then removing the old one,
                    ' because the value is read from the old key. Example: GroupID 7 becomes
                    ' UserGroupID 7, and GroupID is removed.
                    UserGroup.Add(UserGroup.Item("GroupID"), "UserGroupID")
                    UserGroup.Remove("GroupID")
                    UserGroup.Add(UserGroup.Item("GroupName"), "UserGroupName")
                    UserGroup.Remove("GroupName")
                    UserGroup.Add(UserGroup.Item("GroupDomain"), "UserGroupDomain")
                    UserGroup.Remove("GroupDomain")
                    ' Group rows get an empty UserID, UserName and Domain, which is what separates
                    ' them from user rows.
                    UserGroup.Add("", "UserID")
                    UserGroup.Add("", "UserName")
                    UserGroup.Add("", "Domain")
                    AllUsers.Add(UserGroup)
                Next
            End If
            Return AllUsers
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ObjEkModule = Nothing
            ObjEkSite = Nothing
            siteVars = Nothing
            SiteUsers = Nothing
            SiteUser = Nothing
            UserGroups = Nothing
            UserGroup = Nothing
            AllUsers = Nothing
            ContentRs = Nothing
            Users = Nothing
            User = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the task, then runs bTaskPermission only when a row came back. An empty Collection is
    ''' returned without any rights check.
    ''' </summary>
    Public Function GetTaskByID(ByVal TaskID As Long) As Collection
        'Used for Tasks module
        Dim ObjEkModule As Jallavik.Cms.DataIO.EkModuleRW
        Dim GetRs As Collection
        Dim SiteId As Long
        SiteId = m_RequestInfo.CallerId
        Try
            ObjEkModule = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            GetRs = ObjEkModule.GetTaskByID(TaskID)
            If (GetRs.Count > 0) Then
                ' The permission test needs the loaded task row, so it cannot run before the
                ' fetch.
                If Not (bTaskPermission(SiteId, GetRs)) Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
                End If
            End If
            Return GetRs
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ObjEkModule = Nothing
            GetRs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' TaskList is either one task ID or a comma-separated list, and the rights check depends on
    ''' which.
    ''' </summary>
    Public Function DeleteTasks(ByVal TaskList As Object)
        'Used for Tasks module

        Dim TempVal As Boolean
        Dim SiteId As Long
        Dim ObjEkModule As Jallavik.Cms.DataIO.EkModuleRW
        Dim GetRs As Collection
        Dim errorMsg As String

        SiteId = m_RequestInfo.CallerId

        Try
            ObjEkModule = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            errorMsg = "com: user does not have permission"
            ' Example: "12" has no comma, so task 12 is loaded and judged on its own by
            ' bTaskPermission. "12,15" requires the caller to be an admin.
            If InStr(1, CStr(TaskList), ",") = 0 Then
                GetRs = ObjEkModule.GetTaskByID(TaskList)
                ' An ID that matches no task skips the check, and the delete is still requested.
                If (GetRs.Count > 0) Then
                    If Not (bTaskPermission(SiteId, GetRs)) Then
                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage(errorMsg))
                    End If
                End If
            Else
                If Not (IsAllowedv2_0(SiteId, 0, "content", "IsAdmin")) Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage(errorMsg))
                End If
            End If
            ' The data layer gets the original TaskList unchanged, whether it holds one ID or a
            ' list.
            TempVal = ObjEkModule.DeleteTasks(TaskList)
            Return TempVal
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' False is returned only if the exception helper returns without throwing.
            Return False
        Finally
            ObjEkModule = Nothing
            GetRs = Nothing
        End Try
    End Function
End Class
