' Writes user and user-group records to the database through stored procedures and a few direct
' SQL updates, as part of the EkUserRW data-access class. Callers pass loosely typed Collection
' objects keyed by field name. The add and update methods copy the known keys into command
' parameters, run the procedure, and then write the resulting IDs back into the same Collection.
' User add, update and delete are bracketed by before/after hooks; for add and update, the hooks
' get a UserData built from the Collection, and any changes a handler makes are copied back before
' the database write. Each public method returns False after a successful run and passes
' exceptions caught in its Try block to EkException.ThrowException.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Net
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Interfaces.Context
Partial Public Class EkUserRW
    Inherits EkDataAccess

#Region "Public"

    ''' <summary>
    ''' Adds a user group of the given type
    ''' </summary>
    Public Function AddUserGroupByTypeV4(ByRef GroupObj As Collection, ByVal GroupType As Integer, Optional ByVal GroupPath As String = "", Optional ByVal GroupDomain As String = "") As Boolean
        ' Membership flag sent to the procedure and later returned to the caller under the
        ' UserGroupType key.
        Dim groupTypeInt As Integer
        Dim groupId As Long = 0
        Try
            ' Only GroupType 2000 sets the flag to 1; any other value, such as 0 or 1, stores 0.
            If GroupType = 2000 Then
                groupTypeInt = 1
            Else
                groupTypeInt = 0
            End If
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("cms_AddUserGroupByType", conn)
                    cmd.CommandType = CommandType.StoredProcedure
                    ' Output parameter that the procedure fills with the new group's ID; it is
                    ' read back after ExecuteNonQuery.
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Direction = ParameterDirection.Output
                    ' The Collection indexer throws if UserGroupName or Description is missing, so
                    ' both keys must be present even when GroupPath and GroupDomain are left at
                    ' their empty defaults.
                    cmd.Parameters.Add("@usergroup_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(GroupObj("UserGroupName")), -1, True)
                    cmd.Parameters.Add("@membership_group", SqlDbType.Int).Value = groupTypeInt
                    cmd.Parameters.Add("@usergroup_domain", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(GroupDomain, -1, True)
                    cmd.Parameters.Add("@usergroup_path", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(GroupPath, -1, True)
                    ' The parameter is sized at 75, so SqlClient sends at most 75 characters of
                    ' the description.
                    cmd.Parameters.Add("@description", SqlDbType.NVarChar, 75).Value = EkFunctions.GetDbString(CStr(GroupObj("Description")), -1, True)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                    ' Convert.ToInt64 throws on DBNull, so a run where the procedure leaves the
                    ' output unset fails here, before the Collection is touched.
                    groupId = Convert.ToInt64(cmd.Parameters("@usergroup_id").Value)
                End Using
            End Using
            ' VB Collection.Add throws on a duplicate key, so any UserGroupID or UserGroupType
            ' left from an earlier call is removed before the new values are added.
            If EkFunctions.DoesKeyExist(GroupObj, "UserGroupID") Then
                GroupObj.Remove("UserGroupID")
            End If
            If EkFunctions.DoesKeyExist(GroupObj, "UserGroupType") Then
                GroupObj.Remove("UserGroupType")
            End If
            GroupObj.Add(groupId, "UserGroupID")
            GroupObj.Add(groupTypeInt, "UserGroupType")
            ' False signals success, matching the other methods here.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Deletes a group
    ''' </summary>
    ''' <param name="GroupID">group id</param>
    Public Function DeleteUserGroupv2_0(ByVal GroupID As Long) As Boolean
        Try
            ' Unlike the other methods, this one keeps the connection and command in the
            ' class-level Connection and Command members rather than in Using locals, so only the
            ' Finally block releases them.
            Connection = Provider.CreateConnection()
            Connection.ConnectionString = m_RequestInfo.ConnectionString
            Command = Provider.CreateCommand()
            Command.Connection = Connection
            Command.CommandText = "cms_deletegroup"
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Clear()
            ' The group ID is sent as a 64-bit value with size 8, matching the Long argument.
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", GroupID, DbType.Int64, 8))
            Connection.Open()
            Command.ExecuteNonQuery()
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs on both success and failure; the connection is closed before it is disposed.
            If Command IsNot Nothing Then Command.Dispose()
            If Connection IsNot Nothing Then
                Connection.Close()
                Connection.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates a user from the Collection, links it to a default group chosen by user type, moves
    ''' anonymous widget rows to it when the request has a client GUID, adds preferences and custom
    ''' data, then writes UserID and MemberShipUser back into UserObj. Returns False on success, or
    ''' True if EkException.ThrowException returns instead of throwing.
    ''' </summary>
    Public Function AddUserv4_0(ByRef UserObj As Collection) As Boolean
        Dim ID As Long = 0
        Dim MemShipUser As Integer = 0
        Dim iEkGroupID As Long = 0
        Dim bError As Boolean = False
        Dim sError As String = String.Empty
        Dim iPasswordExpired As Long = 0
        Dim iLanguageId As Integer = 0

        'User DisplayName is required
        If UserObj.Contains("DisplayName") <> True OrElse UserObj("DisplayName").ToString().Length = 0 Then
            ' This check sits outside the Try, so a missing or empty DisplayName is thrown
            ' directly and does not go through EkException.
            Throw New Exception("Display name is required.")
        End If

        Try
            ' Event Framework Hooks call into loosely typed UserData object,so need to convert after
            Dim userdata As UserData = ConvertUserData(UserObj)
            ' Runs before any database write, and a handler's edits to userdata reach the insert
            ' only because the next step copies them back into UserObj.
            OnBeforeAddUser(userdata)
            ' Rehydrate id from event frame work back into datarw collection
            RePopulateUserDataToCollection(UserObj, userdata)


            Using dbconnection As DbConnection = GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(dbconnection, "cms_adduser")

                    ' UserType 2000 sends usertype 1 and picks group 888888; any other value sends
                    ' 0 and picks group 2. UserGUID, together with userdeleted 1, is sent only in
                    ' the 2000 case. CType throws if the UserType key is missing.
                    If CType(UserObj("UserType"), Integer) = 2000 Then
                        MemShipUser = 1
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("usertype", 1, DbType.Int32, 4))
                        If EkFunctions.DoesKeyExist(UserObj, "UserGUID") Then
                            dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("Userguid", UserObj("UserGUID"), DbType.String, 50))
                            dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userdeleted", 1, DbType.Int32, 4))
                        End If
                        iEkGroupID = 888888
                    Else
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("usertype", 0, DbType.Int32, 4))
                        MemShipUser = 0
                        iEkGroupID = 2
                    End If

                    ' A missing Language key or a value of 0 falls back to the request's
                    ' DefaultContentLanguage; a value such as 3 is passed as 3.
                    If (Not EkFunctions.DoesKeyExist(UserObj, "Language")) OrElse (Convert.ToInt32(UserObj("Language")) = 0) Then
                        iLanguageId = m_RequestInfo.DefaultContentLanguage
                    Else
                        iLanguageId = Convert.ToInt32(UserObj("Language"))
                    End If

                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", iLanguageId, DbType.Int32, 4))
                    ' UserName, Password, FirstName, LastName, EmailAddr1, EditorOptions, UserPath
                    ' and DisableMsg are read without a key check, so the Collection indexer
                    ' throws if any of them is absent.
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("username", UserObj("UserName"), DbType.String, 255))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("password", UserObj("Password"), DbType.String, 255))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("firstname", UserObj("FirstName"), DbType.String, 50))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("lastname", UserObj("LastName"), DbType.String, 50))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("email", UserObj("EmailAddr1"), DbType.String, 255))
                    ' The parameter size is the string's own length, so EditorOptions of any
                    ' length is sent whole; a Nothing value becomes an empty string of size 0.
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("editoroptions", Convert.ToString(UserObj("EditorOptions")), DbType.String, Convert.ToString(UserObj("EditorOptions")).Length))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userpath", UserObj("UserPath"), DbType.String, 512))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("disablemsg", Convert.ToInt32(UserObj("DisableMsg")), DbType.Int32, 4))
                    ' From here on, an absent optional key adds no parameter at all rather than a
                    ' null value.
                    If EkFunctions.DoesKeyExist(UserObj, "LoginAttempts") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("loginattempts", Convert.ToInt32(UserObj("LoginAttempts")), DbType.Int32, 4))
                    End If
                    If EkFunctions.DoesKeyExist(UserObj, "DisplayName") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("displayname", UserObj("DisplayName"), DbType.String, 55))
                    End If
                    If (EkFunctions.DoesKeyExist(UserObj, "Domain")) Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("domain", UserObj("Domain"), DbType.String, 255))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Signature") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("signature", UserObj("Signature"), DbType.String, 500))
                    End If
                    If EkFunctions.DoesKeyExist(UserObj, "AcceptedTerms") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("terms", Convert.ToInt32(UserObj("AcceptedTerms")), DbType.Int32, 4))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Avatar") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("avatar", UserObj("Avatar"), DbType.String, 255))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Address") Then
                        ' As with EditorOptions, Address is sized to its own length and is not
                        ' capped.
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("address", UserObj("Address"), DbType.String, Convert.ToString(UserObj("Address")).Length))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Latitude") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("latitude", UserObj("Latitude"), DbType.Double, 8))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Longitude") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("longitude", UserObj("Longitude"), DbType.Double, 8))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "AuthGuid") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("authGuid", UserObj("AuthGuid"), DbType.String, 512))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "AuthenticationTypeId") Then
                        Dim longAuthId As Long
                        ' TryParse leaves longAuthId at 0 on failure, so a value such as "abc" is
                        ' sent as 0 rather than raising an error.
                        Long.TryParse(CStr(UserObj("AuthenticationTypeId")), longAuthId)
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("AuthenticationTypeId", longAuthId, DbType.Int64, 8))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "AuthenticationUserId") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("AuthenticationUserId", UserObj("AuthenticationUserId"), DbType.String, 512))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "PasswordExpired") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("PasswordExpired", UserObj("PasswordExpired"), DbType.Boolean, 512))
                    End If

                    'intentionally put in a length of 1000 to verify that the value is longer than a normal mix of alpha characters.  
                    'This value will trigger an error to be thrown in the procedure. refer to bugs 7390 or 11534.
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", DNS.GetHostName(), DbType.String, 1000))
                    ' Output parameter for the new user's ID; the variable passed only supplies
                    ' its initial value of 0.
                    dbCommand.Parameters.Add(SqlDbParameter.SqlOutParameter("userid", iPasswordExpired, DbType.Int64, 8))
                    dbconnection.Open()
                    dbCommand.ExecuteNonQuery()
                    ' CLng throws on DBNull, so the later steps run only when the procedure
                    ' returned an ID.
                    ID = CLng(dbCommand.Parameters("userid").Value)
                End Using
            End Using
            ' Runs after the insert connection has closed and depends on the ID read above; it is
            ' not part of the same database transaction as the insert.
            InsertUserToGroup(ID, iEkGroupID)

            Dim widgetAnonymousId As Guid
            ' Runs only when the request carries a ClientTellaraGUID. New Guid raises
            ' FormatException on a malformed value, and by then the user row and its group
            ' link already exist.
            If (Not String.IsNullOrEmpty(m_RequestInfo.ClientTellaraGUID)) Then

                widgetAnonymousId = New Guid(m_RequestInfo.ClientTellaraGUID)

                ' The two updates each open their own connection with no shared transaction, so if
                ' the second one fails, the first one's changes stay.
                Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using sqlCmd As New SqlCommand("update widget_list_containers set dummy = @dummy, anonymousId = null where anonymousId = @anonymousId ", con)
                        sqlCmd.CommandType = CommandType.Text

                        con.Open()
                        ' Rows in widget_list_containers that carry this anonymous ID get the new
                        ' user ID in their dummy column, and their anonymousId is cleared.
                        sqlCmd.Parameters.Add("@dummy", SqlDbType.BigInt).Value = ID
                        sqlCmd.Parameters.Add("@anonymousId", SqlDbType.UniqueIdentifier).Value = widgetAnonymousId

                        sqlCmd.ExecuteNonQuery()
                    End Using
                End Using
                Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                    ' The same anonymous ID is then moved to the new user on widget_pages through
                    ' user_id, and it is cleared there too.
                    Using sqlCmd As New SqlCommand("update widget_pages set user_id = @user_id, anonymousId = null where anonymousId = @anonymousId", con)
                        sqlCmd.CommandType = CommandType.Text

                        con.Open()
                        sqlCmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = ID
                        sqlCmd.Parameters.Add("@anonymousId", SqlDbType.UniqueIdentifier).Value = widgetAnonymousId
                        sqlCmd.ExecuteNonQuery()
                    End Using
                End Using

            End If


            ' Called for every new user, before the optional Preferences update below.
            AddUserPreferences(ID)
            If (EkFunctions.DoesKeyExist(UserObj, "UserCustomProperty") AndAlso (Not IsNothing(UserObj("UserCustomProperty")))) Then
                ' Custom data comes from userdata, which already holds any changes made by the
                ' before-hook, rather than being read again from UserObj.
                AddUserCustomData(ID, userdata.CustomProperties.ToArray())
            End If
            If EkFunctions.DoesKeyExist(UserObj, "Preferences") Then
                ' CType throws if the Preferences value is not a Collection.
                UpdateUserPreferences(ID, CType(UserObj("Preferences"), Collection))
            End If
            ' The keys are removed before they are added back, because Collection.Add throws on a
            ' duplicate key.
            If EkFunctions.DoesKeyExist(UserObj, "UserID") Then
                UserObj.Remove("UserID")
            End If
            If EkFunctions.DoesKeyExist(UserObj, "MemberShipUser") Then
                UserObj.Remove("MemberShipUser")
            End If

            UserObj.Add(ID, "UserID")
            UserObj.Add(MemShipUser, "MemberShipUser")
            ' UserObj is converted again so that the after-hook sees the new UserID and
            ' MemberShipUser values.
            userdata = ConvertUserData(UserObj)
            OnAfterAddUser(userdata)
        Catch ex As Exception
            ' bError is set before ThrowException, so the Return below gives True only if that
            ' call returns normally.
            bError = True
            EkException.ThrowException(ex)
        End Try
        Return bError
    End Function

    ''' <summary>
    ''' Updates user cId from the Collection, checks that a changed display name is unique, moves
    ''' the user between groups 2 and 888888 based on MemberShipUser, and refreshes custom data and
    ''' preferences, with hooks before and after.
    ''' </summary>
    Public Function UpDateUserv2_0(ByVal cId As Long, ByVal UserObj As Collection) As Boolean
        Dim iMemershipUser As Integer = 0
        Try
            ' Event Framework Hooks call into loosely typed UserData object,so need to convert after
            Dim userdata As UserData = ConvertUserData(UserObj)
            OnBeforeUpdateUser(userdata)
            RePopulateUserDataToCollection(UserObj, userdata)

            Dim userType As Integer = 0
            Dim groupIdFrom As Long = 0
            Dim groupIdTo As Long = 0
            ' MemberShipUser "1" moves the user from group 2 to group 888888 and sets userType 1;
            ' any other value moves the user the other way. The key must exist, or the indexer
            ' throws.
            If (UserObj("MemberShipUser") = "1") Then
                userType = 1
                groupIdFrom = 2
                groupIdTo = 888888
            Else
                userType = 0
                groupIdFrom = 888888
                groupIdTo = 2
            End If

            ' The uniqueness query runs only when DisplayNameOld is present, the new name is not
            ' empty, and it differs from the old one. For example, "Ann" replacing "Anne" is
            ' checked against all users that are not deleted, and any match aborts before
            ' cms_updateuser runs.
            If ((UserObj.Contains("DisplayNameOld")) AndAlso (UserObj("DisplayName").ToString.Length > 0) AndAlso (UserObj("DisplayName") <> UserObj("DisplayNameOld"))) Then
                Dim sql As String = "SELECT top 1 user_id FROM users WHERE display_name = @display_name and user_deleted = 0"

                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(sql, conn)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.Add("@display_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(UserObj("DisplayName")), -1, True)
                        conn.Open()
                        ' A positive user_id from the query means the name is already taken.
                        If EkFunctions.ReadDbWholeNumber(cmd.ExecuteScalar()) > 0 Then
                            Throw New Exception("Display name is already in use.")
                        End If
                    End Using
                End Using
            End If

            Using dbconnection As DbConnection = GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(dbconnection, "cms_updateuser")
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userid", cId, DbType.Int64, 8))
                    ' UserGUID is sent only for membership users, together with userdeleted 1,
                    ' which mirrors the add path.
                    If (EkFunctions.DoesKeyExist(UserObj, "UserGUID")) Then
                        If userType = 1 Then
                            dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("Userguid", EkFunctions.GetDbString(CStr(UserObj("UserGUID")), -1, True), DbType.String, 50))
                            dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userdeleted", 1, DbType.Int32, 4))
                        End If
                    End If
                    If (EkFunctions.DoesKeyExist(UserObj, "MemberShipUser")) Then

                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("membership", Convert.ToInt32(UserObj("MemberShipUser")), DbType.Int32, 4))
                    End If
                    ' Unlike the add path, Language has no default fallback here: a value of 0 is
                    ' sent as 0, and a missing key throws.
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", Convert.ToInt32(UserObj("Language")), DbType.Int32, 4))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("username", UserObj("UserName"), DbType.String, 255))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("password", UserObj("Password"), DbType.String, 255))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("firstname", UserObj("FirstName"), DbType.String, 50))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("lastname", UserObj("LastName"), DbType.String, 50))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("email", UserObj("EmailAddr1"), DbType.String, 255))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("editoroptions", Convert.ToString(UserObj("EditorOptions")), DbType.String, Convert.ToString(UserObj("EditorOptions")).Length))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userpath", UserObj("UserPath"), DbType.String, 512))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("disablemsg", Convert.ToInt32(UserObj("DisableMsg")), DbType.Int32, 4))
                    If EkFunctions.DoesKeyExist(UserObj, "LoginAttempts") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("loginattempts", Convert.ToInt32(UserObj("LoginAttempts")), DbType.Int32, 4))
                    End If
                    If EkFunctions.DoesKeyExist(UserObj, "DisplayName") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("displayname", UserObj("DisplayName"), DbType.String, 55))
                    End If
                    If (EkFunctions.DoesKeyExist(UserObj, "Domain")) Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("domain", UserObj("Domain"), DbType.String, 255))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Signature") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("signature", UserObj("Signature"), DbType.String, 500))
                    End If
                    If EkFunctions.DoesKeyExist(UserObj, "AcceptedTerms") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("terms", Convert.ToInt32(UserObj("AcceptedTerms")), DbType.Int32, 4))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Avatar") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("avatar", UserObj("Avatar"), DbType.String, 255))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Address") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("address", UserObj("Address"), DbType.String, Convert.ToString(UserObj("Address")).Length))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Latitude") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("latitude", UserObj("Latitude"), DbType.Double, 8))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "Longitude") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("longitude", UserObj("Longitude"), DbType.Double, 8))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "AuthGuid") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("authGuid", UserObj("AuthGuid"), DbType.String, 512))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "AuthenticationTypeId") Then
                        Dim longAuthId As Long
                        Long.TryParse(CStr(UserObj("AuthenticationTypeId")), longAuthId)
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("AuthenticationTypeId", longAuthId, DbType.Int64, 8))
                    End If

                    If EkFunctions.DoesKeyExist(UserObj, "AuthenticationUserId") Then
                        dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("AuthenticationUserId", UserObj("AuthenticationUserId"), DbType.String, 512))
                    End If

                    ' Unlike cms_adduser, this call sends no PasswordExpired or siteAddress
                    ' parameter.
                    dbconnection.Open()
                    dbCommand.ExecuteNonQuery()

                End Using
            End Using
            ' The group move runs on every update, even when membership has not changed, and only
            ' after the user row has been updated.
            DeleteUserFromGroup(cId, groupIdFrom)
            InsertUserToGroup(cId, groupIdTo)
            ' The key is read without DoesKeyExist, so UserObj must contain UserCustomProperty
            ' even when its value is Nothing.
            If UserObj("UserCustomProperty") IsNot Nothing Then
                AddUserCustomData(cId, userdata.CustomProperties.ToArray())
            End If
            If (EkFunctions.DoesKeyExist(UserObj, "Preferences")) AndAlso (UserObj("Preferences") IsNot Nothing) Then
                UpdateUserPreferences(cId, CType(UserObj("Preferences"), Collection))
            End If

            ' UserObj is converted again so that the after-hook sees the final state of the
            ' Collection.
            userdata = ConvertUserData(UserObj)
            OnAfterUpdateUser(userdata)
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Delete an user
    ''' </summary>
    ''' <param name="Id">User ID</param>
    ''' <param name="bForceDelete">Flag to Delete Super Admin</param>
    Public Function DeleteUserv2_0(ByVal Id As Long, Optional ByVal bForceDelete As Boolean = False) As Boolean
        Try
            ' The hook runs before anything is deleted, so handlers can still read the user's
            ' data.
            OnBeforeDeleteUser(Id)
            ' delete metadatavalue on user delete, bug 15862.
            ' This is clear all metadata associated with user
            Dim metadataapi As New EkContentRW(Me.m_RequestInfo)
            ' metadataapi is created before the delete, but it is used only after the procedure
            ' succeeds.
            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = GetDBCommand(connection, "cms_deleteuser")
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", Id, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("forcedelete", bForceDelete, DbType.Boolean, 4))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", DNS.GetHostName(), DbType.String, 1000))
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
            ' Runs only after cms_deleteuser succeeds; if it throws, the user is already gone and
            ' OnAfterDeleteUser is not called.
            metadataapi.ClearRelatedMetadata(9, Id, 0)

            OnAfterDeleteUser(Id)
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Calls DeleteUserFromGroup for the same user and group before InsertUserToGroup, so every
    ''' insert is preceded by a removal of that user-group pair.
    ''' </summary>
    Public Function AddUserToGroupv2_0(ByVal UserId As Long, ByVal GroupID As Long) As Boolean
        Try
            ' A failure here skips the insert, and the exception goes to
            ' EkException.ThrowException.
            DeleteUserFromGroup(UserId, GroupID)
            InsertUserToGroup(UserId, GroupID)
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
#End Region

End Class
