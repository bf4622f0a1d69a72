Imports System.Data.SqlClient
Imports System.Data.Common
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkUserRW
    Inherits EkDataAccess

#Region "Group"
    ''' <summary>
    ''' Used to add a list or users or a particular user to a specific group
    ''' </summary>
    ''' <param name="UserIds">A comma delimited list of user ids</param>
    ''' <param name="GroupID">The one or more user will be added to this group</param>
    ''' <remarks></remarks>
    Public Sub AddUserToGroup(ByVal UserIds As String, ByVal GroupID As Int64)
        ' Membership is rebuilt in two steps. First, every listed user is removed from the group
        ' in one statement, with dbo.splitid turning the comma list into rows. Then each id is
        ' passed to InsertUserToGroup. A user who is already in the group is therefore deleted and
        ' added again, not skipped.
        Dim sql As String = ""
        Dim currentUserid As Int64 = 0
        'First delete users from group
        Try
            'Remove existing users from this group
            sql = "DELETE FROM user_to_group_tbl WHERE user_id in (select id from dbo.splitid(@user_id,',')) AND usergroup_id = @usergroup_id"
            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New SqlCommand(sql, sqlConnection)
                    sqlCommand.CommandType = CommandType.Text

                    sqlConnection.Open()
                    ' UserIds goes to the server as one NVarChar string. dbo.splitid is given ','
                    ' as the separator, the same one Split uses below, so both steps work on the
                    ' same ids.
                    sqlCommand.Parameters.Add("@user_id", SqlDbType.NVarChar).Value = UserIds
                    sqlCommand.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = GroupID
                    sqlCommand.ExecuteNonQuery()
                End Using
            End Using

            'Now add all the users to the group
            Dim ids() As String = UserIds.Split(",")
            If ids.Length > 0 Then
                For idx As Integer = 0 To ids.Length - 1
                    ' Convert.ToInt64 accepts spaces around a number, so "5, 7" gives 5 and then
                    ' 7. An empty string or a non-numeric entry throws here. The delete above has
                    ' already run on its own connection, so those users stay removed, and the
                    ' error goes to EkException.ThrowException.
                    currentUserid = Convert.ToInt64(ids(idx))
                    InsertUserToGroup(currentUserid, GroupID)
                Next idx
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Used to retrieve if cms group exists for a community group
    ''' </summary>
    ''' <param name="GroupID">A community groupID is given</param>        
    ''' <remarks></remarks>
    Public Function GetCmsGroupForCommunityGroup(ByVal GroupID As Int64) As Int64
        Dim sql As String = ""
        Try
            ' This picks the group linked to the community group other than its administrator
            ' group. For community group 42, the row named "42_Administrator" is left out. In LIKE
            ' the underscore matches any one character, so a name such as "42XAdministrator" is
            ' left out too. If several rows remain, ExecuteScalar takes the usergroup_id of the
            ' first.
            sql = "select usergroup_id from usergroups ug where ug.community_group_id = @community_group_id AND ug.usergroup_name NOT LIKE (CONVERT(varchar(16), ug.community_group_id) + '_Administrator')"
            Using sqlConnection As Data.SqlClient.SqlConnection = New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As SqlCommand = New SqlCommand(sql, sqlConnection)
                    sqlCommand.CommandType = CommandType.Text
                    sqlCommand.Parameters.Add("@community_group_id", SqlDbType.BigInt).Value = GroupID
                    sqlConnection.Open()
                    ' The value read overwrites GroupID, which is the variable the method returns.
                    ' Once this line has run, the input id is no longer what comes back.
                    GroupID = EkFunctions.ReadDbLongNumber(sqlCommand.ExecuteScalar, 0)
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return GroupID
    End Function

    ''' <summary>
    ''' Used to retrieve community group for a cms group
    ''' </summary>
    ''' <param name="communityGroupID">A cms groupID is given</param>
    ''' <remarks></remarks>
    Public Function GetCommunityGroupForCmsGroup(ByVal communityGroupID As Int64) As Int64
        Dim sql As String
        Dim result As Int64 = 0
        Try
            ' The argument is matched against usergroup_id, so a CMS group id goes in and its
            ' community_group_id comes out. DeleteUserFromGroupv2_0 treats a result above 0 as a
            ' link to a community group.
            sql = "select community_group_id from usergroups where usergroup_id = @usergroup_id"
            Using sqlConnection As Data.SqlClient.SqlConnection = New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As SqlCommand = New SqlCommand(sql, sqlConnection)
                    sqlCommand.CommandType = CommandType.Text
                    sqlCommand.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = communityGroupID
                    sqlConnection.Open()
                    result = EkFunctions.ReadDbLongNumber(sqlCommand.ExecuteScalar, 0)
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' This wraps the cms_DeleteUserFromGroup procedure between two events. The before event fires
    ''' while the membership row still exists. The after event fires only once the procedure has run
    ''' without throwing, and then True is returned.
    ''' </summary>
    Friend Function DeleteUserFromGroup(ByVal UserId As Int64, ByVal GroupID As Int64) As Boolean
        Try
            ' trigger event
            OnBeforeUserDeleteFromGroup(UserId, GroupID)

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New SqlCommand("cms_DeleteUserFromGroup", sqlConnection)
                    sqlCommand.CommandType = CommandType.StoredProcedure
                    sqlCommand.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    sqlCommand.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = GroupID
                    sqlConnection.Open()
                    sqlCommand.ExecuteNonQuery()
                End Using
            End Using
            OnAftereUserDeleteFromGroup(UserId, GroupID)
            Return True
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    Public Function DeleteUserFromGroupv2_0(ByVal UserId As Int64, ByVal GroupID As Int64) As Boolean
        Dim result As Boolean
        Try
            ' The method returns the result of this plain delete; the community cleanup below does
            ' not change it.
            result = DeleteUserFromGroup(UserId, GroupID)
            ' In commerce compliance mode, removing a user from group 1 writes a
            ' CommerceRightsAccess log entry. The user id and the caller id are filled into the
            ' localized message.
            If m_RequestInfo.CommerceSettings.ComplianceMode And GroupID = 1 Then
                Dim msgHelp As New EkMessageHelper(m_RequestInfo)
                Log.WriteMessage(String.Format(msgHelp.GetMessage("log commerce rightsaccess-remove admin"), UserId, m_RequestInfo.CallerId), {"CommerceRightsAccess"}, GetLogProperties)
            End If
            ' A second lookup, on its own connection, finds whether this CMS group belongs to a
            ' community group. Only when it does are the user's community taxonomy links and
            ' notification preferences removed.
            Dim communityGroupID As Int64 = GetCommunityGroupForCmsGroup(GroupID)

            If communityGroupID > 0 Then
                ' This removes language-0 items of type 2 whose id is the community group, from
                ' every taxonomy whose path contains \<user id>\Groups. For user 15, that is any
                ' path containing \15\Groups.
                Dim taxSql As String = "DELETE FROM taxonomy_item_tbl where taxonomy_language_id = 0 and taxonomy_item_id = @taxonomy_item_id AND taxonomy_item_type = 2 AND taxonomy_id in (select taxonomy_id from taxonomy_tbl where CHARINDEX('\' + @user_id + '\Groups', taxonomy_path) > 0)"

                Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using sqlCommand As New SqlCommand(taxSql, sqlConnection)
                        sqlCommand.CommandType = CommandType.Text
                        sqlConnection.Open()
                        ' The user id is bound as text because the query concatenates it into the
                        ' CHARINDEX pattern. As a BigInt, SQL Server would try to convert the
                        ' backslash strings to numbers.
                        sqlCommand.Parameters.Add("@user_id", SqlDbType.NVarChar).Value = UserId.ToString
                        sqlCommand.Parameters.Add("@taxonomy_item_id", SqlDbType.BigInt).Value = communityGroupID
                        sqlCommand.ExecuteNonQuery()
                    End Using
                End Using

                ' remove the user's notification preferences for the community group
                Using context As DbConnection = GetDBConnection()
                    Using command As DbCommand = GetInitializedDBCommand(context)
                        context.Open()
                        command.CommandText = "cms_DeleteUserNotificationPreference"
                        command.CommandType = CommandType.StoredProcedure

                        ' Parameter names go to SqlDbParameter.SqlInParameter without the @
                        ' prefix. The procedure gets the user, actionSource 2 and the community
                        ' group id.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", UserId, DbType.Int64, 8))
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("actionSource", 2, DbType.Int64, 8))
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("actionSourceId", communityGroupID, DbType.Int64, 8))
                        command.ExecuteNonQuery()
                    End Using
                End Using
                ' This event is raised only when a community group was found, after both cleanups
                ' have run; removals from plain CMS groups do not raise it.
                OnAfterDeleteUserFromCommunityGroup(communityGroupID, UserId)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

#Region "GroupSecurity"


    '12/27/2017 <<PERF>> Changes to cms_getusernotingroup so only top N results are returned instead 
    '                    of all rows so calling proc doesn't need to process them
    Public Function GetUsersNotInGroup(request As GroupRequest) As UserData()

        ' The method uses the class's Connection and Command members, not locals. Each call
        ' replaces what they held before, and the command is disposed in Finally.
        Dim result As New List(Of UserData)()

        Dim sqlSp As String = "cms_getusernotingroup"

        Try
            Connection = Provider.CreateConnection()
            Connection.ConnectionString = m_RequestInfo.ConnectionString

            Command = Provider.CreateCommand()
            Command.Connection = Connection
            Command.CommandText = sqlSp
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Clear()

            ' Filtering, sorting and paging happen inside cms_getusernotingroup. The request
            ' supplies the group, group type, sort column and direction, search text, page size
            ' and current page.
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", request.GroupId, DbType.Int64, 8))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("grouptype", request.GroupType, DbType.Int32, 4))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("sortorder", request.SortOrder, DbType.String, 30))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("searchtext", request.SearchText, DbType.String, 2000))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("sortdirection", request.SortDirection, DbType.String, 30))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("currentpage", request.CurrentPage, DbType.Int32, 4))
            ' recordsaffected is an output parameter. ADO.NET makes its value readable only after
            ' the reader is closed, which is why it is read after the Using block.
            Command.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", request.RecordsAffected, DbType.Int32, 4))

            ' Only when the provider invariant name equals database value 2 is the cur_out
            ' parameter from CreateCursorOutParameter added.
            If (m_RequestInfo.ProviderInvariantName = CType(2, Common.EkEnumeration.Database)) Then
                Command.Parameters.Add(CreateCursorOutParameter("cur_out"))
            End If

            Connection.Open()

            ' CloseConnection closes the connection together with the reader. The later
            ' Connection.Close calls then find it already closed, which does nothing.
            Using reader As DbDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)

                ' One UserData is built per returned row, in the order the procedure returns them.
                While (reader.Read = True)
                    Dim userItem = New UserData
                    userItem.Id = CType(reader("user_id"), Int64)
                    userItem.Username = EkFunctions.ReadDbString(reader("user_name"))
                    userItem.FirstName = EkFunctions.ReadDbString(reader("first_name"))
                    userItem.LastName = EkFunctions.ReadDbString(reader("last_name"))
                    userItem.Password = EkFunctions.ReadDbString(reader("user_pwd"))
                    userItem.EditorOption = EkFunctions.ReadDbString(reader("editor_options"))
                    userItem.Email = EkFunctions.ReadDbString(reader("email_address1"))
                    ' Any nonzero disable_messaging value sets IsDisableMessage. Below, a null
                    ' accepted_terms is read as False.
                    userItem.IsDisableMessage = (EkFunctions.ReadDbWholeNumber(reader("disable_messaging")) <> 0)
                    userItem.LanguageName = EkFunctions.ReadDbString(reader("language_name"))
                    userItem.LanguageId = EkFunctions.ReadDbWholeNumber(reader("language"))
                    userItem.Domain = EkFunctions.ReadDbString(reader("user_domain"))
                    userItem.DisplayUserName = EkFunctions.ReadDbString(reader("display_name"))
                    userItem.Avatar = EkFunctions.ReadDbString(reader("avatar"))
                    If Not IsDBNull(reader("accepted_terms")) Then
                        userItem.AcceptedTerms = CBool(reader("accepted_terms"))
                    Else
                        userItem.AcceptedTerms = False
                    End If
                    result.Add(userItem)
                End While
                reader.Close()
            End Using

            Connection.Close()
            ' The request's RecordsAffected is overwritten with the procedure's output value, so
            ' the caller gets it along with the page of users.
            request.RecordsAffected = CType(Command.Parameters("RecordsAffected").Value, Integer)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' This runs on both success and failure.
            Command.Dispose()
            If Connection IsNot Nothing Then Connection.Close()
        End Try
        Return result.ToArray
    End Function

#End Region
#End Region


#Region "User Language"
    Public Function GetUserLanguage(ByVal cId As String) As Integer
        Dim cUserLanguage As Integer
        Dim sql As String
        Dim UserId As Int64
        Dim tempUsrLanguage As Integer = 0
        Try
            ' An empty id becomes 0, and a single number is parsed directly. A comma list uses its
            ' first entry, so "12,5" looks up user 12. A non-numeric first entry throws and goes
            ' to EkException.ThrowException.
            If cId = "" Then
                cId = "0"
            End If
            If EkFunctions.IsNumeric(cId) Then
                UserId = CLng(cId)
            Else
                Dim arrId As String() = Split(cId, ",")
                UserId = CLng(arrId(0))
            End If
            sql = "SELECT users.language FROM users WHERE user_id = @user_id"
            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New SqlCommand(sql, sqlConnection)
                    sqlCommand.CommandType = CommandType.Text
                    sqlCommand.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    sqlConnection.Open()
                    ' ExecuteScalar returns Nothing when no user matches, and Convert.ToInt32
                    ' turns that into 0. An unknown user therefore falls back to the site setting,
                    ' just like a user whose language is 0.
                    tempUsrLanguage = Convert.ToInt32(sqlCommand.ExecuteScalar())
                End Using
            End Using

            If tempUsrLanguage = 0 Then
                sql = "SELECT app_language FROM settings"
                Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using sqlCommand As New SqlCommand(sql, sqlConnection)
                        sqlCommand.CommandType = CommandType.Text
                        sqlConnection.Open()
                        Using sqlReader As SqlDataReader = sqlCommand.ExecuteReader()
                            ' Every settings row is read and the last one wins. An app_language of
                            ' 0 becomes language 1, and a user with language 0 and app_language 3
                            ' gets 3. With no settings rows, the method returns 0.
                            While sqlReader.Read()
                                If sqlReader("app_language") = 0 Or CStr(sqlReader("app_language")) = "" Then
                                    cUserLanguage = 1
                                Else
                                    cUserLanguage = sqlReader("app_language")
                                End If
                            End While
                        End Using
                    End Using
                End Using
            Else
                cUserLanguage = tempUsrLanguage
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cUserLanguage
    End Function

#End Region

#Region "Move to EkGroupRW"
    ''' <summary>
    ''' onlyVisible is left False here. Type 3000 therefore adds no membership filter and lists
    ''' every group, with no TOP, no extra filter and no parameters.
    ''' </summary>
    Public Function GetAllUserGroupsByTypeV4(ByVal GrpType As Integer, ByVal OrderBy As String) As Collection
        Return GetAllVisibleUserGroupsV4(GrpType, OrderBy)
    End Function

    Public Function GetAllVisibleUserGroupsV4(ByVal GrpType As Integer, ByVal OrderBy As String, Optional ByVal onlyVisible As Boolean = False,
                                     Optional whereClause As String = "", Optional ByVal maxNumber As Integer = 0,
                                     Optional parameters As Dictionary(Of String, String) = Nothing) As Collection
        Dim tempColl As New Collection
        Dim ResultColl As New Collection
        Dim dr As IDataReader = Nothing
        Dim orderColumn As String
        Try
            ' Any OrderBy other than "GroupID", including unknown values and Nothing, sorts by
            ' group name.
            Select Case OrderBy
                Case "GroupName"
                    orderColumn = "usergroup_name"
                Case "GroupID"
                    orderColumn = "usergroup_id"
                Case Else
                    orderColumn = "usergroup_name"
            End Select

            ' A maxNumber above 0 adds TOP n. totalusers is selected as the constant 0, so
            ' UserCount is 0 in every result.
            Dim sql As String = "SELECT " & IIf(maxNumber > 0, "TOP " & maxNumber.ToString(), "") & " usergroup_id, usergroup_name, usergroup_domain, usergroup_path,membership_group, 0 As totalusers "
            sql &= "FROM usergroups"
            ' Type 1000 keeps membership_group 0 and 2000 keeps 1. Type 3000 keeps 0 or 1 only
            ' when onlyVisible is set, and any other type adds no filter.
            If GrpType = 1000 Then
                sql = sql & " WHERE membership_group = 0"
            ElseIf GrpType = 2000 Then
                sql = sql & " WHERE membership_group = 1"
            ElseIf GrpType = 3000 Then
                If onlyVisible Then
                    sql = sql & " WHERE (membership_group = 1 OR membership_group = 0)"
                End If
            End If
            ' The caller's filter, as GetDbString returns it, is joined with AND when a WHERE
            ' already exists and otherwise starts one. For example, type 2000, maxNumber 10 and
            ' filter W give SELECT TOP 10 ... FROM usergroups WHERE membership_group = 1 AND W
            ' ORDER BY usergroup_name.
            If (whereClause <> "") Then
                If sql.Contains(" WHERE ") Then
                    sql &= " AND "
                Else
                    sql &= " WHERE "
                End If
                sql &= EkFunctions.GetDbString(whereClause, -1, True) + " "
            End If
            sql &= " ORDER BY " + orderColumn

            Using resultContext = GetDBConnection()
                Using resultCommand = GetInitializedDBCommand(resultContext)
                    resultContext.Open()
                    resultCommand.CommandText = sql
                    ' Placeholders used in whereClause are bound from this dictionary, each value
                    ' as a string of up to 255 characters.
                    If (Not parameters Is Nothing) Then
                        For Each kvp As KeyValuePair(Of String, String) In parameters
                            resultCommand.Parameters.Add(SqlDbParameter.SqlInParameter(kvp.Key, kvp.Value, DbType.String, 255))
                        Next
                    End If
                    dr = resultCommand.ExecuteReader(CommandBehavior.CloseConnection)
                    While dr.Read
                        tempColl.Add(EkFunctions.ReadDbString(dr("usergroup_name")), "GroupName")
                        tempColl.Add(Convert.ToInt64(dr("usergroup_id")), "GroupID")
                        tempColl.Add(EkFunctions.ReadDbString(dr("usergroup_domain")), "GroupDomain")
                        tempColl.Add(EkFunctions.ReadDbString(dr("usergroup_path")), "GroupPath")
                        tempColl.Add(CType(dr("membership_group"), Integer), "MemberShipGroup")
                        tempColl.Add(CType(dr("totalusers"), Integer), "UserCount")

                        ' Each row's Collection is stored under its group id as a string, so
                        ' callers can look a group up by id. Collection.Add throws on a repeated
                        ' key.
                        ResultColl.Add(tempColl, CType(dr("usergroup_id"), String))
                        ' A new Collection is needed for the next row because ResultColl now holds
                        ' the previous one.
                        tempColl = New Collection
                    End While
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The reader is closed on both the success and the error path. Because of
            ' CloseConnection, this also closes its connection.
            If (Not IsNothing(dr)) Then
                dr.Close()
                dr = Nothing
            End If
        End Try
        Return ResultColl
    End Function

    ''' <summary>
    ''' GroupType defaults to 1000, which GetAllVisibleUserGroupsV4 turns into the filter
    ''' membership_group = 0.
    ''' </summary>
    Public Function GetAllUserGroupsv2_0(ByVal OrderBy As String, Optional ByVal GroupType As Jallavik.Cms.Common.EkEnumeration.UserTypes = CType(1000, Jallavik.Cms.Common.EkEnumeration.UserTypes)) As Collection
        Dim result As Collection = Nothing
        Try
            result = GetAllUserGroupsByTypeV4(GroupType, OrderBy)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    Public Function GetGroupsUserIsInv2_0(ByVal UserId As Int64, ByVal OrderBy As String) As Collection
        Try
            ' "groupid" in any letter case selects the GroupId ordering; every other value orders
            ' by name. A Nothing OrderBy throws here, and if EkException.ThrowException returns,
            ' an empty Collection is returned.
            If OrderBy.ToLowerInvariant = "groupid" Then
                Return GetGroupsUserIsInv2_0(UserId, Jallavik.Cms.Common.EkEnumeration.GroupOrderBy.GroupId)
            End If
            Return GetGroupsUserIsInv2_0(UserId, Jallavik.Cms.Common.EkEnumeration.GroupOrderBy.GroupName)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function
#End Region


    ''' <summary>
    ''' Gets groups user is in
    ''' </summary>
    ''' <param name="UserId">User ID</param>
    ''' <param name="OrderBy">Column used for sort order (GroupID/GroupName)</param>
    ''' <returns>Collection of groups</returns>
    ''' <remarks></remarks>
    Public Function GetGroupsUserIsInv2_0(ByVal UserId As Int64, ByVal OrderBy As Jallavik.Cms.Common.EkEnumeration.GroupOrderBy, Optional ByVal excludeGroups As String = "") As Collection
        Dim sql As String = ""
        Dim tempColl As New Collection
        Dim ResultColl As New Collection

        Try
            Dim orderColumn As String

            Select Case OrderBy
                Case Jallavik.Cms.Common.EkEnumeration.GroupOrderBy.GroupName
                    orderColumn = "usergroups.usergroup_name"
                Case Jallavik.Cms.Common.EkEnumeration.GroupOrderBy.GroupId
                    orderColumn = "usergroups.usergroup_id"
                Case Else
                    orderColumn = "usergroups.usergroup_name"
            End Select

            sql = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain, usergroups.usergroup_path,usergroups.membership_group "
            ' This joins usergroups to user_to_group_tbl for this user, giving one row for each
            ' group the user belongs to.
            sql = sql & "FROM usergroups, user_to_group_tbl WHERE user_to_group_tbl.user_id = " & UserId & " AND usergroups.usergroup_id = user_to_group_tbl.usergroup_id "
            ' A non-empty excludeGroups is a comma list of membership_group values, and only
            ' groups whose value is in that list are kept. For example, "0" returns only groups
            ' with membership_group 0.
            If excludeGroups <> String.Empty Then
                sql = sql & " AND usergroups.membership_group IN (select id from dbo.splitid(@membership_groups, ',')) "
            End If

            sql = sql & "ORDER BY " & orderColumn

            Using sqlConnection As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlCommand As New SqlCommand(sql, sqlConnection)
                    sqlCommand.CommandType = CommandType.Text
                    sqlCommand.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    If excludeGroups <> String.Empty Then
                        sqlCommand.Parameters.Add("@membership_groups", SqlDbType.NVarChar).Value = excludeGroups
                    End If
                    sqlConnection.Open()
                    Using sqlReader As SqlDataReader = sqlCommand.ExecuteReader()
                        While sqlReader.Read()
                            tempColl.Add(EkFunctions.ReadDbString(sqlReader("usergroup_name")), "GroupName")
                            ' The id key here is UserGroupID, not GroupID as in
                            ' GetAllVisibleUserGroupsV4. Code that reads results from both methods
                            ' must use the matching key.
                            tempColl.Add(Convert.ToInt64(sqlReader("usergroup_id")), "UserGroupID")
                            tempColl.Add(EkFunctions.ReadDbString(sqlReader("usergroup_domain")), "GroupDomain")
                            tempColl.Add(EkFunctions.ReadDbString(sqlReader("usergroup_path")), "GroupPath")
                            ' A null membership_group is reported as 0.
                            If IsDBNull(sqlReader("membership_group")) Then
                                tempColl.Add(0, "MemberShipGroup")
                            Else
                                tempColl.Add(CType(sqlReader("membership_group"), Integer), "MemberShipGroup")
                            End If
                            ' Rows are added without a key, so the result can only be read by
                            ' position, in ORDER BY order.
                            ResultColl.Add(tempColl)
                            tempColl = New Collection
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ResultColl
    End Function

#Region "User Info"
    Public Function GetUsersFromList(ByVal list As String) As Collection
        Dim tempColl, userColl As Collection
        Dim sql As String

        userColl = New Collection
        Try
            ' Only the names and the deleted flag are selected, with no user id and no ORDER BY.
            ' Rows come back in server order, one per existing user, and ids with no user row are
            ' simply absent.
            sql = "SELECT user_name,first_name,last_name, user_deleted FROM users "
            sql += " WHERE (user_id IN (select id from dbo.splitid(@user_id, ',')))"
            Using cn As New Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New Data.SqlClient.SqlCommand(sql, cn)
                    cmd.CommandType = CommandType.Text
                    ' The raw list passes through GetValididatedLongIntList before dbo.splitid
                    ' splits it on commas.
                    cmd.Parameters.Add("@user_id", SqlDbType.NVarChar).Value = GetValididatedLongIntList(list)
                    cn.Open()
                    Using dtr As SqlDataReader = cmd.ExecuteReader()
                        While dtr.Read()
                            tempColl = New Collection
                            tempColl.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dtr("user_name")), "UserName")
                            tempColl.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dtr("first_name")), "FirstName")
                            tempColl.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dtr("last_name")), "LastName")
                            tempColl.Add(CType(dtr("user_deleted"), Boolean), "UserDeleted")

                            userColl.Add(tempColl)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return userColl
    End Function


#End Region
End Class
