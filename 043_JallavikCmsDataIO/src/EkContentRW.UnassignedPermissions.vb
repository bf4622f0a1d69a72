Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.DataIO.SQL
Imports Jallavik.Cms.Instrument
Imports Jallavik.Cms.PersonalizationService
Imports Jallavik.Cms.Content.EkContent
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Text
Imports System.Web
Imports System.Collections.ObjectModel

#Disable Warning BC40000 ' Obsolete
Imports Jallavik.Cms.Content
Partial Public Class EkContentRW
    Inherits EkModuleRW


#Region "Fields"
#End Region

#Region "Public Methods, v3.0"

    ''' <summary>
    ''' Returns one page of users and/or groups that have no row in permissions_tbl for the given
    ''' folder or content item. It also sets pagingInfo.TotalRecords to the size of the whole
    ''' unpaged set. FilterType "users", "groups" or "all" picks which halves of the union are
    ''' built, and userGroupType narrows both halves by membership flag.
    ''' </summary>
    Public Function GetUnassignedPermissionList(ByVal ItemId As Long, ByVal RequestType As String, ByVal userGroupType As EkEnumeration.UserTypes, ByVal pagingInfo As PagingInfo, ByVal FilterType As String) As List(Of UserGroupData)
        Dim unassignedPermissionList As New List(Of UserGroupData)
        Dim unassignedPermission As UserGroupData
        Dim query As New StringBuilder
        Dim sql As New StringBuilder

        ' ADEnabled is compared case-insensitively to "true". Any other text leaves domains off
        ' the display names built in the reader loop.
        Dim adIntegrationEnabled As Boolean = (m_objRI.ADEnabled.ToLowerInvariant() = "true")
        Dim field As String = Nothing

        Try

            ' The template holds two statements that run as one batch: the paged select and a
            ' count over the same union. {0} appears in both, so String.Format places the union
            ' query twice. {1} and {2} are the inclusive row bounds.
            sql.AppendLine("SELECT * FROM ")
            sql.AppendLine("(")
            ' row_number starts at 1 and sorts by User_Name. Group rows alias their group name as
            ' User_Name, so users and groups are interleaved alphabetically. With StartRow 11 and
            ' EndRow 20, the page holds rows 11 to 20 of that order.
            sql.AppendLine("    select * , row_number() over (order by User_Name asc)as row")
            sql.AppendLine("    from({0})uniontbl")
            sql.AppendLine(") as tablewithRows")
            sql.AppendLine("where(row >= {1} And row <= {2})")
            sql.AppendLine("Select count(*) from ({0}) unionTbl")

            ' Set id based on type being passed in


            Select Case LCase(RequestType)
                ' Only "folder", in any case, selects the folder branch. "content" and every other
                ' value fall back to content_id. The mapped text is later compared exactly to
                ' "folder_id = ", so the literals here and in both subquery branches must stay
                ' identical.
                Case "content"
                    RequestType = "content_id = "
                Case "folder"
                    RequestType = "folder_id = "
                Case Else
                    RequestType = "content_id = "
            End Select

            'setting the filtertype
            If userGroupType = EkEnumeration.UserTypes.NotAllowedUsers Then
                ' NotAllowedUsers keeps rows whose membership flag is 0 and AllowedUsers keeps
                ' those with 1. Any other type uses "<= 1", so both flag values pass. The same
                ' condition text is applied to Membership_User and to membership_group.
                field = "= 0"

            ElseIf userGroupType = EkEnumeration.UserTypes.AllowedUsers Then
                field = "= 1"

            Else
                field = "<= 1"
            End If


            ' FilterType is lower-cased for every test, so "Users" and "ALL" behave like "users"
            ' and "all".
            If (FilterType.ToLowerInvariant() = "users") OrElse (FilterType.ToLowerInvariant() = "all") Then
                query.AppendLine("SELECT  User_Id ,User_Name, User_Domain, Membership_User,")
                ' User rows fill the group columns with null and set IsUser to 1. This gives both
                ' union halves the same columns in the same order, and the reader uses IsUser to
                ' tell the rows apart.
                query.AppendLine("null as UserGroup_Id , null as UserGroup_Name, null as UserGroup_Domain, 0 as Membership_Group, 1 as IsUser")
                query.AppendLine("FROM users ")
                query.AppendLine("WHERE user_deleted = 0 ")
                query.AppendLine("AND Membership_User " & field)
                ' The user whose ID equals EkConstants.BuiltIn is never listed.
                query.AppendLine("AND (user_id <> " & EkConstants.BuiltIn & ")")
                ' The subqueries keep only non-null IDs because a permission row may name a group
                ' instead of a user. A single NULL inside a NOT IN list would make the predicate
                ' unknown for every row and empty the result.
                query.AppendLine("AND user_id NOT IN (")

                If (RequestType = "folder_id = ") Then
                    query.AppendLine("     SELECT user_id ")
                    query.AppendLine("     FROM permissions_tbl ")
                    ' In this half, ItemId and the content language are written straight into the
                    ' SQL text, while the group half reads them from @id and @content_language.
                    query.AppendLine("     WHERE folder_id = " & ItemId)
                    query.AppendLine("     AND user_id IS NOT NULL")
                Else
                    query.AppendLine("     SELECT user_id ")
                    query.AppendLine("     FROM permissions_tbl ")
                    ' Content permissions are matched on both the item and the request's current
                    ' content language. A grant made only on another language version therefore
                    ' still counts as unassigned here.
                    query.AppendLine("     WHERE content_id = " & ItemId & " AND content_language=" & m_RequestInfo.ContentLanguage)
                    query.AppendLine("     AND user_id IS NOT NULL")
                End If

                query.AppendLine(")")

            End If
            If FilterType.ToLowerInvariant() = "all" Then
                ' UNION also removes duplicate rows. A user row and a group row never merge
                ' because their IsUser values differ.
                query.AppendLine("UNION")
            End If
            If (FilterType.ToLowerInvariant() = "groups") OrElse (FilterType.ToLowerInvariant() = "all") Then
                query.AppendLine("SELECT null as User_Id, UserGroup_Name as User_Name, null as User_Domain, 0 as Membership_User,")
                query.AppendLine("usergroup_id, usergroup_name, usergroup_domain, membership_group, 0 as IsUser ")
                query.AppendLine("FROM usergroups ")
                query.AppendLine("WHERE membership_group " & field)
                query.AppendLine("AND usergroup_id NOT IN(")
                If (RequestType = "folder_id = ") Then
                    query.AppendLine("     SELECT usergroup_id ")
                    query.AppendLine("     FROM permissions_tbl ")
                    query.AppendLine("     WHERE folder_id = @id")
                    query.AppendLine("     AND usergroup_id IS NOT NULL")
                Else
                    query.AppendLine("     SELECT usergroup_id ")
                    query.AppendLine("     FROM permissions_tbl ")
                    query.AppendLine("     WHERE content_id = @id AND content_language=@content_language")
                    query.AppendLine("     AND usergroup_id IS NOT NULL")
                End If

                query.AppendLine(")")

            End If

            Dim startRow As Integer = pagingInfo.StartRow
            Dim endRow As Integer = pagingInfo.EndRow

            ' startRow and endRow fill {1} and {2} of the paged select. The count statement
            ' ignores them, so TotalRecords covers every matching row, not just the page.
            Dim strSql = String.Format(sql.ToString(), query.ToString(), startRow, endRow)

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString), _
                Command As New SqlCommand(strSql, connection)

                Command.CommandType = CommandType.Text
                ' These two parameters are referenced only by the group subquery. They are added
                ' in every case, including when only users are requested.
                Command.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                Command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                connection.Open()

                Using dr = Command.ExecuteReader()

                    While (dr.Read)
                        unassignedPermission = New UserGroupData
                        ' IsUser decides which columns are meaningful. User entries get GroupId -1
                        ' and group entries get UserId -1, so callers can tell the two kinds apart
                        ' by that marker.
                        If (EkFunctions.ReadDbBool(dr("IsUser"))) Then

                            unassignedPermission.GroupId = -1
                            unassignedPermission.UserName = EkFunctions.ReadDbString(dr("user_name"))
                            unassignedPermission.UserId = EkFunctions.ReadDbLongNumber(dr("user_id"))
                            unassignedPermission.Domain = EkFunctions.ReadDbString(dr("user_domain"))
                            unassignedPermission.IsMemberShipUser = EkFunctions.ReadDbBool(dr("membership_user"))
                            unassignedPermission.DisplayUserName = unassignedPermission.UserName

                            ' With AD integration on, a non-empty domain is appended after "@".
                            ' For example, name "editor" with domain "corp" displays as
                            ' "editor@corp".
                            If adIntegrationEnabled And unassignedPermission.Domain.Length > 0 Then
                                unassignedPermission.DisplayUserName &= "@" & unassignedPermission.Domain
                            End If


                        Else
                            unassignedPermission.UserId = -1
                            unassignedPermission.GroupId = EkFunctions.ReadDbLongNumber(dr("usergroup_id"))
                            unassignedPermission.GroupName = EkFunctions.ReadDbString(dr("usergroup_name"))
                            unassignedPermission.GroupDomain = EkFunctions.ReadDbString(dr("usergroup_domain"))
                            unassignedPermission.IsMemberShipGroup = EkFunctions.ReadDbBool(dr("membership_group"))
                            unassignedPermission.GroupDisplayName = unassignedPermission.GroupName

                            If adIntegrationEnabled And unassignedPermission.GroupDomain.Length > 0 Then
                                unassignedPermission.GroupDisplayName &= "@" & unassignedPermission.GroupDomain
                            End If


                        End If
                        unassignedPermissionList.Add(unassignedPermission)
                    End While

                    'Runs on the second query from strSql

                    dr.NextResult()
                    ' NextResult moves to the count statement's single value. If no row comes
                    ' back, TotalRecords keeps whatever value it already had.
                    If dr.Read Then

                        pagingInfo.TotalRecords = EkFunctions.ReadDbWholeNumber(dr(0))

                    End If

                End Using

            End Using

        Catch ex As Exception
            ' Errors go to EkException.ThrowException. The list is returned here only if that call
            ' returns.
            EkException.ThrowException(ex)
        End Try

        Return unassignedPermissionList

    End Function


    ''' <summary>
    ''' This overload fixes the sort direction to "asc". The default ContType of -1 means no content
    ''' type was requested.
    ''' </summary>
    Public Function GetAllChildContentInfov2_0(ByVal FolderID As Long, ByVal OrderBy As String, Optional ByVal ContType As EkEnumeration.CMSContentType = -1, Optional ByVal FilterContentAssetType As Boolean = False) As Collection
        Return GetAllChildContentInfov2_0(FolderID, OrderBy, ContType, FilterContentAssetType, "asc")
    End Function
    ''' <summary>
    ''' Returns one keyed Collection per content item in FolderID, joined with its folder, owning
    ''' user and language name. The result is filtered by type and current language and sorted by a
    ''' whitelisted column.
    ''' </summary>
    <Obsolete("Use GetAllChildContentInfov5_0 or GetContentList()")> _
    Public Function GetAllChildContentInfov2_0(ByVal FolderID As Long, ByVal OrderBy As String, ByVal ContType As EkEnumeration.CMSContentType, ByVal FilterContentAssetType As Boolean, ByVal OrderByDirection As String) As Collection

        Dim m_sql As String
        Dim m_row As New Collection
        Dim m_resultset As New Collection

        Try

            ' set order by value
            Select Case LCase(OrderBy)
                ' OrderBy is matched case-insensitively against fixed keys and replaced by column
                ' names, so caller text never reaches ORDER BY. Unknown keys sort by title.
                Case "id"
                    OrderBy = "c.content_id"
                Case "title"
                    OrderBy = "c.content_title"
                Case "status"
                    OrderBy = "c.content_status"
                Case "language"
                    OrderBy = "c.content_language"
                Case "datecreated"
                    OrderBy = "c.date_created"
                Case "datemodified"
                    OrderBy = "c.last_edit_date"
                Case "lasteditlname"
                    OrderBy = "c.last_edit_lname"
                Case "lasteditfname"
                    OrderBy = "c.last_edit_fname"
                Case "userid"
                    OrderBy = "c.user_id"
                Case "editor"
                    ' "editor" maps to two columns. The ORDER BY step places the sort direction
                    ' after each column.
                    OrderBy = "c.last_edit_lname,c.last_edit_fname"
                Case Else
                    OrderBy = "c.content_title"
            End Select

            ' build sql statement
            m_sql = "SELECT c.content_id, c.content_title, " _
                    & "c.content_status, c.content_language, " _
                    & GetDateRequest("c.date_created", , m_RequestInfo.ProviderInvariantName) & ", " _
                    & "c.last_edit_lname, c.last_edit_fname, " _
                    & "u.user_name,u.user_domain, " _
                    & GetDateRequest("c.last_edit_date", , m_RequestInfo.ProviderInvariantName) & ", " _
                    & "c.user_id, c.folder_id, c.inherit_permissions, " _
                    & "c.inherit_permissions_from,c.inherit_xml,c.inherit_xml_from,c.private as private_content, " _
                    & "cf.private_content as folder_private_content, c.content_type, c.content_text, " _
                    & "l.language_name, c.content_subtype " _
                    & "FROM content c join content_folder_tbl cf on (c.folder_id=cf.folder_id)" _
                    & "join users u on (c.user_id=u.user_id) join language_type l " _
                    & "on (c.content_language=l.language_id) where " _
                    & "cf.folder_id=" & FolderID & " "

            If (ContType <> -1) Then
                ' The clause from EkAssetMgtData is written against a table named content, so
                ' "content." is rewritten to the alias "c." used in this query.
                m_sql = m_sql + Replace(EkAssetMgtData.GetContentTypeSqlQuery("AND", ContType, True), "content.", "c.")

            ElseIf Not FilterContentAssetType Then
                ' With no type given and FilterContentAssetType False, only content_type 1 is
                ' kept. With FilterContentAssetType True and no type, no type filter is added at
                ' all.
                m_sql = m_sql & " AND c.content_type = " & 1
                'Filter to Content type if content asset type is not passed in and we are getting a list of all assets.
                'We dont want the field object when getting the asset list
            End If
            ' A ContentLanguage of -1 leaves out the language filter, so every language version in
            ' the folder is listed.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                m_sql = m_sql & " AND c.content_language = " & m_RequestInfo.ContentLanguage
            End If

            ' Only "desc", trimmed and in any case, gives a descending sort. Every other value,
            ' including "asc", gives ascending.
            Dim sortDirection As String = If(LCase(Trim(OrderByDirection)) = "desc", " DESC", " ASC")
            ' The direction is inserted before each comma and again at the end. For "editor" with
            ' "desc", this yields "c.last_edit_lname DESC,c.last_edit_fname DESC".
            m_sql = m_sql & " ORDER BY " & Replace(OrderBy, ",", sortDirection & ",") & sortDirection

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString), comm As New SqlCommand(m_sql, conn)
                conn.Open()
                Using dr As SqlDataReader = comm.ExecuteReader()
                    While (dr.Read)
                        m_row.Add(System.Convert.ToInt64(dr("content_id")), "ID", Nothing, Nothing)
                        ' FormID and FormTitle repeat ID and Title by reading them back from the
                        ' row just built.
                        m_row.Add(CLng(m_row.Item("ID")), "FormID", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbString(dr("content_title")), "Title", Nothing, Nothing)
                        m_row.Add(CStr(m_row.Item("Title")), "FormTitle", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbString(dr("content_status")), "Status", Nothing, Nothing)
                        m_row.Add(CInt(dr("content_language")), "Language", Nothing, Nothing)
                        ' The reader expects the date columns as date_created_date and
                        ' last_edit_date_date, so these names must match what GetDateRequest
                        ' produces for c.date_created and c.last_edit_date.
                        m_row.Add(EkFunctions.ReadDbDate(dr("date_created_date")), "DateCreated", Nothing, Nothing)
                        ' The display string is formatted for GetValidContentLanguage and the
                        ' user's time zone, while DateCreated keeps the raw value.
                        m_row.Add(EkFunctions.FormatDisplayDate(m_row.Item("DateCreated"), _
                                                                GetValidContentLanguage(), _
                                                                m_RequestInfo.UserTimeZone), "DisplayDateCreated", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "LastEditLName", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "LastEditFName", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbDate(dr("last_edit_date_date")), "LastEditDate", Nothing, Nothing)
                        m_row.Add(EkFunctions.FormatDisplayDate(m_row.Item("LastEditDate"), _
                                                                GetValidContentLanguage(), _
                                                                m_RequestInfo.UserTimeZone), "DisplayLastEditDate", Nothing, Nothing)
                        ' A null user_id is stored as "", so UserID holds either a String or a
                        ' Long depending on the row.
                        If (IsDBNull(dr("user_id"))) Then
                            m_row.Add("", "UserID", Nothing, Nothing)
                        Else
                            m_row.Add(System.Convert.ToInt64(dr("user_id")), "UserID", Nothing, Nothing)
                        End If
                        m_row.Add(System.Convert.ToInt64(dr("folder_id")), "FolderID", Nothing, Nothing)
                        m_row.Add(CInt(dr("inherit_permissions")), "Inherited", Nothing, Nothing)
                        m_row.Add(System.Convert.ToInt64(dr("inherit_permissions_from")), "InheritedFrom", Nothing, Nothing)
                        m_row.Add(CInt(dr("inherit_xml")), "InheritXML", Nothing, Nothing)
                        m_row.Add(System.Convert.ToInt64(dr("inherit_xml_from")), "InheritXMLFrom", Nothing, Nothing)
                        ' When Inherited is nonzero, PrivateContent comes from the folder's
                        ' private flag. Otherwise the item's own private flag is used.
                        If (CBool(m_row.Item("Inherited"))) Then
                            m_row.Add(CInt(dr("folder_private_content")), "PrivateContent", Nothing, Nothing)
                        Else
                            m_row.Add(CInt(dr("private_content")), "PrivateContent", Nothing, Nothing)
                        End If
                        m_row.Add(CLng(dr("content_type")), "ContentType", Nothing, Nothing)
                        m_row.Add(System.Convert.ToString(dr("language_name")), "LanguageDescription", Nothing, Nothing)
                        ' A null content_text is stored as "" rather than left as DBNull.
                        If Not (IsDBNull(dr("content_text"))) Then
                            m_row.Add(EkFunctions.ReadDbString(dr("content_text")), "ContentText", Nothing, Nothing)
                        Else
                            m_row.Add("", "ContentText", Nothing, Nothing)
                        End If
                        m_row.Add(EkFunctions.ReadDbWholeNumber(dr("content_subtype")), "SubType", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbString(dr("User_Name")), "UserName", Nothing, Nothing)
                        m_row.Add(EkFunctions.ReadDbString(dr("User_Domain")), "Domain", Nothing, Nothing)
                        ' Each finished row is added and then replaced by a fresh Collection.
                        ' Reusing the same one would fail at the next Add because its keys would
                        ' already exist.
                        m_resultset.Add(m_row)
                        m_row = New Collection
                    End While
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' If the folder matches nothing, the result is an empty Collection rather than Nothing.
        Return (m_resultset)

    End Function

#End Region 'Public Methods, v3.0

End Class
