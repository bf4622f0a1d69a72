' Reads and writes role permissions, and looks up user and group names and group membership, in
' the user_permission, permission_desc, users, usergroups and user_to_group_tbl tables. Custom
' roles live in permission_desc with a name prefix and an id at or above a minimum custom-role id.
' The public role methods add that prefix with PrefixCustomUserRoleName and resolve the name to an
' id with GetRolePermissionId before they act. GetAllRolePermissions strips the prefix again for
' display. Each method that queries the database opens its own connection from
' m_RequestInfo.ConnectionString and routes exceptions through EkException.ThrowException, and
' most hand back their result from a Finally block.
Imports Jallavik.Cms.Common
Imports System.Data
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common.EkConstants

Partial Public Class EkUserRW
    Inherits EkDataAccess
#Region "     Roles"

    ''' <summary>
    ''' Builds a fixed English description for a system role id. Ids that are not system roles are
    ''' rejected by throwing, but the Finally block still assigns the error text that was set, so
    ''' whatever follows ThrowException sees that text rather than an empty string.
    ''' </summary>
    Private Function CreateRolePermissionDescription(ByVal RoleId As Int64) As String
        Dim sDescription As String = ""
        Try
            If (RoleMemberData.IsRoleTypeSystem(RoleId)) Then
                ' The cases are not in numeric order and some ids have no case, so look up an id
                ' by its value. Any system id without a case falls through to Case Else.
                Select Case RoleId
                    Case 1
                        sDescription = "Ability to create task"
                    Case 2
                        sDescription = "Ability to assign a task to another user"
                    Case 3
                        sDescription = "Ability for user to put the task in delete state"
                    Case 4
                        sDescription = "Gives user permissions to create or edit a manual alias."
                    Case 5
                        sDescription = "Gives user administration abilities for calendars"
                    Case 8
                        sDescription = "Allows user to manage permissions & approvals for select folder"
                    Case 6
                        sDescription = "Allows user to manage metadata for select folder"
                    Case 7
                        sDescription = "Allows user to manage users and usergroups"
                    Case 9
                        sDescription = "Allows user to manage translations using XLIFF"
                    Case 25
                        sDescription = "Allows user to manage synchronization of CMS400.Net sites"
                    Case 34
                        sDescription = "Allows user to synchronize CMS400.Net sites"
                    Case 11
                        sDescription = "Allows user to manage XML configurations"
                    Case 12
                        sDescription = "Allows user to manage collections and menus"
                    Case 21
                        sDescription = "Allows user to manage taxonomy"
                    Case 22
                        sDescription = "Allows user to manage message boards"
                    Case 24
                        sDescription = "Allows user to manage community groups"
                    Case 23
                        sDescription = "Allows user to create community groups"
                    Case 26
                        sDescription = "Allows user to manage commerce functionality"
                    Case 27
                        sDescription = "Allows user to manage url aliasing functionality"
                    Case 29
                        sDescription = "Allows user to move or copy folder contents"
                    Case 30
                        sDescription = "Allows user to view analytic information"
                    Case 31
                        sDescription = "Allows user to manage community functionality"
                    Case 35
                        sDescription = "Allows user to update translation state of an item"
                    Case 36
                        sDescription = "Allows user to manage collections"
                    Case 37
                        sDescription = "Allows user to manage menus"
                    Case 38
                        sDescription = "Allow a CMS user to manage Membership users"
                    Case 39
                        sDescription = "Allow a CMS user to manage DxH Connection"
                    Case 40
                        sDescription = "Allow user to manage DxH Connection"
                    Case 41
                        sDescription = "Allow user to refresh the widget list."
                    Case 42
                        sDescription = "Allows user to force publish content in advanced content workflow."

                    Case Else
                        ' The id is appended straight after the generic phrase with no separator,
                        ' so role id 10 yields text ending in "Role10 permissions".
                        sDescription = "Provides user with CMS-System-Role" & RoleId & " permissions"
                End Select
            ElseIf (RoleMemberData.IsRoleTypeUser(RoleId)) Then
                ' Custom roles are resolved by name through GetRolePermissionId, so no description
                ' is generated for them here.
                sDescription = "Error: Custom Roles are identified through Name! Cannot create custom-name-description in this manner!"
                Throw New Exception(sDescription)
            Else
                sDescription = "Error: Unknown Role-Type!"
                Throw New Exception(sDescription)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            CreateRolePermissionDescription = sDescription
        End Try
    End Function
    ''' <summary>
    ''' Drop a role member. User or usergroup->role.
    ''' </summary>
    ''' <param name="RoleId"></param>
    ''' <param name="roleMemberData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DropRoleMember(ByVal RoleId As Int64, ByRef roleMemberData As RoleMemberData) As Boolean
        ' Starts False, so if the lookup throws, the Finally block returns False.
        Dim bRet As Boolean = False
        Dim sSql As String
        Try
            sSql = "SELECT entry_id, permission_id, allow_access"
            sSql &= " FROM user_permission WHERE "
            ' The member type picks both the column in the WHERE clause and which parameter is
            ' added below, so these two branches must stay in step.
            If roleMemberData.MemberType = RoleMemberData.RoleMemberType.User Then
                sSql &= " (user_permission.user_id = @user_id)"
            Else
                sSql &= " (user_permission.usergroup_id = @usergroup_id)"
            End If
            sSql &= " AND (user_permission.permission_id = @permission_id)"
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    ' user_permission.user_id = @user_id
                    If roleMemberData.MemberType = RoleMemberData.RoleMemberType.User Then
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = roleMemberData.MemberId
                    Else
                        command.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = roleMemberData.MemberId
                    End If
                    ' user_permission.permission_id = @permission_id
                    command.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = RoleId
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader
                        ' Only the first matching row is examined. The role is dropped by setting
                        ' allow_access to -1 rather than deleting the row, and only when the row
                        ' currently grants access (allow_access = 1).
                        If dr.Read Then
                            If CInt(Trim(dr.Item("allow_access"))) = 1 Then
                                ' Clear
                                sSql = "UPDATE user_permission Set allow_access = -1" & " WHERE (entry_id = @entry_id)"
                                ' Db open
                                Using connectionUP As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                                    Using commandUP As New SqlClient.SqlCommand(sSql, connectionUP)
                                        commandUP.CommandType = CommandType.Text
                                        connectionUP.Open()
                                        ' user_permission.entry_id = @entry_id
                                        commandUP.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = Trim(dr.Item("entry_id"))
                                        ' Exec SQL
                                        commandUP.ExecuteNonQuery()
                                    End Using
                                End Using
                            End If
                            ' The drop counts as successful whether the row was cleared, was
                            ' already not granting access, or did not exist (the Else branch), so
                            ' the method is idempotent.
                            bRet = True
                        Else
                            bRet = True
                        End If
                    End Using
                End Using
            End Using

            ' Only when compliance mode is on and the role id is 26, which
            ' CreateRolePermissionDescription describes as commerce management, is the change
            ' written to the log. The member is labeled "Group Id" for Group and ADGroup members
            ' and "User Id" otherwise.
            If bRet AndAlso Me.m_RequestInfo.CommerceSettings.ComplianceMode And RoleId = 26 Then
                ' track in cms log
                Log.WriteMessage(String.Format(New EkMessageHelper(Me.m_RequestInfo).GetMessage("log commerce rightsaccess-add commerceadmin"), IIf((roleMemberData.MemberType = RoleMemberData.RoleMemberType.Group Or roleMemberData.MemberType = RoleMemberData.RoleMemberType.ADGroup), "Group Id ", "User Id ") & roleMemberData.MemberId, Me.m_RequestInfo.CallerId), New String() {"CommerceRightsAccess"}, GetLogProperties())
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            DropRoleMember = bRet
        End Try
    End Function
    ''' <summary>
    ''' Gets a role id by name. Assumes a custom role with prefix.
    ''' </summary>
    ''' <param name="RoleName">Name of role with prefix.</param>
    ''' <param name="bSuccessFlag">Success or failure.</param>
    ''' <returns>Id of role or -1 if not found</returns>
    ''' <remarks></remarks>
    Public Function GetRolePermissionId(ByVal RoleName As String, Optional ByRef bSuccessFlag As Boolean = False) As Int64
        ' Starts at -1 so that a missing or non-custom role returns -1 with bSuccessFlag False.
        Dim nId As Int64 = -1
        Dim nRetId As Int64
        Dim nMinValueForCustomUserId As Int64
        Dim sSql As String

        Try
            ' The flag is reset first, so a caller's earlier True value never leaks through when
            ' the lookup fails.
            bSuccessFlag = False
            nMinValueForCustomUserId = RoleMemberData.GetMinValueForRoleTypeUserId()
            sSql = "SELECT entry_id FROM permission_desc "
            sSql &= " WHERE (perm_name = @perm_name) "
            sSql &= " AND (entry_id >=  @entry_id) "
            ' the min value constraint in sql speeds this up and allows us
            ' to stop reading after the first row read in sql since only one row will match
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    ' perm_name = @perm_name
                    command.Parameters.Add("@perm_name", SqlDbType.NVarChar).Value = RoleName
                    ' Passing the minimum custom-role id restricts the match to custom roles, so a
                    ' system role with the same perm_name is never returned.
                    command.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = nMinValueForCustomUserId
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader
                        If dr.Read Then
                            nRetId = Convert.ToInt64(dr("entry_id"))
                            ' Double check
                            If RoleMemberData.IsRoleTypeUser(nRetId) Then
                                nId = nRetId
                                bSuccessFlag = True
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetRolePermissionId = nId
        End Try
    End Function
    ''' <summary>
    ''' Tells whether the user holds the named custom role system-wide. The name is prefixed and
    ''' resolved to an id, then membership is checked with IsARoleMember. An unknown role name gives
    ''' False, not an error.
    ''' </summary>
    Public Function GetRolePermissionSystem(ByVal RoleName As String, ByVal nUserId As Int64) As Boolean
        Dim bRet As Boolean = False
        Dim nRolePermissionId As Int64
        Dim sCustomUserRoleName As String
        Dim bSuccessFlag As Boolean = False

        Try
            sCustomUserRoleName = PrefixCustomUserRoleName(RoleName)
            nRolePermissionId = GetRolePermissionId(sCustomUserRoleName, bSuccessFlag)
            ' if the custom role doesn't exist, the result stays false
            If (bSuccessFlag) Then
                bRet = IsARoleMember(nRolePermissionId, nUserId, False)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetRolePermissionSystem = bRet
        End Try
    End Function
    ''' <summary>
    ''' Same resolution as GetRolePermissionSystem, but membership is checked against a specific
    ''' folder through IsARoleMemberForFolder.
    ''' </summary>
    Public Function GetRolePermissionFolder(ByVal RoleName As String, ByVal nFolderId As Int64, ByVal nUserId As Int64) As Boolean
        Dim bRet As Boolean = False
        Dim nRolePermissionId As Int64
        Dim sCustomUserRoleName As String
        Dim bSuccessFlag As Boolean = False

        Try
            sCustomUserRoleName = PrefixCustomUserRoleName(RoleName)
            nRolePermissionId = GetRolePermissionId(sCustomUserRoleName, bSuccessFlag)
            ' if the custom role doesn't exist, the result stays false
            If (bSuccessFlag) Then
                bRet = Me.IsARoleMemberForFolder(nRolePermissionId, nFolderId, nUserId, False)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetRolePermissionFolder = bRet
        End Try
    End Function
    ''' <summary>
    ''' Returns every custom role ordered by stored (prefixed) name. The array is grown one row at a
    ''' time starting at index 1, so slot 0 is always Nothing and callers must start reading at
    ''' index 1. With no rows the result is Nothing, not an empty array.
    ''' </summary>
    Public Function GetAllRolePermissions() As UserRolePermissionData()
        Dim sSQL As String
        Dim nIndex As Integer = 0
        Dim arrRoles As UserRolePermissionData() = Nothing
        Dim a_local_role As UserRolePermissionData

        Try
            sSQL = "SELECT entry_id, perm_name, perm_desc FROM permission_desc WHERE "
            sSQL &= " entry_id >= @entry_id "
            sSQL &= " ORDER BY perm_name"
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = RoleMemberData.GetMinValueForRoleTypeUserId()
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader()
                        While (dr.Read)
                            ' The index is incremented before the ReDim, so after three rows the
                            ' array has bounds 0..3 and holds entries in slots 1 to 3.
                            nIndex = nIndex + 1
                            ReDim Preserve arrRoles(nIndex)
                            a_local_role = New UserRolePermissionData()
                            a_local_role.RolePermissionId = CType(dr("entry_id"), Int64)
                            ' The stored name carries the custom-role prefix, and it is removed
                            ' here so callers see the name they passed to AddRolePermission.
                            a_local_role.RolePermissionName = RemovePrefixFromCustomUserRoleName(CStr(dr("perm_name")))
                            ' perm_desc is inserted as NULL by AddRolePermission, so the
                            ' description stays unset for roles created through this class.
                            If (Not (IsDBNull(dr("perm_desc")))) Then
                                a_local_role.RolePermissionDescription = CStr(dr("perm_desc"))
                            End If
                            arrRoles.SetValue(a_local_role, nIndex)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetAllRolePermissions = arrRoles
        End Try
    End Function
    ''' <summary>
    ''' Adds a custom role by name. If the prefixed name already resolves to a custom role, nothing
    ''' is inserted and True is returned, so repeated calls do not create duplicates.
    ''' </summary>
    Public Function AddRolePermission(ByVal RoleName As String) As Boolean
        Dim nNextId As Int64 = 0
        Dim nRolePermissionId As Int64
        Dim bSuccess As Boolean = False
        Dim sSql As String
        Dim sCustomUserRoleName As String
        Dim bAlreadyExistsFlag As Boolean = False

        Try
            sCustomUserRoleName = PrefixCustomUserRoleName(RoleName)
            nRolePermissionId = GetRolePermissionId(sCustomUserRoleName, bAlreadyExistsFlag)
            If (bAlreadyExistsFlag) Then
                bSuccess = True
            Else
                ' The new entry_id comes from MyBase.GetTableMaxID on permission_desc, and the
                ' inserted row must land in the custom-role id range for GetRolePermissionId to
                ' find it later.
                nNextId = MyBase.GetTableMaxID("permission_desc", 1)
                'Insert the permission with a parameterized query
                'Set description to null because it would be incorrect otherwise (need the prefix for more clear identification of custom roles)
                'Insert into database as a custom role type with the correct prefix and name
                sSql = "INSERT INTO permission_desc (entry_id, perm_name, perm_desc)"
                sSql &= " VALUES ( @entry_id,@perm_name,@perm_desc) "
                ' Db open
                Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlClient.SqlCommand(sSql, connection)
                        command.CommandType = CommandType.Text

                        connection.Open()
                        ' permission_desc.entry_id
                        command.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = nNextId
                        ' permission_desc.perm_name
                        command.Parameters.Add("@perm_name", SqlDbType.NVarChar, 50).Value = sCustomUserRoleName
                        ' permission_desc.perm_desc
                        command.Parameters.Add("@perm_desc", SqlDbType.NVarChar).Value = System.DBNull.Value

                        ' Exec SQL
                        command.ExecuteNonQuery()
                    End Using
                End Using
                bSuccess = True
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            AddRolePermission = bSuccess
        End Try
    End Function
    ''' <summary>
    ''' Removes a custom role by name. A name that does not resolve to a custom role counts as
    ''' success, so deleting twice is harmless.
    ''' </summary>
    Public Function DeleteRolePermission(ByVal RoleName As String) As Boolean
        Dim nRolePermissionId As Int64
        Dim bSuccess As Boolean = False
        Dim sSql As String
        Dim sCustomUserRoleName As String
        Dim bExistsFlag As Boolean = False

        Try
            'Try to get the role from the db first
            sCustomUserRoleName = PrefixCustomUserRoleName(RoleName)
            nRolePermissionId = GetRolePermissionId(sCustomUserRoleName, bExistsFlag)
            If (Not (bExistsFlag)) Then
                bSuccess = True
            Else

                ' Both statements run as one batch with a single parameter. The role's
                ' user_permission rows are removed before its permission_desc row, so no
                ' assignment is left pointing at a role id that no longer exists.
                sSql = "DELETE FROM user_permission WHERE permission_id = @entry_id; DELETE FROM permission_desc WHERE entry_id = @entry_id"
                ' Db open
                Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlClient.SqlCommand(sSql, connection)
                        command.CommandType = CommandType.Text

                        connection.Open()
                        ' permission_desc.entry_id = @entry_id
                        command.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = nRolePermissionId

                        ' Exec SQL
                        command.ExecuteNonQuery()
                    End Using
                End Using
                bSuccess = True

            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            DeleteRolePermission = bSuccess
        End Try
    End Function
    ''' <summary>
    ''' Prepends the custom-role prefix from RoleMemberData to form the name stored in
    ''' permission_desc. A Nothing RoleName concatenates as an empty string, so the result is just
    ''' the prefix.
    ''' </summary>
    Public Function PrefixCustomUserRoleName(ByVal RoleName As String) As String
        Try
            PrefixCustomUserRoleName = RoleMemberData.GetNamePrefixForRoleTypeUser() & RoleName
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if ThrowException returns, in which case the caller receives Nothing
            ' instead of a name.
            PrefixCustomUserRoleName = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Strips the custom-role prefix from a stored name. IndexOf finds the prefix's first
    ''' occurrence anywhere in the string, not only at the start, and everything after it is
    ''' returned. A name without the prefix yields an empty string.
    ''' </summary>
    Public Function RemovePrefixFromCustomUserRoleName(ByVal RoleName As String) As String
        Dim sCustomUserRoleNamePrefix As String = RoleMemberData.GetNamePrefixForRoleTypeUser()
        Dim nPosStart As Integer
        Dim nLen As Integer
        Dim result As String = ""

        Try
            nLen = sCustomUserRoleNamePrefix.Length
            nPosStart = RoleName.IndexOf(sCustomUserRoleNamePrefix)
            If ((nPosStart >= 0)) Then
                ' The check always holds once IndexOf has found the prefix. For example, a
                ' 4-character prefix found at position 0 in a 10-character name gives
                ' Substring(4), the last 6 characters.
                If ((nPosStart + nLen) <= RoleName.Length) Then
                    result = RoleName.Substring(nPosStart + nLen)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            RemovePrefixFromCustomUserRoleName = result
        End Try
    End Function
#End Region

#Region "Membership"
    ''' <summary>
    ''' Gets user name for user with specified user id.
    ''' </summary>
    ''' <param name="UserId"></param>
    ''' <param name="bMatchFound"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUserName(ByVal UserId As Int64, Optional ByRef bMatchFound As Boolean = False) As String
        Dim sUserName As String = ""
        Dim sSql As String

        Try
            'This originally called 'sp_idx_user_name'. Yanked it out since it was calling a function & having other issues in an install
            sSql = "SELECT user_name FROM users WHERE (user_id = @user_id)"
            ' The flag is cleared before the query, so it is True only when a row exists and its
            ' user_name is not NULL. Otherwise the result is an empty string.
            bMatchFound = False
            ' Db open
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    ' users.user_id = @user_id
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader()
                        If (dr.Read AndAlso Not IsDBNull(dr("user_name"))) Then
                            sUserName = CType(dr("user_name"), String)
                            bMatchFound = True
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetUserName = sUserName
        End Try
    End Function
    ''' <summary>
    ''' Gets user group name for group with specified user group id.
    ''' </summary>
    ''' <param name="GroupId"></param>
    ''' <param name="bMatchFound"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetUserGroupName(ByVal GroupId As Int64, Optional ByRef bMatchFound As Boolean = False) As String
        Dim sGroupName As String = ""
        Dim sSql As String

        Try
            'This originally called 'sp_idx_usergroup_name'. Yanked it out since it was calling a function & having other issues in an install
            sSql = "SELECT usergroup_name FROM usergroups WHERE (usergroup_id = @usergroup_id)"
            ' As in GetUserName, the flag is True only for an existing group with a non-NULL name,
            ' and an empty string is returned otherwise.
            bMatchFound = False
            ' Db open
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    ' usergroups.usergroup_id = @usergroup_id
                    command.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = GroupId

                    connection.Open()
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader()
                        If (dr.Read AndAlso Not IsDBNull(dr("usergroup_name"))) Then
                            sGroupName = CType(dr("usergroup_name"), String)
                            bMatchFound = True
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetUserGroupName = sGroupName
        End Try
    End Function
    ''' <summary>
    ''' Checks whether a user belongs to a group, caching the answer per request when request
    ''' caching is enabled. Unlike the other methods, the result is returned directly rather than
    ''' through a Finally block.
    ''' </summary>
    Public Function IsAGroupMember(ByVal UserId As Int64, ByVal GroupId As Int64) As Boolean
        Dim Ret As Boolean = False
        Dim Id As Long = 0
        Dim sSql As String
        Dim cachekey As String = String.Empty

        Try
            If m_RequestInfo.EnableRequestCache Then
                Dim IsMember As String = String.Empty
                ' The key combines user id, group id and the current content language, so the same
                ' pair is cached separately per language.
                cachekey = "EkUserRw_" + UserId.ToString + "_" + GroupId.ToString + "_" + m_RequestInfo.ContentLanguage.ToString
                IsMember = Common.Cache.RequestCache(Of String).Get(cachekey)
                ' The value is cached as the text "True" or "False". Any non-empty cached value
                ' returns at once, before the zero-id check below.
                If Not String.IsNullOrEmpty(IsMember) Then
                    Boolean.TryParse(IsMember, Ret)
                    Return Ret
                End If
            End If
            ' A zero user or group id is treated as not a member without querying, and this answer
            ' is not cached.
            If UserId = 0 OrElse GroupId = 0 Then
                Return Ret
            End If
            sSql = "SELECT usergroup_id FROM user_to_group_tbl WHERE ( user_id = @user_id AND usergroup_id = @usergroup_id)"

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    ' user_to_group_tbl.user_id = @user_id
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    ' user_to_group_tbl.usergroup_id = @usergroup_id
                    command.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = GroupId

                    connection.Open()
                    ' ExecuteScalar gives the usergroup_id of the first matching row, or nothing
                    ' when no row matches, which ReadDbLongNumber turns into the default 0.
                    ' Membership is confirmed only when the value read equals GroupId.
                    Id = Common.EkFunctions.ReadDbLongNumber(command.ExecuteScalar(), 0)
                    If (Id = GroupId) Then
                        Ret = True
                    End If
                End Using
            End Using
            ' cachekey is non-empty only when the cache was consulted above, so the result is
            ' stored only when request caching is enabled.
            If cachekey.Length > 0 AndAlso m_RequestInfo.EnableRequestCache Then
                Common.Cache.RequestCache(Of String).Insert(cachekey, Ret.ToString)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (Ret)
    End Function


#End Region
End Class
