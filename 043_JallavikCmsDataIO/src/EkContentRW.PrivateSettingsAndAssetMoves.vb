' Manages privacy for content and folders. It finds users and groups that could still be made
' approvers of an item, sets or clears the private flags on content rows (or through a stored
' procedure for folders), and moves the matching asset files on disk between the public asset
' directory and its privateassets counterpart. The enable and disable entry points update the
' database and hand off to AddPrivateWorkToService, which chooses between a single-asset move and
' a whole folder-tree move. Folder-tree moves first collect every folder path and the content that
' breaks inheritance, then skip that content's files. All file relocation goes through MoveFile,
' and the language, connection string and site paths come from the shared m_RequestInfo.
Option Explicit On
Option Strict Off

Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Interfaces.Context
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Common
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.Settings.Workarea
Imports Jallavik.Cms.Workarea.ConfigSetting

Partial Public Class EkContentRW
    Inherits EkModuleRW
#Region "    Workflows"

#Region "      Review/Approval"

    ''' <summary>
    ''' Builds a list of approval candidates for an item: users and then groups that hold read
    ''' permission on the item but are not yet in approval_tbl for it. Each result entry is its own
    ''' Collection keyed UserID, UserGroupID, UserGroupName, UserGroupDomain, UserName and Domain.
    ''' Returns Nothing when EnsureValidLanguage fails, and an empty collection when nothing
    ''' qualifies.
    ''' </summary>
    Public Function GetAllUnassignedItemApprovalsv2_0(ByVal ItemId As Int64, _
            ByVal RequestType As String) As Collection

        Dim retCol As New Collection
        Dim thisItem As New Collection

        Try
            If (EnsureValidLanguage() = False) Then
                Return Nothing
            End If
            Dim sql As String
            Dim value_list As String

            ' RequestType is reused to hold the id-column fragment of the WHERE clause. Matching
            ' is case-insensitive: "content" selects content_id, and any other value, including
            ' unknown ones, falls back to folder_id.
            Select Case LCase(RequestType)
                Case "content"
                    RequestType = "content_id = "
                Case "folder"
                    RequestType = "folder_id = "
                Case Else
                    RequestType = "folder_id = "
            End Select

            'Get reviewers already assigned to approve this item
            sql = "SELECT user_id FROM approval_tbl WHERE ((" & RequestType & "@id) "
            ' Only content rows are language-specific, so the content_language filter is added
            ' just for content_id lookups. The @content_language parameter is still bound below
            ' and is simply not referenced for folders.
            If RequestType = "content_id = " Then
                sql = sql & " AND (content_language=@content_language) "
            End If
            sql = sql & " AND (approval_language=@approval_language) "
            sql = sql & " AND (user_id IS NOT NULL)) "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@approval_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        ' The list is seeded with "0," so it is never empty when passed to
                        ' SplitId. For example, approvers 5 and 9 give "0,5,9,", which becomes
                        ' "0,5,9" once the trailing comma is trimmed below.
                        value_list = "0,"
                        While reader.Read
                            value_list = value_list & reader("user_id") & ","
                        End While
                    End Using
                End Using
            End Using
            'Get any users with read permission but havent been assigned to approve
            If (Len(value_list) > 0) Then
                ' Removes the trailing comma. Because of the "0," seed, the length is always above
                ' zero here.
                value_list = Left(value_list, Len(value_list) - 1)
            End If
            sql = "SELECT user_id FROM permissions_tbl WHERE ((" & RequestType & "@id) "
            If RequestType = "content_id = " Then
                sql = sql & " AND (content_language=@content_language) "
            End If
            ' Keeps only rows with a nonzero read_only_pvlg and drops everyone already in the
            ' approver list. The ids gathered next are therefore readers who are not yet
            ' approvers.
            sql = sql & "AND (permissions_tbl.read_only_pvlg <> 0) AND (user_id IS NOT NULL) AND " _
                        & "(user_id NOT IN (select id from SplitId(@user_ids, ',')))) "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@user_ids", SqlDbType.NVarChar).Value = value_list
                    connection.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        ' value_list is rebuilt from scratch with the same "0," seed, now holding
                        ' the unassigned reader ids instead of the assigned approvers.
                        value_list = "0,"
                        While reader.Read
                            value_list = value_list & reader("user_id") & ","
                        End While
                    End Using
                End Using
            End Using
            If (Len(value_list) > 0) Then
                value_list = Left(value_list, Len(value_list) - 1)
            End If

            ' membership_user=0 restricts the final list to non-membership users, returned in
            ' user_name order.
            sql = "SELECT users.user_id, users.user_name, users.user_domain FROM users " _
                    & "WHERE users.user_id IN (select id from SplitId(@user_ids, ',')) " _
                    & "AND users.membership_user=0 ORDER BY users.user_name "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@user_ids", SqlDbType.NVarChar).Value = value_list
                    connection.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        While reader.Read
                            ' Empty strings in the group keys mark this entry as a user, so
                            ' callers can tell users from groups by which keys are blank.
                            thisItem.Add(Convert.ToInt64(reader("user_id")), "UserID")
                            thisItem.Add("", "UserGroupID") 'Indicates User is not group
                            thisItem.Add("", "UserGroupName")
                            thisItem.Add("", "UserGroupDomain")
                            thisItem.Add(EkFunctions.ReadDbString(reader("user_name")), "UserName")
                            thisItem.Add(EkFunctions.ReadDbString(reader("user_domain")), "Domain")

                            retCol.Add(thisItem)
                            ' A fresh Collection is created after each Add, so every result entry
                            ' is a separate object rather than the same instance refilled.
                            thisItem = New Collection
                        End While
                    End Using
                End Using
            End Using

            'Begin Usergroups Return set
            sql = "SELECT usergroup_id FROM approval_tbl WHERE ((" & RequestType & "@id) "
            If RequestType = "content_id = " Then
                sql = sql & " AND (content_language=@content_language)"
            End If
            sql = sql & " AND (approval_language=@approval_language) "
            sql = sql & "AND (usergroup_id IS NOT NULL)) "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@approval_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        ' Same seeded-list pattern as for users, now collecting the group ids
                        ' already assigned as approvers for this item and language.
                        value_list = "0,"
                        While reader.Read
                            value_list = value_list & reader("usergroup_id") & ","
                        End While
                    End Using
                End Using
            End Using
            If (Len(value_list) > 0) Then
                value_list = Left(value_list, Len(value_list) - 1)
            End If

            ' Finds groups with read permission that are not already approvers. The result
            ' replaces value_list for the final usergroups lookup.
            sql = "SELECT usergroup_id FROM permissions_tbl WHERE ((" & RequestType & "@id) " _
                & "AND (permissions_tbl.read_only_pvlg <> 0) AND (usergroup_id IS NOT NULL) " _
                & "AND (usergroup_id NOT IN (select id from SplitId(@group_ids, ',')))) "
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    cmd.Parameters.Add("@group_ids", SqlDbType.NVarChar).Value = value_list
                    connection.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        value_list = "0,"
                        While reader.Read
                            value_list = value_list & reader("usergroup_id") & ","
                        End While
                    End Using
                End Using
            End Using
            If (Len(value_list) > 0) Then
                value_list = Left(value_list, Len(value_list) - 1)
            End If

            ' membership_group=0 keeps only non-membership groups. These entries are appended
            ' after all user entries, so the returned collection holds users by name followed by
            ' groups by name.
            sql = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroups.usergroup_domain " _
                & "FROM usergroups WHERE usergroups.usergroup_id IN (select id from SplitId(@group_ids, ',')) " _
                & "AND usergroups.membership_group=0 ORDER BY usergroups.usergroup_name "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@group_ids", SqlDbType.NVarChar).Value = value_list
                    connection.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        While reader.Read
                            thisItem.Add("", "UserID")
                            thisItem.Add(Convert.ToInt64(reader("usergroup_id")), "UserGroupID")
                            thisItem.Add(EkFunctions.ReadDbString(reader("usergroup_name")), "UserGroupName")
                            thisItem.Add(EkFunctions.ReadDbString(reader("usergroup_domain")), "UserGroupDomain")
                            thisItem.Add("", "UserName")
                            thisItem.Add("", "Domain")

                            retCol.Add(thisItem)
                            thisItem = New Collection
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' Any database or conversion error is handed to EkException.ThrowException; retCol is
            ' returned only if that call returns.
            EkException.ThrowException(ex)
        End Try
        Return retCol

    End Function

#End Region

#End Region

#Region "Private Works Related"
    ''' <summary>
    ''' Turns on privacy for a content item or a folder. An exact, case-sensitive "folder" runs
    ''' cms_UpdatePrivateSettings and moves the folder tree's assets into privateassets; any other
    ''' RequestType is treated as content. The function returns False on every path, so callers
    ''' cannot use the result to detect success.
    ''' </summary>
    Public Function EnableItemPrivateSettingv2_0(ByVal ItemId As Int64, _
       ByVal RequestType As String, ByVal doesInherit As Boolean) As Boolean
        Dim objectType As String = ""
        Dim idField As String = ""
        Dim sql As String = ""

        Try
            Dim value_list As String
            If (EnsureValidLanguage() = False) Then
                Return False
            End If
            ' Any value other than exactly "folder", including "Folder", takes the content path
            ' and fills in the table and id column for the UPDATE.
            If (RequestType <> "folder") Then
                objectType = "content"
                idField = "content_id"

                GetAssetInfoByID(ItemId)
            End If

            ' Folder privacy is handled entirely by the stored procedure and the folder-tree move,
            ' so the content UPDATE and UpdateSearchable below are skipped.
            Select Case RequestType
                Case "folder"
                    DoUpdatePrivateSettings(ItemId, 1)
                    AddPrivateWorkToService(ItemId, RequestType, 1)
                    Return False
            End Select


            value_list = ""
            ' doesInherit True writes private_content = 0 and False writes 1, while private is
            ' always set to 1. For example, (42, "content", False) sets private = 1 and
            ' private_content = 1 for content 42.
            If doesInherit Then
                value_list = "0"
            Else
                value_list = "1"
            End If
            sql = "UPDATE " & objectType & " SET private = 1, private_content = " & value_list & "WHERE " & idField & " = @id"

            ' The language filter and the asset file move apply only when a specific language is
            ' set; with ContentLanguage = -1 the UPDATE covers every language row and no files
            ' move. The files are moved before the UPDATE runs, so a failing move stops the update
            ' through the Catch below.
            If objectType = "content" And m_RequestInfo.ContentLanguage <> -1 Then
                sql += " AND content_language=@content_language"
                AddPrivateWorkToService(ItemId, RequestType, 1, m_RequestInfo.ContentLanguage)
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            'Update the searchable and private flag
            UpdateSearchable(Nothing)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' this method is used to Add Private Work To Service
    ''' </summary>
    Public Sub AddPrivateWorkToService(ByVal ItemId As Int64, ByVal RequestType As String, ByVal enablePrivate As Integer, Optional ByVal ContentLanguage As Integer = -1)
        Try
            If RequestType.ToLowerInvariant() = "folder" Then

                MoveAllAssetsInFolder(ItemId, enablePrivate)
            Else
                MoveAsset(ItemId, enablePrivate, ContentLanguage)
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Moves the files of one content asset between the public and private asset trees. The asset
    ''' id comes from GetAssetIDForContentID, and an empty id means nothing is done. The source
    ''' directory is the site path, plus AssetPath, plus the folder id path of the content:
    ''' "C:\site" and "/assets/" with folder path "0,12" give "C:\site\assets\0\12\". Files move
    ''' only if that directory exists.
    ''' </summary>
    Public Sub MoveAsset(ByVal ItemId As Int64, ByVal enablePrivate As Integer, ByVal ContentLanguage As Integer)
        Dim assetId As String = GetAssetIDForContentID(ItemId, ContentLanguage)
        If assetId.Length <> 0 Then
            ' Normalises both parts so that exactly one backslash separates them and the result
            ' ends in a backslash, whichever slashes AssetPath uses.
            Dim baseAssetDir As String = m_RequestInfo.PhysicalSitePath.TrimEnd("\"c) + "\" + m_RequestInfo.AssetPath.Replace("/", "\").TrimStart("\"c).TrimEnd("\"c) + "\"

            ' When making an asset public, the files currently sit in the private tree, so the
            ' source root is switched. The path is lower-cased first, so "C:\Site\Assets\" becomes
            ' "c:\site\privateassets\".
            If enablePrivate = 0 Then
                baseAssetDir = baseAssetDir.ToLowerInvariant().Replace("assets", "privateassets")
            End If

            Dim folderId As Int64 = -1
            ' Get folder id from content id
            Using cn As DbConnection = GetDBConnection()
                Using cmd As DbCommand = GetDBCommand(cn, "getfolderidforcontentid")
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("incontentId", ItemId, DbType.Int64, 8))
                    cn.Open()
                    ' CloseConnection closes the connection when the reader is disposed. folderId
                    ' stays -1 if the procedure returns no row.
                    Using rdr As System.Data.Common.DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        If rdr.Read Then
                            folderId = rdr.GetInt64(0)
                        End If
                    End Using
                End Using
            End Using
            ' A missing folder or an empty folder path aborts the move with an exception before
            ' any file is touched.
            If folderId = -1 Then
                Throw New Exception("MoveAsset: Folder Id not found")
            End If

            ' The parent-folder chain comes back comma separated, and each comma becomes a
            ' directory separator, so the folder ids form nested directory names.
            Dim folderPath As String = GetFolderParentFolderIdRecursive(folderId).Replace(",", "\")

            If folderPath.Length = 0 Then
                Throw New Exception("MoveAsset: Error reading folder Id path")
            End If

            Dim finalPrivateDir As String = baseAssetDir + folderPath.TrimStart("\"c).TrimEnd("\"c) + "\"
            If System.IO.Directory.Exists(finalPrivateDir) Then

                ' Matches every top-level file whose name contains the asset id anywhere, so
                ' related files with prefixes or suffixes move along with the asset itself.
                Dim allfiles As String() = System.IO.Directory.GetFiles(finalPrivateDir, "*" + assetId + "*.*", System.IO.SearchOption.TopDirectoryOnly)
                Dim destFolderPath As String = ""

                For Each sourceFilePath As String In allfiles

                    ' The destination is the lower-cased source path with the tree name swapped.
                    ' For example, "c:\site\assets\0\12\abc.pdf" becomes
                    ' "c:\site\privateassets\0\12\abc.pdf"; MoveFile creates the target directory
                    ' if needed.
                    If enablePrivate = 1 Then
                        destFolderPath = sourceFilePath.ToLowerInvariant().Replace("assets", "privateassets")
                    Else
                        destFolderPath = sourceFilePath.ToLowerInvariant().Replace("privateassets", "assets")
                    End If
                    MoveFile(sourceFilePath, destFolderPath)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the assets of a folder and of all folders that get_folders_forsearch returns for it.
    ''' Each folder id is mapped to its physical directory under the source tree. Content that
    ''' breaks inheritance is read first so its files can be left in place. Nothing happens if the
    ''' procedure returns no folders.
    ''' </summary>
    Public Sub MoveAllAssetsInFolder(ByVal ItemId As Int64, ByVal enablePrivate As Integer)
        Dim allFolder As New System.Collections.Generic.Dictionary(Of Long, String)
        Dim baseAssetDir As String = m_RequestInfo.PhysicalSitePath.TrimEnd("\"c) + "\" + m_RequestInfo.AssetPath.Replace("/", "\").TrimStart("\"c).TrimEnd("\"c) + "\"

        If enablePrivate = 0 Then
            baseAssetDir = baseAssetDir.ToLowerInvariant().Replace("assets", "privateassets")
        End If
        Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlcmd As SqlCommand = New SqlCommand("get_folders_forsearch", sqlConnection)
                sqlcmd.CommandType = System.Data.CommandType.StoredProcedure
                sqlcmd.Parameters.Add("@infolderid", SqlDbType.BigInt).Value = ItemId
                sqlConnection.Open()
                Using fldreader As SqlDataReader = sqlcmd.ExecuteReader()
                    While fldreader.Read()
                        ' Column 0 is the folder id and column 1 its relative path, normalised to
                        ' backslashes and appended to the base root. Dictionary.Add throws if the
                        ' same folder id is returned twice.
                        allFolder.Add(fldreader.GetInt64(0), baseAssetDir + fldreader.GetString(1).Replace("/", "\").TrimStart("\"c).TrimEnd("\"c) + "\")
                    End While
                End Using
            End Using
        End Using

        Dim allFolderId As Dictionary(Of Long, String).KeyCollection = allFolder.Keys
        Dim stringBreder As New System.Text.StringBuilder
        Dim contentBaseData As New ContentData
        If allFolderId.Count > 0 Then
            Dim breakinContents As New List(Of ContentData)
            For Each folderId As Long In allFolderId
                ' Produces a comma-terminated id list such as "12,15," for the get_content_breakin
                ' procedure.
                stringBreder.Append(folderId.ToString() + ",")
            Next
            ' Get all breakin contents
            Using sqlBreakinConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlBreakincmd As SqlCommand = New SqlCommand("get_content_breakin", sqlBreakinConnection)
                    sqlBreakincmd.CommandType = System.Data.CommandType.StoredProcedure
                    sqlBreakincmd.Parameters.Add("@inFolderIds", SqlDbType.NVarChar).Value = stringBreder.ToString()
                    sqlBreakinConnection.Open()
                    Using breakinReader As SqlDataReader = sqlBreakincmd.ExecuteReader()
                        While breakinReader.Read()
                            ' Each row becomes a new ContentData holding id, language, folder id,
                            ' asset id (left unset when the column is null) and content type. This
                            ' list is used only to decide which files to skip.
                            contentBaseData = New ContentData()
                            contentBaseData.Id = breakinReader.GetInt64(0)
                            contentBaseData.LanguageId = breakinReader.GetInt32(1)
                            contentBaseData.FolderId = breakinReader.GetInt64(2)
                            If Not breakinReader.IsDBNull(3) Then
                                contentBaseData.AssetData.Id = breakinReader.GetString(3)
                            End If
                            contentBaseData.ContType = breakinReader.GetInt32(4)
                            breakinContents.Add(contentBaseData)
                        End While
                    End Using
                End Using
            End Using
            ' Files are moved only after all folder paths and break-inheritance rows have been
            ' read, so every reader and connection is closed before any file work starts.
            Me.MoveFoldersIgnoreBreakInheritance(allFolder, breakinContents, enablePrivate)
        End If

    End Sub

    ''' <summary>
    ''' For each folder directory, creates it if it is missing and then moves every top-level file
    ''' to the other tree. Paths are swapped on the "\assets\" and "\privateassets\" segments
    ''' including their backslashes, so only a whole directory name is replaced. Subdirectories are
    ''' not walked, since each subfolder has its own dictionary entry.
    ''' </summary>
    Public Sub MoveFoldersIgnoreBreakInheritance(ByVal folderPathDic As System.Collections.Generic.Dictionary(Of Long, String), ByVal conFolList As System.Collections.Generic.List(Of ContentData), ByVal enablePrivate As Integer)
        Dim destinationPath As String
        For Each folderPairData As System.Collections.Generic.KeyValuePair(Of Long, String) In folderPathDic
            Dim isBreakInherit As Boolean = Me.IsFolderBreakInheritance(conFolList, folderPairData.Key)
            If Not System.IO.Directory.Exists(folderPairData.Value) Then
                System.IO.Directory.CreateDirectory(folderPairData.Value)
            End If
            If System.IO.Directory.Exists(folderPairData.Value) Then
                Dim filePaths As New System.Collections.Generic.List(Of String)(System.IO.Directory.GetFiles(folderPairData.Value, "*.*", System.IO.SearchOption.TopDirectoryOnly))

                For Each sourceFilePath As String In filePaths
                    If enablePrivate = 1 Then
                        destinationPath = sourceFilePath.ToLowerInvariant().Replace("\assets\", "\privateassets\")
                    Else
                        destinationPath = sourceFilePath.ToLowerInvariant().Replace("\privateassets\", "\assets\")
                    End If

                    ' isBreakInherit is computed once per folder, so the per-file name comparison
                    ' runs only in folders that hold break-inheritance content. In other folders
                    ' every file moves.
                    If isBreakInherit Then
                        If Not Me.IsContentBreakInheritance(conFolList, folderPairData.Key, sourceFilePath) Then
                            MoveFile(sourceFilePath, destinationPath)
                        End If
                    Else
                        MoveFile(sourceFilePath, destinationPath)
                    End If

                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when any entry lies in the given folder; an empty list gives False.
    ''' </summary>
    Public Function IsFolderBreakInheritance(ByVal conFolList As List(Of ContentData), ByVal folderId As Long) As Boolean
        For Each contentBaseData As ContentData In conFolList
            If contentBaseData.FolderId = folderId Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Compares the file name without its extension, case-insensitively, with each asset id in the
    ''' folder and with that id prefixed by "thumb_". For example, asset id "Abc123" matches
    ''' "abc123.pdf" and "thumb_abc123.png", but not "abc123_v2.pdf".
    ''' </summary>
    Public Function IsContentBreakInheritance(ByVal conFolList As List(Of ContentData), ByVal folderId As Long, ByVal filename As String) As Boolean
        For Each contentBaseData As ContentData In conFolList
            If contentBaseData.FolderId = folderId Then
                If contentBaseData.AssetData.Id.ToLowerInvariant() = System.IO.Path.GetFileNameWithoutExtension(filename).ToLowerInvariant() _
                    OrElse "thumb_" & contentBaseData.AssetData.Id.ToLowerInvariant() = System.IO.Path.GetFileNameWithoutExtension(filename).ToLowerInvariant() Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Deletes an existing destination file first, since File.Move throws when the target already
    ''' exists. It also creates the destination directory before moving. Errors are logged and then
    ''' rethrown.
    ''' </summary>
    Public Sub MoveFile(fileName As String, destFilePath As String)
        Try
            If System.IO.File.Exists(destFilePath) Then
                System.IO.File.Delete(destFilePath)
            End If
            If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(destFilePath)) Then
                System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(destFilePath))
            End If
            System.IO.File.Move(fileName, destFilePath)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works out which asset server this site is. It uses the configured ServerID, and when that is
    ''' Nothing it looks up AssetServerTable by the configured UserDomain. With LoadBalanced other
    ''' than 1 it returns the id; otherwise it returns a message naming it. No rows are changed
    ''' here.
    ''' </summary>
    Public Function PurgeInvalidPrivateWork() As String
        Dim sql As String = Nothing
        Dim serverId As String = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.ServerID
        Try
            If serverId Is Nothing Then
                sql = "SELECT id FROM AssetServerTable WHERE siteAddress = @siteAddress"
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlCommand(sql, connection)
                        cmd.CommandType = System.Data.CommandType.Text
                        cmd.Parameters.Add("@siteAddress", SqlDbType.NVarChar).Value = Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.UserDomain
                        connection.Open()
                        serverId = Convert.ToString(cmd.ExecuteScalar)
                    End Using
                End Using
            End If

            If Jallavik.ASM.AssetConfig.DocumentManagerData.Instance.LoadBalanced <> 1 Then
                If serverId IsNot Nothing Then
                    Return serverId
                Else
                    Return "DocumentManagerData.Instance.ServerID is null"
                End If
            Else
                Return "LoadBalancing Active.  This DMS server is " & serverId
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Runs cms_UpdatePrivateSettings for a folder with the current user id and login token, Type
    ''' 0, and setVal 1 to enable or 0 to disable privacy. It works through the inherited Command
    ''' member rather than a local one, so that member is replaced and disposed by this call. The
    ''' connection is closed in Finally whether or not the call succeeds.
    ''' </summary>
    Private Sub DoUpdatePrivateSettings(ByVal ItemId As Int64, ByVal setVal As Integer)
        Dim connection As DbConnection = Nothing
        Dim sql As String = "cms_UpdatePrivateSettings"
        Try

            connection = Provider.CreateConnection()
            connection.ConnectionString = m_RequestInfo.ConnectionString

            Command = Provider.CreateCommand()
            Command.Connection = connection
            Command.CommandText = sql
            Command.CommandType = CommandType.StoredProcedure

            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Id", ItemId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("UserId", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("LoginToken", m_RequestInfo.UniqueId, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Type", 0, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("setVal", setVal, DbType.Int32, 4, ParameterDirection.Input))
            connection.Open()
            Command.ExecuteNonQuery()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (Not IsNothing(connection)) Then
                connection.Close()
            End If
            Command.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Turns off privacy. Only RequestType exactly "content" updates content rows. Every other
    ''' value, including "folder", runs cms_UpdatePrivateSettings with 0 and moves the folder tree
    ''' back to the public assets, then returns. False is returned on every path.
    ''' </summary>
    Public Function DisableItemPrivateSettingv2_0(ByVal ItemId As Int64, _
        ByVal RequestType As String) As Boolean
        Dim objectType As String = ""
        Dim idField As String = ""
        Dim sql As String = ""
        Try
            If (EnsureValidLanguage() = False) Then
                Return False
            End If
            If (RequestType <> "folder") Then
                objectType = "content"
                idField = "content_id"
            End If

            If (RequestType = "content") Then
                sql = "UPDATE " & objectType & " SET private_content = 0,private = 0  WHERE " & idField & " = @id"
            Else
                DoUpdatePrivateSettings(ItemId, 0)
                ' False converts to 0 under Option Strict Off, so this requests the
                ' private-to-public move.
                AddPrivateWorkToService(ItemId, RequestType, False)
                Return False
            End If

            ' As when enabling, files move only when a specific language is set, and the move
            ' happens before the UPDATE executes.
            If objectType = "content" And m_RequestInfo.ContentLanguage <> -1 Then
                sql += " AND content_language=@content_language"
                AddPrivateWorkToService(ItemId, RequestType, False, m_RequestInfo.ContentLanguage)
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    cmd.Parameters.Add("@content_language", SqlDbType.NVarChar).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            'Update the searchable and private flag
            UpdateSearchable(Nothing)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Recomputes the private flag of one content row in the current language through
    ''' dbo.IsPrivateContent and stamps last_crawl_date with the UTC time. Exceptions propagate
    ''' unchanged, and the result is always False.
    ''' </summary>
    Public Function UpdatePrivate(ByVal contentId As Long) As Boolean
        Try
            Using connection As System.Data.Common.DbConnection = GetDBConnection(), _
                dbCommand As System.Data.Common.DbCommand = MyBase.GetInitializedDBCommand(connection)
                dbCommand.CommandType = CommandType.Text
                dbCommand.CommandText = "update content set private=dbo.IsPrivateContent(@contentid,@languageid),last_crawl_date = GETUTCDATE() where content_id=@contentid and content_language=@languageid"
                dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("contentid", contentId, DbType.Int64, 8))
                dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", m_RequestInfo.ContentLanguage, DbType.Int32, 4))
                connection.Open()
                dbCommand.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            Throw
        End Try
        Return False
    End Function

#End Region
End Class
