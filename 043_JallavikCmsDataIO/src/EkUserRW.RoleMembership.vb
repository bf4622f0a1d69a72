' Reads and changes role membership for users and user groups in the CMS database, running each
' query on its own SqlConnection with parameterised SQL. Membership checks come in layers.
' IsARoleMember asks a database function and keeps the answer in the per-request cache.
' IsADirectRoleMember looks only at rows in user_permission. IsARoleMemberForFolder first resolves
' folder inheritance, then combines direct user rows with group rows through IsADirectRoleMember
' and IsAGroupMember. AddRoleMember writes to user_permission and, when needed, to
' permission_desc, using CreateRolePermissionName for the description row; most methods hand
' exceptions to EkException.ThrowException.
Imports System.Data.SqlClient

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation

Imports Jallavik.Cms.Interfaces.Context
Imports System.Linq

Partial Public Class EkUserRW
    Inherits EkDataAccess


#Region "Security.Users"

#Region "Roles By Member"
    ''' <summary>
    ''' Lists the user groups granted the given role with allow_access = 1, skipping group id 1.
    ''' Entries are stored from index 1 upward, so index 0 of a non-empty result is always Nothing,
    ''' and the result is Nothing when no group qualifies. Each group name costs one extra
    ''' GetUserGroupName call per row.
    ''' </summary>
    Public Function GetAllRoleGroups(ByVal RoleId As Long) As Jallavik.Cms.RoleMemberData()
        Dim rmdCol() As Jallavik.Cms.RoleMemberData = Nothing
        Try

            Dim sqlstr As String
            Dim errReturn As Boolean
            ' Starts at 1, so the first ReDim Preserve makes an array of two slots and fills slot
            ' 1; after three groups the array has bounds 0 to 3.
            Dim numMembers As Integer = 1
            Dim rmd As Jallavik.Cms.RoleMemberData
            Dim groupId As Long
            sqlstr = "SELECT usergroup_id FROM user_permission "
            sqlstr = sqlstr & " WHERE (permission_id = @permission_id)"
            sqlstr = sqlstr & " AND (allow_access = 1)"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sqlstr, conn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = RoleId
                    conn.Open()

                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While (dr.Read())

                            If Not (IsDBNull(dr("usergroup_id"))) Then
                                groupId = Convert.ToInt64(dr("usergroup_id"))
                                ' Group id 1 is left out of the result, just as the folder check
                                ' keeps only usergroup_id > 1.
                                If (groupId <> 1) Then
                                    rmd = New Jallavik.Cms.RoleMemberData()
                                    rmd.MemberId = groupId
                                    rmd.MemberType = RoleMemberData.RoleMemberType.UserGroup
                                    ' errReturn is set by GetUserGroupName; only groups for which
                                    ' it comes back True are added, the rest are dropped.
                                    rmd.MemberName = GetUserGroupName(rmd.MemberId, errReturn)
                                    If (errReturn) Then
                                        ReDim Preserve rmdCol(numMembers)
                                        rmdCol(numMembers) = rmd
                                        numMembers = numMembers + 1
                                    Else
                                        rmd = Nothing
                                    End If
                                End If
                            End If
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Assigned in Finally so the collected array, or Nothing, becomes the result on every
            ' path through the Try.
            GetAllRoleGroups = rmdCol
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the given user/group is a member of the specified role.
    ''' Check is made including sub roles as well.
    ''' </summary>
    ''' <param name="RoleId">The role id.</param>
    ''' <param name="UserId">The id of the user/group to check.</param>
    ''' <param name="GroupFlag">Flag that represents that user id is a group id.</param>
    ''' <returns>True, if the given User/Group is a member of the specified role.</returns>
    Public Function IsARoleMember(ByVal RoleId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim memberInfo As RoleMemberData

        Try
            memberInfo = New RoleMemberData
            ' IIf returns Object, so the chosen enum value is converted on assignment; a False
            ' flag means an individual user.
            memberInfo.MemberType = IIf(GroupFlag, RoleMemberData.RoleMemberType.UserGroup, RoleMemberData.RoleMemberType.User)
            memberInfo.MemberId = UserId
            ' Delegates to the RoleMemberData overload, so this call shares its request cache and
            ' database function check.
            IsARoleMember = IsARoleMember(RoleId, memberInfo)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            memberInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the group's admin_id in community_group_tbl equals UserID. Any
    ''' exception is swallowed and gives False rather than an error. This includes reading the
    ''' column when no row exists for the group.
    ''' </summary>
    Public Function IsUserGroupAdmin(ByVal UserID As Long, ByVal GroupID As Long) As Boolean
        Dim sqlstr As String = "select admin_id from community_group_tbl where group_id=@GroupID"
        Dim CurrentAdminID As Long
        Try
            Using conn As New SqlConnection(GetDBConnection.ConnectionString)
                conn.Open()
                Using cmd As SqlClient.SqlCommand = conn.CreateCommand
                    cmd.CommandText = sqlstr
                    cmd.Parameters.Add("@GroupID", SqlDbType.BigInt).Value = GroupID
                    Dim dr As SqlDataReader
                    dr = cmd.ExecuteReader
                    ' The result of Read is not checked; for a missing group the column read below
                    ' throws and the Catch returns False.
                    dr.Read()
                    CurrentAdminID = EkFunctions.ReadDbLong(dr("admin_id"))
                End Using
            End Using
            If CurrentAdminID = UserID Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Asks the database function cms_IsARoleMember, which the summary above says includes sub
    ''' roles, and remembers the answer for the rest of the request when request caching is on. Only
    ''' the member id goes to the database; the member type takes part only in the cache key.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As Long, ByRef memberInfo As RoleMemberData) As Boolean

        Dim isMember As Boolean = False
        Dim sqlstr As String
        Dim dr As IDataReader = Nothing
        Dim cacheKey As String = String.Empty
        Try
            If m_RequestInfo.EnableRequestCache Then
                Dim cacheValue As String = String.Empty
                ' The key joins role, member id, member type name and content language. For
                ' example, role 7, user 42 and language 1033 give EkUserRW_7_42_User_1033, so the
                ' same member under another language or type gets its own entry.
                cacheKey = "EkUserRW_" & RoleId.ToString & "_" & memberInfo.MemberId.ToString & _
                    "_" & memberInfo.MemberType.ToString & "_" & m_RequestInfo.ContentLanguage.ToString
                cacheValue = Jallavik.Cms.Common.Cache.RequestCache(Of String).Get(cacheKey)
                ' The cache holds the strings True or False, both non-empty, so a cached negative
                ' answer also returns early without a query.
                If Not String.IsNullOrEmpty(cacheValue) Then
                    Boolean.TryParse(cacheValue, isMember)
                    Return isMember
                End If
            End If

            sqlstr = "SELECT dbo.cms_IsARoleMember(@RoleId,@MemberId)"
            Using conn As New SqlConnection(GetDBConnection.ConnectionString)
                conn.Open()
                Using cmd As SqlClient.SqlCommand = conn.CreateCommand
                    cmd.CommandText = sqlstr
                    cmd.Parameters.Add("@RoleId", SqlDbType.BigInt).Value = RoleId
                    cmd.Parameters.Add("@MemberId", SqlDbType.BigInt).Value = memberInfo.MemberId
                    ' ReadDbBool turns the scalar returned by the function into a Boolean.
                    isMember = EkFunctions.ReadDbBool(cmd.ExecuteScalar())
                End Using
            End Using

            ' cacheKey is only non-empty when caching was on at the start, so an answer is stored
            ' only after the query succeeded; an exception skips this insert.
            If ((cacheKey.Length > 0) AndAlso (m_RequestInfo.EnableRequestCache)) Then
                Jallavik.Cms.Common.Cache.RequestCache(Of String).Insert(cacheKey, isMember.ToString())
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            IsARoleMember = isMember
            If (dr IsNot Nothing) Then
                dr.Close()
                dr = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Checks only explicit rows in user_permission with allow_access = 1 for this role, without
    ''' sub roles. A User member is matched on user_id; every other member type, groups included, is
    ''' matched on usergroup_id. Any matching row makes the result True.
    ''' </summary>
    Public Function IsADirectRoleMember(ByVal RoleId As Long, ByRef memberInfo As RoleMemberData) As Boolean
        Dim isMember As Boolean = False
        Try
            Dim sqlstr As String = "SELECT entry_id " & "FROM user_permission " & "WHERE (permission_id = @permission_id) " & "AND (allow_access = 1)"
            Using conn As SqlClient.SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString), cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand()
                cmd.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = RoleId
                ' The filter and its parameter are added in the same branch, so the SQL text and
                ' the parameter set always match.
                If (memberInfo.MemberType = RoleMemberData.RoleMemberType.User) Then
                    sqlstr &= " AND (user_id = @user_id) "
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = memberInfo.MemberId
                Else
                    sqlstr &= " AND (usergroup_id = @usergroup_id)"
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = memberInfo.MemberId
                End If
                cmd.Connection = conn
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sqlstr
                conn.Open()
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If (dr.Read()) Then
                        isMember = True
                    End If
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            IsADirectRoleMember = isMember
        End Try
    End Function
#End Region
    Public Function IsAdvancedWorkflowUserRemovable(ByVal UserId As Long, ByVal UserType As Boolean) As Boolean

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("cms_ContentWorkflowIsUserRemovable", connection)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@objectid", SqlDbType.BigInt).Value = UserId
                command.Parameters.Add("@objecttype", SqlDbType.Bit).Value = UserType
                connection.Open()
                Dim dataReader As SqlDataReader
                dataReader = command.ExecuteReader()
                While (dataReader.Read())
                    If Not IsDBNull(dataReader("activity_id")) AndAlso EkFunctions.ReadDbLong(dataReader("activity_id")) > 0 Then
                        ' Returning inside the Using blocks still disposes the command and closes
                        ' the connection.
                        Return False
                    End If
                End While
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Same wrapping as the matching IsARoleMember overload: builds a RoleMemberData from the id
    ''' and flag and delegates to the folder overload.
    ''' </summary>
    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim memberInfo As RoleMemberData
        Try
            memberInfo = New RoleMemberData
            memberInfo.MemberType = IIf(GroupFlag, RoleMemberData.RoleMemberType.UserGroup, RoleMemberData.RoleMemberType.User)
            memberInfo.MemberId = UserId
            IsARoleMemberForFolder = IsARoleMemberForFolder(RoleId, FolderId, memberInfo)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            memberInfo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a user holds a role for a folder. The folder is first swapped for the one it
    ''' inherits permissions from. The user then qualifies in one of two ways: a permissions_tbl row
    ''' on that folder plus a direct role grant, or a group on the folder that holds the role
    ''' directly and contains the user. Members that are not of type User always get False.
    ''' </summary>
    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, ByRef memberInfo As RoleMemberData) As Boolean
        Dim isMember As Boolean = False
        Dim sqlstr As String
        Dim usersCol As Collection = Nothing
        Dim userId As Long
        Dim rmd As RoleMemberData
        Try
            'check if the folder inherits
            sqlstr = "SELECT inherit_permissions, inherit_permissions_from "
            sqlstr &= " FROM content_folder_tbl "
            sqlstr &= " WHERE folder_id = @folder_id"
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sqlstr, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                    conn.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        ' Only one step of inheritance is followed: if folder 50 inherits from
                        ' folder 10, all later queries use 10, without reading folder 10's own
                        ' inheritance settings.
                        If dr.Read() AndAlso CBool(dr("inherit_permissions")) AndAlso Not IsDBNull(dr("inherit_permissions_from")) Then
                            FolderId = Convert.ToInt64(dr("inherit_permissions_from"))
                        End If
                    End Using
                End Using
            End Using

            ' Group and other member types skip the whole block, leaving isMember False.
            If memberInfo.MemberType = RoleMemberData.RoleMemberType.User Then
                userId = memberInfo.MemberId
                sqlstr = "SELECT permission_id "
                sqlstr &= " FROM permissions_tbl "
                sqlstr &= " WHERE (folder_id = @folder_id) "
                sqlstr &= " AND (user_id = @user_id)"
                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlClient.SqlCommand(sqlstr, conn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                        cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId
                        conn.Open()
                        Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                            ' A row for the user on the folder is not enough on its own; the user
                            ' must also hold the role directly, without sub roles, as checked by
                            ' IsADirectRoleMember.
                            If dr.Read() AndAlso IsADirectRoleMember(RoleId, memberInfo) Then
                                isMember = True
                            End If
                        End Using
                    End Using
                End Using
                If Not isMember Then
                    usersCol = New Collection
                    'Retrieve all the user group Id's that are assigned this folder and directly assigned/allowed for the already inherited role.
                    sqlstr = " SELECT usergroup_id "
                    sqlstr &= " FROM permissions_tbl "
                    sqlstr &= " WHERE (folder_id = @folder_id) "
                    ' Group id 1 is left out here, matching GetAllRoleGroups.
                    sqlstr &= " AND (usergroup_id > 1) "
                    Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlClient.SqlCommand(sqlstr, conn)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                            conn.Open()
                            Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                                While dr.Read()
                                    If Not IsDBNull(dr("usergroup_id")) Then
                                        usersCol.Add(dr("usergroup_id"))
                                    End If
                                End While
                            End Using
                        End Using
                    End Using
                    rmd = New RoleMemberData
                    rmd.MemberType = RoleMemberData.RoleMemberType.UserGroup
                    ' Each stored usergroup_id is converted to Long by the loop variable. One
                    ' RoleMemberData is reused, with only MemberId changed per group.
                    For Each tempUserId As Long In usersCol
                        rmd.MemberId = tempUserId
                        ' AndAlso means IsAGroupMember is only called for groups that hold the
                        ' role, and the loop stops at the first group that also contains the user.
                        If (IsADirectRoleMember(RoleId, rmd) AndAlso (IsAGroupMember(userId, tempUserId))) Then
                            isMember = True
                            Exit For
                        End If
                    Next

                    rmd = Nothing
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            IsARoleMemberForFolder = isMember
            usersCol = Nothing
            rmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Grants a role to a user or group. If a user_permission row for the member and role already
    ''' exists, it is enabled if needed and the method returns True at once. Otherwise the role's
    ''' permission_desc row is created when missing, and a new user_permission row is inserted
    ''' through cms_AddRoleMember. Granting role 26 in commerce compliance mode is also logged.
    ''' </summary>
    Public Function AddRoleMember(ByVal RoleId As Long, ByRef roleMemberData As Jallavik.Cms.RoleMemberData) As Boolean

        Dim success As Boolean = False

        Try
            Dim sqlstr As String

            sqlstr = "SELECT entry_id, permission_id, allow_access"
            sqlstr &= " FROM user_permission WHERE "


            ' The WHERE clause and the parameters added below take the same branch on MemberType:
            ' User uses user_id, every other type uses usergroup_id.
            If roleMemberData.MemberType = RoleMemberData.RoleMemberType.User Then
                sqlstr &= " (user_permission.user_id = @user_id) "
            Else
                sqlstr &= " (user_permission.usergroup_id = @usergroup_id) "
            End If
            sqlstr &= " AND (user_permission.permission_id = @permission_id)"
            Dim newEntryId As Long
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sqlstr, conn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = RoleId
                    If roleMemberData.MemberType = RoleMemberData.RoleMemberType.User Then
                        cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = roleMemberData.MemberId
                    Else
                        cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = roleMemberData.MemberId
                    End If


                    conn.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        If dr.Read() Then
                            ' An existing but disabled grant is re-enabled instead of adding a
                            ' second row for the same member and role.
                            If Trim(dr("allow_access")) <> True Then
                                sqlstr = "UPDATE user_permission Set allow_access = 1 WHERE (entry_id = @entry_id)"

                                ' The update runs on a second connection because the first one is
                                ' still busy with the open data reader.
                                Using conn1 As New SqlConnection(m_RequestInfo.ConnectionString), cmd1 As New SqlClient.SqlCommand(sqlstr, conn1)
                                    cmd1.CommandType = CommandType.Text
                                    conn1.Open()

                                    cmd1.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = Trim(dr("entry_id"))
                                    cmd1.ExecuteNonQuery()
                                End Using
                            End If

                            success = True
                            ' Exit Try skips the insert steps and the compliance log below, so
                            ' re-enabling an existing grant is never logged; the Finally still
                            ' returns True.
                            Exit Try

                        End If

                        ' permission_desc is looked up by the role id itself, so the description
                        ' row is created once per role, before its first member is added.
                        sqlstr = "SELECT entry_id FROM permission_desc WHERE entry_id = @entry_id "

                        Using connPermDesc As New SqlConnection(m_RequestInfo.ConnectionString), cmdPermDesc As New SqlClient.SqlCommand(sqlstr, connPermDesc)
                            cmdPermDesc.CommandType = CommandType.Text
                            cmdPermDesc.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = RoleId
                            connPermDesc.Open()

                            Using dr_PermDesc As SqlClient.SqlDataReader = cmdPermDesc.ExecuteReader()
                                If Not dr_PermDesc.Read() Then

                                    ' The same stored procedure serves both inserts. Here it gets
                                    ' @is_user_permission = 0 with a name and description; below
                                    ' it gets @is_user_permission = 1 with member columns.
                                    Using connInsertPermDesc As New SqlConnection(m_RequestInfo.ConnectionString), cmdInsertPermDesc As New SqlClient.SqlCommand("cms_AddRoleMember", connInsertPermDesc)
                                        cmdInsertPermDesc.CommandType = CommandType.StoredProcedure
                                        cmdInsertPermDesc.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = RoleId
                                        ' CreateRolePermissionName only builds names for system
                                        ' roles, so reaching this for another role type raises an
                                        ' error.
                                        cmdInsertPermDesc.Parameters.Add("@perm_name", SqlDbType.NVarChar).Value = CreateRolePermissionName(RoleId)
                                        cmdInsertPermDesc.Parameters.Add("@perm_desc", SqlDbType.NVarChar).Value = CreateRolePermissionDescription(RoleId)
                                        cmdInsertPermDesc.Parameters.Add("@is_user_permission", SqlDbType.Bit).Value = 0

                                        connInsertPermDesc.Open()
                                        cmdInsertPermDesc.ExecuteNonQuery()

                                    End Using

                                End If
                            End Using

                        End Using

                        ' The new row's entry_id is taken from GetTableMaxID before the insert and
                        ' passed in, not generated by the insert itself.
                        newEntryId = GetTableMaxID("user_permission", 1)

                        Using connPermission As New SqlConnection(m_RequestInfo.ConnectionString), cmdPermission As New SqlClient.SqlCommand("cms_AddRoleMember", connPermission)
                            cmdPermission.CommandType = CommandType.StoredProcedure
                            cmdPermission.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = newEntryId

                            ' Exactly one of user_id and usergroup_id gets the member id and the
                            ' other is sent as DBNull, following the same User versus other split
                            ' as the lookup.
                            cmdPermission.Parameters.Add("@user_id", SqlDbType.BigInt).Value = IIf(roleMemberData.MemberType = RoleMemberData.RoleMemberType.User, roleMemberData.MemberId, System.DBNull.Value)
                            cmdPermission.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = IIf(roleMemberData.MemberType = RoleMemberData.RoleMemberType.User, System.DBNull.Value, roleMemberData.MemberId)

                            cmdPermission.Parameters.Add("@allow_access", SqlDbType.Int).Value = 1
                            cmdPermission.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = RoleId
                            cmdPermission.Parameters.Add("@is_user_permission", SqlDbType.Bit).Value = 1


                            connPermission.Open()
                            cmdPermission.ExecuteNonQuery()

                        End Using

                        success = True

                    End Using


                End Using
            End Using

            ' And rather than AndAlso evaluates all three conditions. Role 26 is the one
            ' CreateRolePermissionName names CommerceAdmin. Only a fresh insert reaches here,
            ' because the existing-row path leaves through Exit Try.
            If success And m_RequestInfo.CommerceSettings.ComplianceMode And RoleId = 26 Then
                Dim helper As New EkMessageHelper(m_RequestInfo)
                ' UserGroup and CUG members are labelled Group Id, all others User Id. For
                ' example, group 15 gives Group Id 15 in the message, with the caller id as the
                ' second format argument.
                Dim memberSc As String = IIf(roleMemberData.MemberType = RoleMemberData.RoleMemberType.UserGroup Or roleMemberData.MemberType = RoleMemberData.RoleMemberType.CUG, "Group Id ", "User Id ")
                Dim msg As String = String.Format(helper.GetMessage("log commerce rightsaccess-add commerceadmin"), memberSc & roleMemberData.MemberId, m_RequestInfo.CallerId)
                Log.WriteMessage(msg, New String() {"CommerceRightsAccess"}, GetLogProperties)
                ' After logging, SetPasswordPeriodExpired is called with the member id, whether
                ' that id belongs to a user or a group.
                SetPasswordPeriodExpired(roleMemberData.MemberId)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            AddRoleMember = success
        End Try
    End Function

    ''' <summary>
    ''' Maps a system role id to a fixed permission name, e.g. 26 gives CommerceAdmin. An unlisted
    ''' id that IsRoleTypeSystem accepts, say 10, gets CMS-System-Role10. Custom roles and unknown
    ''' role types throw instead of getting a name.
    ''' </summary>
    Private Function CreateRolePermissionName(ByVal RoleId As Long) As String
        Dim strPermName As String = ""
        Try
            If RoleMemberData.IsRoleTypeSystem(RoleId) Then
                ' Case order does not matter here; each id appears in one case only.
                Select Case RoleId
                    Case 1 : strPermName = "CreateTask"
                    Case 2 : strPermName = "RedirectTask"
                    Case 3 : strPermName = "DeleteTask"
                    Case 4 : strPermName = "AliasEdit"
                    Case 5 : strPermName = "AdminCalendar"
                    Case 8 : strPermName = "AdminFolderUsers"
                    Case 6 : strPermName = "AdminMetadata"
                    Case 7 : strPermName = "AdminUsers"
                    Case 9 : strPermName = "AdminXliff"
                    Case 25 : strPermName = "AdminSync"
                    Case 34 : strPermName = "SyncUser"
                    Case 11 : strPermName = "AdminXmlConfig"
                    Case 12 : strPermName = "AminCollectionMenu"
                    Case 21 : strPermName = "TaxonomyAdministrator"
                    Case 22 : strPermName = "MessageBoardAdmin"
                    Case 24 : strPermName = "CommunityGroupAdmin"
                    Case 23 : strPermName = "CommunityGroupCreate"
                    Case 26 : strPermName = "CommerceAdmin"
                    Case 27 : strPermName = "UrlAliasingAdmin"
                    Case 29 : strPermName = "MoveOrCopy"
                    Case 30 : strPermName = "AnalyticsViewer"
                    Case 31 : strPermName = "CommunityAdmin"
                    Case 32 : strPermName = "SearchAdmin"
                    Case 35 : strPermName = "AdminTranslationState"
                    Case 36 : strPermName = "AdminCollection"
                    Case 37 : strPermName = "AdminMenu"
                    Case 38 : strPermName = "MemberAdmin"
                    Case 39 : strPermName = "DxHConnectionAdmin"
                    Case 40 : strPermName = "DxHConnectionUser"
                    Case 41 : strPermName = "WidgetSynchronizer"
                    Case 42 : strPermName = "ContentWorkflowAdmin"

                    Case Else : strPermName = "CMS-System-Role" & RoleId
                End Select

            ElseIf RoleMemberData.IsRoleTypeUser(RoleId) Then
                strPermName = "Error: Custom Roles are identified through Name. Cannot create custom-name in this manner."
                Throw New Exception(strPermName) 'Also you may want to rethink as to why a System-defined-Name is needed.
            Else
                strPermName = "Error: Unknown Role-Type!"
                Throw New Exception(strPermName)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            CreateRolePermissionName = strPermName
        End Try
    End Function


#End Region
End Class
