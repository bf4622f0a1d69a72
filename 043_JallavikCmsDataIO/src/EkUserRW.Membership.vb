' Data-access routines for membership user accounts in SQL Server: removing a user's forum
' subscriptions, listing users awaiting verification, activating, flagging for reset and
' soft-deleting accounts, reading a user's stored time zone and saving custom attributes. Each
' method opens its own connection for each statement and uses parameterized text or stored
' procedures, with connection details from the shared m_RequestInfo. Most methods route failures
' through EkException.ThrowException. The user_deleted and verifyGUID columns link the methods:
' RequestResetMembershipPassword writes a verifyGUID, both ActivateUserAccount overloads clear it
' and user_deleted, and DeleteMembershipUsers marks deleted only rows that still carry a
' verifyGUID.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.BusinessObjectManager.Common
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Extensions.DynamicParameters
Partial Public Class EkUserRW
   Inherits EkDataAccess
#Region "Unsubscribe"
   ''' <summary>
   ''' Deletes the user's forum-subscribe dynamic data rows, after checking the password first when
   ''' one is supplied. It returns True once the delete statement has run, even if it removed no
   ''' rows. On failure ret stays False and the exception goes to EkException.ThrowException.
   ''' </summary>
   Public Function UnsubscribeUser(ByVal UserName As String, Optional ByVal Password As String = "") As Boolean

       Dim sb As New System.Text.StringBuilder()
       Dim ret As Boolean = False
       Dim tmpPassword As String

       Try
           'If user provide pwd, we should check if it matches
           If Password <> "" Then
               sb = New System.Text.StringBuilder()
               ' Only non-deleted users are matched. If no row comes back, tmpPassword is never
               ' assigned and the empty check below rejects the call.
               sb.Append("select user_id, user_pwd from users where user_name = @user_name and user_deleted = 0")

               Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                   Using command As New SqlClient.SqlCommand(sb.ToString(), connection)
                       command.CommandType = CommandType.Text
                       command.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = UserName
                       connection.Open()

                       Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                           If reader.Read = True Then
                               tmpPassword = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_pwd"))
                           End If
                       End Using
                   End Using
               End Using
               ' An unknown user and a wrong password raise the same message, so a caller cannot
               ' tell the two cases apart.
               If (String.IsNullOrEmpty(tmpPassword)) Then
                   Throw New System.Exception(New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo).GetMessage("invalid username or password"))
               End If
               ' The stored user_pwd value is passed first and the plain Password second to
               ' EkFunctions.VerifyHash.
               If Not EkFunctions.VerifyHash(tmpPassword, Password) Then
                   Throw New System.Exception(New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo).GetMessage("invalid username or password"))
               End If
           End If
           sb = New System.Text.StringBuilder()
           ' The delete is narrowed three ways: definitions whose value_type is ForumSubscribe,
           ' rows whose object_id is the id of the non-deleted user with this name, and
           ' definition_object_id equal to the User object type. If no user matches, the subquery
           ' yields NULL and nothing is deleted. The subquery must return at most one row for the
           ' = comparison.
           sb.Append("DELETE FROM dynamic_data_tbl WHERE definition_id in (select id from dynamic_definition_tbl where value_type = @value_type ) ")
           sb.Append(" AND ")
           sb.Append(" object_id = (select user_id from users where user_name = @user_name  AND user_deleted = 0 )")
           sb.Append(" AND ")
           sb.Append(" definition_object_id = @definition_object_id ")

           Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
               Using command As New SqlClient.SqlCommand(sb.ToString(), connection)
                   command.CommandType = CommandType.Text
                   connection.Open()
                   command.Parameters.Add("@value_type", SqlDbType.Int).Value = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes.ForumSubscribe
                   command.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = UserName
                   command.Parameters.Add("@definition_object_id", SqlDbType.Int).Value = Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.User
                   command.ExecuteNonQuery()
               End Using
           End Using
           ret = True
       Catch ex As Exception
           Jallavik.Cms.EkException.ThrowException(ex)
       End Try
       Return (ret)

   End Function
#End Region

#Region "Pending Verify User"

   ''' <summary>
   ''' Runs cms_GetAllUsersByRequestType for deleted users (UserDeleted = 1) in one group. Each
   ''' result row becomes a Collection keyed by field name, and these are gathered into the returned
   ''' Collection in reader order.
   ''' </summary>
   Public Function GetAllPendingVerifyUsers(ByVal UserType As Integer, ByVal OrderBy As String) As Collection
       Dim pw As New Microsoft.VisualBasic.Collection
       Dim pwArr As New Microsoft.VisualBasic.Collection
       Dim groupId As Long = 0
       Dim requestType As String = "GetAllPendingVerifyUsers"
       Dim userDeleted As Long = 1

       Try
           ' UserType 1000 selects group id 2, and any other value selects 888888.
           ' DoesUserHasGroup checks the same two group ids.
           If UserType = 1000 Then
               groupId = 2
           Else
               groupId = 888888
           End If
           Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
               Using command As New SqlClient.SqlCommand("cms_GetAllUsersByRequestType", connection)
                   command.CommandType = CommandType.StoredProcedure
                   command.Parameters.Add("@UserGroupId", SqlDbType.BigInt).Value = groupId
                   ' OrderBy and the request type are both lowercased before being sent. A Nothing
                   ' OrderBy raises an exception here, which lands in the catch block.
                   command.Parameters.Add("@OrderBy", SqlDbType.NVarChar).Value = OrderBy.ToLowerInvariant()
                   command.Parameters.Add("@RequestType", SqlDbType.NVarChar).Value = requestType.ToLowerInvariant()
                   command.Parameters.Add("@UserDeleted", SqlDbType.Int).Value = userDeleted
                   connection.Open()

                   Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                       While (reader.Read)
                           ' Keys are added once per row. Collection.Add rejects a duplicate key,
                           ' so the per-row collection must be replaced after each row.
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_name")), "UserName")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("first_name")), "FirstName")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("last_name")), "LastName")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_pwd")), "Password")
                           pw.Add(System.Convert.ToInt64(reader("user_id")), "UserID")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("editor_options")), "EditorOptions")
                           pw.Add(CType(reader("language"), Integer), "Language")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("email_address1")), "EmailAddr1")
                           ' A NULL disable_messaging is stored as 0. Likewise a NULL
                           ' accepted_terms becomes False.
                           If (IsDBNull(reader("disable_messaging"))) Then
                               pw.Add(0, "DisableMsg")
                           Else
                               pw.Add(CType(reader("disable_messaging"), Integer), "DisableMsg")
                           End If
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_domain")), "Domain")

                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("language_name")), "LanguageName")
                           pw.Add(System.Convert.ToInt64(reader("usergroup_id")), "UserGroupID")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("usergroup_name")), "UserGroupName")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("user_path")), "UserPath")
                           pw.Add(CType(reader("membership_user"), Integer), "MemberShipUser")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(reader("login_attempts")), "LoginAttempts")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("display_name")), "DisplayName")
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("signature")), "Signature")

                           If Not IsDBNull(reader("accepted_terms")) Then
                               pw.Add(CType(reader("accepted_terms"), Boolean), "AcceptedTerms")
                           Else
                               pw.Add(False, "AcceptedTerms")
                           End If
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("avatar")), "Avatar")

                           If Not IsDBNull(reader("date_created")) Then
                               pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbDate(reader("date_created")), "DateCreated")
                               ' The display form is built from the value just added, using the
                               ' valid content language and the requesting user's time zone. When
                               ' date_created is NULL, both keys hold empty strings, so callers
                               ' may find either a date or a String under them.
                               pw.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(pw.Item("DateCreated"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                           Else
                               pw.Add("", "DateCreated")
                               pw.Add("", "DisplayDateCreated")
                           End If
                           If Not IsDBNull(reader("last_login_date")) Then
                               pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbDate(reader("last_login_date")), "LastLoginDate")
                               pw.Add(Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(pw.Item("LastLoginDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastLoginDate")
                           Else
                               pw.Add("", "LastLoginDate")
                               pw.Add("", "DisplayLastLoginDate")
                           End If

                           ' last_password_change has no DBNull check here, unlike the two dates
                           ' above. Its handling rests entirely on ReadDbDate.
                           pw.Add(Jallavik.Cms.Common.EkFunctions.ReadDbDate(reader("last_password_change")), "LastPasswordChangeDate")
                           ' The finished row collection is stored and a fresh one started, which
                           ' keeps the keys of the next row from colliding.
                           pwArr.Add(pw)
                           pw = New Microsoft.VisualBasic.Collection
                       End While
                   End Using
               End Using
           End Using
           ' An empty result set returns an empty Collection, not Nothing.
           GetAllPendingVerifyUsers = pwArr
       Catch ex As Exception
           EkException.ThrowException(ex)
           ' Reached only if ThrowException returns normally, in which case the caller gets
           ' Nothing.
           GetAllPendingVerifyUsers = Nothing
       End Try
   End Function

   ''' <summary>
   ''' Activates an account by name and verification GUID in two passes. An UPDATE clears
   ''' user_deleted and verifyGUID only where both the name and the GUID match. A separate SELECT
   ''' then checks whether a user with that name is now active with no GUID. The result reflects the
   ''' row's state after the update, not whether the update itself matched a row.
   ''' </summary>
   Public Function ActivateUserAccount(ByVal Username As String, ByVal AccountGUID As String) As Boolean
       Dim sb As New System.Text.StringBuilder()
       Dim ret As Boolean = False
       Dim userID As Long = 0
       Try
           Using connection As SqlClient.SqlConnection = GetInitializedDBConnection()
               Using command As SqlClient.SqlCommand = GetInitializedDBCommand(connection)
                   command.CommandType = CommandType.Text

                   command.CommandText = _
                       "UPDATE users SET users.user_deleted = 0, users.verifyGUID = NULL,last_edit_date = GETUTCDATE() where user_name=@user_name and verifyguid=@verifyguid"
                   ' The GUID parameter is limited to 50 characters, the same size
                   ' RequestResetMembershipPassword uses when storing it.
                   command.Parameters.Add("@user_name", SqlDbType.NVarChar, 255).Value = Username
                   command.Parameters.Add("@verifyguid", SqlDbType.NVarChar, 50).Value = AccountGUID
                   connection.Open()
                   command.ExecuteNonQuery()
               End Using
           End Using

           sb = New System.Text.StringBuilder()
           sb.Append("SELECT users.user_id FROM users WHERE users.user_deleted = 0 AND users.user_name = @user_name ")
           sb.Append("AND users.verifyGUID IS NULL")
           Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
               Using command As New SqlClient.SqlCommand(sb.ToString(), connection)
                   command.CommandType = CommandType.Text
                   command.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = Username
                   connection.Open()
                   Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                       ' If several active rows share the name, the last one read decides userID.
                       ' A user_id of 0 counts as not found.
                       While reader.Read = True
                           userID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(reader("user_id"), 0)
                       End While
                   End Using
               End Using
           End Using
           If userID <> 0 Then ret = True

       Catch ex As Exception
           EkException.ThrowException(ex)
       End Try
       Return (ret)
   End Function
   ''' <summary>
   ''' Stores accGUID as the user's verifyGUID, the value that ActivateUserAccount(Username,
   ''' AccountGUID) later matches. True is returned as soon as the UPDATE runs, even if no row has
   ''' that id. False is returned only after the exception handler returns.
   ''' </summary>
   Public Function RequestResetMembershipPassword(ByVal userId As Long, ByVal accGUID As String) As Boolean

       Try

           Using connection As SqlClient.SqlConnection = GetInitializedDBConnection()
               Using command As SqlClient.SqlCommand = GetInitializedDBCommand(connection)
                   command.CommandType = CommandType.Text
                   command.CommandText = _
                       "UPDATE users SET verifyGUID =@verifyguid,last_edit_date = GETUTCDATE() where user_id=@user_id "
                   command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId
                   command.Parameters.Add("@verifyguid", SqlDbType.NVarChar, 50).Value = accGUID
                   connection.Open()
                   command.ExecuteNonQuery()
                   Return (True)

               End Using
           End Using

       Catch ex As Exception
           EkException.ThrowException(ex)

       End Try
       Return (False)
   End Function
   ''' <summary>
   ''' Activates an account by id, but only when the user belongs to group 2 or 888888. Any other
   ''' user gets an exception, which is handed to ThrowException. ret starts as True and is never
   ''' changed, so the method returns True unless an exception propagates out.
   ''' </summary>
   Public Function ActivateUserAccount(ByVal UserID As Long) As Boolean
       Dim ret As Boolean = True
       Try
           If DoesUserHasGroup(UserID) Then
               Using connection As SqlClient.SqlConnection = GetInitializedDBConnection()
                   Using command As SqlClient.SqlCommand = GetInitializedDBCommand(connection)
                       command.CommandType = CommandType.Text
                       ' Unlike the name-based overload, no GUID has to match. Any verifyGUID
                       ' present is cleared along with user_deleted.
                       command.CommandText = _
                       "UPDATE users SET users.user_deleted = 0, users.verifyGUID = NULL,last_edit_date = GETUTCDATE() where user_id=@user_id "
                       command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserID
                       connection.Open()
                       command.ExecuteNonQuery()
                   End Using
               End Using
           Else
               Throw (New System.Exception("You cannot activate deleted account."))
           End If
       Catch ex As Exception
           EkException.ThrowException(ex)

       End Try
       Return (ret)
   End Function

   ''' <summary>
   ''' Counts the user's membership rows in groups 2 and 888888 and returns True when there is at
   ''' least one. On failure it returns False, provided ThrowException returns.
   ''' </summary>
   Private Function DoesUserHasGroup(ByVal userId As Long) As Boolean
       Dim result As Boolean = False
       Try
           Using connection As SqlClient.SqlConnection = GetInitializedDBConnection()
               Using command As SqlClient.SqlCommand = GetInitializedDBCommand(connection)
                   command.CommandType = CommandType.Text
                   command.CommandText = "select count(*) from user_to_group_tbl where user_id =@user_id and (usergroup_id =2 or usergroup_id =888888)"
                   command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userId
                   connection.Open()
                   ' count(*) always yields a single integer, so ExecuteScalar is never Nothing
                   ' here.
                   Dim userMembershipCount As Integer = Convert.ToInt32(command.ExecuteScalar())
                   If userMembershipCount > 0 Then
                       result = True
                   End If
               End Using
           End Using
       Catch ex As Exception
           EkException.ThrowException(ex)
       End Try
       Return result
   End Function


   ''' <summary>
   ''' Activates each id in a comma-separated list by calling ActivateUserAccount(Long). A Nothing
   ''' or empty string does nothing. An entry that is not numeric, such as the "x" in "5,x,7", fails
   ''' CType and exits the loop through the catch. Id 5 stays activated and 7 is never attempted.
   ''' </summary>
   Public Sub ActivateUserAccounts(ByVal UserIds As String)
       Dim UserId As Long
       Try
           If Not String.IsNullOrEmpty(UserIds) Then
               For Each idstr As String In UserIds.Split(","c)
                   UserId = CType(idstr, Long)
                   ActivateUserAccount(UserId)
               Next
           End If
       Catch ex As Exception
           EkException.ThrowException(ex)
       End Try
   End Sub

   ''' <summary>
   ''' Soft-deletes the listed users, then removes their tags and pending action requests. Only rows
   ''' that still have a verifyGUID are marked deleted, and the cleanup runs just for those ids.
   ''' </summary>
   Public Sub DeleteMembershipUsers(ByVal UserIds As String)
       Dim sb As New System.Text.StringBuilder()
       Dim strSql As String
       Dim userId As String
       Dim parameters As List(Of SqlParameter)
       Dim deletedIds As New List(Of String)

       Try

           ' The table variable collects the ids that the UPDATE actually changed. The batch's
           ' final SELECT returns them to the reader.
           sb.Append("DECLARE @deleted TABLE (user_id bigint) ")
           sb.Append("UPDATE users SET users.user_deleted = 1, users.verifyGUID = NULL")
           sb.Append(", last_edit_date = GETUTCDATE() ")
           ' dbo.splitid turns the comma-separated parameter into rows of ids. Setting verifyGUID
           ' to NULL in the same statement means a second call with the same ids changes nothing.
           sb.Append(" OUTPUT inserted.user_id INTO @deleted WHERE users.user_id IN (select id from dbo.splitid(@user_id, ',')) AND users.verifyGUID IS NOT NULL")
           sb.Append(" SELECT user_id FROM @deleted")
           Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
               Using command As New SqlClient.SqlCommand(sb.ToString(), connection)
                   command.CommandType = CommandType.Text
                   connection.Open()

                   ' The raw list is passed through GetValididatedLongIntList before it is bound
                   ' as one NVarChar value.
                   command.Parameters.Add("@user_id", SqlDbType.NVarChar).Value = GetValididatedLongIntList(UserIds)
                   Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                       While reader.Read = True
                           deletedIds.Add(reader("user_id").ToString())
                       End While
                   End Using
               End Using
           End Using

           ' Template for the per-user cleanup: {0} is the user id, and {1} is the host name after
           ' EkFunctions.GetDbString.
           strSql = " exec cms_DeleteObjectTags @languageId=0, @objectId={0}, @objectType=2,@siteAddress='{1}' " & _
               "exec cms_DeleteObjectTags @userId={0},@siteAddress='{1}' " & _
               "exec cms_DeleteAllUserActionRequests @userId={0}"

           ' This uses the ids returned by the UPDATE above, so the cleanup runs only for
           ' accounts that were marked deleted.
           For Each userId In deletedIds
               ' Each id is converted back to Long before formatting, so only a number is placed
               ' into the SQL text at {0}.
               Dim id As Long = CType(userId, Long)
               ExecSQL(String.Format(strSql, id, EkFunctions.GetDbString(System.Net.Dns.GetHostName, -1, False)), parameters)
       Next
       Catch ex As Exception
           EkException.ThrowException(ex)

       End Try
   End Sub

#End Region

#Region "Timezone"

   ''' <summary>
   ''' Returns the time zone saved in the user's dynamic data, or Nothing when none is stored or the
   ''' value is "none".
   ''' </summary>
   Public Function GetUserTimeZone(ByVal UserID As Long) As Jallavik.Cms.Common.TimeZoneInfo
       Dim timeZone As Jallavik.Cms.Common.TimeZoneInfo = Nothing
       Dim timeZoneId As String = ""

       Try
           ' The join keeps values whose definition has system_def_type 1 and whose object_id is
           ' the user id. No object-type filter is applied.
           Const strSql As String = "SELECT [value_string] FROM [dynamic_data_tbl], [dynamic_definition_tbl] " & _
                                 "WHERE [dynamic_data_tbl].[definition_id] = [dynamic_definition_tbl].[id] " & _
                                 "AND [dynamic_definition_tbl].[system_def_type] = 1 AND [dynamic_data_tbl].[object_id] = @object_id "

           Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
               Using command As New SqlClient.SqlCommand(strSql, connection)
                   command.CommandType = CommandType.Text
                   command.Parameters.Add("@object_id", SqlDbType.BigInt).Value = UserID
                   connection.Open()
                   Using reader As SqlClient.SqlDataReader = command.ExecuteReader
                       ' If several rows match, the last value read is the one used.
                       While (reader.Read)
                           timeZoneId = EkFunctions.ReadDbString(reader("value_string"))
                       End While
                   End Using
               End Using
           End Using

           ' Empty and "none" both mean no zone, so GetTimeZoneInfo is called only for other
           ' strings.
           If (Not String.IsNullOrEmpty(timeZoneId) AndAlso timeZoneId <> "none") Then
               timeZone = Jallavik.Cms.Common.TimeZoneInfo.GetTimeZoneInfo(timeZoneId)
           End If
       Catch ex As Exception
           EkException.ThrowException(ex)
       End Try

       Return timeZone
   End Function
#End Region

#Region "AddUserCustomData"

   ''' <summary>
   ''' Adds the custom data for users.
   ''' </summary>
   ''' <param name="UserId"></param>
   ''' <param name="customUserData"></param>
   Public Function AddUserCustomData(ByVal UserId As Long, ByVal customUserData As Jallavik.Cms.CustomAttribute()) As Boolean
       ' Serializes the attribute array to XML with an invariant-culture writer and passes it,
       ' along with the array length, to cms_AddUserCustomAttributes. There is no Try block, so
       ' exceptions reach the caller directly instead of going through EkException. customUserData
       ' must not be Nothing, because its Length is read.
       Dim xmlData As New System.IO.StringWriter(System.Globalization.CultureInfo.InvariantCulture)
       Dim serializer As New System.Xml.Serialization.XmlSerializer(GetType(Jallavik.Cms.CustomAttribute()))
       serializer.Serialize(xmlData, customUserData)

       Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
           Using command As New SqlClient.SqlCommand("cms_AddUserCustomAttributes", connection)
               command.CommandType = CommandType.StoredProcedure
               command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
               command.Parameters.Add("@customAttributesXML", SqlDbType.Xml).Value = xmlData.ToString()
               ' The length is sent as a string into an Int parameter and converted when the
               ' command executes.
               command.Parameters.Add("@count", SqlDbType.Int).Value = customUserData.Length.ToString()
               connection.Open()
               command.ExecuteNonQuery()
           End Using
       End Using

       ' True whenever no exception occurred. The outcome of the stored procedure is not
       ' inspected.
       Return True
   End Function

#End Region


End Class
