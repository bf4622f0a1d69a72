' Reads and updates user account data for the CMS. It covers commerce-admin checks through stored
' procedures, a compare-and-set of a user's login number, a lookup that copies one user row into a
' keyed Collection, and the user's preferences split into defaults and personal values. Each
' method opens and disposes its own connection for each statement, so no connection is shared
' between calls. GetUserByUserName calls GetUsersPreferences when asked, and that call opens a
' second connection while the first reader is still open. Errors in the methods with Try blocks go
' to EkException.ThrowException, except the pagesize insert, whose failure is ignored.
Imports System.Data.Common
Imports Jallavik.Cms.Instrumentation
Imports System.Data.SqlClient

Partial Public Class EkUserRW
    Inherits EkDataAccess

    ''' <summary>
    ''' Asks cms_UserIdCommerceAdmin whether the id is a commerce admin and converts the scalar with
    ''' CBool, so a query that returns no row (Nothing) gives False and a nonzero number gives True.
    ''' There is no Try here, so database errors reach the caller directly.
    ''' </summary>
    Public Function IsUserIdCommerceAdmin(ByVal userId As Long) As Boolean
        Dim isCommerceAdmin As Boolean = False

        Using conn As DbConnection = Me.GetDBConnection
            Using comm As DbCommand = Me.GetDBCommand(conn, "cms_UserIdCommerceAdmin")
                comm.Parameters.Add(SqlDbParameter.SqlInParameter("userid", userId, DbType.Int64, 8))
                conn.Open()
                isCommerceAdmin = CBool(comm.ExecuteScalar)
            End Using
        End Using

        Return isCommerceAdmin
    End Function

    ''' <summary>
    ''' Same check as IsUserIdCommerceAdmin, keyed by user name instead of id, with the name
    ''' parameter declared with size 255.
    ''' </summary>
    Public Function IsUserNameCommerceAdmin(ByVal username As String) As Boolean
        Dim isCommerceAdmin As Boolean = False

        Using conn As DbConnection = Me.GetDBConnection
            Using comm As DbCommand = Me.GetDBCommand(conn, "cms_UserNameCommerceAdmin")
                comm.Parameters.Add(SqlDbParameter.SqlInParameter("username", username, DbType.String, 255))
                conn.Open()
                isCommerceAdmin = CBool(comm.ExecuteScalar)
            End Using
        End Using

        Return isCommerceAdmin
    End Function

    ''' <summary>
    ''' Replaces the user's stored login number with UniqueNumber only if the stored number still
    ''' equals OldNumber. Example: stored 5, OldNumber 5, UniqueNumber 9 gives a stored value of 9;
    ''' with OldNumber 4 the count is 0 and nothing changes.
    ''' </summary>
    Public Overloads Sub LogOutUserv2_0(ByVal UserId As Long, ByVal OldNumber As Integer, ByVal UniqueNumber As Integer)
        Dim strSql As String = ""
        Dim userCount As Integer = 0
        Try

            ' This particular id returns at once, so no read or write happens for it.
            If UserId = 888888888 Then
                Return
            End If

            ' Counts rows that match both the user and the old number; a match is the precondition
            ' for the write below.
            strSql = "SELECT count(*) FROM user_authentication_state_tbl ua WHERE ua.user_id = @user_id " & _
                                " AND ua.login_identification = @login_identification "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlComm As New SqlCommand(strSql, connection)
                    sqlComm.CommandType = System.Data.CommandType.Text
                    connection.Open()
                    sqlComm.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    sqlComm.Parameters.Add("@login_identification", SqlDbType.Int).Value = OldNumber
                    userCount = Convert.ToInt32(sqlComm.ExecuteScalar)
                End Using

            End Using

            ' Zero matches means the stored number is not OldNumber, so the state is left as it
            ' is.
            If userCount > 0 Then
                ' The update branch sets every row for this user_id to the new number, and the
                ' insert branch creates a row when none exists for the user.
                strSql = " IF EXISTS (SELECT 'x' FROM user_authentication_state_tbl WHERE user_id = @user_id) " & _
                            " BEGIN " & _
                            " 	update user_authentication_state_tbl  " & _
                            " 	set login_identification = @login_identification " & _
                            " 	where user_id = @user_id " & _
                            " END " & _
                            " ELSE " & _
                            " BEGIN " & _
                            " 	insert into user_authentication_state_tbl (user_id,login_identification) " & _
                            " 	values (@user_id,@login_identification) " & _
                            " END "

                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using sqlComm As New SqlCommand(strSql, connection)
                        sqlComm.CommandType = System.Data.CommandType.Text
                        connection.Open()
                        sqlComm.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                        sqlComm.Parameters.Add("@login_identification", SqlDbType.Int).Value = UniqueNumber
                        sqlComm.ExecuteNonQuery()
                    End Using
                End Using
            End If

        Catch ex As Exception
            ' Any error from either statement is passed to EkException.ThrowException.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a user by name and domain through cms_GetUserByUserName, excluding deleted users,
    ''' and copies the row into a Collection under fixed string keys. If no row comes back, an empty
    ''' Collection is returned rather than Nothing, so callers should test Count or
    ''' Contains("UserID").
    ''' </summary>
    Public Function GetUserByUserName(ByVal username As String, Optional ByVal Domain As String = "", Optional ByVal GetUserPreferences As Boolean = False) As Collection
        Dim User As New Collection
        Dim Preferences As New Collection
        Dim UserId As Long
        Try
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlComm As New SqlClient.SqlCommand("cms_GetUserByUserName", connection)

                    sqlComm.CommandType = System.Data.CommandType.StoredProcedure
                    sqlComm.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = username
                    sqlComm.Parameters.Add("@user_domain", SqlDbType.NVarChar).Value = Domain
                    sqlComm.Parameters.Add("@IncludeDeleted", SqlDbType.NVarChar).Value = 0 'False- to not include deleted
                    connection.Open()
                    Using oReader As SqlClient.SqlDataReader = sqlComm.ExecuteReader()
                        ' Only the first row is read; any further rows are ignored.
                        If (oReader.Read()) Then
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("user_name")), "UserName", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("first_name")), "FirstName", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("Last_name")), "LastName", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("user_pwd")), "Password", Nothing, Nothing)
                            UserId = oReader("user_id")
                            User.Add(UserId, "UserID", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("address")), "Address", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("editor_options")), "EditorOptions", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("email_address1")), "EmailAddr1", Nothing, Nothing)
                            ' A NULL disable_messaging is stored as 0, and the same holds for
                            ' login_identification below; a NULL accepted_terms becomes False.
                            If IsDBNull(oReader("disable_messaging")) Then
                                User.Add(0, "DisableMsg", Nothing, Nothing)
                            Else
                                User.Add(CInt(oReader("disable_messaging")), "DisableMsg", Nothing, Nothing)
                            End If
                            User.Add(CInt(oReader("language")), "Language", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("language_name")), "LanguageName", Nothing, Nothing)

                            If IsDBNull(oReader("login_identification")) Then
                                User.Add(0, "LoginNumber", Nothing, Nothing)
                            Else
                                User.Add(CInt(oReader("login_identification")), "LoginNumber", Nothing, Nothing)
                            End If

                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("user_domain")), "Domain", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("user_path")), "UserPath", Nothing, Nothing)
                            User.Add(CInt(oReader("membership_user")), "MemberShipUser", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(oReader("login_attempts")), "LoginAttempts", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("display_name")), "DisplayName", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("signature")), "Signature", Nothing, Nothing)
                            If Not IsDBNull(oReader("accepted_terms")) Then
                                User.Add(CType(oReader("accepted_terms"), Boolean), "AcceptedTerms", Nothing, Nothing)
                            Else
                                User.Add(False, "AcceptedTerms", Nothing, Nothing)
                            End If
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(oReader("avatar")), "Avatar", Nothing, Nothing)

                            ' When the date exists, the raw date is added first and the display
                            ' string is built from User("DateCreated"), so the two Adds must stay
                            ' in this order. A NULL date stores "" under both keys, so the type of
                            ' value under these keys varies.
                            If Not IsDBNull(oReader("date_created")) Then
                                User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbDate(oReader("date_created")), "DateCreated", Nothing, Nothing)
                                User.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(User("DateCreated"), Me.GetValidContentLanguage, Me.m_RequestInfo.UserTimeZone), "DisplayDateCreated", Nothing, Nothing)
                            Else
                                User.Add("", "DateCreated", Nothing, Nothing)
                                User.Add("", "DisplayDateCreated", Nothing, Nothing)
                            End If
                            If Not IsDBNull(oReader("last_login_date")) Then
                                User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbDate(oReader("last_login_date")), "LastLoginDate", Nothing, Nothing)
                                User.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(User("LastLoginDate"), Me.GetValidContentLanguage, Me.m_RequestInfo.UserTimeZone), "DisplayLastLoginDate", Nothing, Nothing)
                            Else
                                User.Add("", "LastLoginDate", Nothing, Nothing)
                                User.Add("", "DisplayLastLoginDate", Nothing, Nothing)
                            End If
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbLong(oReader("authentication_type_id")), "AuthenticationTypeId", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbLong(oReader("authentication_user_id")), "AuthenticationUserId", Nothing, Nothing)
                            ' The Preferences key exists only when GetUserPreferences is True. The
                            ' preferences are read over a separate connection opened inside
                            ' GetUsersPreferences while this reader is still open.
                            If GetUserPreferences Then
                                'added User preferences
                                Preferences = GetUsersPreferences(UserId)
                                User.Add(Preferences, "Preferences", Nothing, Nothing)
                            End If

                            User.Add(Jallavik.Cms.Common.EkFunctions.ReadDbDate(oReader("last_password_change")), "LastPasswordChangeDate", Nothing, Nothing)
                            User.Add(Jallavik.Cms.Common.EkFunctions.ConvertToGuidString(oReader("auth_guid")), "AuthGuid", Nothing, Nothing)
                        Else
                            'Record Not found
                        End If
                    End Using
                End Using

            End Using
            Return User
        Catch ex As Exception
            ' Return Nothing is reached only if ThrowException returns without throwing.
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads preference rows for the given user and for user_id 0. It returns a Collection holding
    ''' two sub-collections: "DefaultPreferences" built from user_id 0 rows and "UserPreferences"
    ''' built from the user's own rows.
    ''' </summary>
    Public Function GetUsersPreferences(ByVal UserId As String) As Collection

        Dim UserPreferences As New Collection
        Dim DefaultValues As New Collection
        Dim ActualValue As New Collection

        Try


            ' Rows with user_id 0 are the shared defaults, and ordering by user_id reads them
            ' first.
            Dim sSql As String = "SELECT user_id, pref_name, pref_value FROM users_pref_tbl WHERE user_id = 0 or user_id = @user_id ORDER BY user_id "
            Dim pref As String
            Dim prefvalue As String

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlComm As New SqlClient.SqlCommand(sSql, connection)

                    sqlComm.CommandType = System.Data.CommandType.Text
                    sqlComm.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    connection.Open()

                    Using oReader As SqlClient.SqlDataReader = sqlComm.ExecuteReader()
                        While (oReader.Read())
                            Dim userid1 As Long = CType(oReader("user_id"), Long)
                            ' Names and values are trimmed, and a NULL value becomes "".
                            pref = Trim(oReader("pref_name"))
                            If IsDBNull(oReader("pref_value")) Then
                                prefvalue = ""
                            Else
                                prefvalue = Trim(oReader("pref_value"))
                            End If
                            ' Within each group the first row read for a name wins and later
                            ' duplicates are skipped. VB Collection keys compare without regard to
                            ' case, so names that differ only in case also count as duplicates.
                            If userid1 = 0 Then
                                If Not (DefaultValues.Contains(pref)) Then
                                    DefaultValues.Add(prefvalue, pref, Nothing, Nothing)
                                End If
                            Else
                                If Not (ActualValue.Contains(pref)) Then
                                    ActualValue.Add(prefvalue, pref, Nothing, Nothing)
                                End If
                            End If

                        End While
                    End Using
                End Using
            End Using
            'This is just for backward compatibility
            'Will cause an issue with the 2.0 UI Desktop
            If Not (ActualValue.Contains("pagesize")) Then
                ' pagesize is added only when the user has no pagesize row but already has two or
                ' more other preferences; users with zero or one preference get nothing added.
                ' Example: three preferences and no pagesize give a fourth entry holding
                ' m_RequestInfo.PagingSize, which is also inserted into the table.
                If Not (ActualValue.Count = 0 Or ActualValue.Count = 1) Then
                    If UserId > 0 Then
                        ActualValue.Add(m_RequestInfo.PagingSize, "pagesize", Nothing, Nothing)
                        Dim id As Long = 0
                        ' The new row's id comes from GetTableMaxID for users_pref_tbl before the
                        ' insert runs.
                        id = MyBase.GetTableMaxID("users_pref_tbl", 1)

                        sSql = "INSERT INTO users_pref_tbl (id, user_id, pref_name, pref_value) VALUES (@id,@user_id, @pref_name,@pref_value )"
                        ' Any error from the insert is caught and discarded, so the returned
                        ' collection still holds pagesize even if the row was not stored.
                        Try
                            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                                Using sqlComm As New SqlClient.SqlCommand(sSql, connection)

                                    sqlComm.CommandType = System.Data.CommandType.Text
                                    connection.Open()

                                    sqlComm.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                                    sqlComm.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                                    sqlComm.Parameters.Add("@pref_name", SqlDbType.NVarChar).Value = "pagesize"
                                    sqlComm.Parameters.Add("@pref_value", SqlDbType.NVarChar).Value = m_RequestInfo.PagingSize.ToString()
                                    sqlComm.ExecuteNonQuery()

                                End Using
                            End Using
                        Catch ex As Exception
                        End Try

                    End If
                End If
            End If

            ' If pagesize is the user's only preference, it is removed, so the user appears to
            ' have no personal preferences. Example: a single pagesize row gives Count 1, and
            ' UserPreferences ends up empty.
            If ActualValue.Contains("pagesize") Then
                If (ActualValue.Count = 1) Then
                    ActualValue.Remove("pagesize")
                End If
            End If


            ' Both keys are added on every call that gets this far without an error, so callers
            ' can read either key directly.
            UserPreferences.Add(DefaultValues, "DefaultPreferences", Nothing, Nothing)
            UserPreferences.Add(ActualValue, "UserPreferences", Nothing, Nothing)
        Catch ex As Exception
            ' If ThrowException returns, the partly built and possibly empty UserPreferences is
            ' returned below.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return UserPreferences

    End Function

End Class
