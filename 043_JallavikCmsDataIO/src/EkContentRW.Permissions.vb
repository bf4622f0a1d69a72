' Turns permission rows from the database into keyed Collection records, and lists the users and
' user groups that hold no permission on a given content item, folder or module.
' ReadUserPermission and ReadGroupPermission each map the current row of an open SqlDataReader
' into a Collection with the same set of keys, so callers can handle user and group entries alike
' and tell them apart by which ID is blank. GetAllUnassignedPermissionsByItemv2_0 runs four
' queries in a fixed order: assigned user IDs, unassigned users, assigned group IDs, then
' unassigned groups. Each ID list it reads is fed into the next query's NOT IN clause as numbered
' parameters. GetUnassignedPermissionList is a thin overload that forwards to a fuller version.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Convert
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Core
Imports Jallavik.Cms.GenericExtensions
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.ASM.Documents

Imports System.Web

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"

#End Region

#Region "Private Functions"

#Region "UserGroup"

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 	Reads User Permissions
    ''' </summary>
    ''' <param name="objDR">The DataReader same as Fill Data Set</param>
    ''' <returns>Collection of User Permissions</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Function ReadUserPermission(ByVal objDR As SqlDataReader) As Collection
        ' Keys must stay unique because Collection.Add throws on a repeated key, so each key below
        ' is added once per row; the caller must already have advanced the reader to the row being
        ' read.
        Dim objPermissionData As Collection = New Collection

        ' Each of the four ID columns yields its trimmed text, or an empty string when the column
        ' is DBNull or only whitespace; for example a folder_id of 42 gives "42" and a NULL
        ' content_id gives "". Callers therefore test for "" rather than Nothing.
        If Not IsDBNull(objDR("folder_id")) Then
            If Not (Trim(CStr(objDR("folder_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("folder_id"))), "FolderID")
            Else
                objPermissionData.Add("", "FolderID")
            End If
        Else
            objPermissionData.Add("", "FolderID")
        End If

        If Not IsDBNull(objDR("content_id")) Then
            If Not (Trim(CStr(objDR("content_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("content_id"))), "ContentID")
            Else
                objPermissionData.Add("", "ContentID")
            End If
        Else
            objPermissionData.Add("", "ContentID")
        End If

        If Not IsDBNull(objDR("user_id")) Then
            If Not (Trim(CStr(objDR("user_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("user_id"))), "UserID")
            Else
                objPermissionData.Add("", "UserID")
            End If
        Else
            objPermissionData.Add("", "UserID")
        End If

        If Not IsDBNull(objDR("usergroup_id")) Then
            If Not (Trim(CStr(objDR("usergroup_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("usergroup_id"))), "UserGroupID")
            Else
                objPermissionData.Add("", "UserGroupID")
            End If
        Else
            objPermissionData.Add("", "UserGroupID")
        End If

        ' Group name and domain are left blank for a user row so that user and group records
        ' expose the same keys.
        objPermissionData.Add("", "UserGroupName")
        objPermissionData.Add("", "UserGroupDomain")

        ' From here on the columns are converted directly with CInt or CStr, so a NULL in any of
        ' them raises an InvalidCastException; the query behind the reader must return values for
        ' all of them. Each privilege flag is stored as an Integer.
        objPermissionData.Add(CInt(objDR("membership_user")), "MemberShipUser")
        objPermissionData.Add(CStr(objDR("user_name")), "UserName")
        objPermissionData.Add(EkFunctions.ReadDbString(objDR("user_domain")), "Domain")
        objPermissionData.Add(CInt(objDR("read_only_pvlg")), "ReadOnly")
        objPermissionData.Add(CInt(objDR("add_pvlg")), "Add")
        objPermissionData.Add(CInt(objDR("edit_pvlg")), "Edit")
        objPermissionData.Add(CInt(objDR("delete_pvlg")), "Delete")
        objPermissionData.Add(CInt(objDR("restore_pvlg")), "Restore")
        objPermissionData.Add(CInt(objDR("private_content")), "PrivateContent")
        objPermissionData.Add(CInt(objDR("lib_read_only")), "ReadOnlyLib")
        objPermissionData.Add(CInt(objDR("add_lib_hyper")), "AddToHyperlinkLib")
        objPermissionData.Add(CInt(objDR("add_lib_image")), "AddToImageLib")
        objPermissionData.Add(CInt(objDR("add_lib_file")), "AddToFileLib")
        objPermissionData.Add(CInt(objDR("add_folders")), "AddFolders")
        objPermissionData.Add(CInt(objDR("edit_folders")), "EditFolders")
        objPermissionData.Add(CInt(objDR("delete_folders")), "DeleteFolders")
        objPermissionData.Add(CInt(objDR("navigation")), "Collections")
        objPermissionData.Add(CInt(objDR("edit_properties")), "EditProperties")
        objPermissionData.Add(CInt(objDR("edit_approvals")), "EditApprovals")
        objPermissionData.Add(CInt(objDR("edit_qlinks")), "EditQlinks")
        objPermissionData.Add(CInt(objDR("extra1_pvlg")), "OverwriteLib")
        objPermissionData.Add(CInt(objDR("inherit_permissions")), "Inherited")
        ' Read as a 64-bit value rather than an Integer, matching the Long item IDs used elsewhere
        ' in this class.
        objPermissionData.Add(Convert.ToInt64(objDR("inherit_permissions_from")), "InheritedFrom")
        objPermissionData.Add(CInt(objDR("transverse_folder")), "TransverseFolder")

        Return objPermissionData
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' 	Reads Group Permissions
    ''' </summary>
    ''' <param name="objDR">The DataReader same as Fill Data Set</param>
    ''' <returns>Collection of Group Permissions</returns>
    ''' <remarks></remarks>
    ''' --------------------------------------------------------------------------------
    Private Function ReadGroupPermission(ByVal objDR As SqlDataReader) As Collection
        ' Builds the same key set as ReadUserPermission from a group row, with the same
        ' trim-or-empty handling of the four ID columns and the same rule that each key is added
        ' once.
        Dim objPermissionData As Collection = New Collection

        If Not IsDBNull(objDR("folder_id")) Then
            If Not (Trim(CStr(objDR("folder_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("folder_id"))), "FolderID")
            Else
                objPermissionData.Add("", "FolderID")
            End If
        Else
            objPermissionData.Add("", "FolderID")
        End If

        If Not IsDBNull(objDR("content_id")) Then
            If Not (Trim(CStr(objDR("content_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("content_id"))), "ContentID")
            Else
                objPermissionData.Add("", "ContentID")
            End If
        Else
            objPermissionData.Add("", "ContentID")
        End If

        If Not IsDBNull(objDR("user_id")) Then
            If Not (Trim(CStr(objDR("user_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("user_id"))), "UserID")
            Else
                objPermissionData.Add("", "UserID")
            End If
        Else
            objPermissionData.Add("", "UserID")
        End If

        If Not IsDBNull(objDR("usergroup_id")) Then
            If Not (Trim(CStr(objDR("usergroup_id"))) = "") Then
                objPermissionData.Add(Trim(CStr(objDR("usergroup_id"))), "UserGroupID")
            Else
                objPermissionData.Add("", "UserGroupID")
            End If
        Else
            objPermissionData.Add("", "UserGroupID")
        End If

        ' A group row fills the group name and domain, while UserName and Domain below are left
        ' blank.
        objPermissionData.Add(CStr(objDR("usergroup_name")), "UserGroupName")
        objPermissionData.Add(EkFunctions.ReadDbString(objDR("usergroup_domain")), "UserGroupDomain")

        ' The group's membership flag is stored under the MemberShipUser key, the key the user
        ' reader also uses, so one key serves both kinds of record.
        objPermissionData.Add(CInt(objDR("membership_group")), "MemberShipUser")
        objPermissionData.Add("", "UserName")
        objPermissionData.Add("", "Domain")
        objPermissionData.Add(CInt(objDR("read_only_pvlg")), "ReadOnly")
        objPermissionData.Add(CInt(objDR("add_pvlg")), "Add")
        objPermissionData.Add(CInt(objDR("edit_pvlg")), "Edit")
        objPermissionData.Add(CInt(objDR("delete_pvlg")), "Delete")
        objPermissionData.Add(CInt(objDR("restore_pvlg")), "Restore")
        objPermissionData.Add(CInt(objDR("private_content")), "PrivateContent")
        objPermissionData.Add(CInt(objDR("lib_read_only")), "ReadOnlyLib")
        objPermissionData.Add(CInt(objDR("add_lib_hyper")), "AddToHyperlinkLib")
        objPermissionData.Add(CInt(objDR("add_lib_image")), "AddToImageLib")
        objPermissionData.Add(CInt(objDR("add_lib_file")), "AddToFileLib")
        ' OverwriteLib is added earlier here than in ReadUserPermission, so index positions differ
        ' between the two kinds of record; read values by key.
        objPermissionData.Add(CInt(objDR("extra1_pvlg")), "OverwriteLib")
        objPermissionData.Add(CInt(objDR("add_folders")), "AddFolders")
        objPermissionData.Add(CInt(objDR("edit_folders")), "EditFolders")
        objPermissionData.Add(CInt(objDR("delete_folders")), "DeleteFolders")
        objPermissionData.Add(CInt(objDR("navigation")), "Collections")
        objPermissionData.Add(CInt(objDR("edit_properties")), "EditProperties")
        objPermissionData.Add(CInt(objDR("edit_approvals")), "EditApprovals")
        objPermissionData.Add(CInt(objDR("edit_qlinks")), "EditQlinks")
        objPermissionData.Add(CInt(objDR("inherit_permissions")), "Inherited")
        objPermissionData.Add(Convert.ToInt64(objDR("inherit_permissions_from")), "InheritedFrom")
        objPermissionData.Add(CInt(objDR("transverse_folder")), "TransverseFolder")

        Return objPermissionData
    End Function

#End Region

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' Returns one Collection per unassigned user followed by one per unassigned group, each keyed
    ''' like the records above but without privilege flags.
    ''' </summary>
    <Obsolete("Use GetUnassignedPermissionList")>
    Public Function GetAllUnassignedPermissionsByItemv2_0(ByVal ItemId As Long, ByVal RequestType As String) As Collection
        'Perform Your DB Operation
        'Return the record set as collection
        Dim objResult As DbDataReader = Nothing
        Dim objList As New Collection
        Dim oList As New Collection
        Dim strSQL As String
        Dim loopCount As Int32
        Dim arParams As New List(Of SqlParameter)
        Dim param As String

        'set this to lower case for comparisons...
        Dim typeComparer As String = LCase(RequestType)

        'begin checks against string types...
        If typeComparer = "module" Then
            ' RequestType is rewritten to the marker that later branches test: "module",
            ' "folder_id = " or "content_id = "; any other value, such as "page", falls back to
            ' the content form.
            RequestType = "module"
        ElseIf typeComparer = "content" Then
            RequestType = "content_id = "
        ElseIf typeComparer = "folder" Then
            RequestType = "folder_id = "
        Else
            RequestType = "content_id = "
        End If

        Try
            If (LCase(RequestType) = "module") Then
                strSQL = "SELECT user_id FROM module_permissions_tbl WHERE ((mod_item_type = @itemId) AND (user_id IS NOT NULL))"
            Else
                If (RequestType.IndexOf("folder_id") <> -1) Then
                    strSQL = "SELECT user_id FROM permissions_tbl WHERE ((folder_id = @itemId) AND (user_id IS NOT NULL))"
                Else
                    ' Content permissions are kept per language, so only rows for the current
                    ' request's content language count as assigned.
                    strSQL = "SELECT user_id FROM permissions_tbl WHERE ((content_id = @itemId) AND (content_language=@contentLanguage) AND (user_id IS NOT NULL))"
                    arParams.Add(SqlDbParameter.SqlInParameter("@contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
                End If
            End If
            arParams.Add(SqlDbParameter.SqlInParameter("@itemId", ItemId, DbType.Int64, 8))
            ' The first query only collects the user IDs that already hold a permission on the
            ' item.
            objResult = ExecSQLReturnDR(strSQL, arParams)
            ' A fresh parameter list is needed because the next query binds a different set of
            ' names.
            arParams = New List(Of SqlParameter)
            loopCount = 1
            ' A placeholder parameter with value 0 is added first so the NOT IN list is never
            ' empty even when no user is assigned, since NOT IN () is invalid SQL. With assigned
            ' users 5 and 9, the list becomes @UserId_1,@UserId_2,@UserId_3, bound to 0, 5 and 9.
            arParams.Add(SqlDbParameter.SqlInParameter("@UserId_" & loopCount, 0, DbType.Int64, 8))
            param = "@UserId_" & loopCount & ","

            While objResult.Read()
                loopCount += 1
                'Don't replace the string concatenation below with the comma-append-string-builder
                'we ripped out, since the DB packs with blank spaces if you use a string builder.
                arParams.Add(SqlDbParameter.SqlInParameter("@UserId_" & loopCount, CLng(objResult("user_id")), DbType.Int64, 8))
                param = param & "@UserId_" & loopCount & ","
            End While
            objResult.Close()
            objResult = Nothing

            ' Drops the trailing comma; because of the placeholder, param is never empty at this
            ' point.
            If Len(param) > 0 Then
                param = Left(param, Len(param) - 1)
            End If
            'retrieve unassigned users
            If (RequestType = "folder_id = ") Then
                ' The folder and content queries are the same; only the module branch below also
                ' restricts to membership_user = 0.
                strSQL = "SELECT users.user_id, users.user_name, users.user_domain, users.membership_user " & _
                                "FROM users WHERE users.user_id NOT IN (" & param & ") " & _
                                "AND users.user_deleted = 0 AND (user_id <> @userId)" & _
                                "ORDER BY users.user_name ,users.membership_user  "
            ElseIf (LCase(RequestType) = "module") Then
                strSQL = "SELECT users.user_id, users.user_name, users.user_domain, users.membership_user " & _
                                "FROM users WHERE users.user_id NOT IN (" & param & ") " & _
                                "AND users.user_deleted = 0 AND users.membership_user = 0 AND (user_id <> @userId)" & _
                                "ORDER BY users.user_name,users.membership_user "
            Else
                strSQL = "SELECT users.user_id, users.user_name, users.user_domain, users.membership_user " & _
                             "FROM users WHERE users.user_id NOT IN (" & param & ") " & _
                             "AND users.user_deleted = 0 AND (user_id <> @userId)" & _
                             "ORDER BY users.user_name,users.membership_user "
            End If
            ' The built-in user (UserGroups.BuiltIn) is always left out of the
            ' unassigned list.
            arParams.Add(SqlDbParameter.SqlInParameter("@userId", Common.EkEnumeration.UserGroups.BuiltIn, DbType.Int64, 8))
            ' Deleted users and the built-in user are excluded, and results come back ordered by
            ' user name.
            objResult = ExecSQLReturnDR(strSQL, arParams)
            While objResult.Read()
                ' Each user becomes its own Collection with blank group keys, so the record has
                ' the same shape as the group records added later.
                objList.Add(EkFunctions.ReadDbString(objResult("user_id")), "UserID")
                objList.Add("", "UserGroupID")
                objList.Add("", "UserGroupName")
                objList.Add("", "UserGroupDomain")
                objList.Add(EkFunctions.ReadDbString(objResult("user_name")), "UserName")
                objList.Add(EkFunctions.ReadDbString(objResult("user_domain")), "Domain")
                objList.Add(CInt(objResult("membership_user")), "MemberShipUser")
                oList.Add(objList)
                ' A new Collection is created after each add, so entries in oList never share one
                ' instance.
                objList = New Collection
            End While
            objResult.Close()
            objResult = Nothing
            ' Cleared so the assigned-group query binds only its own item and language parameters.
            arParams = New List(Of SqlParameter)

            If (RequestType = "module") Then
                ' Mirrors the user-ID query above, this time collecting the group IDs already
                ' assigned to the item.
                strSQL = "SELECT usergroup_id FROM module_permissions_tbl WHERE ((mod_item_type = @itemId) AND (usergroup_id IS NOT NULL))"
            Else
                If (RequestType.IndexOf("folder_id") <> -1) Then
                    strSQL = "SELECT usergroup_id FROM permissions_tbl WHERE ((folder_id = @itemId) AND (usergroup_id IS NOT NULL))"
                Else
                    strSQL = "SELECT usergroup_id FROM permissions_tbl WHERE ((content_id = @itemId) AND (content_language=@contentLanguage) AND (usergroup_id IS NOT NULL))"
                    arParams.Add(SqlDbParameter.SqlInParameter("contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
                End If
            End If
            arParams.Add(SqlDbParameter.SqlInParameter("itemId", ItemId, DbType.Int64, 8))
            objResult = ExecSQLReturnDR(strSQL, arParams)

            arParams = New List(Of SqlParameter)
            loopCount = 1
            ' The same 0 placeholder keeps this group NOT IN list non-empty when no group is
            ' assigned.
            arParams.Add(SqlDbParameter.SqlInParameter("@usergroupId_" & loopCount, 0, DbType.Int64, 8))
            param = "@usergroupId_" & loopCount & ","
            While objResult.Read()
                loopCount += 1
                'Don't replace the string concatenation below with the comma-append-string-builder
                'we ripped out, since the DB packs with blank spaces if you use a string builder.
                arParams.Add(SqlDbParameter.SqlInParameter("@usergroupId_" & loopCount, CLng(objResult("usergroup_id")), DbType.Int64, 8))
                param = param & "@usergroupId_" & loopCount & ","
            End While
            If Len(param) > 0 Then
                param = Left(param, Len(param) - 1)
            End If
            ' The reader is closed only after the whole ID list has been built from it.
            objResult.Close()
            objResult = Nothing

            'retrieve unassigned usergroups

            If (RequestType = "folder_id = ") Then
                ' Unlike the user queries, group queries apply no deleted-flag or built-in
                ' exclusion.
                strSQL = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain, usergroups.membership_group " & _
                                                            "FROM usergroups WHERE usergroups.usergroup_id " & _
                                                            "NOT IN (" & param & ") " & _
                                                            "ORDER BY usergroups.usergroup_name, usergroups.membership_group "
            ElseIf (RequestType = "module") Then
                ' For modules only groups with membership_group = 0 qualify, and they are sorted
                ' by name alone.
                strSQL = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain, usergroups.membership_group " & _
                                                            "FROM usergroups WHERE usergroups.usergroup_id " & _
                                                            "NOT IN (" & param & ") AND usergroups.membership_group = 0 " & _
                                                            "ORDER BY usergroups.usergroup_name "
            Else
                strSQL = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain, usergroups.membership_group " & _
                         "FROM usergroups WHERE usergroups.usergroup_id NOT IN (" & param & ") " & _
                         "ORDER BY usergroups.usergroup_name,usergroups.membership_group "
            End If

            ' arParams now holds only the numbered group-ID parameters that this query's NOT IN
            ' clause refers to.
            objResult = ExecSQLReturnDR(strSQL, arParams)
            While objResult.Read()
                objList.Add("", "UserID")
                objList.Add(EkFunctions.ReadDbString(objResult("usergroup_id")), "UserGroupID")
                objList.Add(EkFunctions.ReadDbString(objResult("usergroup_name")), "UserGroupName")
                objList.Add(EkFunctions.ReadDbString(objResult("usergroup_domain")), "UserGroupDomain")
                objList.Add("", "UserName")
                objList.Add("", "Domain")
                ' Group entries carry their flag under MemberShipGroup, while user entries use
                ' MemberShipUser; a caller can tell them apart by this key or by the blank UserID.
                objList.Add(CInt(objResult("membership_group")), "MemberShipGroup")
                oList.Add(objList)
                objList = New Collection
            End While
        Catch ex As Exception
            ' Any failure in the four queries is passed to EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            ' The reader from the final group query is not closed inside the Try, so this Finally
            ' closes it; it also closes any reader left open when an exception interrupts a loop.
            CloseReader(objResult)
        End Try
        ' Users come first in the returned list, then groups, each part in the order its query
        ' sorted it.
        Return (oList)
    End Function

    Public Function GetUnassignedPermissionList(ByVal ItemId As Long, ByVal RequestType As String, ByVal userGroupType As Jallavik.Cms.Common.EkEnumeration.UserTypes, pagingInfo As PagingInfo) As List(Of UserGroupData)
        ' Passes the literal "All" as the final argument and returns that overload's result
        ' unchanged.
        Return GetUnassignedPermissionList(ItemId, RequestType, userGroupType, pagingInfo, "All")
    End Function

#End Region


End Class
