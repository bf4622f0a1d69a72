' Looks up who holds a given permission on a content item or folder and returns them in two
' shapes. GetUsersWithPermission makes four separate queries and merges them into one VB
' Collection: users with a direct permission, usergroup 1, the non-membership groups with the
' permission, and the members of all those groups. GetUserListWithPermission does the same lookup
' in one query and returns typed UserData records. For content it first follows the item's
' permission inheritance to its folder. Both methods turn the caller's request and permission
' words into fixed column names before building the SQL text.
Imports System.Collections.Generic
Imports Jallavik.Cms.Common
Imports System.Data
Imports System.Data.SqlClient
Imports Jallavik.Cms.Instrumentation
Imports System.Text
Imports Jallavik.Cms.UserData
Partial Public Class EkUserRW
    Inherits EkDataAccess


    ''' <summary>
    ''' Returns a Collection of Collections that all share the same eight keys. Users come first,
    ''' keyed "user_&lt;id&gt;", and their group fields are empty strings. Group entries follow
    ''' without keys, and their user fields are empty strings.
    ''' </summary>
    Public Function GetUsersWithPermission(ByVal ItemId As Int64, ByVal RequestType As String, ByVal PermissionType As String) As Collection
        Dim sql As String
        Dim userBase As New Collection
        Dim userdata As New Collection
        Dim usergroupdata As New Collection
        Dim usergroupBase As New Collection
        Dim usergroupIDs As String = ""
        Try
            ' Any request type other than "folder" falls back to filtering on content_id. The SQL
            ' text only ever receives one of these two literal prefixes.
            Select Case LCase(RequestType)
                Case "content"
                    RequestType = "content_id = "
                Case "folder"
                    RequestType = "folder_id = "
                Case Else
                    RequestType = "content_id = "
            End Select

            ' Each branch assigns a fixed permissions_tbl column name, so only these literals are
            ' concatenated into the queries below. Unknown words, including an empty string, fall
            ' back to edit_pvlg.
            Select Case LCase(PermissionType)
                Case "readonly"
                    PermissionType = "read_only_pvlg"
                Case "add"
                    PermissionType = "add_pvlg"
                Case "edit"
                    PermissionType = "edit_pvlg"
                Case "delete"
                    PermissionType = "delete_pvlg"
                Case "restore"
                    PermissionType = "restore_pvlg"
                Case "libraryreadonly"
                    PermissionType = "lib_read_only"
                Case "addimages"
                    PermissionType = "add_lib_image"
                Case "addfiles"
                    PermissionType = "add_lib_file"
                Case "addhyperlinks"
                    PermissionType = "add_lib_hyper"
                Case "overwritelibrary"
                    PermissionType = "extra1_pvlg"
                Case "addfolders"
                    PermissionType = "add_folders"
                Case "editfolders"
                    PermissionType = "edit_folders"
                Case "deletefolders"
                    PermissionType = "delete_folders"
                Case "editproperties"
                    PermissionType = "edit_properties"
                Case "editapprovals"
                    PermissionType = "edit_approvals"
                Case "collections"
                    PermissionType = "navigation"
                Case "transversefolder"
                    PermissionType = "transverse_folder"
                Case Else
                    PermissionType = "edit_pvlg"
            End Select

            ' The query finds users who hold the permission directly on the item. The item id goes
            ' in as a parameter, while the column names come from the two Select Case blocks.
            sql = "SELECT users.user_id, users.user_name, users.user_domain, users.first_name, users.last_name " & _
                "FROM users, permissions_tbl WHERE " & RequestType & " @ItemId " & _
                " AND users.user_id = permissions_tbl.user_id AND permissions_tbl." & PermissionType & " = 1 ORDER BY users.user_name "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@ItemId", SqlDbType.BigInt).Value = ItemId
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ' The keys are added in the same order as the group entries below, so
                            ' callers can read every entry by the same key names whatever its
                            ' kind.
                            userdata.Add(ReadDbString(dr.Item("user_id")), "UserID")
                            userdata.Add("", "UserGroupID")
                            userdata.Add("", "UserGroupName")
                            userdata.Add("", "UserGroupDomain")
                            userdata.Add(ReadDbString(dr.Item("user_name")), "UserName")
                            userdata.Add(ReadDbString(dr.Item("user_domain")), "Domain")
                            userdata.Add(ReadDbString(dr.Item("first_name")), "UserFirstName")
                            userdata.Add(ReadDbString(dr.Item("last_name")), "UserLastName")
                            ' The key check keeps one entry per user id. It matters more in the
                            ' group-member pass below, where the same user can arrive through
                            ' several groups.
                            If Not DoesKeyExist(userBase, "user_" & CStr(userdata.Item("UserID"))) Then
                                userBase.Add(userdata, "user_" & CStr(userdata.Item("UserID")))
                            End If
                            ' A fresh Collection is needed because userBase holds a reference to
                            ' the one just added. Reusing it would keep appending to the stored
                            ' entry.
                            userdata = New Collection
                        End While
                    End Using
                End Using
            End Using

            ' Usergroup 1 is always fetched, whatever the item or permission, and it heads both
            ' the group list and the id string.
            Dim userGroupID As Int64 = 1
            sql = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain " & _
                "FROM usergroups WHERE usergroups.usergroup_id = @usergroup_id "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = userGroupID
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            usergroupdata.Add("", "UserID")
                            usergroupdata.Add(ReadDbString(dr.Item("usergroup_id")), "UserGroupID")
                            usergroupdata.Add(ReadDbString(dr.Item("usergroup_name")), "UserGroupName")
                            usergroupdata.Add(ReadDbString(dr.Item("usergroup_domain")), "UserGroupDomain")
                            usergroupdata.Add("", "UserName")
                            usergroupdata.Add("", "Domain")
                            usergroupdata.Add("", "UserFirstName")
                            usergroupdata.Add("", "UserLastName")
                            usergroupBase.Add(usergroupdata)
                            ' Builds a comma-terminated id list. For example, group 1 followed by
                            ' groups 4 and 9 gives "1,4,9,".
                            usergroupIDs = usergroupIDs & CStr(usergroupdata("UserGroupID")) & ","
                            usergroupdata = New Collection
                        End While
                    End Using
                End Using
            End Using

            ' Finds groups that hold the permission on the item. Membership groups and group 1 are
            ' excluded, and group 1 was already added above.
            sql = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain " & _
                "FROM usergroups, permissions_tbl WHERE " & _
                RequestType & " @ItemId AND usergroups.usergroup_id = permissions_tbl.usergroup_id AND permissions_tbl." & PermissionType & " = 1 " & _
                "AND usergroups.membership_group = 0 AND usergroups.usergroup_id <> 1 " & _
                "ORDER BY usergroups.usergroup_name "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@ItemId", SqlDbType.BigInt).Value = ItemId
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            usergroupdata.Add("", "UserID")
                            usergroupdata.Add(ReadDbString(dr.Item("usergroup_id")), "UserGroupID")
                            usergroupdata.Add(ReadDbString(dr.Item("usergroup_name")), "UserGroupName")
                            usergroupdata.Add(ReadDbString(dr.Item("usergroup_domain")), "UserGroupDomain")
                            usergroupdata.Add("", "UserName")
                            usergroupdata.Add("", "Domain")
                            usergroupdata.Add("", "UserFirstName")
                            usergroupdata.Add("", "UserLastName")
                            usergroupBase.Add(usergroupdata)
                            ' Appends to the same id string as the group 1 pass, so both sources
                            ' feed the member lookup.
                            usergroupIDs = usergroupIDs & CStr(usergroupdata("UserGroupID")) & ","
                            usergroupdata = New Collection
                        End While
                    End Using
                End Using
            End Using
            'removing extra commnas from usergroupID 
            usergroupIDs = Left(usergroupIDs, Len(usergroupIDs) - 1)
            'get the users in usergroups

            sql = "SELECT users.user_id, users.user_name, users.user_domain, users.first_name, users.last_name " & _
                "FROM users, user_to_group_tbl WHERE user_to_group_tbl.usergroup_id IN (" & _
                "select id from dbo.splitid(@usergroup_ids, ',')) AND users.user_id = user_to_group_tbl.user_id ORDER BY users.user_name "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@usergroup_ids", SqlDbType.NVarChar).Value = usergroupIDs
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            userdata.Add(ReadDbString(dr.Item("user_id")), "UserID")
                            userdata.Add("", "UserGroupID")
                            userdata.Add("", "UserGroupName")
                            userdata.Add("", "UserGroupDomain")
                            userdata.Add(ReadDbString(dr.Item("user_name")), "UserName")
                            userdata.Add(ReadDbString(dr.Item("user_domain")), "Domain")
                            userdata.Add(ReadDbString(dr.Item("first_name")), "UserFirstName")
                            userdata.Add(ReadDbString(dr.Item("last_name")), "UserLastName")
                            ' A user who already appears from the direct-permission pass or from
                            ' an earlier group is skipped. Each user id therefore appears once.
                            If Not DoesKeyExist(userBase, "user_" & CStr(userdata.Item("UserID"))) Then
                                userBase.Add(userdata, "user_" & CStr(userdata.Item("UserID")))
                            End If
                            userdata = New Collection
                        End While
                    End Using
                End Using
            End Using

            ' Group entries are appended after all users and without keys, so they can only be
            ' reached by position or enumeration.
            For Each usergroupdata In usergroupBase
                userBase.Add(usergroupdata)
            Next

            Return userBase

        Catch ex As Exception
            ' Any failure goes to EkException.ThrowException. If that call returns, the caller
            ' receives Nothing instead of a partial collection.
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    Public Function GetUserListWithPermission(ByVal ItemId As Long, ByVal RequestType As String, ByVal PermissionType As String) As List(Of UserData)
        ' Uses the default of also including every member of usergroup 1.
        Return GetUserListWithPermission(ItemId, RequestType, PermissionType, False)

    End Function

    ''' <summary>
    ''' When ExplicitPermissionsOnly is True, the usergroup 1 members are left out unless they hold
    ''' the permission themselves or through a group. In every other way the rules match the shorter
    ''' overload.
    ''' </summary>
    Public Function GetUserListWithPermission(ByVal ItemId As Long, ByVal RequestType As String, ByVal PermissionType As String, ByVal ExplicitPermissionsOnly As Boolean) As List(Of UserData)

        Dim dr As IDataReader = Nothing
        Dim userList As New List(Of UserData)
        Dim sbSql As New StringBuilder
        ' This holds the inherit_permissions_from value read from the content row. It replaces
        ' ItemId only when inheritance is on.
        Dim folderId As Long = 0

        Try
            Dim sql As String
            ' A folder is queried directly. Anything else is treated as content, and its
            ' permissions may come from a folder.
            Select Case LCase(RequestType)

                Case "folder"
                    RequestType = "folder_id"
                Case Else
                    RequestType = "content_id"
                    ' The lookup is limited to the request's current content language, because the
                    ' same content_id can have one row per language.
                    sql = "select inherit_permissions, inherit_permissions_from from content where  content_id = @content_id and content_language= @content_language "
                    Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlClient.SqlCommand(sql, conn)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ItemId
                            cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                            conn.Open()
                            Using sdr As SqlDataReader = cmd.ExecuteReader()
                                If sdr.Read() Then
                                    Dim inheritPermissions As Boolean = ReadDbBool(sdr.Item("inherit_permissions"))
                                    folderId = ReadDbLong(sdr.Item("inherit_permissions_from"))
                                    ' Inheriting content is checked against its source folder. For
                                    ' example, content 50 that inherits from folder 7 is queried
                                    ' as folder_id = 7. If no row matches, or inheritance is off,
                                    ' the content_id filter and the original ItemId stay in place.
                                    If inheritPermissions Then
                                        RequestType = "folder_id"
                                        ItemId = folderId
                                    End If
                                End If

                            End Using
                        End Using
                    End Using

            End Select


            ' This is the same mapping as in GetUsersWithPermission. Only the fixed literals below
            ' reach the SQL text, and unknown words fall back to edit_pvlg.
            Select Case LCase(PermissionType)
                Case "readonly"
                    PermissionType = "read_only_pvlg"
                Case "add"
                    PermissionType = "add_pvlg"
                Case "edit"
                    PermissionType = "edit_pvlg"
                Case "delete"
                    PermissionType = "delete_pvlg"
                Case "restore"
                    PermissionType = "restore_pvlg"
                Case "libraryreadonly"
                    PermissionType = "lib_read_only"
                Case "addimages"
                    PermissionType = "add_lib_image"
                Case "addfiles"
                    PermissionType = "add_lib_file"
                Case "addhyperlinks"
                    PermissionType = "add_lib_hyper"
                Case "overwritelibrary"
                    PermissionType = "extra1_pvlg"
                Case "addfolders"
                    PermissionType = "add_folders"
                Case "editfolders"
                    PermissionType = "edit_folders"
                Case "deletefolders"
                    PermissionType = "delete_folders"
                Case "editproperties"
                    PermissionType = "edit_properties"
                Case "editapprovals"
                    PermissionType = "edit_approvals"
                Case "collections"
                    PermissionType = "navigation"
                Case "transversefolder"
                    PermissionType = "transverse_folder"
                Case Else
                    PermissionType = "edit_pvlg"
            End Select

            ' The three OR'd subqueries each pick user ids, and the outer IN collapses them. A
            ' user who qualifies several ways is therefore returned once.
            sbSql.Append("SELECT ")
            sbSql.Append("users.user_id, users.user_name, users.avatar, users.user_domain, users.first_name, users.last_name, users.display_name, users.email_address1, users.signature, users.language, users.membership_user ")
            sbSql.Append("                FROM users ")
            sbSql.Append("                WHERE ")
            sbSql.Append("")
            sbSql.Append("					users.user_id IN ")

            sbSql.Append("(")
            ' The first subquery finds members of any group that holds the permission on the item.
            sbSql.Append("	SELECT u2g.user_id FROM permissions_tbl p ")
            sbSql.Append("	INNER JOIN user_to_group_tbl u2g ON u2g.usergroup_id = p.usergroup_id ")
            sbSql.Append(String.Format("    WHERE {0} = @itemId", RequestType))
            sbSql.Append(String.Format("    AND p.{0} = 1", PermissionType))
            sbSql.Append(") ")

            sbSql.Append("                OR  ")
            sbSql.Append("					users.user_id IN")
            sbSql.Append("(")
            ' The second subquery finds users who hold the permission directly on the item.
            sbSql.Append("	SELECT permissions_tbl.user_id FROM permissions_tbl ")
            sbSql.Append(String.Format("	WHERE {0} = @itemId", RequestType))
            sbSql.Append(String.Format("	AND users.user_id = permissions_tbl.user_id  AND permissions_tbl.{0} = 1 ", PermissionType))
            sbSql.Append(")")
            ' The third subquery adds all members of usergroup 1 without checking any permission
            ' column.
            If Not ExplicitPermissionsOnly Then
                sbSql.Append("                OR  ")
                sbSql.Append("					users.user_id IN")
                sbSql.Append("(")
                sbSql.Append("	SELECT user_id FROM user_to_group_tbl ")
                sbSql.Append("  WHERE usergroup_id = 1 ")
                sbSql.Append(")")
            End If
            sbSql.Append("                ORDER BY users.user_name ")

            Dim para As New List(Of SqlParameter)

            ' A single 64-bit parameter serves every @itemId reference in the text. Its value is
            ' the folder id when inheritance redirected the lookup.
            para.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("itemId", ItemId, DbType.Int64, 8))
            ' The reader is opened through the base class, and the Finally block closes it.
            dr = ExecSQLReturnDR(sbSql.ToString, para)

            While dr.Read()
                Dim user As New UserData()
                ' Ids and text fields are read as strings through ReadDbString. The membership
                ' flag goes through ReadDbBool and the language through ReadDbWholeNumber.
                user.Id = ReadDbString(dr.Item("user_id"))
                user.Username = ReadDbString(dr.Item("user_name"))
                user.Avatar = ReadDbString(dr.Item("avatar"))
                user.Domain = ReadDbString(dr.Item("user_domain"))
                user.FirstName = ReadDbString(dr.Item("first_name"))
                user.LastName = ReadDbString(dr.Item("last_name"))
                user.DisplayName = ReadDbString(dr.Item("display_name"))
                user.Email = ReadDbString(dr.Item("email_address1"))
                user.IsMemberShip = ReadDbBool(dr.Item("membership_user"))
                user.LanguageId = ReadDbWholeNumber(dr.Item("language"))
                userList.Add(user)
            End While

        Catch ex As Exception
            ' If ThrowException returns, execution falls through to the Finally block. The caller
            ' then gets whatever users were read before the failure.
            EkException.ThrowException(ex)
        Finally
            ' This runs on both success and failure. dr starts as Nothing, so CloseReader can be
            ' called before any reader was opened.
            CloseReader(dr)
        End Try
        Return userList
    End Function
End Class
