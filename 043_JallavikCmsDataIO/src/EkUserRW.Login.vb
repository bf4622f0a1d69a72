Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common

Imports System.Runtime.InteropServices
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.DataAccess
Imports Jallavik.Cms.Extensibility

Partial Public Class EkUserRW
    Inherits EkDataAccess

    ''' <summary>
    ''' Looks up every group row whose name equals UserGroupName exactly and returns them as a
    ''' Collection of per-row Collections, each keyed UserGroupID, UserGroupName, UserGroupDomain,
    ''' UserGroupPath and MemberShipGroup. A name that matches nothing yields an empty outer
    ''' Collection rather than Nothing.
    ''' </summary>
    Public Function GetUserGroupsByName(ByVal UserGroupName As String) As Collection
        Dim sSql As String
        Dim cResult As New Collection
        Dim cUsrGrp As New Collection

        Try
            sSql = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain, usergroups.usergroup_path, usergroups.membership_group "
            sSql = sSql & "From usergroups WHERE usergroups.usergroup_name = @usergroup_name"
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    ' The name is bound as an NVarChar parameter, so quotes or other characters in
                    ' a group name are matched literally instead of becoming part of the SQL text.
                    command.Parameters.Add("@usergroup_name", SqlDbType.NVarChar).Value = UserGroupName
                    connection.Open()

                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader()
                        While dr.Read
                            ' usergroup_id is widened to Int64, and usergroup_name and
                            ' membership_group are cast directly, so a NULL in either of those two
                            ' columns raises a cast error; domain and path go through ReadDbString
                            ' instead.
                            cUsrGrp.Add(Convert.ToInt64(dr("usergroup_id")), "UserGroupID")
                            cUsrGrp.Add(CType(dr("usergroup_name"), String), "UserGroupName")
                            cUsrGrp.Add(EkFunctions.ReadDbString(dr("usergroup_domain")), "UserGroupDomain")
                            cUsrGrp.Add(EkFunctions.ReadDbString(dr("usergroup_path")), "UserGroupPath")
                            cUsrGrp.Add(CType(dr("membership_group"), Integer), "MemberShipGroup")
                            cResult.Add(cUsrGrp)
                            ' A fresh Collection is started for the next row. Reusing the same one
                            ' would make every entry in cResult share one object, and the second
                            ' Add of a key such as "UserGroupID" would fail as a duplicate key.
                            cUsrGrp = New Collection
                        End While
                    End Using
                End Using
            End Using
            Return cResult
        Catch ex As Exception
            ' Errors are handed to EkException.ThrowException; the caller gets the Return Nothing
            ' after it only if that call returns.
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            cUsrGrp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes every users_pref_tbl row for one user. A userID of 0 is refused up front with an
    ''' exception; 0 is also the id AddUserPreferences passes to GetUsersPreferences when it fetches
    ''' default preferences.
    ''' </summary>
    Public Function DeleteUserPreferences(ByVal ConfStr As String, ByVal userID As Long, ByRef ErrString As Object) As Boolean
        Dim sSql As String
        Dim success = True

        Try
            If (userID = 0) Then Throw (New Exception("The CMS preferences can not be removed."))

            sSql = "DELETE FROM users_pref_tbl WHERE user_id = @user_id "

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)

                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userID
                    connection.Open()
                    command.ExecuteNonQuery()

                End Using
            End Using

            success = False
            Return success
        Catch ex As System.Exception
            EkException.ThrowException(ex)
            Return success
        End Try
    End Function

    ''' <summary>
    ''' Writes one user's preferences through the cms_UpdateUserPreferences stored procedure. A
    ''' recognised key that is present in cPreferences becomes its parameter value, and an absent
    ''' key is sent as DBNull. The procedure therefore receives the same full parameter list
    ''' whichever keys the caller supplied.
    ''' </summary>
    Public Function UpdateUserPreferences(ByVal userID As Long, ByVal cPreferences As Collection) As Boolean
        Dim sSql As String
        Dim RaiseEvent_Total As Boolean
        Dim folderid As String = ""

        Try

            ' folderid is the one key that never goes to DBNull. A missing key and the value "-1"
            ' both leave folderid as the empty string, so {"folderid":"-1"} and an empty
            ' Collection send the same @folderid of "".
            If EkFunctions.DoesKeyExist(cPreferences, "folderid") Then
                If cPreferences.Item("folderid") <> "-1" Then
                    folderid = cPreferences.Item("folderid")
                End If
            End If

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand("cms_UpdateUserPreferences", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userID

                    If EkFunctions.DoesKeyExist(cPreferences, "width") Then
                        command.Parameters.Add("@width", SqlDbType.NVarChar).Value = CType(cPreferences.Item("width"), String)
                    Else
                        command.Parameters.Add("@width", SqlDbType.NVarChar).Value = DBNull.Value
                    End If

                    If EkFunctions.DoesKeyExist(cPreferences, "height") Then
                        command.Parameters.Add("@height", SqlDbType.NVarChar).Value = CType(cPreferences.Item("height"), String)
                    Else
                        command.Parameters.Add("@height", SqlDbType.NVarChar).Value = DBNull.Value
                    End If

                    If EkFunctions.DoesKeyExist(cPreferences, "template") Then
                        command.Parameters.Add("@template", SqlDbType.NVarChar).Value = CType(cPreferences.Item("template"), String)
                    Else
                        command.Parameters.Add("@template", SqlDbType.NVarChar).Value = DBNull.Value
                    End If

                    If EkFunctions.DoesKeyExist(cPreferences, "dispborders") Then
                        command.Parameters.Add("@dispborders", SqlDbType.NVarChar).Value = CType(cPreferences.Item("dispborders"), String)
                    Else
                        command.Parameters.Add("@dispborders", SqlDbType.NVarChar).Value = DBNull.Value
                    End If

                    If EkFunctions.DoesKeyExist(cPreferences, "disptitletext") Then
                        command.Parameters.Add("@disptitletext", SqlDbType.NVarChar).Value = CType(cPreferences.Item("disptitletext"), String)
                    Else
                        command.Parameters.Add("@disptitletext", SqlDbType.NVarChar).Value = DBNull.Value
                    End If

                    ' pagesize is converted with CType to Integer before binding. A value such as
                    ' "20" becomes 20, while a non-numeric string throws an InvalidCastException
                    ' that lands in the Catch below.
                    If EkFunctions.DoesKeyExist(cPreferences, "pagesize") Then
                        command.Parameters.Add("@pagesize", SqlDbType.Int).Value = CType(cPreferences.Item("pagesize"), Integer)
                    Else
                        command.Parameters.Add("@pagesize", SqlDbType.Int).Value = DBNull.Value
                    End If

                    command.Parameters.Add("@folderid", SqlDbType.NVarChar).Value = folderid

                    If EkFunctions.DoesKeyExist(cPreferences, "forcesetting") Then
                        command.Parameters.Add("@forcesetting", SqlDbType.NVarChar).Value = CType(cPreferences.Item("forcesetting"), String)
                    Else
                        command.Parameters.Add("@forcesetting", SqlDbType.NVarChar).Value = DBNull.Value
                    End If

                    ' The connection opens only after every parameter is built, so a bad value
                    ' found while building them fails before any database work starts.
                    connection.Open()
                    command.ExecuteNonQuery()

                End Using
            End Using

            RaiseEvent_Total = False
            Return RaiseEvent_Total
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Creates the preference row for a new user by copying the defaults that
    ''' GetUsersPreferences(0) returns under "DefaultPreferences" and passing them to
    ''' cms_AddUserPreferences. Every key read below except pagesize must be in that Collection,
    ''' because indexing a Visual Basic Collection by a missing key throws.
    ''' </summary>
    Public Function AddUserPreferences(ByVal userID As Long) As Boolean

        Dim RetColl As New Collection
        Dim cPreferences As Collection
        Dim RaiseEvent_Total As Boolean
        Dim pagesize As Integer = 0

        Try
            cPreferences = CType(Me.GetUsersPreferences(0)("DefaultPreferences"), Collection)

            ' pagesize falls back to the request's PagingSize when the defaults lack it. For
            ' example, defaults without "pagesize" and a PagingSize of 50 produce @pagesize = 50.
            If (cPreferences.Contains("pagesize")) Then
                pagesize = Convert.ToInt32(cPreferences("pagesize")).ToString()
            Else
                pagesize = Me.m_RequestInfo.PagingSize
            End If

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand("cms_AddUserPreferences", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userID
                    ' Default values are bound as they stand, with no DBNull substitution for
                    ' missing keys as in UpdateUserPreferences.
                    command.Parameters.Add("@width", SqlDbType.NVarChar).Value = cPreferences("width")
                    command.Parameters.Add("@height", SqlDbType.NVarChar).Value = cPreferences("height")
                    command.Parameters.Add("@folderid", SqlDbType.NVarChar).Value = cPreferences("folderid")
                    command.Parameters.Add("@template", SqlDbType.NVarChar).Value = cPreferences("template")
                    command.Parameters.Add("@dispborders", SqlDbType.NVarChar).Value = cPreferences("dispborders")
                    command.Parameters.Add("@disptitletext", SqlDbType.NVarChar).Value = cPreferences("disptitletext")
                    command.Parameters.Add("@pagesize", SqlDbType.Int).Value = pagesize
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using

            RaiseEvent_Total = False
            Return RaiseEvent_Total
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Counts users that are not deleted and not membership users, leaving out the one user_id
    ''' equal to UserGroups.BuiltIn. COUNT(*) always yields one row, so ExecuteScalar returns a
    ''' number even when no user qualifies.
    ''' </summary>
    Public Function GetTotalUsersNumberV4() As Integer
        Dim sSql As String = ""
        Dim totalCount As Integer = 0
        Try
            sSql = "select count(*) as usercount from users where user_deleted=0 AND membership_user <> 1 and user_id<> @user_id "
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)

                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserGroups.BuiltIn
                    connection.Open()
                    totalCount = Convert.ToInt32(command.ExecuteScalar())
                End Using
            End Using
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        ' totalCount starts at 0, so 0 is what comes back if ThrowException returns instead of
        ' rethrowing.
        Return totalCount
    End Function

    ''' <summary>
    ''' Builds a token from a new GUID with its separators stripped. The default GUID text is 36
    ''' characters in 8-4-4-4-12 hex groups, so removing the four hyphens leaves 32 hex characters.
    ''' </summary>
    Public Function CreateAuthenticationToken() As String
        Return System.Guid.NewGuid().ToString().Replace("{", "").Replace("}", "").Replace("-", "")
    End Function

    ''' <summary>
    ''' Tokens expire four hours after creation, measured in UTC. ValidateUser and LogInUserv2_0
    ''' compare the stored expiry against Date.UtcNow, so both sides use the same clock.
    ''' </summary>
    Public Function CreateAuthenticationTokenExpiration() As DateTime
        Return Date.UtcNow.AddHours(4)
    End Function

    ''' <summary>
    ''' Stores a user's token and expiry in user_authentication_state_tbl. The row for userId is
    ''' updated if it exists and inserted otherwise, so callers need not know whether the user
    ''' already has a state row. There is no Try here, so database errors go straight to the caller.
    ''' </summary>
    Public Sub SetAuthenticationToken(ByVal userId As Int64, ByVal authenticationToken As String, ByVal expires As DateTime)
        Dim sSql As String = " IF EXISTS (SELECT 'x' FROM user_authentication_state_tbl WHERE user_id = @userId)  BEGIN  " & _
               vbTab & "update user_authentication_state_tbl   " & _
               vbTab & "set authentication_token = @authenticationToken  " & _
               vbTab & ",authentication_token_expire = @authenticationTokenExpires  " & _
               vbTab & "where user_id = @userId  END  " & _
               "ELSE  BEGIN  " & _
               vbTab & "insert into user_authentication_state_tbl (user_id,authentication_token,authentication_token_expire)  " & _
               vbTab & "values (@userId,@authenticationToken,@authenticationTokenExpires)  END "

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(sSql, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@authenticationToken", SqlDbType.NVarChar).Value = authenticationToken
                command.Parameters.Add("@authenticationTokenExpires", SqlDbType.DateTime).Value = expires
                command.Parameters.Add("@userId", SqlDbType.BigInt).Value = userId
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Checks a user's credentials and returns their id, login identification and a current
    ''' authentication token. When a domain is given, the SQL also filters by user_domain but the
    ''' password hash is not checked; without a domain, the stored hash must verify against
    ''' password. Nothing is caught here, so database errors reach the caller directly.
    ''' </summary>
    Public Function ValidateUser(ByVal username As String, ByVal password As String, ByVal domain As String) As UserData
        Dim sSql As String = ""
        Dim returnedHash As String = ""
        Dim returnData As New UserData

        sSql = "SELECT u.user_id, ua.login_identification, ua.authentication_token, ua.authentication_token_expire, u.user_pwd " & _
                "FROM users u LEFT JOIN user_authentication_state_tbl ua ON u.user_id = ua.user_id " & _
                "WHERE u.user_name = @user_name "

        ' The domain clause and its parameter are added under the same Len(domain) > 0 test, so
        ' the SQL never references @user_domain without a value bound to it.
        If Len(domain) > 0 Then
            sSql = sSql & "AND user_domain= @user_domain "
        End If
        sSql = sSql & "AND user_deleted = @user_deleted "

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(sSql, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = username
                command.Parameters.Add("@user_deleted", SqlDbType.Int).Value = 0
                If Len(domain) > 0 Then
                    command.Parameters.Add("@user_domain", SqlDbType.NVarChar).Value = domain
                End If

                connection.Open()
                Using dr As SqlClient.SqlDataReader = command.ExecuteReader()
                    ' Only the first matching row is read. If no user matches, returnData comes
                    ' back with none of its fields set by this method.
                    If (dr.Read) Then
                        returnedHash = EkFunctions.ReadDbString(dr("user_pwd"))
                        If String.IsNullOrEmpty(domain) Then
                            Dim isMatch As Boolean = Common.EkFunctions.VerifyHash(returnedHash, password)
                            If isMatch = False Then
                                ' On a hash mismatch the unfilled returnData is returned at once,
                                ' before Id or the token fields are read. A caller therefore gets
                                ' the same result for "no such user" and "wrong password".
                                Return returnData
                            End If
                        End If

                        returnData.Id = CType(dr("user_id"), Long)
                        ' The login_identification and token columns come from the LEFT JOIN and
                        ' are NULL for users without a state row, which is why they go through the
                        ' ReadDb helpers rather than direct casts.
                        returnData.LoginIdentification = EkFunctions.ReadDbWholeNumber(dr("login_identification")).ToString
                        returnData.AuthenticationTokenExpires = EkFunctions.ReadDbDate(dr("authentication_token_expire"))
                        returnData.AuthenticationToken = EkFunctions.ReadDbString(dr("authentication_token"))

                        'do we have a user
                        If returnData.Id > 0 Then

                            'do we need a new token?
                            If String.IsNullOrEmpty(returnData.AuthenticationToken) OrElse Date.UtcNow > returnData.AuthenticationTokenExpires Then
                                ' A token is replaced only when it is missing or past its expiry;
                                ' a still-valid token is returned unchanged. For example, a token
                                ' expiring at 14:00 UTC is kept at 13:59, but at 14:01 a new one
                                ' expiring at 18:01 is created and written through
                                ' SetAuthenticationToken.
                                returnData.AuthenticationToken = CreateAuthenticationToken()
                                returnData.AuthenticationTokenExpires = CreateAuthenticationTokenExpiration()
                                SetAuthenticationToken(returnData.Id, returnData.AuthenticationToken, returnData.AuthenticationTokenExpires)
                            End If
                        End If
                    End If
                End Using
            End Using
        End Using
        Return (returnData)
    End Function

    ''' <summary>
    ''' Logs a user in and returns a Hashtable of profile fields, the login number and, for most
    ''' users, an authentication token. A failed check returns an empty Hashtable after raising
    ''' login_attempts, while a lock-out throws. Each follow-up write opens its own SqlConnection
    ''' because the first connection is still occupied by the open reader dr.
    ''' </summary>
    Public Function LogInUserv2_0(ByVal username As String, ByVal password As String, ByVal UniqueNumber As Integer, Optional ByVal Domain As String = "", Optional ByVal ForceLogin As Boolean = False) As Hashtable
        Dim sSql As String = ""
        Dim returnedHash As String = ""
        Dim userID As Int64
        Dim uniqueNum As String = ""
        Dim attempts As Int16 = 0
        Dim colRes As Hashtable
        Dim authenticationToken As String
        Dim authenticationTokenExpires As DateTime
        Dim okToLogIn As Boolean = False

        Try


            ' The LEFT JOIN keeps users who have no user_authentication_state_tbl row; their token
            ' and login_identification columns then read as NULL.
            sSql = "SELECT u.user_id, u.user_pwd, u.first_name, u.last_name, u.membership_user, " & _
                   "ua.login_identification, u.login_attempts, u.description, u.editor_options, u.display_name, " & _
                   "u.signature, u.avatar, u.accepted_terms, u.last_password_change, " & _
                   "ua.authentication_token, ua.authentication_token_expire " & _
                   "FROM users u LEFT JOIN user_authentication_state_tbl ua ON u.user_id = ua.user_id  " & _
                   "WHERE u.user_name = @user_name "

            If Len(Domain) > 0 Then
                sSql = sSql & "AND user_domain= @user_domain "
            End If
            sSql = sSql & "AND user_deleted = @user_deleted "
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userID
                    command.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = username
                    command.Parameters.Add("@user_deleted", SqlDbType.Int).Value = 0
                    If Len(Domain) > 0 Then
                        command.Parameters.Add("@user_domain", SqlDbType.NVarChar).Value = Domain
                    End If
                    connection.Open()
                    colRes = New Hashtable
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader()

                        If (dr.Read) Then
                            returnedHash = EkFunctions.ReadDbString(dr("user_pwd"))
                            ' Without a domain, the hash must verify unless ForceLogin is set.
                            ' With a domain, finding the row alone succeeds, so no password is
                            ' checked for domain logins.
                            If String.IsNullOrEmpty(Domain) Then
                                If ForceLogin Then
                                    okToLogIn = True
                                Else
                                    okToLogIn = Common.EkFunctions.VerifyHash(returnedHash, password)
                                End If
                            Else
                                okToLogIn = True
                            End If
                            If okToLogIn Then
                                userID = CType(dr("user_id"), Long)
                                authenticationToken = EkFunctions.ReadDbString(dr("authentication_token"))
                                authenticationTokenExpires = EkFunctions.ReadDbDate(dr("authentication_token_expire"))
                                colRes.Add("UserID", userID)
                                colRes.Add("UserName", EkFunctions.ReadDbString(dr("first_name")) & " " & EkFunctions.ReadDbString(dr("last_name")))
                                colRes.Add("IsMembership", EkFunctions.ReadDbWholeNumber(dr("membership_user")))
                                colRes.Add("EditorOptions", EkFunctions.ReadDbString(dr("editor_options")))
                                colRes.Add("DisplayName", EkFunctions.ReadDbString(dr("display_name")))
                                colRes.Add("Signature", EkFunctions.ReadDbString(dr("signature")))
                                colRes.Add("LastPasswordChangeDate", EkFunctions.ReadDbDate(dr("last_password_change")))

                                ' accepted_terms is nullable. NULL is reported as False instead of
                                ' being cast, because casting DBNull to Boolean would throw.
                                If Not (IsDBNull(dr("accepted_terms"))) Then
                                    colRes.Add("AcceptedTerms", CType(dr("accepted_terms"), Boolean))
                                Else
                                    colRes.Add("AcceptedTerms", False)
                                End If
                                colRes.Add("Avatar", EkFunctions.ReadDbString(dr("avatar")))
                                uniqueNum = EkFunctions.ReadDbWholeNumber(dr("login_identification"))
                                attempts = EkFunctions.ReadDbWholeNumber(dr("login_attempts"))
                                ' A LoginAttempts of -1 turns this check off, and -2 locks every
                                ' non-membership user outright. Any other value locks once the
                                ' stored attempts reach it: with a limit of 3 and 3 stored
                                ' attempts, this throws even for a correct password. The inner
                                ' "account locked" exception is what the Catch below looks for.
                                If m_RequestInfo.LoginAttempts <> -1 Then
                                    If m_RequestInfo.LoginAttempts = -2 Then
                                        If colRes("IsMembership") = 0 Then
                                            Throw (New Exception((New EkMessageHelper(m_RequestInfo)).GetMessage("msg:account locked"), New Exception("account locked")))
                                        End If
                                    ElseIf attempts >= m_RequestInfo.LoginAttempts Then
                                        Throw (New Exception((New EkMessageHelper(m_RequestInfo)).GetMessage("msg:account locked"), New Exception("account locked")))
                                    End If

                                End If
                                ' For this one user id, the login number is forced to 888888. The
                                ' user-table update, the HashFolder delete and the token handling
                                ' below are all skipped, so the result has no AuthenticationToken
                                ' key.
                                If userID = 888888888 Then
                                    'always logged in as CMS User
                                    UniqueNumber = 888888
                                Else
                                    Dim successLoginIdentification As Boolean = False
                                    ' When the stored description equals ClientTellaraGUID and a
                                    ' nonzero login number is stored, that stored number replaces
                                    ' the caller's UniqueNumber. Only the last login date and the
                                    ' attempt counter are then reset.
                                    If String.Compare(EkFunctions.ReadDbString(dr("description")), m_RequestInfo.ClientTellaraGUID) = 0 AndAlso uniqueNum <> 0 Then
                                        UniqueNumber = uniqueNum
                                        'cms login
                                        sSql = "UPDATE users SET last_login_date = GETUTCDATE() ,login_attempts = 0 WHERE user_id = @user_id "
                                        successLoginIdentification = True
                                    Else
                                        'non cms login - must remove old hash folder
                                        sSql = "UPDATE users SET last_login_date = GETUTCDATE() , login_attempts = 0 "
                                        ' String.Compare(x, "") > 0 holds for any non-empty
                                        ' string, so description is overwritten only when
                                        ' ClientTellaraGUID has non-blank content after trimming.
                                        If (String.Compare(m_RequestInfo.ClientTellaraGUID.Trim, "") > 0) Then
                                            sSql = sSql & ", description = @description "
                                        End If
                                        ' The same batch then writes the caller's UniqueNumber to
                                        ' login_identification, updating the user's state row or
                                        ' inserting one if none exists.
                                        sSql = sSql & " WHERE user_id = @user_id; " & _
                                        " IF EXISTS (SELECT 'x' FROM user_authentication_state_tbl WHERE user_id = @user_id)  BEGIN  " & _
                                               vbTab & "update user_authentication_state_tbl   " & _
                                               vbTab & "set login_identification = @login_identification  " & _
                                               vbTab & "where user_id = @user_id  END  " & _
                                               "ELSE  BEGIN  " & _
                                               vbTab & "insert into user_authentication_state_tbl (user_id,login_identification)  " & _
                                               vbTab & "values (@user_id,@login_identification)  " & _
                                               "END "


                                        Using connection2 As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)

                                            ' HashFolder rows for the incoming UniqueNumber are
                                            ' deleted before that number is recorded as the user's
                                            ' login identification. Adding the parameter after
                                            ' Open still works, because it only has to exist
                                            ' before ExecuteNonQuery.
                                            Using command2 As New SqlClient.SqlCommand("DELETE FROM HashFolder WHERE  LoginNumber= @LoginNumber", connection2)
                                                command2.CommandType = CommandType.Text
                                                connection2.Open()
                                                command2.Parameters.Add("@LoginNumber", SqlDbType.Int).Value = UniqueNumber
                                                command2.ExecuteNonQuery()
                                            End Using
                                        End Using
                                    End If

                                    Using connection2 As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                                        Using command2 As New SqlClient.SqlCommand(sSql, connection2)
                                            command2.CommandType = CommandType.Text

                                            connection2.Open()
                                            ' Parameters are added to match whichever SQL text was
                                            ' built. @description and @login_identification appear
                                            ' only in the second branch's SQL, while @user_id
                                            ' appears in both.
                                            If Not successLoginIdentification Then
                                                If (String.Compare(m_RequestInfo.ClientTellaraGUID.Trim, "") > 0) Then
                                                    command2.Parameters.Add("@description", SqlDbType.NVarChar).Value = m_RequestInfo.ClientTellaraGUID
                                                End If
                                                command2.Parameters.Add("@login_identification", SqlDbType.Int).Value = UniqueNumber
                                            End If
                                            ' user_id is taken from colRes, which holds the same
                                            ' value as userID read from the row above.
                                            command2.Parameters.Add("@user_id", SqlDbType.BigInt).Value = colRes("UserID")
                                            command2.ExecuteNonQuery()
                                        End Using
                                    End Using

                                    'create new authentication token if necessary
                                    If String.IsNullOrEmpty(authenticationToken) OrElse Date.UtcNow > authenticationTokenExpires OrElse successLoginIdentification = False Then

                                        authenticationToken = CreateAuthenticationToken()
                                        authenticationTokenExpires = CreateAuthenticationTokenExpiration()
                                        SetAuthenticationToken(userID, authenticationToken, authenticationTokenExpires)

                                    End If
                                    colRes.Add("AuthenticationToken", authenticationToken)
                                    colRes.Add("AuthenticationTokenExpires", authenticationTokenExpires)

                                End If

                                ' LoginNumber is added for every successful login, including the
                                ' fixed-number user, and reflects any reuse of the stored number
                                ' above.
                                colRes.Add("LoginNumber", UniqueNumber)
                            End If
                        End If

                        ' On failure, the user is looked up again by name alone, without the
                        ' domain filter, to read the stored attempt count and id. If no row
                        ' matches, userID stays 0 and nothing is written.
                        If Not okToLogIn Then
                            'update login attempts
                            sSql = " SELECT login_attempts, user_id FROM users WHERE user_name = @user_name "
                            sSql = sSql & " AND user_deleted = @user_deleted"
                            Using connection2 As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                                Using command2 As New SqlClient.SqlCommand(sSql, connection2)
                                    command2.CommandType = CommandType.Text
                                    connection2.Open()
                                    command2.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = username
                                    command2.Parameters.Add("@user_deleted", SqlDbType.Int).Value = 0
                                    Using dr2 As SqlClient.SqlDataReader = command2.ExecuteReader()
                                        If (dr2.Read) Then
                                            attempts = EkFunctions.ReadDbWholeNumber(dr2("login_attempts"))
                                            userID = EkFunctions.ReadDbLongNumber(dr2("user_id"), 0)
                                        End If
                                    End Using
                                End Using
                            End Using
                            sSql = ""
                            ' With a positive limit, a user who has already reached it gets the
                            ' lock message. This exception has no inner exception, so the Catch
                            ' sends it through ThrowException rather than the warning log.
                            If attempts > 0 Then
                                If attempts >= m_RequestInfo.LoginAttempts Then
                                    Throw (New Exception((New EkMessageHelper(m_RequestInfo)).GetMessage("msg:account locked")))
                                End If
                            End If

                            ' Caps the count at 254 before the increment below, so the stored
                            ' value never goes above 255.
                            If attempts > 253 Then
                                attempts = 254
                            End If
                            ' With a LoginAttempts of 5, a stored count of 2 becomes 3 and is
                            ' saved; a stored count of 5 would already have thrown above. And
                            ' evaluates both sides, but neither side has side effects.
                            If userID > 0 And attempts <= m_RequestInfo.LoginAttempts Then
                                attempts = attempts + 1
                                sSql = "UPDATE users SET login_attempts = @login_attempts WHERE user_id = @user_id "
                                sSql = sSql & " AND user_deleted = @user_deleted"
                                Using connection2 As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                                    Using command2 As New SqlClient.SqlCommand(sSql, connection2)
                                        command2.CommandType = CommandType.Text
                                        connection2.Open()
                                        command2.Parameters.Add("@login_attempts", SqlDbType.Int).Value = attempts
                                        command2.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userID
                                        command2.Parameters.Add("@user_deleted", SqlDbType.Int).Value = 0
                                        command2.ExecuteNonQuery()
                                    End Using
                                End Using
                            End If
                        End If

                    End Using
                End Using
            End Using
            ' Execution reaches this line with a filled Hashtable on success, or an empty one
            ' after a failed check that did not throw.
            Return colRes
        Catch ex As Exception

            ' if this is the special message then we only log it as it has no relevance on the server.
            ' the  ashx handler will handle that login attempts can exceeded settins and will reset it as it see fit
            If (Not ex.InnerException Is Nothing) Then
                If (ex.InnerException.Message.ToLowerInvariant() = "account locked") Then
                    ' just log the message and then throw the exception. the rest handles the calling method for this
                    ' method.
                    EkException.LogException(ex, EventLogEntryType.Warning)

                    Throw ex
                End If
            End If

            ' Every other exception, including the failure-path lock message that carries no inner
            ' exception, goes through ThrowException. The Return Nothing after it applies only if
            ' that call returns.
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

End Class
