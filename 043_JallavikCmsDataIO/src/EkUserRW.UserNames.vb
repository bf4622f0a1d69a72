' Reads user and group records from the database for name lookups, searches and duplicate-name
' checks, and returns them as VB Collections of keyed values or as a list of UserGroupData. Each
' method opens its own connection from m_RequestInfo.ConnectionString, runs one text query, and
' builds a fresh inner Collection per row before adding it to the result. The methods share no
' state apart from m_RequestInfo, so they can be called in any order. GetUsersByUserName alone
' assembles its SQL from caller input; it uses QuoteSearchColumnName for column names and
' MyBase.ExecSQLReturnDR to run the query. Failures are passed to EkException.ThrowException.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.DataIO.LicenseManager

Partial Public Class EkUserRW
    Inherits EkDataAccess
#Region "Members"

#End Region

#Region "Functions - Public"

#Region " GetAllUserToGroups"
    ''' <summary>
    ''' Returns one entry per user-to-group membership row, ordered by user id. Each entry is a
    ''' Collection with keys "UserID" and "GroupID", and the outer collection keys the entries by a
    ''' running row count.
    ''' </summary>
    Public Function GetAllUserToGroups() As Collection
        Dim GroupInfoCol As New Collection
        Dim UserInfoCol As New Collection
        Dim SqlDlgd As String

        Try
            SqlDlgd = "SELECT user_id, usergroup_id FROM user_to_group_tbl "
            ' Rows for group ids 2 and 888888 are left out, as is the row whose user id equals
            ' UserGroups.Everyone, which is bound below as @user_id.
            SqlDlgd = SqlDlgd & " where (usergroup_id <> 2 AND usergroup_id <> 888888 AND  user_id <> @user_id) order by user_id"
            Dim cnt As Integer = 0
            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(SqlDlgd, SqlConn)


                    SqlCmd.CommandType = CommandType.Text
                    ' The excluded user id is passed as a BigInt parameter instead of being
                    ' written into the SQL text.
                    SqlCmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserGroups.Everyone

                    SqlConn.Open()
                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader
                        While SqlDR.Read()
                            cnt = cnt + 1
                            ' Both values are converted with CLng, so callers read Long values
                            ' under the "UserID" and "GroupID" keys.
                            UserInfoCol.Add(CLng(SqlDR("user_id")), "UserID", Nothing, Nothing)
                            UserInfoCol.Add(CLng(SqlDR("usergroup_id")), "GroupID", Nothing, Nothing)
                            ' The Integer cnt becomes the string key of the outer item. For rows
                            ' (5,10) then (5,12), the items get keys "1" and "2", which match
                            ' their 1-based positions.
                            GroupInfoCol.Add(UserInfoCol, cnt, Nothing, Nothing)
                            ' A new inner Collection is needed for each row because the outer
                            ' collection holds a reference to it. Reusing one object would make
                            ' every entry show the last row, and a second Add of "UserID" would
                            ' fail on the duplicate key.
                            UserInfoCol = New Collection
                        End While
                    End Using
                End Using
            End Using
            Return GroupInfoCol
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region
#Region " GetAllUserToVisibleGroups"
    ''' <summary>
    ''' Same shape and exclusions as GetAllUserToGroups. It also joins usergroups so that only
    ''' memberships in groups whose membership_group is 0 or 1 are returned.
    ''' </summary>
    Public Function GetAllUserToVisibleGroups() As Collection
        Dim GroupInfoCol As New Collection
        Dim UserInfoCol As New Collection
        Dim SqlDlgd As String

        Try
            SqlDlgd = "SELECT user_to_group_tbl.user_id, user_to_group_tbl.usergroup_id FROM user_to_group_tbl "
            SqlDlgd = SqlDlgd & "INNER JOIN usergroups ON user_to_group_tbl.usergroup_id = usergroups.usergroup_id "
            SqlDlgd = SqlDlgd & "where (user_to_group_tbl.usergroup_id <> 2 AND user_to_group_tbl.usergroup_id <> 888888 AND  user_to_group_tbl.user_id <> @user_id) "
            ' Only membership_group values 0 and 1 pass this filter; any other value drops the
            ' row.
            SqlDlgd = SqlDlgd & "AND usergroups.membership_group in (0,1) "
            SqlDlgd = SqlDlgd & "order by user_to_group_tbl.user_id "
            Dim cnt As Integer = 0
            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(SqlDlgd, SqlConn)


                    SqlCmd.CommandType = CommandType.Text
                    SqlCmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserGroups.Everyone

                    SqlConn.Open()
                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader
                        While SqlDR.Read()
                            cnt = cnt + 1
                            UserInfoCol.Add(CLng(SqlDR("user_id")), "UserID", Nothing, Nothing)
                            UserInfoCol.Add(CLng(SqlDR("usergroup_id")), "GroupID", Nothing, Nothing)
                            GroupInfoCol.Add(UserInfoCol, cnt, Nothing, Nothing)
                            UserInfoCol = New Collection
                        End While
                    End Using
                End Using
            End Using
            Return GroupInfoCol
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region " GetDistinctUserNames"
    ''' <summary>
    ''' Returns each distinct user_name in the users table, deleted users included, as a one-item
    ''' Collection keyed "UserName". Outer items have no key and are read by position.
    ''' </summary>
    Public Function GetDistinctUserNames() As Collection
        Dim DistinctUserNameCol As New Collection
        Dim UserInfoCol As New Collection
        Dim SqlDlgd As String


        Try
            SqlDlgd = "SELECT DISTINCT user_name FROM users"
            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(SqlDlgd, SqlConn)


                    SqlCmd.CommandType = CommandType.Text
                    SqlConn.Open()
                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader
                        While SqlDR.Read()
                            ' CStr turns the column value into a String for the "UserName" key.
                            UserInfoCol.Add(CStr(SqlDR("user_name")), "UserName", Nothing, Nothing)
                            DistinctUserNameCol.Add(UserInfoCol, Nothing, Nothing, Nothing)
                            UserInfoCol = New Collection
                        End While
                    End Using
                End Using
            End Using
            Return DistinctUserNameCol
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region
#Region " GetDuplicateADUserNames"

    ''' <summary>
    ''' Returns every non-deleted user whose user_name is also used by at least one other
    ''' non-deleted user. Each row becomes a Collection of user fields, and the rows are not grouped
    ''' by name.
    ''' </summary>
    Public Function GetDuplicateADUserNames() As Collection
        Dim sSql As New System.Text.StringBuilder
        Dim DuplicatedADUserNames As New Collection
        Dim UserInfoCol As New Collection

        Try
            sSql.Append("select User_Name, user_Pwd,First_Name,Last_Name,User_ID,Editor_Options,Language,Email_Address1,Disable_Messaging,user_Domain,User_Path,MemberShip_User ")
            sSql.Append("from Users ")
            ' The subquery finds names that occur more than once among non-deleted users, and the
            ' outer filter returns all non-deleted rows with those names. Two non-deleted "jdoe"
            ' rows give two entries; a deleted third "jdoe" is neither counted nor returned.
            sSql.Append("where user_name in (SELECT user_name FROM users ")
            sSql.Append("where user_deleted = 0 ")
            sSql.Append("group by user_name ")
            sSql.Append("having count(user_name) > 1) ")
            sSql.Append("and user_deleted = 0 ")

            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(sSql.ToString, SqlConn)
                    SqlCmd.CommandType = CommandType.Text

                    SqlConn.Open()
                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader

                        While SqlDR.Read()
                            UserInfoCol.Add(CType(SqlDR("user_name"), String), "UserName", Nothing, Nothing)
                            UserInfoCol.Add(CType(SqlDR("first_name"), String), "FirstName", Nothing, Nothing)
                            UserInfoCol.Add(CType(SqlDR("Last_name"), String), "LastName", Nothing, Nothing)
                            UserInfoCol.Add(CType(SqlDR("user_pwd"), String), "Password", Nothing, Nothing)
                            UserInfoCol.Add(Convert.ToInt64(SqlDR("user_id")), "UserID", Nothing, Nothing)
                            UserInfoCol.Add(EkFunctions.ReadDbString(SqlDR("editor_options")), "EditorOptions", Nothing, Nothing)
                            UserInfoCol.Add(EkFunctions.ReadDbString(SqlDR("email_address1")), "EmailAddr1", Nothing, Nothing)
                            ' A NULL disable_messaging is stored as 0, so "DisableMsg" always
                            ' holds an Integer.
                            If IsDBNull(SqlDR("disable_messaging")) Then UserInfoCol.Add(0, "DisableMsg", Nothing, Nothing) Else UserInfoCol.Add(CType(SqlDR("disable_messaging"), Integer), "DisableMsg", Nothing, Nothing)
                            UserInfoCol.Add(CType(SqlDR("language"), Integer), "Language", Nothing, Nothing)
                            UserInfoCol.Add(EkFunctions.ReadDbString(SqlDR("user_domain")), "Domain", Nothing, Nothing)
                            ' DisplayUserName is the bare user name when there is no domain, and
                            ' name@domain otherwise. For example, "jdoe" with domain "east" gives
                            ' "jdoe@east".
                            If UserInfoCol("Domain") = "" Then
                                UserInfoCol.Add(CType(UserInfoCol("UserName"), String), "DisplayUserName", Nothing, Nothing)
                            Else
                                UserInfoCol.Add(CType(UserInfoCol("UserName"), String) & "@" & CType(UserInfoCol("Domain"), String), "DisplayUserName", Nothing, Nothing)
                            End If
                            UserInfoCol.Add(EkFunctions.ReadDbString(SqlDR("user_path")), "UserPath", Nothing, Nothing)
                            UserInfoCol.Add(EkFunctions.ReadDbWholeNumber(SqlDR("membership_user")), "MemberShipUser", Nothing, Nothing)
                            ' Outer items have no key, so duplicate user names never collide at
                            ' this level.
                            DuplicatedADUserNames.Add(UserInfoCol, Nothing, Nothing, Nothing)
                            UserInfoCol = New Collection
                        End While
                    End Using
                End Using
            End Using

            Return DuplicatedADUserNames

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns groups whose name is shared with another group, applying the same filter to both the
    ''' count and the rows: group id 2 is excluded and membership_group must be below 2. Results
    ''' come back as UserGroupData objects instead of Collections.
    ''' </summary>
    Public Function GetDuplicateADGroupNames() As List(Of UserGroupData)
        Dim sSql As New System.Text.StringBuilder
        Dim dupeADGroupNames As New List(Of UserGroupData)

        Try
            sSql.Append("select usergroup_id,usergroup_name,usergroup_path,usergroup_domain,membership_group ")
            sSql.Append("from usergroups ")
            sSql.Append("where usergroup_name in (SELECT usergroup_name FROM usergroups ")
            ' Groups outside this filter are not counted toward a duplicate, so one qualifying
            ' group that shares a name only with group 2 is not returned.
            sSql.Append("where usergroup_id <> 2 and membership_group < 2 ")
            sSql.Append("group by usergroup_name ")
            sSql.Append("having count(usergroup_name) > 1) ")
            sSql.Append("and usergroup_id <> 2 and membership_group < 2 ")

            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(sSql.ToString, SqlConn)

                    SqlCmd.CommandType = CommandType.Text
                    SqlConn.Open()

                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader
                        While SqlDR.Read()
                            Dim userGroupInfo As New UserGroupData
                            userGroupInfo.Id = EkFunctions.ReadDbLong(SqlDR("usergroup_id"))
                            userGroupInfo.GroupName = EkFunctions.ReadDbString(SqlDR("usergroup_name"))
                            userGroupInfo.GroupDomain = EkFunctions.ReadDbString(SqlDR("usergroup_domain"))
                            userGroupInfo.GroupPath = EkFunctions.ReadDbString(SqlDR("usergroup_path"))
                            ' IsMemberShipGroup is True only when membership_group reads as 1; a
                            ' value of 0 gives False.
                            userGroupInfo.IsMemberShipGroup = EkFunctions.ReadDbWholeNumber(SqlDR("membership_group")) = 1
                            dupeADGroupNames.Add(userGroupInfo)

                        End While
                    End Using
                End Using
            End Using

            Return dupeADGroupNames

        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region
#Region " GetDistinctUserGroupNames"

    ''' <summary>
    ''' Returns each distinct group name, excluding group id 2, as a one-item Collection keyed
    ''' "UserGroupName".
    ''' </summary>
    Public Function GetDistinctUserGroupNames() As Collection
        Dim DistinctUserGroupNameCol As New Collection
        Dim UserGroupInfoCol As New Collection
        Dim SqlDlgd As String


        Try
            SqlDlgd = "SELECT DISTINCT usergroup_name FROM usergroups"
            ' The filter runs before DISTINCT, so a name is still returned if another group
            ' besides id 2 uses it.
            SqlDlgd &= " where usergroup_id <> 2"
            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(SqlDlgd, SqlConn)

                    SqlCmd.CommandType = CommandType.Text
                    SqlConn.Open()
                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader
                        While SqlDR.Read()
                            UserGroupInfoCol.Add(CStr(SqlDR("usergroup_name")), "UserGroupName", Nothing, Nothing)
                            DistinctUserGroupNameCol.Add(UserGroupInfoCol, Nothing, Nothing, Nothing)
                            UserGroupInfoCol = New Collection
                        End While
                    End Using
                End Using
            End Using
            Return DistinctUserGroupNameCol
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            ' Finally clears the local reference whether or not the query succeeded; the returned
            ' collection is not affected.
            UserGroupInfoCol = Nothing
        End Try
    End Function

#End Region
#Region " GetUsers by UserName"

    ''' <summary>
    ''' With no userNameTypes, this looks up non-deleted users whose user_name exactly equals
    ''' username. Otherwise username and userNameTypes are parallel comma lists of search values and
    ''' column names, matched with LIKE, and group-name matches can be added. Each row becomes a
    ''' Collection of user fields, and the language name and login state are joined in.
    ''' </summary>
    Public Function GetUsersByUserName(ByVal username As String, Optional ByVal userNameTypes As String = "") As Collection
        Dim sSql As String
        Dim RsTmp As Collection = New Collection()
        Dim UserInfoCol As New Collection
        Dim GroupNames() As String
        Dim DisName() As String
        Dim j As Integer
        Dim AddUnion As Boolean  'used to determine whether we need to select from more than one table
        Dim JustGroups As Boolean 'if just searching by group, no need to select on users too.
        Dim dsTmp As IDataReader = Nothing
        Dim aParams As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)

        AddUnion = False
        JustGroups = False


        Try
            ' An empty userNameTypes selects the exact-match lookup, which is also the only query
            ' that selects editor_options.
            If (userNameTypes = "") Then

                sSql = "SELECT " & _
                "u.user_name, u.first_name, u.last_name, u.user_pwd, u.user_id, u.editor_options, u.email_address1, u.disable_messaging, u.language, language_type.language_name, ua.login_identification," & _
                "u.user_domain, u.user_path,u.membership_user,u.login_attempts, display_name, signature, avatar, accepted_terms, u.VerifyGUID,u.latitude, u.longitude, u.address, u.date_created " & _
                "FROM users u " & _
                "INNER JOIN language_type ON language_type.language_id = u.language " & _
                "LEFT JOIN user_authentication_state_tbl ua on u.user_id = ua.user_id " & _
                "WHERE user_name=@user_name " & _
                " AND u.user_deleted = 0"
                ' A Nothing username is bound as an empty string, so the query runs and matches
                ' only users with an empty name.
                aParams.Add(New SqlClient.SqlParameter("@user_name", SqlDbType.NVarChar) With {.Value = If(username, "")})
            Else

                ' Value i of username pairs with column i of userNameTypes. For example, "Ann,Lee"
                ' with "first_name,last_name" searches first_name for Ann and last_name for Lee.
                GroupNames = username.Split(",")
                DisName = userNameTypes.Split(",")
                sSql = "SELECT " & _
                "u.user_name, u.first_name, u.last_name, u.user_pwd, u.user_id, u.email_address1, u.disable_messaging, u.language, language_type.language_name, ua.login_identification," & _
                "u.user_domain, u.user_path,u.membership_user,u.login_attempts, display_name, signature, avatar, accepted_terms, u.VerifyGUID ,u.latitude, u.longitude, u.address, u.date_created  FROM users u " & _
                "INNER JOIN language_type ON language_type.language_id = u.language " & _
                "LEFT JOIN user_authentication_state_tbl ua on u.user_id = ua.user_id " & _
                "WHERE "

                ' Each non-empty column adds an "X Like @searchJ AND " term whose value is wrapped
                ' in % for a contains match. Empty column entries are skipped, and the loop stops
                ' at the first "usergroup_name" entry, so entries after it are ignored.
                For j = 0 To DisName.GetUpperBound(0)
                    If DisName(j) = "usergroup_name" Then
                        JustGroups = True
                        Exit For
                    ElseIf DisName(j) <> "" Then
                        ' The column name is bracket-quoted rather than bound, because SQL
                        ' parameters cannot stand for identifiers; only the search value is a
                        ' parameter.
                        sSql = sSql & QuoteSearchColumnName(DisName(j)) & " Like @search" & j & " AND "
                        aParams.Add(New SqlClient.SqlParameter("@search" & j, SqlDbType.NVarChar) With {.Value = "%" & GroupNames(j) & "%"})
                        AddUnion = True
                    End If
                Next
                ' This fixed clause consumes the trailing AND left by the last term. For
                ' "first_name,last_name" the WHERE becomes "[first_name] Like @search0 AND
                ' [last_name] Like @search1 AND language_type... AND u.membership_user = 0". With
                ' no usable terms, it returns all non-deleted, non-membership users.
                sSql = sSql & "  language_type.language_id = u.language AND u.user_deleted = 0 AND u.membership_user = 0"

                ' When a group search was requested, the group query is appended with UNION if
                ' column terms exist, which also removes duplicate rows. Otherwise the user query
                ' is discarded and only the group query runs.
                If JustGroups = True Then
                    If AddUnion = True Then
                        sSql = sSql & " UNION "
                    Else
                        ' Clearing sSql here drops the user query, since without column terms it
                        ' would only add unfiltered rows.
                        sSql = ""
                    End If
                    sSql = sSql & "SELECT " & _
                "u.user_name, u.first_name, u.last_name, u.user_pwd, u.user_id,u.email_address1, u.disable_messaging, u.language,language_type.language_name, ua.login_identification," & _
                "u.user_domain, u.user_path,u.membership_user, u.login_attempts, display_name, signature, avatar, accepted_terms, u.VerifyGUID, u.latitude, u.longitude, u.address, u.date_created " & _
                " FROM users u " & _
                " INNER JOIN user_to_group_tbl ON user_to_group_tbl.user_id = u.user_id " & _
                "INNER JOIN usergroups ON user_to_group_tbl.usergroup_id=usergroups.usergroup_id " & _
                " INNER JOIN language_type ON language_type.language_id = u.language " & _
                "LEFT JOIN user_authentication_state_tbl ua ON u.user_id = ua.user_id " & _
                "WHERE usergroups.usergroup_name Like @groupName" & _
                " AND u.user_deleted = 0 AND u.membership_user = 0"

                    ' After Exit For, j still points at the "usergroup_name" entry, so the group
                    ' search value is the name at that same position. For
                    ' "first_name,usergroup_name" with "Ann,Editors", the group value is built
                    ' from "Editors".
                    aParams.Add(New SqlClient.SqlParameter("@groupName", SqlDbType.NVarChar) With {.Value = "%" & EkFunctions.GetDbString(GroupNames(j), -1, True) & "%"})
                End If

            End If
            ' Unlike the other methods, this query runs through the base class, which returns an
            ' open reader. The reader is closed in Finally below.
            dsTmp = MyBase.ExecSQLReturnDR(sSql, aParams)
            While (dsTmp.Read())
                UserInfoCol.Add(CType(dsTmp("user_name"), String), "UserName", Nothing, Nothing)
                UserInfoCol.Add(CType(dsTmp("first_name"), String), "FirstName", Nothing, Nothing)
                UserInfoCol.Add(CType(dsTmp("Last_name"), String), "LastName", Nothing, Nothing)
                UserInfoCol.Add(CType(dsTmp("user_pwd"), String), "Password", Nothing, Nothing)
                UserInfoCol.Add(Convert.ToInt64(dsTmp("user_id")), "UserID", Nothing, Nothing)
                ' The search queries do not select editor_options, so "EditorOptions" is set to an
                ' empty string to keep the same keys in both paths.
                If userNameTypes <> "" Then
                    UserInfoCol.Add("", "EditorOptions", Nothing, Nothing)
                Else
                    UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("editor_options")), "EditorOptions", Nothing, Nothing)
                End If
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("email_address1")), "EmailAddr1", Nothing, Nothing)
                If IsDBNull(dsTmp("disable_messaging")) Then UserInfoCol.Add(0, "DisableMsg", Nothing, Nothing) Else UserInfoCol.Add(CType(dsTmp("disable_messaging"), Integer), "DisableMsg", Nothing, Nothing)
                UserInfoCol.Add(CType(dsTmp("language"), Integer), "Language", Nothing, Nothing)
                UserInfoCol.Add(CType(dsTmp("language_name"), String), "LanguageName", Nothing, Nothing)
                ' Users with no row in user_authentication_state_tbl get NULL from the LEFT JOIN,
                ' which is stored as LoginNumber 0.
                If IsDBNull(dsTmp("login_identification")) Then UserInfoCol.Add(0, "LoginNumber", Nothing, Nothing) Else UserInfoCol.Add(CType(dsTmp("login_identification"), Integer), "LoginNumber", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("user_domain")), "Domain", Nothing, Nothing)
                If UserInfoCol("Domain") = "" Then
                    UserInfoCol.Add(CType(UserInfoCol("UserName"), String), "DisplayUserName", Nothing, Nothing)
                Else
                    UserInfoCol.Add(CType(UserInfoCol("UserName"), String) & "@" & CType(UserInfoCol("Domain"), String), "DisplayUserName", Nothing, Nothing)
                End If
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("user_path")), "UserPath", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbWholeNumber(dsTmp("membership_user")), "MemberShipUser", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbWholeNumber(dsTmp("login_attempts")), "LoginAttempts", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("display_name")), "DisplayName", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("signature")), "Signature", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("address")), "Address", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbDecimal(dsTmp("longitude")), "Longitude", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbDecimal(dsTmp("latitude")), "Latitude", Nothing, Nothing)
                ' A NULL accepted_terms is read as False, so "AcceptedTerms" always holds a
                ' Boolean.
                If Not IsDBNull(dsTmp("accepted_terms")) Then
                    UserInfoCol.Add(CType(dsTmp("accepted_terms"), Boolean), "AcceptedTerms", Nothing, Nothing)
                Else
                    UserInfoCol.Add(False, "AcceptedTerms")
                End If

                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("avatar")), "Avatar", Nothing, Nothing)
                UserInfoCol.Add(EkFunctions.ReadDbString(dsTmp("VerifyGUID")), "UserGUID", Nothing, Nothing)

                ' When date_created is present, "DisplayDateCreated" is formatted using the
                ' content language and the request user's time zone. When it is NULL, both date
                ' keys hold empty strings, so callers must handle a String where a date is
                ' otherwise expected.
                If Not IsDBNull(dsTmp("date_created")) Then
                    UserInfoCol.Add(EkFunctions.ReadDbDate(dsTmp("date_created")), "DateCreated", Nothing, Nothing)
                    UserInfoCol.Add(EkFunctions.FormatDisplayDate(UserInfoCol("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated", Nothing, Nothing)
                Else
                    UserInfoCol.Add("", "DateCreated", Nothing, Nothing)
                    UserInfoCol.Add("", "DisplayDateCreated", Nothing, Nothing)
                End If

                RsTmp.Add(UserInfoCol, Nothing, Nothing, Nothing)
                UserInfoCol = New Collection
            End While
            Return RsTmp
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            ' The reader is closed here on success and on failure, because it is not wrapped in a
            ' Using block.
            If Not (IsNothing(dsTmp)) Then
                dsTmp.Close()
                dsTmp = Nothing
            End If
            UserInfoCol = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Wraps each dot-separated part of a column name in square brackets after trimming it. For
    ''' example, " u.first_name " becomes "[u].[first_name]".
    ''' </summary>
    Private Shared Function QuoteSearchColumnName(ByVal columnName As String) As String
        Dim parts() As String = columnName.Trim().Split("."c)
        For i As Integer = 0 To parts.GetUpperBound(0)
            ' Each ] is doubled, so a name containing ] stays inside its own brackets; "a]b"
            ' becomes "[a]]b]".
            parts(i) = "[" & parts(i).Trim().Replace("]", "]]") & "]"
        Next
        Return String.Join(".", parts)
    End Function

#End Region

#Region " GetUserIdFromEmailAddress"

    ''' <summary>
    ''' Given an email address, will return a users id if a user can be found.
    ''' </summary>
    ''' <param name="emailAddress">The user to look up.</param>
    ''' <returns>Returns an ID for the user with the given email address if a user can be found.
    ''' If no user is found, will return 0.</returns>
    Public Function GetUserIdFromEmailAddress(ByVal emailAddress As String) As Long
        ' Stays 0 when no row matches or when the value cannot be parsed as a Long.
        Dim returnValue As Long = 0


        Try
            Dim sSql As String
            sSql = "SELECT user_id  FROM users "
            sSql += " WHERE "
            sSql += "user_deleted = 0 "
            ' The address may match any of the three email columns of a non-deleted user, compared
            ' by the database's own equality rules.
            sSql += " AND ( email_address1 = @email_address "
            sSql += " OR email_address2 = @email_address "
            sSql += " OR email_address3 = @email_address ) "


            Using SqlConn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using SqlCmd As New SqlClient.SqlCommand(sSql, SqlConn)

                    SqlCmd.CommandType = CommandType.Text

                    SqlCmd.Parameters.Add("@email_address", SqlDbType.NVarChar).Value = emailAddress

                    SqlConn.Open()
                    Using SqlDR As SqlClient.SqlDataReader = SqlCmd.ExecuteReader
                        ' Only the first row is read. With no ORDER BY, which user is returned
                        ' when several share the address depends on the database's row order.
                        If (SqlDR.Read()) Then
                            ' The column value is passed to TryParse as a string, and the parsed
                            ' number is written to returnValue.
                            Long.TryParse(SqlDR("user_id"), returnValue)
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function
#End Region
#End Region

End Class
