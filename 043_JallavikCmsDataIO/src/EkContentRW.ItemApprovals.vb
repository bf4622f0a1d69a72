' Reads and writes rows of approval_tbl, where each row names one approver (a user or a user
' group) for either a folder or a single content item, and builds a status collection for one
' content item. The four approval methods share one pattern: check the request language with
' EnsureValidLanguage, look at the keys of the caller's Collection to pick the folder-or-content
' column and the user-or-group column, build SQL text, then run it on a fresh connection from
' m_RequestInfo.ConnectionString. m_RequestInfo.ContentLanguage is shared state that decides
' whether rows are narrowed to one language. GetContentStatus merges the published fields of a
' content item with its pending edit copy, if one exists.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content.EkContentCollection
Imports Jallavik.Cms.DataIO.DataIOConstants
Imports Jallavik.Cms.DataIO.EkFilterRW
Imports Jallavik.Cms.DataIO.IEcmAssetWrapper
Imports Jallavik.ASM.AssetConfig.Helpers.DataIO
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Search.Expressions
Imports Jallavik.Cms.Settings.User

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"
#End Region

#Region "Approval2_0"

    ''' <summary>
    ''' Deletes the approval rows that match one approver on one folder or content item. ApprovalObj
    ''' must hold FolderID or ContentID, and UserID or UserGroupID.
    ''' </summary>
    Public Function DeleteItemApprovalv2_0(ByVal ApprovalObj As Collection) As Boolean
        Try
            ' Exit Function leaves the Boolean result at its default, False, and nothing is
            ' deleted.
            If Not (EnsureValidLanguage()) Then
                Exit Function
            End If

            Dim sSql As String
            Dim sFolderOrContentFilter As String

            Dim lFolderOrContentID As Long

            ' A numeric FolderID takes precedence. Otherwise ContentID is read without any numeric
            ' check, so a missing or non-numeric value fails at the Long conversion and goes to
            ' the Catch block.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("FolderID")) Then
                sFolderOrContentFilter = "folder_id = @id"
                lFolderOrContentID = ApprovalObj("FolderID")
                ' A ContentLanguage of -1 adds no language term, so rows in every language match.
                ' Folder rows are narrowed on approval_language and content rows on
                ' content_language.
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    sFolderOrContentFilter = sFolderOrContentFilter & " AND approval_language=" & m_RequestInfo.ContentLanguage & " "
                End If
            Else
                sFolderOrContentFilter = "content_id = @id"
                lFolderOrContentID = ApprovalObj("ContentID")
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    sFolderOrContentFilter = sFolderOrContentFilter & " AND content_language=@content_language "
                End If
            End If

            Dim sUserOrGroupFilter As String
            Dim lUserOrGroup As Long

            ' UserID takes precedence over UserGroupID, in the same way that FolderID takes
            ' precedence above.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("UserID")) Then
                lUserOrGroup = ApprovalObj("UserID")
                sUserOrGroupFilter = "user_id = @user_or_group_id"
            Else
                lUserOrGroup = ApprovalObj("UserGroupID")
                sUserOrGroupFilter = "usergroup_id = @user_or_group_id"
            End If

            ' For example, FolderID 12, UserGroupID 5 and language 1033 give "DELETE FROM
            ' approval_tbl WHERE folder_id = @id AND approval_language=1033  AND usergroup_id =
            ' @user_or_group_id ".
            sSql = "DELETE FROM approval_tbl WHERE " & sFolderOrContentFilter & " AND " & sUserOrGroupFilter & " "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = lFolderOrContentID
                    cmd.Parameters.Add("@user_or_group_id", SqlDbType.BigInt).Value = lUserOrGroup
                    ' This parameter is added whether or not the filter text refers to
                    ' @content_language.
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        ' The result is False on every path, including after a successful delete, so callers
        ' cannot use it to tell whether rows were removed.
        Return False
    End Function

    ''' <summary>
    ''' Removes every approver for one folder or content item, whatever the user or group. The ID
    ''' keys are chosen the same way as in DeleteItemApprovalv2_0.
    ''' </summary>
    Public Function DeleteAllItemApprovals(ByVal ApprovalObj As Collection) As Boolean
        Try
            If Not (EnsureValidLanguage()) Then
                Exit Function
            End If

            Dim sSql As String
            Dim sFolderOrContentFilter As String

            Dim lFolderOrContentID As Long

            ' The folder branch adds no language term at all, so folder approvals in every
            ' language are deleted.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("FolderID")) Then
                lFolderOrContentID = ApprovalObj("FolderID")
                sFolderOrContentFilter = "folder_id = @id"
            Else
                lFolderOrContentID = ApprovalObj("ContentID")
                sFolderOrContentFilter = "content_id = @id"
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    ' For content, the language number is written into the SQL text rather than
                    ' bound, and -1 again means all languages.
                    sFolderOrContentFilter = sFolderOrContentFilter & " AND content_language=" & m_RequestInfo.ContentLanguage & " "
                End If
            End If

            ' Only the folder-or-content filter is applied, so a FolderID of 12 deletes every row
            ' with folder_id 12.
            sSql = "DELETE FROM approval_tbl WHERE " & sFolderOrContentFilter & " "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = lFolderOrContentID
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Inserts one approver row for a folder or content item. ApprovalObj supplies the ID keys as
    ''' in the delete methods, plus ApprovalOrder.
    ''' </summary>
    Public Function AddItemApprovalv2_0(ByVal ApprovalObj As Collection) As Boolean
        Try
            If Not (EnsureValidLanguage()) Then
                Exit Function
            End If

            Dim sSql As String
            Dim sFolderOrContentNameField As String
            Dim sFolderOrContentNotNullField As String
            Dim lFolderOrContentValue As Long

            Dim sUserOrGroupNameField As String
            Dim sUserOrGroupNotNullField As String
            Dim lUserOrGroupValue As Long

            ' Each pair records the column that gets the ID and the other column of the pair,
            ' which the INSERT writes as NULL.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("FolderID")) Then
                sFolderOrContentNameField = "folder_id"
                lFolderOrContentValue = ApprovalObj("FolderID")
                sFolderOrContentNotNullField = "content_id"
            Else
                sFolderOrContentNameField = "content_id"
                lFolderOrContentValue = ApprovalObj("ContentID")
                sFolderOrContentNotNullField = "folder_id"
            End If

            ' The user column and the group column are paired the same way, so each row carries
            ' exactly one of them.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("UserID")) Then
                sUserOrGroupNameField = "user_id"
                lUserOrGroupValue = ApprovalObj("UserID")
                sUserOrGroupNotNullField = "usergroup_id"
            Else
                sUserOrGroupNameField = "usergroup_id"
                lUserOrGroupValue = ApprovalObj("UserGroupID")
                sUserOrGroupNotNullField = "user_id"
            End If

            ' The column order must match the VALUES list. For FolderID 12 and UserGroupID 5 the
            ' list is approval_id, folder_id, usergroup_id, content_id, user_id, which receive the
            ' GetTableMaxID result, 12, 5, NULL and NULL. The approval_id is the value
            ' GetTableMaxID returns for approval_tbl, concatenated into the text.
            sSql = "INSERT INTO approval_tbl (approval_id, " & sFolderOrContentNameField & ", " & sUserOrGroupNameField & ", " & sFolderOrContentNotNullField & ", " & sUserOrGroupNotNullField & ", content_language,approval_order,approval_language, last_edit_date) VALUES(" & MyBase.GetTableMaxID("approval_tbl", 1) & ", @id, @base_id, NULL, NULL, "
            ' content_language is filled only for a content-keyed row when the language is not -1.
            ' Folder rows and all-language rows store NULL there.
            If sFolderOrContentNameField = "content_id" And Not (m_RequestInfo.ContentLanguage = -1) Then
                sSql = sSql & "@content_language, "
            Else
                sSql = sSql & " NULL, "
            End If
            ' approval_language comes from GetValidLanguage, while last_edit_date uses the
            ' database server's UTC clock, not the web server's.
            sSql = sSql & "@approval_order,@valid_language, GETUTCDATE()) "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = lFolderOrContentValue
                    cmd.Parameters.Add("@base_id", SqlDbType.BigInt).Value = lUserOrGroupValue
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    ' ApprovalOrder is bound as given, with no check for gaps or duplicate order
                    ' values among the item's approvers.
                    cmd.Parameters.Add("@approval_order", SqlDbType.Int).Value = ApprovalObj("ApprovalOrder")
                    cmd.Parameters.Add("@valid_language", SqlDbType.Int).Value = GetValidLanguage(m_RequestInfo.ContentLanguage)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Changes the approval_order of an existing approver row and stamps its edit date, matching
    ''' rows the same way DeleteItemApprovalv2_0 does.
    ''' </summary>
    Public Function UpdateItemApprovalv2_0(ByVal ApprovalObj As Collection) As Boolean
        Dim sSql As String
        Dim sFolderOrContentFilter As String
        Dim sUserOrGroupFilter As String
        ' Both IDs start at -1, but each branch below always overwrites them before the command is
        ' built.
        Dim lFolderOrContentID As Long = -1
        Dim lUserOrGroup As Long = -1

        Try
            If Not (EnsureValidLanguage()) Then
                Exit Function
            End If

            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("FolderID")) Then
                sFolderOrContentFilter = "folder_id = @id"
                lFolderOrContentID = ApprovalObj("FolderID")

                ' Here the language is bound as @language_id for both folder and content filters.
                ' -1 leaves the filter off, so every language's row for this approver is updated.
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    sFolderOrContentFilter = sFolderOrContentFilter & " AND approval_language=@language_id "
                End If
            Else
                sFolderOrContentFilter = "content_id = @id"
                lFolderOrContentID = ApprovalObj("ContentID")
                If Not (m_RequestInfo.ContentLanguage = -1) Then
                    sFolderOrContentFilter = sFolderOrContentFilter & " AND content_language=@language_id "
                End If
            End If

            If Jallavik.Cms.Common.EkFunctions.IsNumeric(ApprovalObj("UserID")) Then
                lUserOrGroup = ApprovalObj("UserID")
                sUserOrGroupFilter = "user_id = @user_or_group_id"
            Else
                lUserOrGroup = ApprovalObj("UserGroupID")
                sUserOrGroupFilter = "usergroup_id = @user_or_group_id"
            End If

            ' If no row matches, the UPDATE affects nothing and no row is created. The row count
            ' is not checked.
            sSql = "UPDATE approval_tbl SET approval_order = @approval_order, last_edit_date = @last_edit_date WHERE " & sFolderOrContentFilter & " AND " & sUserOrGroupFilter & " "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = lFolderOrContentID
                    cmd.Parameters.Add("@user_or_group_id", SqlDbType.BigInt).Value = lUserOrGroup
                    cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@approval_order", SqlDbType.Int).Value = ApprovalObj("ApprovalOrder")
                    ' The timestamp is the web server's current UTC time, passed through
                    ' FormatDate with the provider name before binding.
                    cmd.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = Jallavik.Cms.Common.EkFunctions.FormatDate(System.DateTime.UtcNow, m_RequestInfo.ProviderInvariantName)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return False
    End Function

#End Region

    ''' <summary>
    ''' Returns a Collection that describes one content item's published state alongside its pending
    ''' edit, keyed by field name. The result is Nothing when GetContentByID finds nothing.
    ''' </summary>
    Public Function GetContentStatus(ByVal Id As Long) As Collection
        Dim ContentData As Collection = New Collection
        Dim EditContentData As Collection = New Collection
        Dim EditMetaData As Collection = Nothing
        Dim Meta As Collection = New Collection

        Try
            ' The meaning of the three Boolean flags lies with GetContentByID. Only the keys
            ' copied below are used from its result.
            ContentData = GetContentByID(Id, True, False, True)

            ' When the content lookup is empty, EditMetaData stays Nothing and is returned that
            ' way.
            If ContentData.Count > 0 Then
                EditMetaData = New Collection
                EditMetaData.Add(ContentData("ContentLanguage"), "ContentLanguage")
                EditMetaData.Add(ContentData("ContentStatus"), "ContentStatus")
                EditMetaData.Add(ContentData("Comment"), "Comment")
                EditMetaData.Add(ContentData("ContentTitle"), "ContentTitle")
                EditMetaData.Add(ContentData("FolderID"), "FolderID")
                EditMetaData.Add(ContentData("UserID"), "UserID")
                EditMetaData.Add(ContentData("GoLive"), "GoLive")
                EditMetaData.Add(ContentData("DisplayGoLive"), "DisplayGoLive")
                EditMetaData.Add(ContentData("EndDate"), "EndDate")
                EditMetaData.Add(ContentData("DisplayEndDate"), "DisplayEndDate")
                EditMetaData.Add(ContentData("EditorFname"), "EditorFname")
                EditMetaData.Add(ContentData("EditorLname"), "EditorLname")
                EditMetaData.Add(ContentData("LastEditDate"), "LastEditDate")
                EditMetaData.Add(ContentData("DisplayLastEditDate"), "DisplayLastEditDate")
                EditMetaData.Add(ContentData("FolderPrivateContent"), "FolderPrivateContent")
                EditMetaData.Add(ContentData("PrivateContent"), "PrivateContent")
                EditMetaData.Add(ContentData("Inherited"), "Inherited")
                ' MetaComplete is always True for the published set. Completeness is computed only
                ' for the edit copy, under CurrentMetaComplete.
                EditMetaData.Add(True, "MetaComplete")
                EditMetaData.Add(ContentData("ContentType"), "ContentType")
                EditMetaData.Add(ContentData("ManualAliasID"), "ManualAliasID")
                EditMetaData.Add(ContentData("ManualAlias"), "ManualAlias")
                EditMetaData.Add(ContentData("Quicklink"), "Quicklink")
                EditMetaData.Add(ContentData("ContentHtml"), "ContentHtml")
                EditMetaData.Add(ContentData("ContentTeaser"), "ContentTeaser")
                EditMetaData.Add(ContentData("ProductionDomain"), "ProductionDomain")
                EditMetaData.Add(ContentData("StagingDomain"), "StagingDomain")
                EditMetaData.Add(ContentData("AssetID"), "AssetID")
                EditMetaData.Add(ContentData("AssetVersion"), "AssetVersion")
                EditMetaData.Add(ContentData("ApprovalMethod"), "ApprovalMethod")
                ' IsSearchable is copied only if present, so callers must test for the key.
                ' Collection.Add throws on a key that already exists.
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContentData, "IsSearchable") Then
                    EditMetaData.Add(ContentData("IsSearchable"), "IsSearchable")
                End If
                Dim pblnShowEditData As Boolean
                pblnShowEditData = False
                ' The edit copy is fetched only when ContentStatus is anything other than "A". An
                ' empty edit result falls through to the placeholders.
                If ContentData.Item("ContentStatus") <> "A" Then
                    EditContentData = GetEditContent(Id)
                    If EditContentData.Count > 0 Then
                        pblnShowEditData = True
                    End If
                End If
                ' Current keys hold the edit copy's values. PreviousContentStatus is taken from
                ' the edit copy's ContentStatus.
                If pblnShowEditData = True Then
                    EditMetaData.Add(EditContentData("ContentTitle"), "CurrentContentTitle")
                    EditMetaData.Add(EditContentData("Comment"), "CurrentComment")
                    EditMetaData.Add(EditContentData("EditorFname"), "CurrentEditorFname")
                    EditMetaData.Add(EditContentData("EditorLname"), "CurrentEditorLname")
                    EditMetaData.Add(EditContentData("ContentStatus"), "PreviousContentStatus")
                    EditMetaData.Add(EditContentData("FolderID"), "CurrentFolderID")
                    EditMetaData.Add(EditContentData("UserID"), "CurrentUserID")
                    EditMetaData.Add(EditContentData("GoLive"), "CurrentGoLive")
                    EditMetaData.Add(EditContentData("DisplayGoLive"), "DisplayCurrentGoLive")
                    EditMetaData.Add(EditContentData("EndDate"), "CurrentEndDate")
                    EditMetaData.Add(EditContentData("DisplayEndDate"), "DisplayCurrentEndDate")
                    EditMetaData.Add(EditContentData("LastEditDate"), "CurrentLastEditDate")
                    EditMetaData.Add(EditContentData("DisplayLastEditDate"), "DisplayCurrentLastEditDate")
                    EditMetaData.Add(EditContentData("ContentHtml"), "CurrentContentHtml")
                    EditMetaData.Add(EditContentData("ContentTeaser"), "CurrentContentTeaser")
                    Dim MetaComplete As Boolean = True
                    ' The first required metadata item with empty MetaText makes the edit
                    ' incomplete. Len of Nothing is 0, so missing text also counts as empty.
                    For Each Meta In EditContentData("ContentMetadata")
                        If CBool(Meta.Item("MetaRequired")) AndAlso Len(Meta.Item("MetaText")) = 0 Then
                            MetaComplete = False
                            Exit For
                        End If
                    Next
                    EditMetaData.Add(MetaComplete, "CurrentMetaComplete")
                Else
                    ' The placeholder set contains no CurrentContentHtml or CurrentContentTeaser
                    ' keys, and CurrentMetaComplete is an empty string here instead of a Boolean.
                    EditMetaData.Add("", "CurrentContentTitle")
                    EditMetaData.Add("", "CurrentComment")
                    EditMetaData.Add("", "CurrentEditorFname")
                    EditMetaData.Add("", "CurrentEditorLname")
                    EditMetaData.Add("", "PreviousContentStatus")
                    EditMetaData.Add("", "CurrentFolderID")
                    ' CurrentUserID is the only placeholder given a number, 0, instead of an empty
                    ' string.
                    EditMetaData.Add(0, "CurrentUserID")
                    EditMetaData.Add("", "CurrentGoLive")
                    EditMetaData.Add("", "DisplayCurrentGoLive")
                    EditMetaData.Add("", "CurrentEndDate")
                    EditMetaData.Add("", "DisplayCurrentEndDate")
                    EditMetaData.Add("", "CurrentLastEditDate")
                    EditMetaData.Add("", "DisplayCurrentLastEditDate")
                    EditMetaData.Add("", "CurrentMetaComplete")
                End If
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Only the local references are cleared. EditMetaData already holds the copied values,
            ' so the result is unaffected.
            ContentData = Nothing
            EditContentData = Nothing
        End Try

        Return (EditMetaData)

    End Function

End Class
