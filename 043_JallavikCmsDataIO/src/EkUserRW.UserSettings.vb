Imports System.Collections.Generic
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common
Imports System.Data.Common

Partial Public Class EkUserRW
    Inherits EkDataAccess

#Region "Private Members"

#End Region

#Region "Admin Control-"

    ''' <summary>
    ''' Returns one Collection per non-deleted user, keyed by the user's id as a string, and each
    ''' entry is itself a Collection of column values under fixed keys such as "UserName", "UserID"
    ''' and "AuthGuid". OrderBy, uType and maxNumber pick the sort, the membership filter and the
    ''' row cap. whereClause is appended as an extra AND condition, and the entries of parameters
    ''' are bound so that clause can refer to them by key.
    ''' </summary>
    Public Function GetAllUsersV4_0(ByVal whereClause As String, ByVal OrderBy As String, ByVal uType As Integer, ByVal maxNumber As Integer, Optional parameters As Dictionary(Of String, String) = Nothing) As Collection

        Dim obj As New Collection
        Dim dic As New Collection
        Dim dr As IDataReader = Nothing
        Dim fields As New Collection
        Try
            Dim strSQL As String
            Dim orderByField As String
            ' LCase makes the match case-insensitive, so "UserName" and "username" both sort by
            ' user_name. Any unknown or empty value falls back to the same
            ' last-name-then-first-name order that "name" gives.
            Select Case LCase(OrderBy)
                Case "username"
                    orderByField = "user_name"
                Case "firstname"
                    orderByField = "first_name"
                Case "lastname"
                    orderByField = "last_name"
                Case "name"
                    orderByField = "last_name,first_name"
                Case Else
                    orderByField = "last_name,first_name"
            End Select

            ' A positive maxNumber caps the rows: 50 gives "SELECT TOP 50 users.user_name,...".
            ' Zero or a negative value adds nothing, so every matching row is returned.
            strSQL = "SELECT " & IIf(maxNumber > 0, "TOP " & maxNumber.ToString, "") & " users.user_name," _
                       & "Users.first_name, Users.last_name, Users.user_pwd, Users.user_id," _
                       & "users.editor_options, users.language, language_type.language_name, users.email_address1, users.disable_messaging, " _
                       & "users.user_domain, users.user_path, users.membership_user, users.login_attempts, users.display_name," _
                       & "users.signature, users.avatar, users.accepted_terms, users.auth_guid " _
                       & ", last_edit_date, last_password_change " _
                       & " FROM users, language_type WHERE users.language = language_type.language_id AND users.user_deleted = 0 " _
                       & "AND users.user_id <> @user_id "

            ' Member keeps rows with membership_user = 1 and User keeps rows with 0. Any other
            ' uType adds no filter, so both kinds come back.
            If uType = ContentApi.UserType.Member Then
                strSQL &= " AND users.membership_user=1"
            ElseIf uType = ContentApi.UserType.User Then
                strSQL &= " AND users.membership_user=0"
            End If
            ' The clause is joined with AND onto the fixed conditions, so it narrows the result
            ' and cannot widen it past the deleted-user and language join.
            If whereClause <> "" Then
                strSQL = strSQL & " AND " & EkFunctions.GetDbString(whereClause, -1, True) & " "
            End If

            strSQL = strSQL & " ORDER BY " & orderByField

            Using connection As DbConnection = Me.GetDBConnection()
                Using command As DbCommand = MyBase.GetInitializedDBCommand(connection)
                    connection.Open()
                    command.CommandText = strSQL

                    ' Binds @user_id to the NonLoggedInUser value, so the row carrying that id is
                    ' always excluded by the "<>" condition.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@user_id", Jallavik.Cms.Common.EkEnumeration.UserGroups.NonLoggedInUser, DbType.Int64, 8))

                    ' Every dictionary entry is bound as a string parameter of size 255 under its
                    ' key, whether or not whereClause uses it.
                    If (parameters IsNot Nothing) Then

                        For Each param As KeyValuePair(Of String, String) In parameters
                            command.Parameters.Add(SqlDbParameter.SqlInParameter(param.Key, param.Value, DbType.String, 255))
                        Next
                    End If

                    ' CloseConnection ties the connection's lifetime to the reader, so closing the
                    ' reader in Finally also closes the connection.
                    dr = command.ExecuteReader(CommandBehavior.CloseConnection)
                    ' Each row fills the current dic under the same fixed key names. A key added
                    ' twice to one Collection throws, which is why dic is replaced after each row.
                    While dr.Read()
                        dic.Add(EkFunctions.ReadDbString(dr.Item("user_name")), "UserName", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("first_name")), "FirstName", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("last_name")), "LastName", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("user_pwd")), "Password", Nothing, Nothing)
                        dic.Add(Convert.ToInt64(dr.Item("user_id")), "UserID", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("editor_options")), "EditorOptions", Nothing, Nothing)
                        dic.Add(CType(dr.Item("language"), Integer), "Language", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("language_name")), "LanguageName", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("email_address1")), "EmailAddr1", Nothing, Nothing)
                        ' A NULL disable_messaging is reported as 0, so callers always get an
                        ' Integer under "DisableMsg".
                        If (IsDBNull(dr.Item("disable_messaging"))) Then
                            dic.Add(0, "DisableMsg", Nothing, Nothing)
                        Else
                            dic.Add(CType(dr.Item("disable_messaging"), Integer), "DisableMsg", Nothing, Nothing)
                        End If
                        dic.Add(EkFunctions.ReadDbString(dr.Item("user_domain")), "Domain", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("user_path")), "UserPath", Nothing, Nothing)
                        dic.Add(CType(dr.Item("membership_user"), Integer), "MemberShipUser", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbWholeNumber(dr.Item("login_attempts")), "LoginAttempts", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("display_name")), "DisplayName", Nothing, Nothing)
                        dic.Add(EkFunctions.ReadDbString(dr.Item("signature")), "Signature", Nothing, Nothing)
                        ' A NULL accepted_terms is reported as False rather than being left out.
                        If Not (IsDBNull(dr.Item("accepted_terms"))) Then
                            dic.Add(CType(dr.Item("accepted_terms"), Boolean), "AcceptedTerms", Nothing, Nothing)
                        Else
                            dic.Add(False, "AcceptedTerms", Nothing, Nothing)
                        End If
                        dic.Add(EkFunctions.ReadDbString(dr.Item("avatar")), "Avatar", Nothing, Nothing)
                        ' The display value reads "LastEditDate" back out of dic, so it must be
                        ' added first. When the column is NULL, both keys hold an empty string
                        ' instead of a date, and callers must allow for either type.
                        If Not IsDBNull(dr.Item("last_edit_date")) Then
                            dic.Add(EkFunctions.ReadDbDate(dr.Item("last_edit_date")), "LastEditDate", Nothing, Nothing)
                            dic.Add(EkFunctions.FormatDisplayDate(dic("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate", Nothing, Nothing)
                        Else
                            dic.Add("", "LastEditDate", Nothing, Nothing)
                            dic.Add("", "DisplayLastEditDate", Nothing, Nothing)
                        End If
                        ' The raw reader value is stored unconverted, so a NULL column arrives as
                        ' DBNull rather than as a date.
                        dic.Add(dr.Item("last_password_change"), "LastPasswordChangeDate", Nothing, Nothing)
                        dic.Add(EkFunctions.ConvertToGuidString(dr.Item("auth_guid")), "AuthGuid", Nothing, Nothing)
                        ' The outer key is the user_id text, so two rows with the same id would
                        ' make Collection.Add throw.
                        obj.Add(dic, CStr(dr.Item("user_id")), Nothing, Nothing)
                        ' A fresh Collection for the next row keeps the entry just stored from
                        ' being overwritten.
                        dic = New Collection
                    End While
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The reader is closed on both success and failure, which also releases the connection
            ' opened with CloseConnection.
            If Not (IsNothing(dr)) Then
                dr.Close()
                dr = Nothing
            End If
        End Try
        ' When no rows match, the result is an empty Collection, not Nothing.
        Return obj
    End Function


    ''' <summary>
    ''' Writes the forum-facing profile fields to users, then the page size to users_pref_tbl. Each
    ''' update uses its own connection and there is no shared transaction, so if the second fails
    ''' the first stays applied.
    ''' </summary>
    Public Function UpdateForumPropertiesbyID(ByVal userId As Int64, ByVal displayname As String, ByVal editoroptions As String, ByVal signature As String, ByVal avatar As String, ByVal pagesize As Integer) As Boolean

        Try
            Dim strSql As String
            ' Update in user table properties for forums
            strSql = "UPDATE users SET editor_options =@editor_options, display_name = @display_name,avatar = @avatar, signature = @signature WHERE user_id= @user_id "

            ' editor_options is sized -1, which maps to nvarchar(max). The other text fields are
            ' left to ADO.NET to size from their values.
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(strSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@editor_options", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(editoroptions, -1, True)
                    cmd.Parameters.Add("@display_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(displayname, -1, True)
                    cmd.Parameters.Add("@avatar", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(avatar, -1, True)
                    cmd.Parameters.Add("@signature", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(signature, -1, False)
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Update in user pref table  properties for forums

            strSql = "UPDATE users_pref_tbl SET pref_value = @pref_value WHERE user_id = @user_id AND pref_name = 'pagesize'"

            ' This UPDATE only touches an existing 'pagesize' row for the user. If none exists,
            ' zero rows change and no error is raised.
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(strSql, conn)
                    cmd.CommandType = CommandType.Text
                    ' The Integer page size goes into an NVarChar parameter, so it is stored as
                    ' text, for example 25 becomes "25".
                    cmd.Parameters.Add("@pref_value", SqlDbType.NVarChar).Value = pagesize
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId

                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' True is returned only after both updates run. An exception goes to
            ' EkException.ThrowException, and if control comes back the function ends with the
            ' default False.
            Return True


        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Sets the terms-accepted flag for one user. An unknown userId updates zero rows without
    ''' error.
    ''' </summary>
    Public Sub UpdateAcceptedTermsbyID(ByVal userId As Int64, ByVal Accepted As Boolean)

        Try
            Dim strSql As String
            strSql = "UPDATE users SET accepted_terms = @accepted_terms WHERE user_id= @user_id"

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(strSql, conn)
                    cmd.CommandType = CommandType.Text
                    ' The Boolean is sent through an Int parameter, so True is stored as 1 and
                    ' False as 0.
                    cmd.Parameters.Add("@accepted_terms", SqlDbType.Int).Value = Accepted
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Reads "UserGroupName", "UserGroupPath", "UserGroupDomain" and "UserGroupID" from GroupObj. A
    ''' missing key makes the Collection indexer throw before any SQL runs.
    ''' </summary>
    Public Function UpDateUserGroupv2_0(ByVal GroupObj As Collection) As Boolean
        Dim retVal As Boolean
        Try
            Dim sql As String

            ' last_edit_date comes from the server clock in UTC, not from the caller.
            sql = "UPDATE usergroups SET usergroup_name = @usergroup_name , last_edit_date = GETUTCDATE(), usergroup_path = @usergroup_path , usergroup_domain = @usergroup_domain WHERE usergroup_id= @usergroup_id "

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@usergroup_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CType(GroupObj("UserGroupName"), String), -1, True)
                    cmd.Parameters.Add("@usergroup_path", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CType(GroupObj("UserGroupPath"), String), -1, True)
                    cmd.Parameters.Add("@usergroup_domain", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CType(GroupObj("UserGroupDomain"), String), -1, True)
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = GroupObj("UserGroupID")
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' retVal becomes True only after ExecuteNonQuery completes. Otherwise it keeps its
            ' default, False.
            retVal = True

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Sets the membership flag, then, if the user is already linked to the matching default group,
    ''' relinks them to it and removes the opposite default group.
    ''' </summary>
    Public Function SetUsersMemberShipType(ByVal UserId As Int64, ByVal mType As Integer) As Boolean
        Dim retVal As Boolean
        Dim sql As String
        Dim membershipuser As Integer = 0
        Try

            'First update the user table
            sql = "UPDATE users SET membership_user = @membership_user WHERE user_id = @user_id"
            ' Only ContentApi.UserType.Member yields 1. Every other mType, including unknown
            ' values, yields 0.
            membershipuser = CType(IIf(mType = ContentApi.UserType.Member, 1, 0), Integer)

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    cmd.Parameters.Add("@membership_user", SqlDbType.Int).Value = membershipuser
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            'now check if the user is the member of new group or not
            Dim NewGroupId As Int64
            NewGroupId = 0
            ' Member maps to DefaultMemberUserGroup and every other mType to DefaultUserGroup,
            ' mirroring the flag chosen above.
            NewGroupId = CType(IIf(ContentApi.UserType.Member = mType, EkEnumeration.UserGroups.DefaultMemberUserGroup, EkEnumeration.UserGroups.DefaultUserGroup), Int64)

            ' This only checks whether the link row exists. The usergroup_id read back is not
            ' used.
            sql = "SELECT usergroup_id FROM user_to_group_tbl WHERE usergroup_id = @usergroup_id AND user_id = @user_id"

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = NewGroupId
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId

                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                        ' With no matching row, no group calls are made, so membership groups are
                        ' left as they were.
                        If dr.Read Then
                            'This means that user is already added in the new group so
                            'first delete the user from that group and then insert it
                            'and remove all other parent group too.
                            DeleteUserFromGroup(UserId, NewGroupId)
                            InsertUserToGroup(UserId, NewGroupId)
                            ' Removes the user from whichever default group does not match the new
                            ' type. A Member loses DefaultUserGroup and anyone else loses
                            ' DefaultMemberUserGroup.
                            If (ContentApi.UserType.Member = mType) Then
                                DeleteUserFromGroup(UserId, EkEnumeration.UserGroups.DefaultUserGroup)
                            Else
                                DeleteUserFromGroup(UserId, EkEnumeration.UserGroups.DefaultMemberUserGroup)
                            End If
                        End If

                    End Using
                End Using
            End Using

            retVal = True

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Links a user to a CMS group and runs the follow-on steps in order: the before-event, the
    ''' insert, the after-event, compliance handling for Administrators, and then the
    ''' community-group join and notification setup. A duplicate link skips every step after the
    ''' insert.
    ''' </summary>
    Private Sub InsertUserToGroup(ByVal userId As Int64, ByVal groupId As Int64)
        Try
            ' If this handler raises EventCancelledException, nothing is written, and the
            ' exception is rethrown unchanged below.
            OnBeforeUserAddInGroup(userId, groupId)
            Using connection As DbConnection = Me.GetDBConnection()
                Using command As DbCommand = MyBase.GetInitializedDBCommand(connection)
                    connection.Open()
                    ' Adding user to the group :
                    ' Earlier user was added to all the parent group so need to remove that process. 
                    ' Now need to add user directly to the assigned group not to its parent.                    
                    command.CommandText = "INSERT INTO user_to_group_tbl(user_id, usergroup_id) VALUES(@userid,@groupid);delete from hashfolder where userid in (select user_id from user_to_group_tbl where user_id=@userid or  usergroup_id=@groupid)"

                    ' The same batch removes hashfolder rows for this user and for every user
                    ' already in the group, so their cached data is rebuilt after the membership
                    ' change.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8))
                    command.ExecuteNonQuery()
                End Using
            End Using
            OnAfterUserAddInGroup(userId, groupId)

            ' Runs only when compliance mode is on and the target group is Administrators. Both
            ' operands of And are always evaluated.
            If (m_RequestInfo.CommerceSettings.ComplianceMode And groupId = EkEnumeration.UserGroups.Administrators) Then
                ' The log text is a localized format string that receives the added user's id as
                ' {0} and the acting caller's id as {1}.
                Log.WriteMessage(String.Format(New EkMessageHelper(m_RequestInfo).GetMessage("log commerce rightsaccess-add admin"), userId, m_RequestInfo.CallerId), New String() {"CommerceRightsAccess"}, GetLogProperties())
                ' Backdates the password change so the new administrator's password counts as
                ' older than the allowed period.
                SetPasswordPeriodExpired(userId)
            End If


            ' A value of zero or less means the CMS group has no linked community group, and the
            ' two stored procedures below are skipped.
            Dim communityGroupId As Long = GetCommunityGroupForCmsGroup(groupId)
            If (communityGroupId > 0) Then
                Using connection As DbConnection = Me.GetDBConnection()
                    Using command As DbCommand = MyBase.GetInitializedDBCommand(connection)
                        connection.Open()
                        ' The join runs before the notification setup, so preferences are created
                        ' for a user who is already a community member.
                        command.CommandText = "cms_MG_joingroup"
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8))
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", communityGroupId, DbType.Int64, 8))
                        command.ExecuteNonQuery()
                    End Using
                End Using


                Using connection As DbConnection = Me.GetDBConnection()
                    Using command As DbCommand = MyBase.GetInitializedDBCommand(connection)
                        connection.Open()
                        command.CommandText = "cms_SetupDefaultNotificationPreferencesForGroup"
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8))
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("communitygroupid", communityGroupId, DbType.Int64, 8))
                        command.ExecuteNonQuery()
                    End Using
                End Using
                ' Raised only after both stored procedures succeed, so handlers see a completed
                ' community join.
                OnAfterAddUserToCommunityGroup(communityGroupId, userId)
            End If
        Catch ec As Exceptions.EventCancelledException
            ' A bare Throw keeps the original exception and stack, so the caller sees the
            ' cancellation rather than a wrapped error.
            Throw
        Catch ex As SqlClient.SqlException When ex.Number = 2627 OrElse ex.Number = 2601
            ' The link is there already, as when UpDateUserv2_0 saves a user whose type is
            ' unchanged, so the user is in the group.
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Has no handler of its own, so a failure here is caught by InsertUserToGroup's general catch.
    ''' </summary>
    Private Sub SetPasswordPeriodExpired(ByVal userId As Int64)

        Dim strSql As String
        strSql = "UPDATE users  SET last_password_change = @last_password_change WHERE user_id = @user_id "
        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(strSql, conn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId
                ' The stored value is 91 days before the current UTC time. For example, a call
                ' made at noon UTC records noon UTC 91 days earlier.
                cmd.Parameters.Add("@last_password_change", SqlDbType.DateTime).Value = DateTime.UtcNow.AddDays(-91)
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
#End Region

End Class
