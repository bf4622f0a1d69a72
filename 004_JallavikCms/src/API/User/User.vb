' Forwards user, group, membership, login, custom property and role-check requests to the
' underlying CMS APIs. Most methods share one shape: set the inherited userAPI field from
' UserApiInstance, make a single call, and call restoreActualUserID with the User instance type in
' a Finally block so it runs on return or on exception. The login, cookie and role-check methods
' differ: they construct a fresh UserAPI or CommonApi per call and skip both the shared field and
' the Finally step. Overloads mostly choose between an id and a name, a Collection and a UserData,
' or a string and an enumeration argument.
Imports System.Collections.Generic
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Common.EkEnumeration

Namespace API.User
Public Class User
    Inherits Common

    ' Methods
    Public Function ActivateUserAccount(ByVal Username As String, ByVal AccountID As String) As Boolean
        ' Two ActivateUserAccount overloads exist: this one identifies the account by user name
        ' plus an AccountID string, the next by numeric user id; both return the user API's
        ' Boolean unchanged.
        Try
            userAPI = UserApiInstance
            Return userAPI.ActivateUserAccount(Username, AccountID)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function ActivateUserAccount(ByVal UserId As Long) As Boolean
        Try
            userAPI = UserApiInstance
            Return userAPI.ActivateUserAccount(UserId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' LockUserAccount and UnLockUserAccount are Subs, so success is signalled only by the absence
    ''' of an exception.
    ''' </summary>
    Public Sub LockUserAccount(ByVal UserId As Long)
        Try
            userAPI = UserApiInstance
            userAPI.LockUserAccount(UserId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub UnLockUserAccount(ByVal UserId As Long)
        Try
            userAPI = UserApiInstance
            userAPI.UnLockUserAccount(UserId)
        Catch ex As Exception
            ' Any failure is rethrown as a plain System.Exception whose message is the original
            ' text plus the suffix " [UserAPI->UnLockUserAccount]"; the original exception is not
            ' attached as InnerException, so a caller catching a specific exception type will not
            ' match it here.
            Throw New Exception((ex.Message & " [UserAPI->UnLockUserAccount]"))
        Finally
            ' restoreActualUserID still runs after the wrapped exception is thrown, because
            ' Finally executes before the new exception leaves the method.
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' Marked obsolete in favour of AddMembershipUser, yet both make the identical
    ''' userAPI.AddNewUser(udUserData) call, so switching changes no behaviour.
    ''' </summary>
    <Obsolete("Use ""AddMembershipUser"" instead.")> _
    Public Function AddNewUser(ByVal udUserData As UserData) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.AddNewUser(udUserData)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function AddMembershipUser(ByVal udUserData As UserData) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.AddNewUser(udUserData)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Passing sendActivationEmail selects the two-argument AddNewUser on the user API; the
    ''' single-argument overload above does not pass it at all.
    ''' </summary>
    Public Function AddMembershipUser(ByVal udUserData As UserData, ByVal sendActivationEmail As Boolean) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.AddNewUser(udUserData, sendActivationEmail)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' AddUser accepts either a loose Collection of fields or a typed UserData; both return the
    ''' UserData produced by the user API.
    ''' </summary>
    Public Function AddUser(ByVal Users As Collection) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.AddUser(Users)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function AddUser(ByVal udUserData As UserData) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.AddUser(udUserData)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' GroupPath and GroupDomain default to empty strings when omitted, and those empty strings are
    ''' forwarded rather than dropped.
    ''' </summary>
    Public Function AddUserGroup(ByVal GroupName As String, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Collection
        Try
            userAPI = UserApiInstance
            Return userAPI.AddUserGroup(GroupName, GroupPath, GroupDomain)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Sub AddUserToGroup(ByVal UserId As Long, ByVal GroupId As Long)
        Try
            userAPI = UserApiInstance
            userAPI.AddUserToGroup(UserId, GroupId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' AutoAddUserTypes.None is always supplied as the fourth argument, so callers cannot choose an
    ''' auto-add type here; the LogInUser overload that takes AutoAddType is the only shown method
    ''' that passes one through.
    ''' </summary>
    Public Function AutoLogInUser(ByVal SAMusername As String, ByVal domain As String, ByVal ServerName As String) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.autologInUser(SAMusername, domain, ServerName, AutoAddUserTypes.None)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function CreateBlankUserObject() As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.CreateBlankUserObject
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' udUserData is ByRef, so the user API may replace the caller's variable with a new object
    ''' rather than only filling in the existing one.
    ''' </summary>
    Public Sub CreateBlankUserObject(ByRef udUserData As UserData)
        Try
            userAPI = UserApiInstance
            userAPI.CreateBlankUserObject(udUserData)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub DeleteUserByID(ByVal Id As Long)
        Try
            userAPI = UserApiInstance
            userAPI.DeleteUserByID(Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' Ids is a single string rather than a list, and it reaches DeleteUserByIds without any
    ''' parsing here.
    ''' </summary>
    Public Sub DeleteUserByIds(ByVal Ids As String)
        Try
            userAPI = UserApiInstance
            userAPI.DeleteUserByIds(Ids)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' ReturnDeleted defaults to False and is forwarded as the third argument.
    ''' </summary>
    Public Sub DeleteUserFromGroup(ByVal UserId As Long, ByVal GroupId As Long, Optional ByVal ReturnDeleted As Boolean = False)
        Try
            userAPI = UserApiInstance
            userAPI.DeleteUserFromGroup(UserId, GroupId, ReturnDeleted)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub DeleteUserGroup(ByVal Id As Long)
        Try
            userAPI = UserApiInstance
            userAPI.DeleteUserGroup(Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' Both parameters are optional: with no arguments UserId is 0 and bReadOnly is False; the
    ''' string returned comes straight from the user API.
    ''' </summary>
    Public Function EditUserCustomProperties(Optional ByVal UserId As Long = 0, Optional ByVal bReadOnly As Boolean = False) As String
        Try
            userAPI = UserApiInstance
            Return userAPI.EditUserCustomProperties(UserId, bReadOnly)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Routes to GetActiveUserById, a different call from GetUser, which uses GetUserById and adds
    ''' a ReturnDeleted flag.
    ''' </summary>
    Public Function GetActiveUser(ByVal Id As Long, Optional ByVal Preference As Boolean = False) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetActiveUserById(Id, Preference)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Identical to ADUser.GetADMapping; both forward the same five arguments to
    ''' userAPI.GetADMapping.
    ''' </summary>
    Public Function GetADMapping(ByVal CallerId As Long, ByVal MapType As String, ByVal Map As Integer, ByVal Exclude As Integer, ByVal Editable As Integer) As AdMappingData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetADMapping(CallerId, MapType, Map, Exclude, Editable)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is a raw string forwarded to GetAllCmsUsers, with no check on its content here.
    ''' </summary>
    Public Function GetAllCmsUsers(ByVal OrderBy As String) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllCmsUsers(OrderBy)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetAllCustomProperties() As CustomAttribute()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllCustomProperties()
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetAllUserByCustomProperty(ByVal PropType As EkEnumeration.ObjectPropertyValueTypes, ByVal PropValues As String) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUserByCustomProperty(PropType, PropValues)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' paging is ByRef, so the user API may replace the caller's PagingInfo variable; the two
    ''' overloads below take no paging argument.
    ''' </summary>
    Public Function GetAllUserGroups(ByVal GroupType As EkEnumeration.UserTypes, ByVal OrderBy As String, ByRef paging As PagingInfo) As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUserGroups(GroupType, OrderBy, paging)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' This overload keeps GroupType but drops paging; the next one passes only OrderBy.
    ''' </summary>
    Public Function GetAllUserGroups(ByVal GroupType As EkEnumeration.UserTypes, ByVal OrderBy As String) As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUserGroups(GroupType, OrderBy)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetAllUserGroups(ByVal OrderBy As String) As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUserGroups(OrderBy)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' userRequest is ByRef, so the user API may assign a different UserRequestData back to the
    ''' caller's variable.
    ''' </summary>
    Public Function GetAllUsers(ByRef userRequest As UserRequestData) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUsers(userRequest)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Obsolete; returns UserGroupData via GetAllUsersByFolderId, while GetAllUserData below calls
    ''' GetAllUsersAndUserGroupsByFolderId and returns a SortedList.
    ''' </summary>
    <Obsolete("Public Function GetAllUsers(ByVal CallerID As Long, ByVal FolderId As Long) As UserGroupData()")> _
    Public Function GetAllUsers(ByVal CallerID As Long, ByVal FolderId As Long) As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUsersByFolderId(CallerID, FolderId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetAllUserData(ByVal CallerID As Long, ByVal FolderId As Long) As SortedList
        Try
            userAPI = UserApiInstance
            Return userAPI.GetAllUsersAndUserGroupsByFolderId(CallerID, FolderId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Looks up by user name through GetMembershipUserByUserName, unlike GetUserByUsername further
    ''' down, which calls the user API's GetUserByUsername.
    ''' </summary>
    Public Function GetMembershipUser(ByVal Username As String) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetMembershipUserByUserName(Username)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' The string OrderBy overload is obsolete; passing an EkEnumeration.GroupOrderBy value binds
    ''' to the overload below instead.
    ''' </summary>
    <Obsolete("Use GetGroupsUserIsIn(ByVal UserId As Long, ByVal OrderBy As Jallavik.Cms.Common.EkEnumeration.GroupOrderBy)")> _
    Public Function GetGroupsUserIsIn(ByVal UserId As Long, ByVal OrderBy As String) As GroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetGroupsUserIsIn(UserId, OrderBy)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetGroupsUserIsIn(ByVal UserId As Long, ByVal OrderBy As EkEnumeration.GroupOrderBy) As GroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetGroupsUserIsIn(UserId, OrderBy)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Preference and ReturnDeleted default to False, so GetUser(5) forwards GetUserById(5, False,
    ''' False).
    ''' </summary>
    Public Function GetUser(ByVal Id As Long, Optional ByVal Preference As Boolean = False, Optional ByVal ReturnDeleted As Boolean = False) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserById(Id, Preference, ReturnDeleted)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' GetNonVerifyUser(username) is shorthand for GetNonVerifyUser(username, False); the
    ''' restoreActualUserID step happens once, inside the two-argument overload.
    ''' </summary>
    Public Function GetNonVerifyUser(ByVal username As String) As UserData
        Return GetNonVerifyUser(username, False)
    End Function

    Public Function GetNonVerifyUser(ByVal username As String, ByVal Preference As Boolean) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetNonVerifyUser(username, Preference)
        Catch ex As Exception
            ' Throw with no operand rethrows the same exception with its stack trace intact, so
            ' this Catch leaves the outcome unchanged and only the Finally below adds behaviour.
            Throw
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetUserByUsername(ByVal username As String) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserByUsername(username)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Same optional flags as GetUser, plus FolderId first, forwarded to GetUserByIDForFolderAdmin.
    ''' </summary>
    Public Function GetUserForFolderAdmin(ByVal FolderId As Long, ByVal Id As Long, Optional ByVal Preference As Boolean = False, Optional ByVal ReturnDeleted As Boolean = False) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserByIDForFolderAdmin(FolderId, Id, Preference, ReturnDeleted)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetUserCustomProperties(ByVal UserId As Long) As CustomAttribute()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserCustomProperties(UserId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Calls GetUserEmailInfoByID and returns a UserData, the same type GetUser returns.
    ''' </summary>
    Public Function GetUserEmailInfo(ByVal Id As Long) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserEmailInfoByID(Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' GetUserGroup fetches by id, GetUserGroupByName by name, and GetUserGroupForFolderAdmin adds
    ''' a FolderId; each maps to a differently named user API call.
    ''' </summary>
    Public Function GetUserGroup(ByVal Id As Long) As UserGroupData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserGroupById(Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetUserGroupByName(ByVal name As String) As UserGroupData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserGroupByName(name)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetUserGroupForFolderAdmin(ByVal FolderId As Long, ByVal Id As Long) As UserGroupData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserGroupByIdForFolderAdmin(FolderId, Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetUserPreference(ByVal Id As Long) As UserPreferenceData
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUserPreferenceById(Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' The two GetUsers overloads differ in the first argument: a Long GroupId returns UserData via
    ''' GetUsersByGroup, while a String of names returns UserGroupData via GetUsersByUserName.
    ''' </summary>
    Public Function GetUsers(ByVal GroupId As Long, ByVal OrderBy As String) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUsersByGroup(GroupId, OrderBy)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' userNameTypes defaults to an empty string, which is forwarded as is.
    ''' </summary>
    Public Function GetUsers(ByVal userNames As String, Optional ByVal userNameTypes As String = "") As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUsersByUserName(userNames, userNameTypes)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Obsolete; GetUsersAndUserGroupsForTask below takes the same arguments and returns a
    ''' SortedList instead of a UserGroupData array.
    ''' </summary>
    <Obsolete("Public Function GetUsersForTask(ByVal CallerID As Long, ByVal ContentID As Long) As UserGroupData()")> _
    Public Function GetUsersForTask(ByVal CallerID As Long, ByVal ContentID As Long) As UserGroupData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUsersForTask(CallerID, ContentID)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function GetUsersAndUserGroupsForTask(ByVal CallerID As Long, ByVal ContentID As Long) As SortedList
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUsersAndUserGroupsForTask(CallerID, ContentID)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' GroupType defaults to 0 and is forwarded as an Integer without mapping to any enumeration.
    ''' </summary>
    Public Function GetUsersNotInGroup(ByVal Id As Long, ByVal OrderBy As String, Optional ByVal GroupType As Integer = 0) As UserData()
        Try
            userAPI = UserApiInstance
            Return userAPI.GetUsersNotInGroup(Id, OrderBy, GroupType)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' LogInUser(u, p, s) becomes LogInUser(u, p, s, "", ""); the trailing empty String for
    ''' Protocol binds to the Password overload rather than the AutoAddType one, because the type of
    ''' the last argument decides between them.
    ''' </summary>
    Public Function LogInUser(ByVal username As String, ByVal Password As String, ByVal ServerName As String) As UserData
        Return LogInUser(username, Password, ServerName, "", "")
    End Function

    ''' <summary>
    ''' Adds Domain but still passes an empty Protocol, so it reaches the same five-argument
    ''' Password overload.
    ''' </summary>
    Public Function LogInUser(ByVal username As String, ByVal Password As String, ByVal ServerName As String, ByVal Domain As String) As UserData
        Return LogInUser(username, Password, ServerName, Domain, "")

    End Function

    ''' <summary>
    ''' Takes no password and an AutoAddType; it calls a new UserAPI directly, so neither the shared
    ''' userAPI field nor restoreActualUserID is involved.
    ''' </summary>
    Public Function LogInUser(ByVal username As String, ByVal ServerName As String, ByVal Domain As String, ByVal Protocol As String, ByVal AutoAddType As EkEnumeration.AutoAddUserTypes) As UserData
        Dim userAPIoo As New UserAPI
        Return userAPIoo.logInUser(username, ServerName, Domain, Protocol, AutoAddType)
    End Function

    ''' <summary>
    ''' Both shorter password overloads end here, and a fresh UserAPI is created for each call
    ''' instead of using UserApiInstance.
    ''' </summary>
    Public Function LogInUser(ByVal username As String, ByVal Password As String, ByVal ServerName As String, ByVal Domain As String, ByVal Protocol As String) As UserData
        Dim userAPIoo As New UserAPI
        Return userAPIoo.logInUser(username, Password, ServerName, Domain, Protocol)
    End Function

    ''' <summary>
    ''' Also uses a fresh UserAPI and no Finally, so this call bypasses the shared userAPI field and
    ''' restoreActualUserID.
    ''' </summary>
    Public Sub SetAuthenticationCookie(ByVal userInfo As UserData)
        Dim userAPIoo As New UserAPI
        userAPIoo.SetAuthenticationCookie(userInfo)
    End Sub


    ''' <summary>
    ''' Takes the raw NameValueCollection and returns whatever Collection the user API builds from
    ''' it.
    ''' </summary>
    Public Function ReadCustomProperties(ByVal form As Collections.Specialized.NameValueCollection) As Collection
        Try
            userAPI = UserApiInstance
            Return userAPI.ReadCustomProperties(form)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Two overloads, name only or name plus AccountId; each returns the user API's string result
    ''' unchanged.
    ''' </summary>
    Public Function ResetMembershipUserPassword(ByVal Username As String) As String
        Try
            userAPI = UserApiInstance
            Return userAPI.ResetMembershipUserPassword(Username)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function ResetMembershipUserPassword(ByVal Username As String, ByVal AccountId As String) As String
        Try
            userAPI = UserApiInstance
            Return userAPI.ResetMembershipUserPassword(Username, AccountId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' Password is optional and defaults to an empty string, which is still forwarded, so callers
    ''' omitting it send a value anyway.
    ''' </summary>
    Public Function UnsubscribeUser(ByVal Username As String, Optional ByVal Password As String = "") As Boolean
        Try
            userAPI = UserApiInstance
            Return userAPI.UnsubscribeUser(Username, Password)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' AddSubscription and RemoveSubscription take the same userId and subscriptionId pair and
    ''' return nothing.
    ''' </summary>
    Public Sub AddSubscription(ByVal userId As Long, ByVal subscriptionId As Long)
        Try
            userAPI = UserApiInstance
            userAPI.AddSubscription(userId, subscriptionId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub RemoveSubscription(ByVal userId As Long, ByVal subscriptionId As Long)
        Try
            userAPI = UserApiInstance
            userAPI.RemoveSubscription(userId, subscriptionId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' ItemOrder is one string passed through unparsed; the Boolean result comes from the user API.
    ''' </summary>
    Public Function UpdateCustomPropertiesItemOrder(ByVal ItemOrder As String) As Boolean
        Try
            userAPI = UserApiInstance
            Return userAPI.UpdateCustomPropertiesItemOrder(ItemOrder)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' UpdateUser accepts a Collection or a UserData; each forwards to the matching user API
    ''' overload.
    ''' </summary>
    Public Sub UpdateUser(ByVal data As Collection)
        Try
            userAPI = UserApiInstance
            userAPI.UpdateUser(data)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub UpdateUser(ByVal data As UserData)
        Try
            userAPI = UserApiInstance
            userAPI.UpdateUser(data)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' UpDateUserGroup takes a UserData here, not a group type, and forwards it to the user API
    ''' overload of the same name.
    ''' </summary>
    Public Sub UpDateUserGroup(ByVal data As UserData)
        Try
            userAPI = UserApiInstance
            userAPI.UpDateUserGroup(data)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Sub UpDateUserGroup(ByVal Group As Collection)
        Try
            userAPI = UserApiInstance
            userAPI.UpDateUserGroup(Group)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    ''' <summary>
    ''' UserObject resolves by numeric id here and by user name in the next overload.
    ''' </summary>
    Public Function UserObject(ByVal Id As Long) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.UserObject(Id)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Function UserObject(ByVal sUserName As String) As UserData
        Try
            userAPI = UserApiInstance
            Return userAPI.UserObject(sUserName)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public Sub UpdateUserPreferences(ByVal Id As Long, ByVal data As Collection)
        Try
            userAPI = UserApiInstance
            userAPI.UpdateUserPreferences(Id, data)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub


    ''' <summary>
    ''' Verify whether or not a user is a member of a given group.
    ''' </summary>
    ''' <param name="userId">The ID of the user to check group membership for.</param>
    ''' <param name="groupId">The ID of the group to check user membership in.</param>
    ''' <returns>Returns a boolean indicating whether or not the user is a member of the group.</returns>
    Public Function IsAGroupMember(ByVal userId As Long, ByVal groupId As Long) As Boolean
        Try
            userAPI = UserApiInstance

            Return userAPI.IsAGroupMember(userId, groupId)
        Catch ex As Exception
            ' Unlike most methods here, failures are logged through EkException.LogException
            ' before being rethrown unchanged, and the Finally still runs afterwards.
            EkException.LogException(ex)
            Throw
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' The role checks below each build a new CommonApi per call and have no Finally, so they
    ''' neither touch userAPI nor call restoreActualUserID.
    ''' </summary>
    Public Function IsAdmin() As Boolean
        Return CType(New CommonApi, CommonApi).IsAdmin
    End Function

    Public Function IsARoleMember(ByVal RoleId As Long) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMember(RoleId)
    End Function

    ''' <summary>
    ''' Passing an EkEnumeration.CmsRoleIds value binds to this overload; a Long binds to the one
    ''' above.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As EkEnumeration.CmsRoleIds) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMember(RoleId)
    End Function

    ''' <summary>
    ''' nUserId selects the user to check; GroupFlag defaults to False and is forwarded.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As Long, ByVal nUserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMember(RoleId, nUserId, GroupFlag)
    End Function

    Public Function IsARoleMember(ByVal RoleId As EkEnumeration.CmsRoleIds, ByVal nUserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMember(RoleId, nUserId, GroupFlag)
    End Function

    ''' <summary>
    ''' nUserId defaults to 0 when omitted and is passed on as 0; how 0 is treated is left to
    ''' CommonApi.
    ''' </summary>
    Public Function IsARoleMemberForContent(ByVal RoleId As Long, ByVal ContentId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMemberForContent(RoleId, ContentId, nUserId, GroupFlag)
    End Function

    ''' <summary>
    ''' The _FolderUserAdmin and _MetadataAdmin variants take no RoleId; each forwards to the
    ''' CommonApi method of the same name.
    ''' </summary>
    Public Function IsARoleMemberForContent_FolderUserAdmin(ByVal ContentId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMemberForContent_FolderUserAdmin(ContentId, nUserId, GroupFlag)
    End Function

    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMemberForFolder(RoleId, FolderId, nUserId, GroupFlag)
    End Function

    Public Function IsARoleMemberForFolder_FolderUserAdmin(ByVal FolderId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMemberForFolder_FolderUserAdmin(FolderId, nUserId, GroupFlag)
    End Function

    Public Function IsARoleMemberForFolder_MetadataAdmin(ByVal FolderId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return CType(New CommonApi, CommonApi).IsARoleMemberForFolder_MetadataAdmin(FolderId, nUserId, GroupFlag)
    End Function

    Public Function AddRolePermission(ByVal RoleName As String) As Boolean
        Try
            userAPI = UserApiInstance

            ' userAPI is reset first, but the call itself goes to CommonAPIInstance;
            ' restoreActualUserID is still called with the User instance type.
            Return CommonAPIInstance.AddRolePermission(RoleName)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    ''' <summary>
    ''' The permission lookup runs through ContentApiInstance. PermissionType defaults to All and
    ''' PermissionRequest to All.
    ''' </summary>
    Public Function GetUserPermissions(ByVal Id As Long, ByVal ItemType As String, ByVal UserId As Long, ByVal UserGroupList As String, Optional ByVal PermissionType As EkContent.PermissionUserType = EkContent.PermissionUserType.All, Optional ByVal PermissionRequest As EkContent.PermissionRequestType = EkContent.PermissionRequestType.All) As UserPermissionData()
        Try
            userAPI = UserApiInstance
            Return ContentApiInstance.GetUserPermissions(Id, ItemType, UserId, UserGroupList, PermissionType, PermissionRequest)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

    Public ReadOnly Property UserIdAuthenticated() As Long
        Get
            ' UserApiInstance is evaluated first; the getter then returns the inherited
            ' actualUserID rather than this CallerId value.
            Dim result As Long = UserApiInstance.RequestInformationRef.CallerId

            Return actualUserID
        End Get
    End Property

    ''' <summary>
    ''' This and the next two methods go through userAPI.EkUserRef rather than a method on userAPI
    ''' itself.
    ''' </summary>
    Public Sub UpdateMapCoordinate(ByVal userId As Long, ByVal latitude As Double, ByVal longitude As Double)
        Try
            userAPI = UserApiInstance
            userAPI.EkUserRef.UpdateMapCoordinate(userId, latitude, longitude)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Sub

    Public Function GetFolderIdForCommunityUser(ByVal userId As Long) As Long
        Try
            userAPI = UserApiInstance
            Return userAPI.EkUserRef.GetFolderIdForCommunityUser(userId)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function


    ''' <summary>
    ''' Returns the Boolean from EkUserRef.IsUserNameAvailable; userName is not trimmed or changed
    ''' in case before the call.
    ''' </summary>
    Public Function IsUserNameAvailable(ByVal userName As String) As Boolean
        Try
            userAPI = UserApiInstance
            Return userAPI.EkUserRef.IsUserNameAvailable(userName)
        Finally
            restoreActualUserID(CmsApi.InstanceType.User)
        End Try
    End Function

End Class
End Namespace
