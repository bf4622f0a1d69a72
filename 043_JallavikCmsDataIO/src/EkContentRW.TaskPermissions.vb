' Reads and writes per-user and per-group task permission rows in the user_permission table, and
' handles a few small lookups and updates for task history, content folders and library quick
' links. Task permissions travel as a bit mask (1 review, 2 add, 4 edit, 8 publish).
' SetTaskPermission writes the mask as one row per permission with allow_access 1 or -1, using
' InsertToUserPerm and UpdateUserPerm. GetTaskPermission rebuilds the mask from those rows,
' falling back to the user's groups when the user has no rows of their own.
' IsTaskPermissionInherited and BreakTaskPermissionInherit test for and delete a user's own rows,
' which decides whether that fallback applies. Every method opens its own SqlConnection from
' m_RequestInfo and passes failures to EkException.ThrowException, except IsCommunityFolder, which
' rethrows them.
Imports Jallavik.Cms.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization
Imports Jallavik.Cms.Workarea.Framework
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkContentRW
    Inherits Jallavik.Cms.DataIO.EkModuleRW
    ''' <summary>
    ''' Writes a permission mask for a user (UserType = 1) or a group (any other UserType). When
    ''' rows already exist, each row is brought in line with its bit. When there are none, four new
    ''' rows are inserted. The return value is False on success.
    ''' </summary>
    Public Function SetTaskPermission(ByVal ID As Long, ByVal UserType As Integer, ByVal PermissionType As Integer) As Boolean
        Dim sSql As String
        ' Hold the user and group id for new rows; the side not in use stays -1, which
        ' InsertToUserPerm stores as NULL.
        Dim PermissionData1 As Long = 0
        Dim PermissionData2 As Long = 0

        Try
            sSql = "SELECT entry_id,permission_id,allow_access FROM user_permission WHERE "

            ' UserType picks the filter column, and the same test below picks the matching
            ' parameter name, so the two must stay in step.
            If (UserType = 1) Then
                sSql = sSql & " (user_permission.user_id = @user_id )"

            Else
                sSql = sSql & " (user_permission.usergroup_id = @usergroup_id)"
            End If

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text

                    If (UserType = 1) Then
                        cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = ID
                    Else
                        cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = ID
                    End If

                    conn.Open()

                    Using rsData As SqlDataReader = cmd.ExecuteReader
                        ' The first Read both tests for existing rows and positions on the first
                        ' one, which is why the loop below is a Do...Loop While and does not skip
                        ' it.
                        If (rsData.Read) Then
                            Do
                                ' permission_id is compared as trimmed text against each
                                ' TaskPermission value converted with CStr; a row whose id matches
                                ' none of the four cases is left untouched.
                                Select Case Trim(CStr(rsData("permission_id")))

                                    Case CStr(TaskPermission.ReviewContent)
                                        ' Comparison binds tighter than And, so this is (mask bit)
                                        ' And (allow_access <> "1"), which is nonzero only when
                                        ' the bit is set and the row is not yet 1. The ElseIf
                                        ' writes -1 when the bit is clear and the row is not
                                        ' already -1. For example, mask 5 sets review and edit to
                                        ' 1 and add and publish to -1, and rows that already hold
                                        ' the wanted value cause no write.
                                        If ((PermissionType And 1) And Trim(CStr(rsData.Item("allow_access"))) <> "1") Then

                                            ' UpdateUserPerm opens its own connection, so the
                                            ' update runs while this reader is still open on conn.
                                            UpdateUserPerm(1, Trim(CStr(rsData("entry_id"))))

                                        ElseIf (((PermissionType And 1) = False) And (Trim(CStr(rsData.Item("allow_access"))) <> "-1")) Then

                                            UpdateUserPerm(-1, Trim(CStr(rsData("entry_id"))))

                                        End If

                                    Case CStr(TaskPermission.AddContent)
                                        If ((PermissionType And 2) And Trim(CStr(rsData.Item("allow_access"))) <> "1") Then

                                            UpdateUserPerm(1, Trim(CStr(rsData("entry_id"))))

                                        ElseIf (((PermissionType And 2) = False) And (Trim(CStr(rsData.Item("allow_access"))) <> "-1")) Then

                                            UpdateUserPerm(-1, Trim(CStr(rsData("entry_id"))))

                                        End If
                                    Case CStr(TaskPermission.EditContent)
                                        If ((PermissionType And 4) And Trim(CStr(rsData.Item("allow_access"))) <> "1") Then

                                            UpdateUserPerm(1, Trim(CStr(rsData("entry_id"))))

                                        ElseIf (((PermissionType And 4) = False) And (Trim(CStr(rsData.Item("allow_access"))) <> "-1")) Then

                                            UpdateUserPerm(-1, Trim(CStr(rsData("entry_id"))))

                                        End If
                                    Case CStr(TaskPermission.PublishContent)
                                        If ((PermissionType And 8) And Trim(CStr(rsData.Item("allow_access"))) <> "1") Then

                                            UpdateUserPerm(1, Trim(CStr(rsData("entry_id"))))

                                        ElseIf (((PermissionType And 8) = False) And (Trim(CStr(rsData.Item("allow_access"))) <> "-1")) Then

                                            UpdateUserPerm(-1, Trim(CStr(rsData("entry_id"))))

                                        End If
                                End Select
                            Loop While (rsData.Read)
                        Else
                            ' Inserting happens only when no rows exist at all; if some of the
                            ' four permission ids are missing, the branch above does not add them.
                            If (UserType = 1) Then
                                PermissionData1 = ID
                                PermissionData2 = -1
                            Else
                                PermissionData1 = -1
                                PermissionData2 = ID
                            End If

                            ' Each of the four permissions gets a row, 1 if its bit is set and -1
                            ' otherwise. With mask 10 (binary 1010), add and publish are stored as
                            ' 1, and review and edit as -1.
                            If ((PermissionType And 1) <> False) Then
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.ReviewContent), 1)
                            Else
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.ReviewContent), -1)
                            End If

                            If ((PermissionType And 2) <> False) Then
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.AddContent), 1)
                            Else
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.AddContent), -1)
                            End If

                            If ((PermissionType And 4) <> False) Then
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.EditContent), 1)
                            Else
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.EditContent), -1)
                            End If

                            If ((PermissionType And 8) <> False) Then
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.PublishContent), 1)
                            Else
                                InsertToUserPerm(PermissionData1, PermissionData2, CLng(TaskPermission.PublishContent), -1)
                            End If


                        End If
                    End Using
                End Using
            End Using

            ' Reached only after all reads and writes finish; the Catch leaves the result at its
            ' default of False if ThrowException returns.
            SetTaskPermission = False
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns the permission mask for a user or group, setting a bit only for rows whose
    ''' allow_access is 1. A user with no rows of their own gets the combined mask of their groups;
    ''' a group with no rows gets 0.
    ''' </summary>
    Public Function GetTaskPermission(ByVal ID As Long, ByVal UserType As Integer) As Long
        Dim sSql As String
        Dim PermissionData As Long = 0
        Dim GroupCollection As Collection
        Dim GroupCollectionData As Object
        Dim GroupList As String = ""
        ' Records whether the first query found any rows, because the reader cannot be rewound to
        ' check again later.
        Dim HasUserPermission As Boolean = False

        Try
            sSql = "SELECT entry_id,permission_id,allow_access FROM user_permission WHERE "

            If (UserType = 1) Then
                sSql = sSql & " (user_permission.user_id = @user_id)"
            Else
                sSql = sSql & " (user_permission.usergroup_id = @usergroup_id)"
            End If

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text

                    If (UserType = 1) Then
                        cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = ID
                    Else
                        cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = ID
                    End If

                    conn.Open()


                    Using rsData As SqlDataReader = cmd.ExecuteReader
                        ' This Read leaves the reader on the first row, and the Do loop further
                        ' down begins from that row.
                        If (rsData.Read) Then
                            HasUserPermission = True
                        End If
                        ' The group fallback applies only to users; for a group id with no rows,
                        ' neither branch runs and the mask stays 0.
                        If (HasUserPermission = False And UserType = 1) Then
                            'first group permission then all permission
                            GroupCollection = GetGroupsUserIsInv2_0(ID, "UserGroupID")

                            For Each GroupCollectionData In GroupCollection
                                ' Group id 2 is left out of the list. The other ids are joined
                                ' with commas, so groups 2, 7 and 9 give "7,9".
                                If (2 <> GroupCollectionData("UserGroupID")) Then
                                    GroupList = GroupList & GroupCollectionData("UserGroupID") & ","
                                End If
                            Next

                            If GroupList <> "" Then
                                ' Drops the trailing comma left by the loop above.
                                GroupList = Left(GroupList, Len(GroupList) - 1)
                            End If

                            sSql = "SELECT entry_id,permission_id,allow_access FROM user_permission WHERE "

                            If (GroupList.Trim() = "") Then
                                ' With no remaining groups the list becomes "0", so the IN clause
                                ' still has one parameter and the query stays valid SQL.
                                GroupList = 0
                            End If

                            ' Each id gets its own numbered parameter (@usergroup_id0,
                            ' @usergroup_id1 and so on), so "7,9" produces IN
                            ' (@usergroup_id0,@usergroup_id1).
                            Dim GroupIds() As String = Split(GroupList, ",")
                            Dim GroupParams As New List(Of String)
                            For i As Integer = 0 To GroupIds.Length - 1
                                GroupParams.Add("@usergroup_id" & i)
                            Next
                            sSql = sSql & " (user_permission.usergroup_id IN (" & String.Join(",", GroupParams.ToArray()) & "))"

                            ' A second connection is used because rsData is still open on conn.
                            Using conn2 As New SqlConnection(m_RequestInfo.ConnectionString())
                                Using cmd2 As New SqlCommand(sSql, conn2)
                                    cmd2.CommandType = CommandType.Text
                                    For i As Integer = 0 To GroupIds.Length - 1
                                        cmd2.Parameters.Add("@usergroup_id" & i, SqlDbType.NVarChar).Value = GroupIds(i)
                                    Next

                                    conn2.Open()

                                    Using rsData2 As SqlDataReader = cmd2.ExecuteReader
                                        ' Bits are ORed across all rows of all listed groups, so
                                        ' one group allowing a permission grants it; a -1 row
                                        ' never clears a bit another group set.
                                        While rsData2.Read
                                            Select Case Trim(CStr(rsData2.Item("permission_id")))
                                                Case CStr(TaskPermission.ReviewContent)

                                                    ' The trimmed text is compared with the number 1, so
                                                    ' VB converts it to a number first; a value that
                                                    ' cannot be converted raises an exception, which
                                                    ' reaches the Catch.
                                                    If Trim(CStr(rsData2.Item("allow_access"))) = 1 Then
                                                        PermissionData = PermissionData Or 1
                                                    End If
                                                Case CStr(TaskPermission.AddContent)
                                                    If Trim(CStr(rsData2.Item("allow_access"))) = 1 Then
                                                        PermissionData = PermissionData Or 2
                                                    End If
                                                Case CStr(TaskPermission.EditContent)
                                                    If Trim(CStr(rsData2.Item("allow_access"))) = 1 Then
                                                        PermissionData = PermissionData Or 4
                                                    End If
                                                Case CStr(TaskPermission.PublishContent)
                                                    If Trim(CStr(rsData2.Item("allow_access"))) = 1 Then
                                                        PermissionData = PermissionData Or 8
                                                    End If
                                            End Select
                                        End While
                                    End Using
                                End Using

                            End Using
                        ElseIf (HasUserPermission = True) Then
                            ' Uses the same bit mapping as the group branch, but only over the
                            ' rows that belong directly to this user or group.
                            Do
                                Select Case Trim(CStr(rsData.Item("permission_id")))
                                    Case CStr(TaskPermission.ReviewContent)

                                        If Trim(CStr(rsData.Item("allow_access"))) = 1 Then
                                            PermissionData = PermissionData Or 1
                                        End If
                                    Case CStr(TaskPermission.AddContent)
                                        If Trim(CStr(rsData.Item("allow_access"))) = 1 Then
                                            PermissionData = PermissionData Or 2
                                        End If
                                    Case CStr(TaskPermission.EditContent)
                                        If Trim(CStr(rsData.Item("allow_access"))) = 1 Then
                                            PermissionData = PermissionData Or 4
                                        End If
                                    Case CStr(TaskPermission.PublishContent)
                                        If Trim(CStr(rsData.Item("allow_access"))) = 1 Then
                                            PermissionData = PermissionData Or 8
                                        End If
                                End Select
                            Loop While rsData.Read
                        End If

                    End Using
                End Using
            End Using

            ' For example, review and publish rows at 1 and the others at -1 give 1 Or 8 = 9.
            Return PermissionData

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function


    ''' <summary>
    ''' Returns True when the user has no rows of their own in user_permission, which is the case in
    ''' which GetTaskPermission uses the user's groups instead.
    ''' </summary>
    Public Function IsTaskPermissionInherited(ByVal ID As Long) As Boolean
        Dim sSql As String
        Try
            sSql = "SELECT entry_id,permission_id,allow_access FROM user_permission WHERE "

            sSql = sSql & " (user_permission.user_id = @user_id)"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = ID

                    conn.Open()

                    Using rsData As SqlDataReader = cmd.ExecuteReader
                        If Not rsData.Read Then
                            'reported as inherited if reader is empty
                            IsTaskPermissionInherited = True
                        Else
                            IsTaskPermissionInherited = False
                        End If
                    End Using
                End Using
            End Using


        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Deletes every user_permission row for the user, which makes IsTaskPermissionInherited return
    ''' True and sends GetTaskPermission back to the user's groups. The return value is False on
    ''' success.
    ''' </summary>
    Public Function BreakTaskPermissionInherit(ByVal ID As Long) As Boolean
        Dim sSql As String
        Try

            sSql = "DELETE  FROM user_permission WHERE (user_permission.user_id = @user_id)"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text

                    conn.Open()

                    ' Adding the parameter after Open is fine, because it only has to be in place
                    ' before ExecuteNonQuery.
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = ID

                    cmd.ExecuteNonQuery()

                End Using
            End Using

            BreakTaskPermissionInherit = False

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty string when no task_change_type row has this entry_id.
    ''' </summary>
    Public Function GetHistoryChangeName(ByVal ChangeType As Integer) As String
        'gets the associated task history name from task_change_type based on the change_type
        Dim sSql As String
        Dim sChange As String = ""
        Try
            sSql = "SELECT change_name FROM task_change_type WHERE entry_id = @entry_id"


            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = ChangeType

                    conn.Open()

                    Using rsData As SqlDataReader = cmd.ExecuteReader

                        ' Only the first matching row is read.
                        If (rsData.Read) Then
                            sChange = CType(rsData("change_name"), String)
                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return sChange

    End Function

    ''' <summary>
    ''' Looks up a task history note by its entry_id, returning an empty string when no row matches.
    ''' </summary>
    Public Function GetTaskHitoryChangeNote(ByVal ChangeData As Long) As String
        Dim sSql As String
        Dim sNote As String = ""
        Try
            sNote = ""
            sSql = "SELECT history_note FROM task_history_note WHERE entry_id = @entry_id"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = ChangeData

                    conn.Open()

                    Using rsData As SqlDataReader = cmd.ExecuteReader

                        If (rsData.Read) Then

                            sNote = CType(rsData("history_note"), String)

                        End If
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return sNote

    End Function

    ''' <summary>
    ''' Adds one user_permission row. Callers pass -1 for whichever of user or group does not apply.
    ''' </summary>
    Private Sub InsertToUserPerm(ByVal UserId As Long, ByVal UserGroupId As Long, ByVal PermissionId As Long, ByVal Allow_Access As Integer)
        'inserts specified user and allow information into database table user_permission
        Dim sSql As String
        ' The new key comes from GetTableMaxID for the user_permission table, not from the
        ' database during the insert.
        Dim NewEntryID As Long


        Try

            'Get an unique ID for database entity
            NewEntryID = GetTableMaxID("user_permission", MaxIDTableEnum.MaxIDUserPermission)

            'build sql statement
            sSql = "INSERT INTO user_permission ( entry_id, user_id, usergroup_id, permission_id, allow_access) "

            sSql = sSql & "VALUES (@entry_id, @user_id,@usergroup_id,@permission_id, @allow_access )"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = NewEntryID
                    ' IIf picks DBNull for -1, so the row stores NULL in that column instead of
                    ' -1; IIf evaluates both branches, which is harmless here.
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = IIf(UserId = -1, DBNull.Value, UserId)
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = IIf(UserGroupId = -1, DBNull.Value, UserGroupId)
                    cmd.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = PermissionId
                    cmd.Parameters.Add("@allow_access", SqlDbType.Int).Value = Allow_Access


                    conn.Open()

                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets allow_access on one user_permission row found by its entry_id. SetTaskPermission calls
    ''' it with 1 or -1.
    ''' </summary>
    Friend Sub UpdateUserPerm(ByVal AllowAccess As Integer, ByVal EntryId As Long)
        'updates specified user_permission entry to the new access value

        Dim sSql As String


        Try
            sSql = "UPDATE user_permission Set allow_access = @allow_access WHERE entry_id = @entry_id "

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@allow_access", SqlDbType.Int).Value = AllowAccess
                    cmd.Parameters.Add("@entry_id", SqlDbType.BigInt).Value = EntryId

                    conn.Open()

                    cmd.ExecuteNonQuery()

                End Using
            End Using


        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the folder of a content item. It returns -1 when no content row matches, and 0 when
    ''' EnsureValidLanguage fails, because Exit Function leaves the Long at its default.
    ''' </summary>
    Public Function GetFolderIDForContent(ByVal ContentId As Long) As Long
        'gets the Folder_id for a content id and language

        Dim sSql As String
        Dim FolderId As Long


        Try
            If EnsureValidLanguage() = False Then
                Exit Function
            End If

            sSql = "SELECT folder_id FROM content WHERE content_id = @content_id"

            'add in language condition
            If (m_RequestInfo.ContentLanguage <> -1) Then
                ' A ContentLanguage of -1 drops the language filter; then any language version can
                ' match, and the first row read supplies the folder.
                sSql = sSql & " AND content_language=@content_language"
            End If

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentId
                    If (m_RequestInfo.ContentLanguage <> -1) Then
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If


                    conn.Open()

                    Using rsData As SqlDataReader = cmd.ExecuteReader
                        'load folder information
                        If rsData.Read() Then
                            FolderId = CType(rsData.Item("folder_id"), Long)
                        Else
                            'folder could not be found
                            FolderId = -1
                        End If
                    End Using
                End Using
            End Using


            Return FolderId

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns -1 for a community folder and 0 for any other folder type, matching VB's numeric
    ''' values for True and False.
    ''' </summary>
    Public Function IsCommunityFolder(ByVal FolderId As Long) As Integer
        'checks if a folder is a community folder
        Try

            If GetFolderType(FolderId) = EkEnumeration.FolderType.Community Then
                Return -1
            Else

                Return 0

            End If

        Catch ex As Exception
            ' Throw rethrows the exception unchanged to the caller instead of passing it to
            ' EkException.ThrowException as the other methods do.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns one inner Collection per library row with libtype_id 4 or 5, keyed by column name
    ''' (lib_id, libtype_id, content_language, filename). The outer collection has no keys and keeps
    ''' reader order; no matching rows gives an empty collection.
    ''' </summary>
    Public Function GetAllQuickLinks() As Collection
        Dim sSql As String
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim objQLinksCollection As New Collection
        Dim objQLinks As New Collection

        Try

            'build sql statement
            sSql = "select lib_id, libtype_id, filename, content_language from library where libtype_id = 4 or libtype_id = 5"
            ' The reader comes from the base class, which is why it is closed through
            ' MyBase.CloseReader, not a Using block.
            dr = MyBase.ExecSQLReturnDR(sSql)
            While dr.Read()
                ' A new inner collection is made for each row, so each entry added to the outer
                ' collection keeps its own values.
                objQLinks = New Collection

                'the data is returned  from library table in form of key value pair.Hence storing them in form of key value pair
                objQLinks.Add(CType(dr("lib_id"), Long), "lib_id")
                objQLinks.Add(CType(dr("libtype_id"), Long), "libtype_id")
                objQLinks.Add(CType(dr("content_language"), Long), "content_language")
                objQLinks.Add(EkFunctions.ReadDbString(dr("filename")), "filename")
                objQLinksCollection.Add(objQLinks)

            End While

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Runs even when Read or a conversion fails, so the reader is closed on every path; dr
            ' starts as Nothing in case ExecSQLReturnDR itself fails.
            MyBase.CloseReader(dr)
        End Try

        Return (objQLinksCollection)

    End Function


    ''' <summary>
    ''' Rewrites the filename of one library row, matched by id, type and language together. It
    ''' returns False on success.
    ''' </summary>
    Public Function updateQuicklink(ByVal inlib_id As Long, ByVal inLibtype_id As Long, ByVal inContentLanguage As Long, ByVal inFilename As String) As Boolean


        Try
            'Update the file name of the quick link in the library.
            Dim sSql As String = "UPDATE library set filename = @filename where lib_id= @lib_id and libtype_id= @libtype_id and content_language= @content_language"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    ' SqlClient binds named parameters by name, so the order they are added in
                    ' does not have to follow their order in the SQL text.
                    cmd.Parameters.Add("@libtype_id", SqlDbType.BigInt).Value = inLibtype_id
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = inContentLanguage
                    cmd.Parameters.Add("@filename", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(inFilename, -1, True)
                    cmd.Parameters.Add("@lib_id", SqlDbType.NVarChar).Value = inlib_id

                    cmd.ExecuteNonQuery()
                End Using
            End Using

            updateQuicklink = False
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            ' Assigned only if ThrowException returns without throwing; otherwise the exception
            ' leaves the method before this line.
            updateQuicklink = True
        End Try


    End Function

    ''' <summary>
    ''' Sets the qlink value of one calendar_event_tbl row by event_id, returning False on success;
    ''' failures go through the same ThrowException path as updateQuicklink.
    ''' </summary>
    Public Function updateCalendarLink(ByVal eventid As Long, ByVal qlink As String) As Boolean


        Try
            'Update the quick link of the calendar event.
            Dim sSql As String = "UPDATE calendar_event_tbl set qlink = @qlink where event_id = @event_id"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString())
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    ' qlink passes through EkFunctions.GetDbString with the same arguments used
                    ' for the library filename in updateQuicklink.
                    cmd.Parameters.Add("@qlink", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(qlink, -1, True)
                    cmd.Parameters.Add("@event_id", SqlDbType.BigInt).Value = eventid

                    cmd.ExecuteNonQuery()
                End Using
            End Using

            updateCalendarLink = False
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            updateCalendarLink = True
        End Try


    End Function

End Class
