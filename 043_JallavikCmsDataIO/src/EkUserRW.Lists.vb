Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

''' <summary>
''' The user and group lists that EkUser reads: a group by name, the user ids of groups, authors and
''' members, a user's roles, when a user was last seen and the subscribers of a subscription. They
''' read the tables that the sibling readers name (users, usergroups, user_to_group_tbl,
''' permission_desc, user_permission); every value goes into the SQL as a parameter.
''' </summary>
Partial Public Class EkUserRW

    ''' <summary>
    ''' The group with this name, with the keys of GetUserGroupByIDv2_0; an empty Collection when
    ''' there is none. An empty path matches the name in any path.
    ''' </summary>
    Public Function GetUserGroupByNamev2_0(ByVal UserGroupName As String, ByVal UserGroupPath As String) As Collection
        Dim groupId As Long = 0
        Try
            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT usergroup_id FROM usergroups WHERE usergroup_name = @usergroup_name AND (@usergroup_path = '' OR usergroup_path = @usergroup_path)", con)
                    cmd.Parameters.Add("@usergroup_name", SqlDbType.NVarChar).Value = If(UserGroupName, "")
                    cmd.Parameters.Add("@usergroup_path", SqlDbType.NVarChar).Value = If(UserGroupPath, "")
                    con.Open()
                    groupId = EkFunctions.ReadDbLong(cmd.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        If groupId = 0 Then
            Return New Collection
        End If
        Return GetUserGroupByIDv2_0(groupId)
    End Function

    ''' <summary>The ids of the users in any of the groups, each once, in OrderBy's order.</summary>
    Public Function GetAllUsersIdsByGroup(ByVal GroupIds As Long(), ByVal OrderBy As String) As Long()
        Dim ids As New List(Of Long)
        If GroupIds Is Nothing OrElse GroupIds.Length = 0 Then
            Return ids.ToArray()
        End If
        Dim parameters As New Dictionary(Of String, String)
        For i As Integer = 0 To GroupIds.Length - 1
            parameters("@usergroup_id" & i) = GroupIds(i).ToString()
        Next
        Dim users As Collection = GetAllUsersV4_0("users.user_id IN (SELECT user_id FROM user_to_group_tbl WHERE usergroup_id IN (" &
                                                  String.Join(",", parameters.Keys) & "))", OrderBy, EkEnumeration.UserTypes.BothGroupTypes, 0, parameters)
        For Each user As Collection In users
            ids.Add(CLng(user("UserID")))
        Next
        Return ids.ToArray()
    End Function

    ''' <summary>The CMS (author) users, as GetAllUsersV4_0 lists them.</summary>
    Public Function GetAllAuthorUsersV4(ByVal OrderBy As String) As Collection
        Return GetAllUsersV4_0(OrderBy, ContentApi.UserType.User)
    End Function

    ''' <summary>The membership users, as GetAllUsersV4_0 lists them.</summary>
    Public Function GetAllMemberShipUsersV4(ByVal OrderBy As String) As Collection
        Return GetAllUsersV4_0(OrderBy, ContentApi.UserType.Member)
    End Function

    ''' <summary>
    ''' The roles granted to a user (UserType RoleMemberType.User) or a user group (any other
    ''' type): role id to role name, by name, one page of PageSize from CurrentPage (1-based);
    ''' every role when PageSize is 0 or less.
    ''' </summary>
    Public Function GetUserRoles(ByVal Id As Long, ByVal UserType As Integer, ByVal PageSize As Integer, ByVal CurrentPage As Integer) As Dictionary(Of String, String)
        Dim roles As New Dictionary(Of String, String)
        Dim column As String = If(UserType = RoleMemberData.RoleMemberType.User, "user_id", "usergroup_id")
        Dim first As Integer = If(PageSize > 0, (Math.Max(CurrentPage, 1) - 1) * PageSize, 0)
        Dim row As Integer = 0
        Try
            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT DISTINCT d.entry_id, d.perm_name FROM permission_desc d INNER JOIN user_permission p ON p.permission_id = d.entry_id WHERE p.allow_access = 1 AND p." & column & " = @id ORDER BY d.perm_name", con)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = Id
                    con.Open()
                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        While rdr.Read()
                            If row >= first AndAlso (PageSize <= 0 OrElse roles.Count < PageSize) Then
                                roles(Convert.ToInt64(rdr("entry_id")).ToString()) = EkFunctions.ReadDbString(rdr("perm_name"))
                            End If
                            row += 1
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return roles
    End Function

    ''' <summary>When the user was last seen (UTC, as UpdateLastAccessed stores it); Date.MinValue if never.</summary>
    Public Function GetLastAccessed(ByVal UserId As Long) As DateTime
        Dim lastAccessed As Object = Nothing
        Using con As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand("SELECT last_edit_date FROM users WHERE user_id = @userId", con)
                cmd.Parameters.Add("@userId", SqlDbType.BigInt).Value = UserId
                con.Open()
                lastAccessed = cmd.ExecuteScalar()
            End Using
        End Using
        If lastAccessed Is Nothing OrElse IsDBNull(lastAccessed) Then
            Return DateTime.MinValue
        End If
        Return CDate(lastAccessed)
    End Function

    ''' <summary>
    ''' The users subscribed to the subscription whose id the request's Group holds: users whose
    ''' subscription (category) property has that value. RecordsAffected is set to their number,
    ''' and one page of PageSize from CurrentPage is returned (all when PageSize is 0 or less).
    ''' </summary>
    Public Function GetAllSubscriptionUserListBySubscriptionID(ByRef userRequest As Jallavik.Cms.UserRequestData) As Jallavik.Cms.UserData()
        Dim users As UserData() = GetAllUserByCustomProperty(EkEnumeration.ObjectPropertyValueTypes.Category, userRequest.Group.ToString())
        If users Is Nothing Then
            users = New UserData() {}
        End If
        userRequest.RecordsAffected = users.Length
        If userRequest.PageSize > 0 Then
            users = users.Skip((Math.Max(userRequest.CurrentPage, 1) - 1) * userRequest.PageSize).Take(userRequest.PageSize).ToArray()
        End If
        Return users
    End Function

End Class
