' Wraps the lower-level EkUserRef object with login, authentication-cookie and user, group and
' preference lookup calls. Current hands out one instance per HTTP request, cached in
' HttpContext.Items, and refreshes its caller identity each time it is read. The public logInUser
' overloads all funnel into one private method; on success it writes the user's identity into
' RequestInformationRef, so later calls on the same instance act as that user. The lookup methods
' turn the Collection or Hashtable results into UserData, UserGroupData or UserPreferenceData.
' Most of them rethrow failures as a new Exception whose message ends with a method tag.
Imports System.Data.SqlClient
Imports System.Web
Imports Jallavik.Cms.BusinessObjects.EkConstants
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Calendar
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content.Calendar
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.User

Partial Public Class UserAPI
    Inherits CommonApi

    ''' <summary>
    ''' Key for the per-request instance in HttpContext.Current.Items. It is shared, so every
    ''' request uses the same key, but each request has its own Items dictionary.
    ''' </summary>
    Private Shared CacheKeyUserAPI As String = "urn:Jallavik.Cms.UserAPI"
    ''' <summary>
    ''' Lock that wraps only the creation and storing of a new instance in Current. The Items lookup
    ''' before it is outside the lock.
    ''' </summary>
    Private Shared SingletonSyncObject As New Object
    ''' <summary>
    ''' Built with this instance's RequestInformationRef when the object is constructed, so it sees
    ''' the same request settings as the rest of the class.
    ''' </summary>
    Private _CalendarApi As WebCalendar = New WebCalendar(Me.RequestInformationRef)
    Private calendardata As New WebCalendarData()
    Private _checkedCommerceAdmin As Boolean = False
    Private _commerceAdmin As Boolean = False

    ''' <summary>
    ''' Provides method for accessing site information in a singleton-friendly
    ''' manner.
    ''' </summary>
    Public Shared ReadOnly Property Current() As UserAPI
        Get
            ' With a valid context, the first read in a request creates and stores the instance
            ' and later reads reuse it. Without a valid context, each read builds a new, unstored
            ' instance whose ids are not refreshed.
            Dim instance As UserAPI = Nothing

            If EkFunctions.IsContextValid = True Then
                instance = CType(HttpContext.Current.Items.Item(CacheKeyUserAPI), UserAPI)

                If instance Is Nothing Then
                    SyncLock SingletonSyncObject
                        instance = New UserAPI()
                        HttpContext.Current.Items.Item(CacheKeyUserAPI) = instance
                    End SyncLock
                End If

                ' Runs on every read, not only on creation. A login earlier in the same request is
                ' therefore reflected in UserId and CallerId on the next access.
                instance.RequestInformationRef.UserId = instance.LoggedInUserId()
                instance.RequestInformationRef.CallerId = instance.LoggedInUserId()
            End If

            If instance Is Nothing Then
                instance = New UserAPI()
            End If

            Return instance
        End Get
    End Property

    ''' <summary>
    ''' Password login with no domain, no protocol and no auto-add. It goes through the private
    ''' overload with ForceLogin False.
    ''' </summary>
    Public Function logInUser(ByVal username As String, _
                                ByVal Password As String, _
                                ByVal ServerName As String) As UserData

        Return logInUser(username, Password, ServerName, "", "", EkEnumeration.AutoAddUserTypes.None)

    End Function


    ''' <summary>
    ''' Returns the UserID and the LoginNumber of the supplied username
    ''' </summary>
    ''' <returns>Returns the UserID and the LoginNumber </returns>
    ''' <remarks>Returns the UserID and the LoginNumber </remarks>
    Public Function logInUser(ByVal username As String, _
                                 ByVal ServerName As String, _
                                 ByVal Domain As String, _
                                 ByVal Protocol As String, _
                                 ByVal AutoAddType As EkEnumeration.AutoAddUserTypes) As UserData

        ' Passwordless login. This overload passes an empty password with ForceLogin True, so the
        ' private method calls EkUser.logIn instead of EkUser.logInUser.
        Return logInUser(username, "", ServerName, Domain, Protocol, AutoAddType, True)

    End Function


    ''' <summary>
    ''' Returns the UserID and the LoginNumber of the supplied username
    ''' </summary>
    ''' <returns>Returns the UserID and the LoginNumber </returns>
    ''' <remarks>Returns the UserID and the LoginNumber </remarks>
    Public Function logInUser(ByVal username As String, _
                                 ByVal Password As String, _
                                 ByVal ServerName As String, _
                                 ByVal Domain As String) As UserData

        ' Same as the six-argument overload with an empty protocol and no auto-add.
        Return logInUser(username, Password, ServerName, Domain, "", AutoAddUserTypes.None)

    End Function

    ''' <summary>
    ''' Returns the UserID and the LoginNumber of the supplied username
    ''' </summary>
    ''' <returns>Returns the UserID and the LoginNumber </returns>
    ''' <remarks>Returns the UserID and the LoginNumber </remarks>
    Public Function logInUser(ByVal username As String, _
                                 ByVal Password As String, _
                                 ByVal ServerName As String, _
                                 ByVal Domain As String, _
                                 ByVal Protocol As String) As UserData

        ' Same as the six-argument overload with AutoAddUserTypes.None.
        Return logInUser(username, Password, ServerName, Domain, Protocol, AutoAddUserTypes.None)

    End Function

    ''' <summary>
    ''' Returns the UserID and the LoginNumber of the supplied username
    ''' </summary>
    ''' <returns>Returns the UserID and the LoginNumber </returns>
    ''' <remarks>Returns the UserID and the LoginNumber </remarks>
    Public Function logInUser(ByVal username As String, _
                                ByVal Password As String, _
                                ByVal ServerName As String, _
                                ByVal Domain As String, _
                                ByVal Protocol As String, _
                                ByVal AutoAddType As EkEnumeration.AutoAddUserTypes) As UserData

        ' Normal password path. ForceLogin is False, so the credentials go to EkUser.logInUser.
        Return logInUser(username, Password, ServerName, Domain, Protocol, AutoAddType, False)

    End Function

    ''' <summary>
    ''' Returns the UserID and the LoginNumber of the supplied username
    ''' </summary>
    ''' <param name="ForceLogin">Forces a user to log in without checking passwords.</param>
    ''' <returns>Returns the UserID and the LoginNumber </returns>
    ''' <remarks>Returns the UserID and the LoginNumber </remarks>
    Private Function logInUser(ByVal username As String, _
                               ByVal Password As String, _
                               ByVal ServerName As String, _
                               ByVal Domain As String, _
                               ByVal Protocol As String, _
                               ByVal AutoAddType As EkEnumeration.AutoAddUserTypes, _
                               ByVal ForceLogin As Boolean) As UserData

        ' A failed login returns an empty Hashtable, not an exception. The caller then gets a
        ' blank UserData rather than Nothing, and RequestInformationRef is left unchanged.
        Dim LogonCollection As Hashtable
        Dim objUser As New UserData
        Dim objPreference As New UserPreferenceData

        Try

            Dim EkUser As EkUser = Me.EkUserRef
            ' ForceLogin chooses the EkUser entry point. The forced path always sends an empty
            ' password, whatever was passed in.
            If (ForceLogin) Then
                LogonCollection = EkUser.logIn(username, "", ServerName, Domain, Protocol, False, AutoAddType, ForceLogin)
            Else
                LogonCollection = EkUser.logInUser(username, Password, ServerName, Domain, Protocol, False, AutoAddType)
            End If

            ' An empty collection means no user was authenticated. Only a non-empty one is
            ' converted and becomes the request's identity.
            If LogonCollection.Count > 0 Then

                objUser = EkUser.ConvertHashTableToUserData(LogonCollection, username)
                ' Marks the request information as changed, then sets both CallerId and UserId to
                ' the new user. Permission checks made later through this instance then run as
                ' that user.
                Me.RequestInformationRef.IsDirty = True
                Me.RequestInformationRef.CallerId = objUser.Id
                Me.RequestInformationRef.LoggedInUsername = objUser.Username
                Me.RequestInformationRef.UserId = objUser.Id
                ' CInt of a Boolean in VB yields -1 for True and 0 for False, so a membership user
                ' is stored as -1.
                Me.RequestInformationRef.IsMembershipUser = CInt(objUser.IsMemberShip)
            End If

        Catch ex As Exception
            ' An inner exception whose message, compared case-insensitively, is "account locked"
            ' is rethrown unchanged. Callers can detect a locked account through InnerException.
            ' Every other failure goes to EkException.ThrowException.
            If (ex.InnerException IsNot Nothing AndAlso (ex.InnerException.Message.ToLower() = "account locked")) Then
                Throw ex
            End If
            EkException.ThrowException(ex)
        End Try

        Return objUser

    End Function

    ''' <summary>
    ''' Each cookie overload hands straight to EkUserRef, adding the currency id and then the
    ''' language id when they are supplied.
    ''' </summary>
    Public Sub SetAuthenticationCookie(ByVal userInfo As UserData)
        EkUserRef.SetAuthenticationCookie(userInfo)
    End Sub

    Public Sub SetAuthenticationCookie(ByVal userInfo As UserData, ByVal currencyId As Int64)
        EkUserRef.SetAuthenticationCookie(userInfo, currencyId)
    End Sub

    Public Sub SetAuthenticationCookie(ByVal userInfo As UserData, ByVal currencyId As Int64, ByVal languageId As Int32)
        EkUserRef.SetAuthenticationCookie(userInfo, currencyId, languageId)
    End Sub

    Public Sub clearUserUniqueIdentification(ByVal userID As Int64)
        EkUserRef.clearUserUniqueIdentification(userID)
    End Sub


    ''' <summary>
    ''' Automatic login for a SAM account name. The domain value is sent both in the password
    ''' position and as the domain, with an empty protocol and True as the sixth argument, where the
    ''' private logInUser passes False.
    ''' </summary>
    Public Function autologInUser(ByVal SAMusername As String, ByVal domain As String, ByVal ServerName As String, Optional ByVal AutoAddType As EkEnumeration.AutoAddUserTypes = EkEnumeration.AutoAddUserTypes.None) As UserData

        Dim LogonCollection As Hashtable
        Dim objUser As New UserData
        Dim objPreference As New UserPreferenceData

        Try

            LogonCollection = Me.EkUserRef.logInUser(SAMusername, domain, ServerName, domain, "", True, AutoAddType)

            If LogonCollection.Count > 0 Then

                ' Fields are copied by hand from the Hashtable instead of through
                ' ConvertHashTableToUserData, and the preferences are filled in here as well.
                objUser.Id = LogonCollection.Item("UserID")
                objUser.LoginIdentification = LogonCollection.Item("LoginNumber")
                objUser.Username = LogonCollection.Item("UserName")
                objUser.DisplayName = LogonCollection.Item("DisplayName")
                objUser.LanguageId = LogonCollection.Item("Language")
                ' EditorOptions may be absent from the result, in which case the user gets an
                ' empty editor option instead of a missing-key value.
                If (Not LogonCollection.ContainsKey("EditorOptions")) Then
                    objUser.EditorOption = ""
                Else
                    objUser.EditorOption = LogonCollection.Item("EditorOptions")
                End If
                ' Only a stored value equal to 1 marks a membership user. 0 or any other value
                ' gives False.
                objUser.IsMemberShip = IIf(LogonCollection.Item("IsMembership") = 1, True, False)

                ' Preferences is a nested item read with late binding by key. Unlike the other
                ' preference readers in this class, ForceSetting is not copied here.
                objPreference.Template = LogonCollection.Item("Preferences")("template")
                objPreference.FolderId = LogonCollection.Item("Preferences")("folderid")
                objPreference.Width = LogonCollection.Item("Preferences")("width")
                objPreference.Height = LogonCollection.Item("Preferences")("height")
                objPreference.FolderPath = LogonCollection.Item("Preferences")("folderpath")
                objPreference.DisplayBorders = LogonCollection.Item("Preferences")("dispborders")
                objPreference.DisplayTitleText = LogonCollection.Item("Preferences")("disptitletext")
                objPreference.PageSize = LogonCollection.Item("Preferences")("pagesize")
                objUser.UserPreference = objPreference

            End If

        Catch ex As Exception
            ' The new exception carries only the original message plus a tag. The original
            ' exception is not kept as InnerException.
            Throw (New System.Exception(ex.Message & "[UserApi->LogInUser]"))
        End Try

        Return objUser

    End Function
    ''' <summary>
    ''' Returns the UserGroupData of the supplied Name
    ''' </summary>
    ''' <returns>the UserGroupData</returns>
    Public Function GetUserGroupByName(ByVal name As String) As UserGroupData

        ' Returns Nothing when no group matches the name. Otherwise each field is converted
        ' explicitly, and a conversion failure is rethrown with this method's tag.
        Dim UserGroupCollection As Collection
        Dim usergroup As UserGroupData = Nothing

        Try

            UserGroupCollection = Me.EkUserRef.GetUserGroupByNamev2_0(name)
            If UserGroupCollection.Count > 0 Then
                usergroup = New UserGroupData
                usergroup.Id = CLng(UserGroupCollection("UserGroupID"))
                usergroup.GroupName = CStr(UserGroupCollection("UserGroupName"))
                usergroup.GroupDomain = CStr(UserGroupCollection("UserGroupDomain"))
                usergroup.GroupPath = CStr(UserGroupCollection("UserGroupPath"))
                usergroup.IsMemberShipGroup = CBool(UserGroupCollection("MembershipGroup"))
                usergroup.GroupDisplayName = CStr(UserGroupCollection("DisplayUserGroupName"))
                usergroup.UserCount = CInt(UserGroupCollection("UserCount"))
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserGroupByName]"))
        End Try

        Return usergroup

    End Function
    ''' <summary>
    ''' Returns the UserGroupData of the supplied Id
    ''' </summary>
    ''' <returns>the UserGroupData</returns>
    Public Function GetUserGroupById(ByVal Id As Int64) As UserGroupData
        Try
            ' Goes through the folder-admin lookup with -1 as the folder id. Errors are wrapped
            ' twice, so a message "x" arrives as
            ' "x[UserApi->GetUserGroupByIdForFolderAdmin][UserApi->GetUserGroupById]".
            Return Me.GetUserGroupByIdForFolderAdmin(-1, Id)
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserGroupById]"))
        End Try
    End Function
    ''' <summary>
    ''' Returns the UserGroupData of the supplied Id
    ''' </summary>
    ''' <returns>the UserGroupData</returns>
    Public Function GetUserGroupByIdForFolderAdmin(ByVal FolderId As Int64, ByVal Id As Int64) As UserGroupData

        Dim UserGroupCollection As Collection
        Dim usergroup As UserGroupData = Nothing

        Try
            ' Same field mapping as GetUserGroupByName. An empty result gives Nothing.
            UserGroupCollection = Me.EkUserRef.GetUserGroupByIdForFolderAdmin(FolderId, Id)
            If UserGroupCollection.Count > 0 Then
                usergroup = New UserGroupData
                usergroup.Id = CLng(UserGroupCollection("UserGroupID"))
                usergroup.GroupName = CStr(UserGroupCollection("UserGroupName"))
                usergroup.GroupDomain = CStr(UserGroupCollection("UserGroupDomain"))
                usergroup.GroupPath = CStr(UserGroupCollection("UserGroupPath"))
                usergroup.IsMemberShipGroup = CBool(UserGroupCollection("MembershipGroup"))
                usergroup.GroupDisplayName = CStr(UserGroupCollection("DisplayUserGroupName"))
                usergroup.UserCount = CInt(UserGroupCollection("UserCount"))
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserGroupByIdForFolderAdmin]"))
        End Try

        Return usergroup

    End Function
    ''' <summary>
    ''' Get the Community User Information
    ''' </summary>
    Public Function GetCommunityUserById(ByVal userId As Long) As CommunityUserData
        ' Looks up the community user without loading preferences.
        Return GetCommunityUserById(userId, False)
    End Function

    Public Function GetCommunityUserById(ByVal userId As Long, ByVal retrievePreferences As Boolean) As CommunityUserData

        Dim communityUser As CommunityUserData = Nothing

        Try

            ' This is the only statement in the Try, so if it throws, communityUser is still
            ' Nothing. The Catch then always substitutes a new empty CommunityUserData.
            communityUser = EkUserRef.GetCommunityUserByID(userId, retrievePreferences)

        Catch ex As Exception
            ' Failures are logged, not rethrown, so callers never see an exception from this
            ' method and must check the returned object's contents.
            EkException.LogException(ex)
            If (IsNothing(communityUser)) Then
                communityUser = New CommunityUserData()
            End If

        Finally
            ' Setting the function name in Finally makes the return value the looked-up object on
            ' success and the empty placeholder after a logged failure.
            GetCommunityUserById = communityUser
        End Try

    End Function
    Public Function GetUserById(ByVal Id As Int64, Optional ByVal Preference As Boolean = False, Optional ByVal ReturnDeleted As Boolean = False) As UserData
        Try
            ' Pure pass-through to EkUserRef, with the error message tagged.
            Return EkUserRef.GetUserDataById(Id, Preference, ReturnDeleted)
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserById]"))
        End Try
    End Function

    Public Function GetNonVerifyUser(ByVal username As String, ByVal Preference As Boolean) As UserData
        Try
            Return EkUserRef.GetNonVerifyUser(username, Preference)
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetNonVerifyUser]"))
        End Try
    End Function

    Public Function GetNonVerifyUser(ByVal username As String) As UserData
        ' Same lookup without preferences.
        Return GetNonVerifyUser(username, False)
    End Function

    Public Function GetUserByIDForFolderAdmin(ByVal FolderId As Int64, ByVal Id As Int64, Optional ByVal Preference As Boolean = False, Optional ByVal ReturnDeleted As Boolean = False) As UserData

        Dim UserCollection As Collection
        Dim objUser As UserData = Nothing
        Dim objPreference As UserPreferenceData = Nothing

        Try
            Dim EkUser As EkUser = Me.EkUserRef
            UserCollection = EkUser.GetUserByIDForFolderAdmin(FolderId, Id, ReturnDeleted, Preference)
            ' Conversion happens only when the collection has entries. Otherwise objUser stays
            ' Nothing and is returned as is.
            If UserCollection.Count > 0 Then

                objUser = EkUser.ConvertUserData(UserCollection)
            End If

            ' Preferences are attached only when they were requested and the user was found.
            If (Preference = True AndAlso UserCollection.Count > 0) Then

                ' If the Preferences collection is empty, objPreference stays Nothing and the
                ' user's UserPreference is set to Nothing instead of defaults.
                If (UserCollection("Preferences").count > 0) Then
                    objPreference = New UserPreferenceData()
                    Dim userPreferences As Collection = CType(UserCollection("Preferences"), Collection)

                    objPreference.Template = CStr(userPreferences("template"))
                    objPreference.FolderId = CStr(userPreferences("folderid"))
                    objPreference.Width = CInt(userPreferences("width"))
                    objPreference.Height = CInt(userPreferences("height"))
                    objPreference.FolderPath = CStr(userPreferences("folderpath"))
                    objPreference.DisplayBorders = CStr(userPreferences("dispborders"))
                    objPreference.DisplayTitleText = CStr(userPreferences("disptitletext"))
                    objPreference.ForceSetting = CBool(userPreferences("forcesetting"))
                    objPreference.PageSize = CInt(userPreferences("pagesize"))
                End If

                If (Not objUser Is Nothing) Then
                    objUser.UserPreference = objPreference
                End If
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserById]"))
        End Try
        Return objUser
    End Function

    ''' <summary>
    ''' The EkUser call takes only the id. The Preference flag is applied here, after the fetch, to
    ''' decide whether the preference fields are copied.
    ''' </summary>
    Public Function GetActiveUserById(ByVal Id As Int64, Optional ByVal Preference As Boolean = False) As UserData

        Dim UserCollection As Collection
        Dim objUser As UserData = Nothing
        Dim objPreference As UserPreferenceData = Nothing

        Try
            Dim EkUser As EkUser = Me.EkUserRef
            UserCollection = EkUser.GetActiveUserbyID(Id)
            If UserCollection.Count > 0 Then

                objUser = EkUser.ConvertUserData(UserCollection)

                If (Preference = True) Then

                    ' Each preference field re-reads UserCollection("Preferences") by late
                    ' binding. An empty Preferences collection leaves UserPreference set to
                    ' Nothing, as in GetUserByIDForFolderAdmin.
                    If (UserCollection("Preferences").count > 0) Then
                        objPreference = New UserPreferenceData()
                        objPreference.Template = CStr(UserCollection("Preferences")("template"))
                        objPreference.FolderId = CStr(UserCollection("Preferences")("folderid"))
                        objPreference.Width = CInt(UserCollection("Preferences")("width"))
                        objPreference.Height = CInt(UserCollection("Preferences")("height"))
                        objPreference.FolderPath = CStr(UserCollection("Preferences")("folderpath"))
                        objPreference.DisplayBorders = CStr(UserCollection("Preferences")("dispborders"))
                        objPreference.DisplayTitleText = CStr(UserCollection("Preferences")("disptitletext"))
                        objPreference.ForceSetting = CBool(UserCollection("Preferences")("forcesetting"))
                        objPreference.PageSize = CInt(UserCollection("Preferences")("pagesize"))
                    End If

                    If (Not objUser Is Nothing) Then
                        objUser.UserPreference = objPreference
                    End If
                End If
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserById]"))
        End Try
        Return objUser
    End Function
    ''' <summary>
    ''' Returns the object of the user selected. With preferences
    ''' </summary>
    ''' <returns>the UserData</returns>
    Public Function UserObject(ByVal Id As Int64) As UserData
        Try
            ' The numeric overload always asks for preferences and reads through the active-user
            ' lookup.
            Return GetActiveUserById(Id, True)

        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->UserObject(string)]"))
        End Try
    End Function

    ''' <summary>
    ''' Returns the object of the user selected. With preferences
    ''' </summary>
    ''' <returns>the UserData</returns>
    Public Function UserObject(ByVal sUserName As String) As UserData
        Try
            ' The string overload takes another path, through GetMembershipUserByUserName, instead
            ' of the active-user lookup.
            Return GetMembershipUserByUserName(sUserName)
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->UserObject(string)]"))
        End Try
    End Function


    Public Function GetUserPreferenceById(ByVal Id As Int64) As UserPreferenceData
        ' Created up front, so the method never returns Nothing. A user with no stored preferences
        ' gets a default UserPreferenceData.
        Dim objPreference As New UserPreferenceData()
        Dim UserCollection As Collection

        Try
            UserCollection = Me.EkUserRef.GetUsersPreferences(Id)
            If UserCollection.Count > 0 Then
                Dim userPreferences As Collection = CType(UserCollection("Preferences"), Collection)
                objPreference.Template = CStr(userPreferences("template"))
                objPreference.FolderId = CStr(userPreferences("folderid"))
                objPreference.Width = CInt(userPreferences("width"))
                objPreference.Height = CInt(userPreferences("height"))
                objPreference.FolderPath = CStr(userPreferences("folderpath"))
                objPreference.DisplayBorders = CStr(userPreferences("dispborders"))
                objPreference.DisplayTitleText = CStr(userPreferences("disptitletext"))
                objPreference.ForceSetting = CBool(userPreferences("forcesetting"))
                ' Only pagesize is checked for presence. The other keys are read directly, and a
                ' missing one fails the conversion and is rethrown with this method's tag.
                If (EkFunctions.DoesKeyExist(userPreferences, "pagesize")) Then
                    objPreference.PageSize = CInt(userPreferences("pagesize"))
                End If
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserApi->GetUserPreferenceById]"))
        End Try
        Return (objPreference)

    End Function
    <Obsolete("Public Function GetAllUsersByFolderId(ByVal CallerID As Long, ByVal FolderId As Long) As UserGroupData()")> _
    Public Function GetAllUsersByFolderId(ByVal CallerID As Long, ByVal FolderId As Long) As UserGroupData()
        Dim _allUsers() As UserGroupData = Nothing
        Try
            ' Pass-through to EkUserRef, with the error message tagged.
            _allUsers = Me.EkUserRef.GetAllUsersByFolderId(CallerID, FolderId)
        Catch ex As Exception
            Throw New System.Exception(ex.Message & "[UserAPI->GetAllUsersByFolderId]")
        End Try
        Return _allUsers

    End Function

    Public Function GetAllUsersAndUserGroupsByFolderId(ByVal CallerID As Long, ByVal FolderId As Long) As SortedList
        Dim _allUsers As SortedList = Nothing
        Try
            ' Returns the SortedList built by EkUserRef without changes.
            _allUsers = Me.EkUserRef.GetAllUsersAndUserGroupsByFolderId(CallerID, FolderId)
        Catch ex As Exception
            Throw New System.Exception(ex.Message & "[UserAPI->GetAllUsersByFolderId]")
        End Try
        Return _allUsers
    End Function

    Public Function GetAllUserGroups(ByVal GroupType As EkEnumeration.UserTypes, ByVal OrderBy As String, ByRef paging As PagingInfo) As UserGroupData()
        ' paging is passed ByRef, so EkUserRef can write back into the caller's paging object or
        ' replace it.
        Return Me.EkUserRef.GetAllUserGroups(GroupType, OrderBy, paging)
    End Function

    Public Function GetAllUserGroups(ByVal GroupType As EkEnumeration.UserTypes, ByVal OrderBy As String) As UserGroupData()
        ' Same query as above without paging.
        Return Me.EkUserRef.GetAllUserGroups(GroupType, OrderBy)
    End Function

    Public Function GetAllUserGroups(ByVal OrderBy As String) As UserGroupData()
        Dim UserGroupCollection As Collection
        Dim usergroups() As UserGroupData = Nothing

        Try
            ' Uses the older collection-based group list instead of the typed GetAllUserGroups
            ' overloads above.
            UserGroupCollection = Me.EkUserRef.GetAllUserGroupsv2_0(OrderBy)
            If UserGroupCollection.Count > 0 Then
                ' The VB Collection is 1-based and the array is 0-based. With 3 groups the array
                ' gets indices 0 to 2, and item i is stored at i - 1. An empty collection returns
                ' Nothing, not an empty array.
                ReDim usergroups(UserGroupCollection.Count - 1)
                Dim i As Integer
                For i = 1 To UserGroupCollection.Count
                    usergroups(i - 1) = New UserGroupData
                    ' These values are assigned without explicit conversion, so late binding
                    ' converts them, unlike the CLng/CStr/CBool calls in the single-group lookups.
                    usergroups(i - 1).Id = UserGroupCollection(i)("GroupId")
                    usergroups(i - 1).GroupName = UserGroupCollection(i)("GroupName")
                    usergroups(i - 1).GroupDomain = UserGroupCollection(i)("GroupDomain")
                    usergroups(i - 1).GroupPath = UserGroupCollection(i)("GroupPath")
                    usergroups(i - 1).IsMemberShipGroup = UserGroupCollection(i)("MemberShipGroup")
                    usergroups(i - 1).GroupDisplayName = UserGroupCollection(i)("DisplayGroupName")
                    usergroups(i - 1).UserCount = UserGroupCollection(i)("UserCount")

                Next
            End If
        Catch ex As Exception
            Throw (New System.Exception(ex.Message & "[UserAPI->GetAllUserGroup]"))
        End Try

        Return usergroups

    End Function

End Class
