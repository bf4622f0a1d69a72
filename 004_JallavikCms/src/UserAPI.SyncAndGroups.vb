' Exposes user and group operations, including syncing and mapping between CMS and AD users and
' groups, mostly by forwarding each call to the matching method on EkUserRef. Where that method
' returns a VB Collection of keyed rows, the row values are copied into typed arrays of UserData,
' GroupData or AdDeSyncGroupData. Any failure is wrapped in a new Exception that carries only the
' original message plus a bracketed method tag, except where EventCancelledException is caught
' separately and either rethrown or passed to EkException.ThrowException. The AddUser overloads
' chain three steps: store the user, optionally create a calendar through _CalendarApi, then
' reload the user with GetUserById.
Partial Public Class UserAPI
    Inherits CommonApi


    ''' <summary>
    ''' Flag is passed straight through; its meaning is decided by EkUserRef.DeSynchUserGroups. When
    ''' no groups come back the result is Nothing, not an empty array, so callers must test for
    ''' Nothing before reading Length.
    ''' </summary>
    Function DeSynchUserGroups(ByVal Flag As Boolean) As AdDeSyncGroupData()
        Dim GroupList As Collection
        Dim i As Integer = 0
        Dim retData As AdDeSyncGroupData() = Nothing
        Try
            ' If this call returns Nothing, reading Count throws, and the catch below wraps that
            ' like any other failure.
            GroupList = EkUserRef.DeSynchUserGroups(Flag)
            If (GroupList.Count > 0) Then

                ' The Collection is 1-based and the array is 0-based, hence the i - 1 offsets: a
                ' Collection of 3 rows fills retData(0) to retData(2) from items 1 to 3.
                ReDim retData(GroupList.Count - 1)
                For i = 1 To GroupList.Count
                    retData(i - 1) = New AdDeSyncGroupData
                    ' Each item is itself indexed by string key. A missing key, or a DBNull or
                    ' non-numeric value under CLng, throws and aborts the whole conversion, and no
                    ' partial array is returned.
                    retData(i - 1).GroupId = CLng(GroupList.Item(i)("GroupId"))
                    retData(i - 1).OldGroupName = CStr(GroupList.Item(i)("OldGroupName"))
                    retData(i - 1).NewGroupName = CStr(GroupList.Item(i)("NewGroupName"))
                    retData(i - 1).OldGroupDomain = CStr(GroupList.Item(i)("OldGroupDomain"))
                Next

            End If
        Catch ex As Exception
            ' Only the message survives the wrap; the original exception type and stack trace are
            ' not kept.
            Throw (New Exception(ex.Message & "[UserApi->DeSynchUserGroups]"))
        End Try
        Return retData
    End Function
#Region "SynchCMSAD members"

    ''' <summary>
    ''' The four collections and PullInfo are forwarded unchanged, and any pairing between entries
    ''' of the collections is left to EkUserRef.SynchCMSUsersToAD.
    ''' </summary>
    Public Sub SynchCMSUsersToAD(ByVal UserIds As Collection, ByVal UserNames As Collection, ByVal Domains As Collection, ByVal Actions As Collection, ByVal PullInfo As Integer)
        Try
            EkUserRef.SynchCMSUsersToAD(UserIds, UserNames, Domains, Actions, PullInfo)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->SynchCMSGroupsToAD]"))
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the group ids, names, domains and actions unchanged to EkUserRef.
    ''' </summary>
    Public Sub SynchCMSGroupsToAD(ByVal GroupIds As Collection, ByVal UserNames As Collection, ByVal Domains As Collection, ByVal Actions As Collection)
        Try
            EkUserRef.SynchCMSGroupsToAD(GroupIds, UserNames, Domains, Actions)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->SynchCMSGroupsToAD]"))
        End Try
    End Sub
    ''' <summary>
    ''' Forwards the user id, group id and action collections unchanged to EkUserRef.
    ''' </summary>
    Public Sub SynchCMSRelationshipsToAD(ByVal UserIds As Collection, ByVal GroupIds As Collection, ByVal Actions As Collection)
        Try
            EkUserRef.SynchCMSRelationshipsToAD(UserIds, GroupIds, Actions)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->SynchCMSRelationshipsToAD]"))
        End Try
    End Sub

    ''' <summary>
    ''' Maps one CMS user to an AD account; the call goes out with four arguments, while
    ''' RemapCMSUserToAD calls the same EkUserRef method with an extra True.
    ''' </summary>
    Public Sub MapCMSUserToAD(ByVal UserId As Long, ByVal UserName As String, ByVal Domain As String, ByVal PullInfo As Integer)
        Try
            EkUserRef.MapCMSUserToAD(UserId, UserName, Domain, PullInfo)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->MapCMSUserToAD]"))
        End Try
    End Sub

    ''' <summary>
    ''' Differs from MapCMSUserToAD only by the fifth argument True passed to
    ''' EkUserRef.MapCMSUserToAD.
    ''' </summary>
    Public Sub RemapCMSUserToAD(ByVal UserId As Long, ByVal UserName As String, ByVal Domain As String, ByVal PullInfo As Integer)
        Try
            EkUserRef.MapCMSUserToAD(UserId, UserName, Domain, PullInfo, True)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->RemapCMSUserToAD]"))
        End Try
    End Sub

    Public Sub AddADUsersToCMSByUsername(ByVal UserNames As Collection, ByVal UserDomains As Collection)
        Try

            EkUserRef.AddADUsersToCMSByUsername(UserNames, UserDomains)

        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddADUsersToCMSByUsername]"))
        End Try
    End Sub

    Public Sub UpdateADUsersGroups(ByVal UserName As String, ByVal Domain As String)
        Try
            EkUserRef.UpdateADUsersGroups(UserName, Domain)

        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->UpdateADUsersGroups]"))
        End Try
    End Sub

    Public Sub UpdateUsersInfoFromAD(ByVal UserName As String, ByVal Domain As String)
        Try
            EkUserRef.UpdateUsersInfoFromAD(UserName, Domain)

        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->UpdateUsersInfoFromAD]"))
        End Try
    End Sub
    ''' <summary>
    ''' GroupPaths is a late-bound Object, so no type is checked here; whatever shape
    ''' EkUserRef.AddADGroupToCMS accepts must be supplied by the caller.
    ''' </summary>
    Public Sub AddADGroupToCMS(ByVal GroupPaths As Object)
        Try
            EkUserRef.AddADGroupToCMS(GroupPaths)

        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddADGroupToCMS]"))
        End Try
    End Sub

    ''' <summary>
    ''' ReturnDeleted defaults to False and is forwarded. An EventCancelledException goes to
    ''' EkException.ThrowException instead of getting the method tag, and if that call returns, the
    ''' Sub simply ends.
    ''' </summary>
    Public Sub DeleteUserFromGroup(ByVal UserId As Long, ByVal GroupId As Long, Optional ByVal ReturnDeleted As Boolean = False)
        Try
            EkUserRef.DeleteUserFromGroupv2_0(UserId, GroupId, ReturnDeleted)
        Catch eecEx As Exceptions.EventCancelledException
            EkException.ThrowException(eecEx)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->DeleteUserFromGroup]"))
        End Try
    End Sub

    ''' <summary>
    ''' A cancellation is rethrown as the same exception object rather than wrapped, so callers can
    ''' still catch EventCancelledException by type.
    ''' </summary>
    Public Sub DeleteUserByID(ByVal Id As Long)
        Try
            EkUserRef.DeleteUserByIDv2_0(Id)
        Catch eecEx As Exceptions.EventCancelledException
            ' Let EventCancelled Exceptions bubble up
            Throw eecEx
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->DeleteUserByID]"))
        End Try
    End Sub

    ''' <summary>
    ''' Ids is a comma-separated list. For "12, 7,,30", Split gives "12", " 7", "" and "30"; the
    ''' empty entry fails the Trim test and is skipped, and Convert.ToInt64 accepts the surrounding
    ''' spaces, so 12, 7 and 30 are deleted in that order. A non-numeric entry throws partway, and
    ''' deletions already made are not undone here.
    ''' </summary>
    Public Sub DeleteUserByIds(ByVal Ids As String)
        Dim count As Integer = 0
        Try
            ' An empty string deletes nothing. Nothing for Ids throws on Length, and that failure
            ' is wrapped by the catch below.
            If (Ids.Length > 0) Then
                Dim retIds() As String = Ids.Split(","c)
                With EkUserRef
                    For count = 0 To retIds.Length - 1
                        If retIds(count).Trim.Length > 0 Then
                            .DeleteUserByIDv2_0(Convert.ToInt64(retIds(count)))
                        End If
                    Next
                End With
            End If
        Catch eecEx As Exceptions.EventCancelledException
            ' Let EventCancelled Exceptions bubble up
            Throw eecEx
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->DeleteUserByID]"))
        End Try
    End Sub

    ''' <summary>
    ''' There is no separate EventCancelledException clause here, so a cancellation is wrapped with
    ''' the method tag like any other error.
    ''' </summary>
    Public Sub DeleteUserGroup(ByVal Id As Long)
        Try
            EkUserRef.DeleteUserGroupv2_0(Id)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->DeleteUserGroup]"))
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-entry Collection holding only data.Domain under the key UserGroupDomain and
    ''' passes it to the Collection overload, so no other UserData field reaches the update.
    ''' </summary>
    Public Sub UpDateUserGroup(ByVal data As UserData)
        Dim bGrp As New Collection
        bGrp.Add(data.Domain, "UserGroupDomain")
        UpDateUserGroup(bGrp)
    End Sub

    Public Sub UpDateUserGroup(ByVal Group As Collection)
        Try
            EkUserRef.UpDateUserGroupv2_0(Group)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->UpDateUserGroup]"))
        End Try
    End Sub

    ''' <summary>
    ''' When AddUserGroupv2_0 returns True, the result is an empty Collection. Only when it returns
    ''' False is the group looked up by name and that Collection returned. The empty-string defaults
    ''' for path and domain are forwarded as given.
    ''' </summary>
    Public Function AddUserGroup(ByVal GroupName As String, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Collection
        Dim retGrp As New Collection
        Try
            With EkUserRef
                If Not (.AddUserGroupv2_0(GroupName, GroupPath, GroupDomain)) Then
                    retGrp = .GetUserGroupByNamev2_0(GroupName)
                End If
            End With
        Catch eecEx As Exceptions.EventCancelledException
            EkException.ThrowException(eecEx)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddUserGroup]"))
        End Try
        Return retGrp
    End Function

    Public Sub AddUserToGroup(ByVal UserId As Long, ByVal GroupId As Long)
        Try
            EkUserRef.AddUserToGroupv2_0(UserId, GroupId)
        Catch eecEx As Exceptions.EventCancelledException
            EkException.ThrowException(eecEx)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddUserToGroup]"))
        End Try
    End Sub

    ''' <summary>
    ''' The ids arrive as one string and go to EkUserRef.AddUserToGroup, while the Long overload
    ''' uses AddUserToGroupv2_0; the format of the string is decided by the called method.
    ''' </summary>
    Public Sub AddUserToGroup(ByVal UserIds As String, ByVal GroupId As Long)
        Try
            EkUserRef.AddUserToGroup(UserIds, GroupId)
        Catch eecEx As Exceptions.EventCancelledException
            EkException.ThrowException(eecEx)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddUserToGroup]"))
        End Try
    End Sub

    ''' <summary>
    ''' The UserID key is checked after AddUserv2_0 runs on the same Collection object, so an entry
    ''' that call adds to Users is seen here.
    ''' </summary>
    Public Function AddUser(ByVal Users As Collection) As UserData
        Dim retUsr As UserData = Nothing
        Try
            EkUserRef.AddUserv2_0(Users)
            If Common.EkFunctions.DoesKeyExist(Users, "UserID") Then
                ' The calendar is created only when the PersonalCalendar feature is reported as
                ' not enabled. It is named ek_calendar, has an empty description and is attached
                ' to the new user id in the AssetManagement workspace.
                If (Not Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(RequestInformationRef, Jallavik.Cms.DataIO.LicenseManager.Feature.PersonalCalendar)) Then
                    ' calendardata is not declared in this method, so the same object is shared
                    ' with other calls on this instance, and only Name and Description are set
                    ' here.
                    calendardata.Name = "ek_calendar"
                    calendardata.Description = ""
                    _CalendarApi.Add(calendardata, Common.EkEnumeration.WorkSpace.AssetManagement, CLng(Users("UserID")))
                End If

                ' Reloads the stored user by id, with both flags False, so the caller receives the
                ' stored values rather than a copy of the input Collection.
                retUsr = GetUserById(CLng(Users("UserID")), False, False)
            Else
                ' Without a UserID key, the caller gets a new, empty UserData rather than Nothing.
                retUsr = New UserData
            End If
        Catch eecEx As Exceptions.EventCancelledException
            EkException.ThrowException(eecEx)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddUser]"))
        End Try
        Return retUsr
    End Function

    ''' <summary>
    ''' Follows the same flow as the Collection overload after converting data with
    ''' ConvertUserdataToCol, so the UserID check reads that converted Collection, not data.
    ''' </summary>
    Public Function AddUser(ByVal data As UserData) As UserData
        Dim retUsr As UserData = Nothing
        Dim param As Collection
        Try
            param = EkUserRef.ConvertUserdataToCol(data)
            EkUserRef.AddUserv2_0(param)
            If Common.EkFunctions.DoesKeyExist(param, "UserID") Then
                If (Not Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(RequestInformationRef, Jallavik.Cms.DataIO.LicenseManager.Feature.PersonalCalendar)) Then
                    calendardata.Name = "ek_calendar"
                    calendardata.Description = ""
                    _CalendarApi.Add(calendardata, Common.EkEnumeration.WorkSpace.AssetManagement, CLng(param("UserID")))
                End If
                retUsr = GetUserById(CLng(param("UserID")), False, False)
            Else
                retUsr = New UserData
            End If
        Catch eecEx As Exceptions.EventCancelledException
            EkException.ThrowException(eecEx)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->AddUser]"))
        End Try
        Return retUsr
    End Function

    ''' <summary>
    ''' Returns the array from EkUserRef.GetAvailableADUsers with no conversion; Attributes and
    ''' Filter are late-bound Objects forwarded as they are.
    ''' </summary>
    Public Function GetAvailableADUsers(ByVal Attributes As Object, ByVal Filter As Object, ByVal OrderBy As String, ByVal Domain As String) As UserData()
        Dim Users As UserData()
        Dim retUsers As UserData() = Nothing
        Try
            Users = EkUserRef.GetAvailableADUsers(Attributes, Filter, OrderBy, Domain)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->GetAvailableADUsers]"))
        End Try
        Return (Users)
    End Function

    ''' <summary>
    ''' GroupPath is optional in each row and is set only when that key exists. GroupName and
    ''' GroupDomain are read unconditionally, so a row lacking either throws and fails the whole
    ''' call. An empty result returns Nothing.
    ''' </summary>
    Public Function GetAvailableADGroups(ByVal Filter As String, ByVal Domain As String) As GroupData()
        Dim Groups As Collection
        Dim i As Integer = 0
        Dim retGrps As GroupData() = Nothing
        Try
            Groups = EkUserRef.GetAvailableADGroups(Filter, Domain)
            If (Groups.Count > 0) Then
                ReDim retGrps(Groups.Count - 1)

                For i = 1 To Groups.Count
                    retGrps(i - 1) = New GroupData
                    If (Common.EkFunctions.DoesKeyExist(Groups.Item(i), "GroupPath")) Then
                        retGrps(i - 1).GroupPath = CStr(Groups(i)("GroupPath"))
                    End If
                    retGrps(i - 1).GroupName = CStr(Groups(i)("GroupName"))
                    retGrps(i - 1).GroupDomain = CStr(Groups(i)("GroupDomain"))


                Next
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->GetAvailableADGroups]"))
        End Try
        Return (retGrps)
    End Function
#End Region

    ''' <summary>
    ''' Uses the V4 query and copies thirteen fields per row. Some column keys differ from the
    ''' property names, e.g. EmailAddr1 to Email, Language to LanguageId and EditorOptions to
    ''' EditorOption. An empty result returns Nothing.
    ''' </summary>
    Public Function GetAllCmsUsers(ByVal OrderBy As String) As UserData()
        Dim Users As Collection
        Dim i As Integer = 0
        Dim retUsr As UserData() = Nothing
        Try
            Users = EkUserRef.GetAllCmsUsersV4(OrderBy)
            If (Users.Count > 0) Then

                ReDim retUsr(Users.Count - 1)
                For i = 1 To Users.Count
                    retUsr(i - 1) = New UserData
                    retUsr(i - 1).Id = CLng(Users(i)("UserID"))
                    retUsr(i - 1).Username = CStr(Users(i)("UserName"))
                    retUsr(i - 1).FirstName = CStr(Users(i)("FirstName"))
                    retUsr(i - 1).LastName = CStr(Users(i)("LastName"))
                    retUsr(i - 1).Password = CStr(Users(i)("Password"))
                    retUsr(i - 1).EditorOption = CStr(Users(i)("EditorOptions"))
                    retUsr(i - 1).Email = CStr(Users(i)("EmailAddr1"))
                    ' CBool treats any nonzero number as True and also accepts the strings True
                    ' and False; DBNull throws and ends the whole call.
                    retUsr(i - 1).IsDisableMessage = CBool(Users(i)("DisableMsg"))
                    retUsr(i - 1).LanguageName = CStr(Users(i)("LanguageName"))
                    retUsr(i - 1).LanguageId = CInt(Users(i)("Language"))
                    retUsr(i - 1).Domain = CStr(Users(i)("Domain"))
                    retUsr(i - 1).IsMemberShip = CBool(Users(i)("MemberShipUser"))

                    retUsr(i - 1).DisplayUserName = CStr(Users(i)("DisplayUserName"))
                Next
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->GetAllCmsUsers]"))
        End Try
        Return retUsr
    End Function

    ''' <summary>
    ''' The request object is forwarded as it is, and any selection it describes is applied by
    ''' EkUserRef.GetAllUsers; the array comes back unchanged.
    ''' </summary>
    Public Function GetAllUsers(ByRef userRequest As UserRequestData) As UserData()
        Dim users As UserData() = Nothing

        Try
            ' As in the other methods, an exception is wrapped with a method tag and rethrown.
            users = EkUserRef.GetAllUsers(userRequest)
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->GetAllUsers]"))
        End Try

        Return users
    End Function

    ''' <summary>
    ''' Copies a wider set of fields than GetAllCmsUsers, adding display name, login data, address,
    ''' coordinates and avatar. Every listed key must be present in every row, because any missing
    ''' key or failed conversion aborts the whole list.
    ''' </summary>
    Public Function GetUsersByGroup(ByVal GroupId As Long, ByVal OrderBy As String) As UserData()
        Dim Users As Microsoft.VisualBasic.Collection
        Dim i As Integer = 0
        Dim retUsr As UserData() = Nothing

        Try
            Users = EkUserRef.GetUsersByGroupv2_0(GroupId, OrderBy)
            If (Users.Count > 0) Then
                ReDim retUsr(Users.Count - 1)
                For i = 1 To Users.Count
                    retUsr(i - 1) = New UserData
                    retUsr(i - 1).Id = CLng(Users(i)("UserID"))
                    retUsr(i - 1).Username = CStr(Users(i)("UserName"))
                    retUsr(i - 1).FirstName = CStr(Users(i)("FirstName"))
                    retUsr(i - 1).LastName = CStr(Users(i)("LastName"))
                    retUsr(i - 1).Password = CStr(Users(i)("Password"))
                    retUsr(i - 1).EditorOption = CStr(Users(i)("EditorOptions"))
                    retUsr(i - 1).Email = CStr(Users(i)("EmailAddr1"))
                    retUsr(i - 1).IsDisableMessage = CBool(Users(i)("DisableMsg"))
                    retUsr(i - 1).LanguageName = CStr(Users(i)("LanguageName"))
                    retUsr(i - 1).LanguageId = CInt(Users(i)("Language"))
                    retUsr(i - 1).Domain = CStr(Users(i)("Domain"))

                    retUsr(i - 1).DisplayUserName = CStr(Users(i)("DisplayUserName"))
                    retUsr(i - 1).DisplayName = CStr(Users(i)("DisplayName"))
                    ' CShort throws OverflowException for a count above 32767.
                    retUsr(i - 1).LoginAttempts = CShort(Users(i)("LoginAttempts"))
                    ' LastLoginDate is filled from the DisplayLastLoginDate column as a string,
                    ' whereas LastPasswordChangeDate below goes through CDate, which throws on
                    ' DBNull or unparsable text.
                    retUsr(i - 1).LastLoginDate = CStr(Users(i)("DisplayLastLoginDate"))
                    retUsr(i - 1).LastPasswordChangeDate = CDate(Users(i)("LastPasswordChangeDate"))
                    retUsr(i - 1).Address = CStr(Users(i)("Address"))
                    ' CDbl of DBNull throws, so Latitude and Longitude must hold a numeric value
                    ' in every row for the call to succeed.
                    retUsr(i - 1).Latitude = CDbl(Users(i)("Latitude"))
                    retUsr(i - 1).Longitude = CDbl(Users(i)("Longitude"))
                    retUsr(i - 1).Avatar = CStr(Users(i)("Avatar"))
                Next
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->GetUsersByGroup]"))
        End Try
        Return retUsr
    End Function
    ''' <summary>
    ''' Only a case-insensitive match of groupid selects GroupId ordering; any other string,
    ''' including an empty one, falls back to GroupName. A Nothing OrderBy throws on
    ''' ToLowerInvariant, and that failure is wrapped with the method tag.
    ''' </summary>
    <Obsolete("Use GetGroupsUserIsIn(ByVal UserId As Long, ByVal OrderBy As Jallavik.Cms.Common.EkEnumeration.GroupOrderBy)")> _
    Public Function GetGroupsUserIsIn(ByVal UserId As Long, ByVal OrderBy As String) As GroupData()
        Dim retgrp() As GroupData = Nothing
        Try
            If OrderBy.ToLowerInvariant = "groupid" Then
                retgrp = GetGroupsUserIsIn(UserId, Common.EkEnumeration.GroupOrderBy.GroupId)
            Else
                retgrp = GetGroupsUserIsIn(UserId, Common.EkEnumeration.GroupOrderBy.GroupName)
            End If


        Catch ex As Exception
            Throw (New Exception(ex.Message & "[UserApi->GetGroupsUserIsIn]"))
        End Try
        Return retgrp
    End Function

End Class
