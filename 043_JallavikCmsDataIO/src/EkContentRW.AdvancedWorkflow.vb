' Builds named SQL parameter tables for content inserts and updates, reads asset details for
' content and history rows, and answers advanced-workflow questions through direct queries and
' stored procedures. Insert and update builders pass the caller's content Collection through
' GetContentFromCollection, which picks the HTML and text and reverts links on staging, then add
' entries to the caller's Hashtable under column names. Each query opens and disposes its own
' connection. The only shared state is m_RequestInfo, which supplies the connection string, the
' content or default language and the staging flag.
Imports System.Data.SqlClient
Imports Jallavik.Cms.BusinessObjects.Local
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Core.Common
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Validations

Imports tier = Jallavik.Cms.Instrumentation.EkTrace.eTier
Imports eventtype = Jallavik.Cms.Instrumentation.EkTrace.eEventType

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Fills List with content_html and content_text, plus content_type when IncludeContentType is
    ''' set. HTML is always requested here, so on staging the stored HTML has its links reverted.
    ''' Any failure, including a missing ContentHtml key for a non-asset type, goes to
    ''' EkException.ThrowException.
    ''' </summary>
    Public Sub GetContentSqlInsertValues(ByVal cCont As Collection, Optional ByVal IncludeContentType As Boolean = False, Optional ByVal IncludeSearchable As Boolean = False, Optional ByRef List As Hashtable = Nothing)
        Dim ContentType As Long = 0
        Dim ContentHtml As String = ""
        Dim ContentText As String = ""

        Try
            GetContentFromCollection(cCont, ContentType, ContentHtml, ContentText)

            EkFunctions.AddParamToHash(List, "content_html", ContentHtml)
            EkFunctions.AddParamToHash(List, "content_text", ContentText)


            If (IncludeContentType) Then
                EkFunctions.AddParamToHash(List, "content_type", CStr(ContentType))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pulls the type, HTML and text out of cCont for the SQL builders. A missing ContentType key
    ''' means type 1. HTML is read only for types that IsAssetContentType does not report as assets,
    ''' or for types 104 and 1104. Those two prefer the MediaText key and fall back to ContentHtml.
    ''' Text comes from the ContentText key if present and is otherwise left empty.
    ''' </summary>
    Private Sub GetContentFromCollection(ByVal cCont As Collection, ByRef ContentType As Long, ByRef ContentHtml As String, ByRef ContentText As String, Optional ByVal IncludeHtml As Boolean = True)
        Dim link As String = String.Empty
        Dim host As String = String.Empty
        Dim siteRW As New EkSiteRW(m_RequestInfo)
        Try
            ' Outputs are reset first so an asset type, or a missing ContentText key, yields ""
            ' rather than whatever the caller passed in.
            ContentHtml = ""
            ContentText = ""

            If (EkFunctions.DoesKeyExist(cCont, "ContentType")) Then
                ContentType = cCont("ContentType")
            Else
                ContentType = 1
            End If
            If IncludeHtml Then
                ' Types 104 and 1104 reach the HTML branch whatever IsAssetContentType returns for
                ' them. Other asset types leave ContentHtml as "".
                If ((Not (EkConstants.IsAssetContentType(ContentType, True)) Or (ContentType = 104) Or ContentType = 1104)) Then
                    If ContentType = 104 Or ContentType = 1104 Then
                        If (EkFunctions.DoesKeyExist(cCont, "MediaText")) Then
                            ContentHtml = cCont("MediaText")
                        Else
                            ' The Collection indexer throws on a missing key, so a non-asset item
                            ' without ContentHtml ends in the Catch below.
                            ContentHtml = cCont("ContentHtml")
                        End If
                    Else
                        ContentHtml = cCont("ContentHtml")
                    End If
                End If
                ' On staging, links in the HTML are reverted against the multisite list, with an
                ' empty host. The result is copied back into ContentHtml. This also runs when
                ' ContentHtml stayed "" for an asset type.
                If m_RequestInfo.IsStaging Then
                    link = ContentHtml
                    EkFunctions.RevertLinks(link, host, siteRW.GetMultiSiteList(True))
                    ContentHtml = link
                End If
            End If
            If (EkFunctions.DoesKeyExist(cCont, "ContentText")) Then
                ContentText = cCont("ContentText")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns key facts for one content item in the current content language, or in the default
    ''' language when ContentLanguage is -1. The result is empty when the language check fails or no
    ''' row matches. ContentID and ContentType are stored as Long; language, status, published and
    ''' folder are stored as strings. ReadAssetFields then adds the asset columns from the same row.
    ''' </summary>
    Private Function GetAssetInfoByID(ByVal ID As Long) As Collection
        Dim retVal As New Collection

        If (EnsureValidLanguage() = False) Then
            Return retVal
        End If
        'Get content info
        Dim lang As Integer
        If (m_RequestInfo.ContentLanguage <> -1) Then
            lang = m_RequestInfo.ContentLanguage
        Else
            lang = m_RequestInfo.DefaultContentLanguage
        End If
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetContent As New SqlCommand("select content_id, content_language, content_type, content_status, published,asset_id,asset_version,folder_id from content where content_id = @content_id and content_language = @content_language", cn)
                cmdGetContent.CommandType = CommandType.Text
                cmdGetContent.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ID
                cmdGetContent.Parameters.Add("@content_language", SqlDbType.Int).Value = lang

                cn.Open()
                Dim drContent As SqlDataReader = cmdGetContent.ExecuteReader

                If drContent.Read Then

                    retVal.Add(CLng(drContent("content_id")), "ContentID")
                    retVal.Add(EkFunctions.ReadDbString(drContent("content_language")), "ContentLanguage")
                    retVal.Add(CLng(drContent("content_type")), "ContentType")
                    retVal.Add(EkFunctions.ReadDbString(drContent("content_status")), "ContentStatus")
                    retVal.Add(EkFunctions.ReadDbString(drContent("published")), "Published")
                    retVal.Add(EkFunctions.ReadDbString(drContent("folder_id")), "FolderID")

                    ReadAssetFields(drContent, retVal)

                End If
            End Using
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' History overload: looks up a content_history row by historyID alone, with no language
    ''' filter. The ContentType entry is the caller's contentType argument, not a column value.
    ''' Unlike the other overload, this one adds no Published or FolderID entries.
    ''' </summary>
    Private Function GetAssetInfoByID(ByVal historyID As Long, ByVal contentType As Long) As Collection
        Dim retVal As New Collection

        If (EnsureValidLanguage() = False) Then
            Return retVal
        End If
        'Get content info
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            ' The select list adds the fields returned by EkAssetMgtData.GetContentSqlSelectFields
            ' to the fixed columns, so ReadAssetFields can find what it reads.
            Using cmdGetContent As New SqlCommand("SELECT content_id, content_language,  content_status,asset_id,asset_version " & EkAssetMgtData.GetContentSqlSelectFields("", False) & " from content_history where history_id = @history_id", cn)
                cmdGetContent.CommandType = CommandType.Text
                cmdGetContent.Parameters.Add("@history_id", SqlDbType.BigInt).Value = historyID

                cn.Open()
                Dim drContent As SqlDataReader = cmdGetContent.ExecuteReader

                If drContent.Read Then

                    retVal.Add(CLng(drContent("content_id")), "ContentID")
                    retVal.Add(EkFunctions.ReadDbString(drContent("content_language")), "ContentLanguage")
                    retVal.Add(contentType, "ContentType")
                    retVal.Add(EkFunctions.ReadDbString(drContent("content_status")), "ContentStatus")

                    ReadAssetFields(drContent, retVal)

                End If
            End Using
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' Lists the asset_id values of every content item in a folder for the current content
    ''' language, or the default language when that is -1. The result is empty if the language check
    ''' fails.
    ''' </summary>
    Private Function GetAssetInfoByFolderID(ByVal ID As Long) As List(Of String)

        Dim retVal As New List(Of String)

        If (EnsureValidLanguage() = False) Then
            Return retVal
        End If
        'Get content info
        Dim lang As Integer
        If (m_RequestInfo.ContentLanguage <> -1) Then
            lang = m_RequestInfo.ContentLanguage
        Else
            lang = m_RequestInfo.DefaultContentLanguage
        End If
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetContent As New SqlCommand("select asset_id,asset_version from content where folder_id = @folder_id and content_language = @content_language", cn)
                cmdGetContent.CommandType = CommandType.Text
                cmdGetContent.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = ID
                cmdGetContent.Parameters.Add("@content_language", SqlDbType.BigInt).Value = lang

                cn.Open()
                Dim drContent As SqlDataReader = cmdGetContent.ExecuteReader

                Do While (drContent.Read())

                    ' AndAlso stops Trim from seeing DBNull. Null and blank ids are skipped, ids
                    ' are trimmed, and duplicates are kept. For example, " A1 " becomes "A1".
                    If (Not (IsDBNull(drContent("asset_id"))) AndAlso Trim(drContent("asset_id")) <> "") Then
                        retVal.Add(Trim(drContent("asset_id")))
                    End If

                Loop

            End Using
        End Using
        Return retVal
    End Function

    ''' <summary>
    ''' True when the given content in the given folder has an active workflow definition row with a
    ''' positive definition_id, for m_RequestInfo.ContentLanguage. There is no -1 fallback here, so
    ''' -1 is matched literally. The early Return inside the Using blocks still disposes the
    ''' reader's connection.
    ''' </summary>
    Public Function IsAdvancedWorkflowDefActive(ByVal contentId As Long, ByVal folderId As Long) As Boolean
        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetContentWorkflowInstance As New SqlClient.SqlCommand("select definition_id from content_workflow_definition where folder_id = @folderid and content_id = @contentid and language_id = @languageid and is_active = 1", cn)
                cmdGetContentWorkflowInstance.CommandType = CommandType.Text
                cmdGetContentWorkflowInstance.Parameters.Add("@contentid", SqlDbType.BigInt).Value = contentId
                cmdGetContentWorkflowInstance.Parameters.Add("@folderid", SqlDbType.BigInt).Value = folderId
                cmdGetContentWorkflowInstance.Parameters.Add("@languageid", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                cn.Open()
                Dim drGetContentWorkflowInstance As SqlClient.SqlDataReader = cmdGetContentWorkflowInstance.ExecuteReader
                While drGetContentWorkflowInstance.Read()
                    If Not (IsDBNull(drGetContentWorkflowInstance("definition_id"))) AndAlso EkFunctions.ReadDbLong(drGetContentWorkflowInstance("definition_id")) > 0 Then
                        Return True
                    End If
                End While
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Runs the next-approver procedure, building one Collection per row with UserId, UserType and
    ''' ApprovalOrder. Only the first row's Collection is returned. For example, two rows return row
    ''' 1 and drop row 2. With no rows, the empty outer Collection is returned.
    ''' </summary>
    Public Function GetContentWorkflowGetInstanceApprover(ByVal contentId As Long, ByVal languageId As Integer, ByVal isnext As Boolean) As Collection
        Dim contentApprover As New Collection
        Dim userinfo As New Collection
        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetContentWorkflowInstance As New SqlClient.SqlCommand("cms_ContentWorkflowGetInstanceNextApprover", cn)
                cmdGetContentWorkflowInstance.CommandType = CommandType.StoredProcedure
                cmdGetContentWorkflowInstance.Parameters.Add("@contentid", SqlDbType.BigInt).Value = contentId
                cmdGetContentWorkflowInstance.Parameters.Add("@languageid", SqlDbType.BigInt).Value = languageId
                cmdGetContentWorkflowInstance.Parameters.Add("@isnext", SqlDbType.Bit).Value = isnext


                cn.Open()
                Dim drGetContentWorkflowInstance As SqlClient.SqlDataReader = cmdGetContentWorkflowInstance.ExecuteReader
                While drGetContentWorkflowInstance.Read()

                    userinfo = New Collection
                    userinfo.Add(Convert.ToInt64(drGetContentWorkflowInstance("user_id")), "UserId")
                    userinfo.Add(Convert.ToInt32(drGetContentWorkflowInstance("user_type")), "UserType")
                    userinfo.Add(Convert.ToInt32(drGetContentWorkflowInstance("approval_order")), "ApprovalOrder")
                    contentApprover.Add(userinfo)

                End While
            End Using
        End Using

        ' userinfo starts empty and gains three entries on every loop pass, so a nonzero Count
        ' means at least one row was read and item 1 exists.
        If (userinfo.Count <> 0) Then
            Return DirectCast(contentApprover.Item(1), Collection)
        Else
            Return contentApprover
        End If

    End Function

    ''' <summary>
    ''' Reads the first column of the first row from the active-instance procedure. The instance
    ''' counts as active, under the isEscalated filter, only when that value reads as a Long greater
    ''' than zero.
    ''' </summary>
    Public Function IsAdvancedWorkflowInstanceActiveandEscalated(ByVal contentId As Long, ByVal languageId As Integer, ByVal isEscalated As Boolean) As Boolean
        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetContentWorkflowInstance As New SqlClient.SqlCommand("cms_ContentWorkflowGetActiveInstance", cn)
                cmdGetContentWorkflowInstance.CommandType = CommandType.StoredProcedure
                cmdGetContentWorkflowInstance.Parameters.Add("@contentid", SqlDbType.BigInt).Value = contentId
                cmdGetContentWorkflowInstance.Parameters.Add("@languageid", SqlDbType.BigInt).Value = languageId
                cmdGetContentWorkflowInstance.Parameters.Add("@isescalated", SqlDbType.Bit).Value = isEscalated
                cn.Open()
                If EkFunctions.ReadDbLong(cmdGetContentWorkflowInstance.ExecuteScalar()) > 0 Then
                    Return True
                End If
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Returns the procedure's single scalar result, read as a Boolean through
    ''' EkFunctions.ReadDbBool.
    ''' </summary>
    Public Function IsAdvancedWorkflowInstancePublishable(ByVal contentId As Long, ByVal languageId As Integer) As Boolean
        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetContentWorkflowInstance As New SqlClient.SqlCommand("cms_ContentWorkflowIsInstancePublishable", cn)
                cmdGetContentWorkflowInstance.CommandType = CommandType.StoredProcedure
                cmdGetContentWorkflowInstance.Parameters.Add("@contentid", SqlDbType.BigInt).Value = contentId
                cmdGetContentWorkflowInstance.Parameters.Add("@languageid", SqlDbType.BigInt).Value = languageId
                cn.Open()
                Return EkFunctions.ReadDbBool(cmdGetContentWorkflowInstance.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Works in two phases. First it reads the escalation rows for the content in the current
    ''' content language into one Collection per row. Then, for each entry, it looks up the name and
    ''' domain of either the user or the user group. The result is empty when the procedure returns
    ''' no rows.
    ''' </summary>
    Private Function GetInstanceEscalationUserInfo(ByVal contentId As Long) As Collection
        Dim userInfoCollection As New Collection
        Dim userinfo As New Collection
        Dim sSql As String

        Using cn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmdGetUser As New SqlClient.SqlCommand("cms_ContentWorkflowGetInstanceEscalationInfo", cn)
                cmdGetUser.CommandType = CommandType.StoredProcedure
                cmdGetUser.Parameters.Add("@contentid", SqlDbType.BigInt).Value = contentId
                cmdGetUser.Parameters.Add("@languageid", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                cn.Open()
                Using dr As SqlClient.SqlDataReader = cmdGetUser.ExecuteReader
                    Do While (dr.Read())
                        ' A null or zero content_id or folder_id is stored as "" instead of a
                        ' number, so callers must handle both types under these keys.
                        If (IsDBNull(dr("content_id")) = True OrElse (Convert.ToInt64(dr("content_id")) = 0)) Then
                            userinfo.Add("", "ContentID")
                        Else
                            userinfo.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                        End If
                        userinfo.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")
                        If (IsDBNull(dr("folder_id")) = True OrElse (Convert.ToInt64(dr("folder_id")) = 0)) Then
                            userinfo.Add("", "FolderID")
                        Else
                            userinfo.Add(Convert.ToInt64(dr("folder_id")), "FolderID")
                        End If
                        ' The equality test runs inside Convert.ToInt32, so its Boolean becomes 1
                        ' or 0. The branch is taken exactly when escalation_user_type equals 1,
                        ' which marks the id as a group id. Otherwise it is a user id.
                        If Convert.ToInt32(dr("escalation_user_type") = 1) Then
                            userinfo.Add("", "UserID")
                            userinfo.Add(Convert.ToInt64(dr("escalation_user_id")), "UserGroupID")
                        Else
                            userinfo.Add(Convert.ToInt64(dr("escalation_user_id")), "UserID")
                            userinfo.Add("", "UserGroupID")
                        End If
                        userinfo.Add(CInt(dr("approval_order")), "ApprovalOrder")
                        userinfo.Add(m_RequestInfo.ContentLanguage, "ApprovalLanguage")
                        userInfoCollection.Add(userinfo)
                        ' A new Collection per row is needed. Reusing one would make every entry
                        ' the same object, and the second row's Add of ContentID would throw on a
                        ' duplicate key.
                        userinfo = New Collection

                    Loop

                End Using
            End Using
        End Using

        If (userInfoCollection.Count <> 0) Then
            Dim i As Integer
            For i = 1 To userInfoCollection.Count

                ' Group entries hold "" in UserID and user entries hold a Long, so this test picks
                ' which table to query. If the lookup finds no row, the four name and domain keys
                ' are never added.
                If (EkFunctions.IsNumeric(userInfoCollection.Item(i)("UserID"))) Then
                    Try
                        sSql = "SELECT user_name,user_domain FROM users WHERE user_id = @user_id"

                        ' The first phase's connection is already disposed, so each entry opens
                        ' its own connection for its lookup.
                        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                            Using cmdGetUser As New SqlCommand(sSql, cn)

                                cmdGetUser.CommandType = CommandType.Text
                                cmdGetUser.Parameters.Add("@user_id", SqlDbType.BigInt).Value = userInfoCollection.Item(i)("UserID")
                                cn.Open()

                                Using rs As SqlDataReader = cmdGetUser.ExecuteReader
                                    While rs.Read()
                                        ' Each user row sets the user name and domain and blanks
                                        ' the group fields, so every entry ends with the same four
                                        ' keys.
                                        userInfoCollection.Item(i).Add(EkFunctions.ReadDbString(rs("user_name")), "UserName")
                                        userInfoCollection.Item(i).Add("", "UserGroupName")
                                        userInfoCollection.Item(i).Add(EkFunctions.ReadDbString(rs("user_domain")), "Domain")
                                        userInfoCollection.Item(i).Add("", "UserGroupDomain")
                                    End While
                                End Using

                            End Using
                        End Using

                    Catch ex As Exception
                        EkException.ThrowException(ex)
                    End Try
                Else

                    Try
                        sSql = "SELECT usergroup_name,usergroup_domain FROM usergroups WHERE usergroup_id = @usergroup_id"
                        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                            Using cmdGetUser As New SqlCommand(sSql, cn)

                                cmdGetUser.CommandType = CommandType.Text
                                cmdGetUser.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = userInfoCollection.Item(i)("UserGroupID")
                                cn.Open()

                                Using rs As SqlDataReader = cmdGetUser.ExecuteReader
                                    While rs.Read()

                                        ' The group branch mirrors the user branch: the user
                                        ' fields are blank and the group name and domain are
                                        ' filled.
                                        userInfoCollection.Item(i).Add("", "UserName")
                                        userInfoCollection.Item(i).Add(EkFunctions.ReadDbString(rs("usergroup_name")), "UserGroupName")
                                        userInfoCollection.Item(i).Add("", "Domain")
                                        userInfoCollection.Item(i).Add(EkFunctions.ReadDbString(rs("usergroup_domain")), "UserGroupDomain")
                                    End While
                                End Using

                            End Using
                        End Using
                    Catch ex As Exception
                        EkException.ThrowException(ex)
                    End Try
                End If
            Next i
        End If
        Return userInfoCollection
    End Function
    ''' <summary>
    ''' Fills List with update parameters: content_type on request, content_html unless excluded,
    ''' content_text always, and content_teaser when both wanted and present. HTML and text come
    ''' from GetContentFromCollection, with IncludeHtml passed through so HTML and link reverting
    ''' are skipped when HTML is not wanted.
    ''' </summary>
    Public Sub GetContentSqlUpdate(ByVal cCont As Collection, Optional ByVal IncludeContentType As Boolean = False, Optional ByVal IncludeHtml As Boolean = True, Optional ByVal IncludeText As Boolean = True, Optional ByVal IncludeTeaser As Boolean = True, Optional ByVal LastColumn As Boolean = False, Optional ByRef List As Hashtable = Nothing)
        Dim ContentType As Long = 0
        Dim ContentHtml As String = ""
        Dim ContentText As String = ""
        Try
            GetContentFromCollection(cCont, ContentType, ContentHtml, ContentText, IncludeHtml)

            If (EkFunctions.DoesKeyExist(cCont, "EndDate")) Then
                ' Type mapping runs only when an EndDate key exists and its value is either
                ' Nothing or a non-empty date later than UtcNow. For example, EndDate tomorrow
                ' with type 3 gives 1, but EndDate yesterday or "" leaves 3 unchanged. Types
                ' without a Case keep their value.
                If (Not (cCont.Item("EndDate") Is Nothing) AndAlso Convert.ToString(cCont.Item("EndDate")) <> "" AndAlso Convert.ToDateTime(cCont.Item("EndDate")) > DateTime.UtcNow) OrElse (cCont.Item("EndDate") Is Nothing) Then
                    ' The switch reads the local ContentType, which is 1 when the collection
                    ' has no ContentType key. Cases 1103 and 1105 have no body, so those types keep their
                    ' value.
                    Select Case Convert.ToInt32(ContentType)
                        Case 1103
                        Case 1105
                        Case 3
                            ContentType = 1
                        Case 4
                            ContentType = 2
                        Case 1101
                            ContentType = 101
                        Case 1102
                            ContentType = 102
                        Case 1106
                            ContentType = 106
                        Case 1104
                            ContentType = 104
                    End Select
                End If
            End If

            If (IncludeContentType) Then
                EkFunctions.AddParamToHash(List, "content_type", CStr(ContentType))
            End If
            ' Blank means empty or whitespace only. The check runs after the mapping, so 1104 with
            ' a future EndDate becomes 104 and its blank HTML is left out of the update. Without
            ' that mapping, 1104 still writes the blank HTML.
            If ((ContentHtml IsNot Nothing) AndAlso (ContentHtml.Trim.Length = 0)) Then
                If (ContentType = 104) Then
                    IncludeHtml = False
                End If
            End If
            If (IncludeHtml) Then
                EkFunctions.AddParamToHash(List, "content_html", ContentHtml)
            End If

            ' content_text is added even when empty, so an update can clear the stored text.
            EkFunctions.AddParamToHash(List, "content_text", ContentText)
            If (IncludeTeaser) Then
                ' The teaser is written only when the key exists, so a missing ContentTeaser
                ' leaves the stored teaser alone.
                If (EkFunctions.DoesKeyExist(cCont, "ContentTeaser")) Then
                    EkFunctions.AddParamToHash(List, "content_teaser", CStr(cCont("ContentTeaser")))
                End If
            End If

        Catch ex As Exception
            ' Failures, including an EndDate that Convert.ToDateTime cannot parse, go through
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
    End Sub

End Class
