' Reads and writes discussion-board data (boards, forums, topics and categories) plus a few user
' login-state and permission records, using ADO.NET SqlClient against the request's connection
' string. Each method that touches the database opens its own connection inside Using blocks and
' runs one stored procedure, parameterized statement or T-SQL batch. GetTopic flattens one
' stored-procedure row into a board that holds one forum that holds one topic, while
' GetForumsforBoard lists every forum under a board. AddDiscussionBoard inserts the board row and
' then hands its categories to AddCatsForDBoard, which assigns new ids and sort orders and writes
' them back into the same array. No transaction spans any two of these calls.
#Region "Imports"
Imports System
Imports System.Web
Imports System.Data
Imports System.Text
Imports System.Data.SqlClient
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Instrumentation.EkInstrumentationConstants
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Displaytypehtml
Imports Jallavik.Cms.Settings.Timeout
Imports Jallavik.Cms.Content.Comments
Imports Jallavik.Cms.Content.Metadata
Imports Jallavik.Cms.Content.BlogPosts
Imports Jallavik.Cms.Framework.Content.BlogPosts
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Framework.Content.Comments
Imports Jallavik.Cms.Framework.Content.Metadata
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common.EkFunctions
#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Discussions and Forums"

#Region "Properties"
#End Region


    ''' <summary>
    ''' Runs cms_GetForumTopic and maps the first result row into a DiscussionBoard whose Forums
    ''' holds one forum whose Topics holds one topic. It returns Nothing when the procedure yields
    ''' no row, so callers must check for Nothing before touching Forums. Any rows after the first
    ''' are ignored.
    ''' </summary>
    Public Function GetTopic(ByVal TopicID As Int64, ByVal bModerate As Boolean, Optional ByVal langID As Int32 = 0) As Jallavik.Cms.DiscussionBoard
        Dim cms As New Jallavik.Cms.DiscussionBoard
        Dim oForums() As Jallavik.Cms.DiscussionForum
        Dim oTopics() As Jallavik.Cms.DiscussionTopic
        Dim oTopic As New Jallavik.Cms.DiscussionTopic
        Dim oTopicList As New ArrayList(0)

        Using conn As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand("cms_GetForumTopic", conn)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@topic_tbl_id", SqlDbType.BigInt).Value = TopicID
                cmd.Parameters.Add("@bModerate", SqlDbType.Int).Value = EkFunctions.ConvertToInt(bModerate)
                cmd.Parameters.Add("@content_language", SqlDbType.BigInt).Value = langID
                ' The request's ContentLanguage is sent when it is positive; otherwise the
                ' request's DefaultContentLanguage is sent instead. For example, ContentLanguage 0
                ' with DefaultContentLanguage 1033 sends 1033. IIf evaluates both properties
                ' either way.
                cmd.Parameters.Add("@default_content_language", SqlDbType.BigInt).Value = IIf(m_RequestInfo.ContentLanguage <= 0, m_RequestInfo.DefaultContentLanguage, m_RequestInfo.ContentLanguage)
                cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = m_RequestInfo.UserId
                ' The folder type is passed as the DiscussionBoard enumeration value, converted to
                ' its numeric form for the BigInt parameter.
                cmd.Parameters.Add("@folder_type", SqlDbType.BigInt).Value = Jallavik.Cms.Common.EkEnumeration.FolderType.DiscussionBoard

                conn.Open()
                Using dr As SqlDataReader = cmd.ExecuteReader
                    ' Only one Read is done; the Else branch below replaces the freshly built
                    ' board with Nothing.
                    If dr.Read Then
                        cms.Id = Convert.ToInt64(dr("board_id"))
                        cms.Name = EkFunctions.ReadDbString(dr("board_name"))
                        cms.ParentId = Convert.ToInt64(dr("board_parent"))
                        ' Flag columns come back as integers, and any nonzero value maps to True.
                        ' For example, board_mc = 2 gives ModerateComments = True.
                        cms.ModerateComments = Convert.ToInt32(dr("board_mc")) <> 0
                        cms.RequireAuthentication = Convert.ToInt32(dr("board_ra")) <> 0
                        cms.StyleSheet = EkFunctions.ReadDbString(dr("board_style"))
                        cms.AcceptedHTML = EkFunctions.ReadDbString(dr("acceptedhtml"))
                        cms.AcceptedExtensions = EkFunctions.ReadDbString(dr("acceptedextensions"))
                        ' ReadDbWholeNumber is given 0 as its fallback value for max_file_size.
                        cms.MaxFileSize = EkFunctions.ReadDbWholeNumber(dr("max_file_size"), 0)
                        cms.TermsAndConditions = EkFunctions.ReadDbString(dr("terms"))
                        cms.Description = EkFunctions.ReadDbString(dr("board_desc"))
                        cms.LockBoard = Convert.ToBoolean(EkFunctions.ReadDbWholeNumber(dr("lock_board")))
                        ' The template name and id are read only when b_template_id is non-null.
                        ' Otherwise TemplateFileName and TemplateId keep whatever defaults a new
                        ' DiscussionBoard has.
                        If Not IsDBNull(dr("b_template_id")) Then
                            cms.TemplateFileName = EkFunctions.ReadDbString(dr("b_template"))
                            cms.TemplateId = EkFunctions.ReadDbLongNumber(dr("b_template_id"), 0)
                        End If
                        ' A one-element array is created because the row carries the columns of
                        ' exactly one forum.
                        ReDim oForums(0)
                        oForums(0) = New Jallavik.Cms.DiscussionForum
                        oForums(0).Id = CType(dr("forum_id"), Int64)
                        oForums(0).Name = EkFunctions.ReadDbString(dr("forum_name"))
                        oForums(0).ParentId = Convert.ToInt64(dr("forum_parent"))
                        oForums(0).ModerateComments = Convert.ToInt32(dr("moderate_comments")) <> 0
                        ' The forum's board id is copied from the board just read rather than read
                        ' from a column, so the two stay consistent.
                        oForums(0).BoardID = cms.Id
                        oForums(0).CategoryID = dr("cat_id")
                        oForums(0).ForumTitle = EkFunctions.ReadDbString(dr("forum_desc"))
                        oForums(0).CategoryName = EkFunctions.ReadDbString(dr("cat_name"))
                        oForums(0).SetSortOrder(CType(dr("sort_order"), Integer))

                        ' Nullable "last post" columns are mapped to sentinels instead of nulls:
                        ' Date.MinValue for dates, 0 for ids and Nothing for the user name.
                        ' Callers test for these sentinel values. GetForumsforBoard uses the same
                        ' mapping.
                        If Not IsDBNull(dr("forum_lastpost")) Then
                            oForums(0).LastPosted = Convert.ToDateTime(dr("forum_lastpost"))
                        Else
                            oForums(0).LastPosted = Date.MinValue
                        End If
                        If Not IsDBNull(dr("last_topic_id")) Then
                            oForums(0).LastTopicID = Convert.ToInt64(dr("last_topic_id"))
                        Else
                            oForums(0).LastTopicID = 0
                        End If
                        If Not IsDBNull(dr("forum_lastmsgid")) Then
                            oForums(0).LastMessageID = CType(dr("forum_lastmsgid"), Int64)
                        Else
                            oForums(0).LastMessageID = 0
                        End If
                        If Not IsDBNull(dr("last_user_id")) Then
                            oForums(0).LastUserID = Convert.ToInt64(dr("last_user_id"))
                        Else
                            oForums(0).LastUserID = 0
                        End If
                        If Not IsDBNull(dr("last_user_name")) Then
                            oForums(0).LastUsername = EkFunctions.ReadDbString(dr("last_user_name"))
                        Else
                            oForums(0).LastUsername = Nothing
                        End If
                        oForums(0).NumberofTopics = CType(dr("num_topics"), Integer)
                        ' Post counts of zero or below are stored as 0. For example, num_posts =
                        ' -3 gives NumberofPosts = 0.
                        If CType(dr("num_posts"), Integer) > 0 Then
                            oForums(0).NumberofPosts = CType(dr("num_posts"), Integer)
                        Else
                            oForums(0).NumberofPosts = 0
                        End If
                        oForums(0).LockForum = Convert.ToBoolean(CType(dr("lock_forum"), Integer))
                        oForums(0).ModerateComments = Convert.ToBoolean(CType(dr("moderate_comments"), Integer))

                        ' The topic is built from the same row. FolderId takes forum_id, which
                        ' ties the topic to the single forum above.
                        oTopic = New Jallavik.Cms.DiscussionTopic
                        oTopic.Title = EkFunctions.ReadDbString(dr("topic_title"))
                        oTopic.LanguageId = CType(dr("topic_language"), Integer)
                        oTopic.Teaser = EkFunctions.ReadDbString(dr("topic_teaser"))
                        oTopic.DateCreated = Convert.ToDateTime(dr("topic_created"))
                        oTopic.FolderId = CType(dr("forum_id"), Int64)
                        oTopic.Id = Convert.ToInt64(dr("topic_tbl_id"))
                        oTopic.Status = EkFunctions.ReadDbString(dr("content_status"))
                        oTopic.UserId = Convert.ToInt64(dr("user_id"))
                        oTopic.UserName = EkFunctions.ReadDbString(dr("user_name"))
                        oTopic.Views = CType(dr("views"), Integer)
                        oTopic.Priority = CType(dr("priority"), Integer)
                        oTopic.Replies = CType(dr("replies"), Integer)

                        ' LockTopic is set only when lock_topic is non-null; otherwise it keeps
                        ' the DiscussionTopic default.
                        If Not IsDBNull(dr("lock_topic")) Then
                            oTopic.LockTopic = Convert.ToBoolean(CType(dr("lock_topic"), Integer))
                        End If
                        If Not IsDBNull(dr("last_posted")) Then
                            oTopic.LastPostedDate = Convert.ToDateTime(dr("last_posted"))
                        Else
                            oTopic.LastPostedDate = Date.MinValue
                        End If
                        If Not IsDBNull(dr("last_message_id")) Then
                            oTopic.LastMessageID = Convert.ToInt64(dr("last_message_id"))
                        Else
                            oTopic.LastMessageID = 0
                        End If
                        ' The topic goes through an ArrayList so that ToArray with an explicit
                        ' element type can produce a strongly typed DiscussionTopic() array, here
                        ' of length one.
                        oTopicList.Add(oTopic)

                        ' create topics array from arraylist
                        oTopics = CType(oTopicList.ToArray(GetType(Jallavik.Cms.DiscussionTopic)), Jallavik.Cms.DiscussionTopic())
                        oForums(0).Topics = oTopics
                        cms.Forums = oForums
                    Else
                        cms = Nothing
                    End If 'do we have data?
                End Using
            End Using
        End Using

        Return cms
    End Function

    ''' <summary>
    ''' Returns the forums whose content folder's parent is BoardID, each with its category name and
    ''' last-post statistics. The inner joins leave out any forum that lacks a matching folder row
    ''' or category row. When nothing matches, the result is a zero-length array, not Nothing.
    ''' </summary>
    Public Function GetForumsforBoard(ByVal BoardID As Long) As Jallavik.Cms.DiscussionForum()
        Dim sSql As New StringBuilder
        Dim oForumList As New ArrayList(0)
        Dim oForums() As Jallavik.Cms.DiscussionForum = Nothing
        Dim oForum As New Jallavik.Cms.DiscussionForum

        sSql.Append("SELECT ")
        sSql.Append("cf.folder_id, cf.parent_id, cf.folder_name, cf.folder_description, ")
        sSql.Append("cf.inherit_permissions, cf.inherit_permissions_from, cf.inherit_xml, ")
        sSql.Append("cf.inherit_xml_from, cf.private_content, cf.style_sheet, cf.approval_method, ")
        sSql.Append("cf.inherit_meta, cf.inherit_meta_from, cf.folder_type, ")
        sSql.Append("f.category_id, f.sort_order, ")
        sSql.Append("f.last_posted, f.last_topic_id, f.last_message_id, f.last_user_id, f.last_user_name, f.num_topics, ")
        sSql.Append("f.num_posts, f.remote_url, f.flags, f.lock_forum, f.moderate_comments, ")
        sSql.Append("c.name AS category_name ")
        sSql.Append("FROM ")
        sSql.Append("forum_tbl f ")
        sSql.Append("INNER JOIN ")
        ' A forum_tbl row is keyed by the id of its content folder, so a forum's id and its folder
        ' id are the same value.
        sSql.Append("content_folder_tbl cf ON f.forum_tbl_id = cf.folder_id ")
        sSql.Append("INNER JOIN ")
        sSql.Append("category_tbl c ON f.category_id = c.category_tbl_id ")
        sSql.Append("WHERE ")
        sSql.Append("( ")
        sSql.Append("cf.parent_id = @parent_id ")
        sSql.Append(") ")
        sSql.Append("ORDER BY ")
        ' The ordering groups forums by category, then by their sort order within the category.
        ' Ties on sort order are broken alphabetically by folder name.
        sSql.Append("f.category_id, f.sort_order, cf.folder_name ")

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSql.ToString(), conn)
                ' The board id is bound as a parameter rather than concatenated into the SQL text.
                cmd.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = BoardID
                conn.Open()

                Using dr As SqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        oForum = New Jallavik.Cms.DiscussionForum
                        oForum.Id = Convert.ToInt64(dr("folder_id"))
                        ' BoardID is taken from the folder's parent_id, which the WHERE clause
                        ' makes equal to the BoardID argument.
                        oForum.BoardID = Convert.ToInt64(dr("parent_id"))
                        oForum.Name = EkFunctions.ReadDbString(dr("folder_name"))
                        oForum.Description = EkFunctions.ReadDbString(dr("folder_description"))
                        oForum.StyleSheet = EkFunctions.ReadDbString(dr("style_sheet"))
                        oForum.FolderType = CType(dr("folder_type"), Integer)
                        oForum.CategoryID = Convert.ToInt64(dr("category_id"))
                        oForum.CategoryName = EkFunctions.ReadDbString(dr("category_name"))
                        ' SetSortOrder is used to set the sort order; it is also used for
                        ' categories in AddCatsForDBoard.
                        oForum.SetSortOrder(CType(dr("sort_order"), Integer))

                        If Not IsDBNull(dr("last_posted")) Then
                            oForum.LastPosted = Convert.ToDateTime(dr("last_posted"))
                        Else
                            oForum.LastPosted = Date.MinValue
                        End If
                        If Not IsDBNull(dr("last_topic_id")) Then
                            oForum.LastTopicID = Convert.ToInt64(dr("last_topic_id"))
                        Else
                            oForum.LastTopicID = 0
                        End If
                        If Not IsDBNull(dr("last_message_id")) Then
                            oForum.LastMessageID = Convert.ToInt64(dr("last_message_id"))
                        Else
                            oForum.LastMessageID = 0
                        End If
                        If Not IsDBNull(dr("last_user_id")) Then
                            oForum.LastUserID = Convert.ToInt64(dr("last_user_id"))
                        Else
                            oForum.LastUserID = 0
                        End If
                        If Not IsDBNull(dr("last_user_name")) Then
                            oForum.LastUsername = EkFunctions.ReadDbString(dr("last_user_name"))
                        Else
                            oForum.LastUsername = Nothing
                        End If
                        oForum.NumberofTopics = CType(dr("num_topics"), Integer)
                        If CType(dr("num_posts"), Integer) > 0 Then
                            oForum.NumberofPosts = CType(dr("num_posts"), Integer)
                        Else
                            oForum.NumberofPosts = 0
                        End If
                        oForum.LockForum = Convert.ToBoolean(CType(dr("lock_forum"), Integer))
                        oForum.ModerateComments = Convert.ToBoolean(CType(dr("moderate_comments"), Integer))

                        oForumList.Add(oForum)
                    End While
                    ' The typed array is built after the reader loop finishes, so it holds every
                    ' row in query order.
                    oForums = CType(oForumList.ToArray(GetType(Jallavik.Cms.DiscussionForum)), Jallavik.Cms.DiscussionForum())
                End Using
            End Using
        End Using
        Return (oForums)

    End Function

    ''' <summary>
    ''' Inserts the board_tbl row under the id the caller already placed in Board.Id; no id is
    ''' generated here. The categories are then inserted on a separate connection. If that step
    ''' throws, the board row stays in place. Board.Categories must not be Nothing, because
    ''' AddCatsForDBoard reads its Length. The same Board object is returned, with its categories
    ''' carrying their new ids.
    ''' </summary>
    Public Function AddDiscussionBoard(ByVal Board As Jallavik.Cms.DiscussionBoard) As Jallavik.Cms.DiscussionBoard
        Dim sSQL As String = ""

        sSQL = "INSERT INTO "
        sSQL &= "board_tbl "
        sSQL &= "(board_tbl_id, moderate_comments, require_auth, terms, acceptedhtml, acceptedextensions, max_file_size) "
        sSQL &= "VALUES (@board_tbl_id, @moderate_comments, @require_auth, @terms, @acceptedhtml, @acceptedextensions, @max_file_size)"

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSQL.ToString(), conn)
                cmd.Parameters.Add("@board_tbl_id", SqlDbType.BigInt).Value = Board.Id
                ' Boolean settings are stored as integers through Convert.ToInt32, so True is
                ' written as 1 and False as 0.
                cmd.Parameters.Add("@require_auth", SqlDbType.Int).Value = Convert.ToInt32(Board.RequireAuthentication)
                ' A size of -1 declares the parameter as nvarchar(max), so the terms text has no
                ' fixed length limit.
                cmd.Parameters.Add("@terms", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(Board.TermsAndConditions, -1, False)
                cmd.Parameters.Add("@moderate_comments", SqlDbType.Int).Value = Convert.ToInt32(Board.ModerateComments)
                ' The accepted-HTML and accepted-extension lists are declared as nvarchar(400)
                ' parameters.
                cmd.Parameters.Add("@acceptedhtml", SqlDbType.NVarChar, 400).Value = EkFunctions.GetDbString(Board.AcceptedHTML, -1, False)
                cmd.Parameters.Add("@acceptedextensions", SqlDbType.NVarChar, 400).Value = EkFunctions.GetDbString(Board.AcceptedExtensions, -1, False)
                cmd.Parameters.Add("@max_file_size", SqlDbType.Int).Value = Board.MaxFileSize

                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Categories are written only after the board insert has succeeded, and the returned array
        ' replaces Board.Categories.
        Board.Categories = AddCatsForDBoard(Board.Categories)

        Return Board
    End Function


    ''' <summary>
    ''' On the given folder, clears the edit, delete, restore, library-link, folder-management,
    ''' properties and approvals privileges on every permission row that belongs to a membership
    ''' user or a membership user group, and stamps each row with the UTC time. Other permission
    ''' rows, and columns not listed here, are left untouched.
    ''' </summary>
    Public Sub ClearInvalidPermissionsForBoard(ByVal board_id As Long)
        Dim sSql As String = ""

        sSql = " UPDATE permissions_tbl SET edit_pvlg = 0, delete_pvlg = 0, restore_pvlg = 0, add_lib_hyper = 0, add_folders = 0, edit_folders = 0, delete_folders = 0, edit_properties = 0, edit_approvals = 0, last_edit_date = GETUTCDATE() "
        sSql &= " WHERE     (folder_id = @folder_id) "
        ' The extra parentheses make the folder filter apply to both sides of the OR. Without
        ' them, membership-group rows on other folders would also be cleared. The embedded tab
        ' characters are only whitespace inside the SQL text.
        sSql &= " AND    ((user_id IN" & vbTab & vbTab & "(SELECT     user_id "
        sSql &= vbTab & vbTab & vbTab & vbTab & "FROM          users"
        sSql &= vbTab & vbTab & vbTab & vbTab & "WHERE      membership_user = 1)) "
        sSql &= "OR "
        sSql &= vbTab & "(usergroup_id IN" & vbTab & "(select usergroup_id "
        sSql &= vbTab & vbTab & vbTab & vbTab & "from usergroups "
        sSql &= vbTab & vbTab & vbTab & vbTab & "where membership_group = 1))) "

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSql, conn)
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = board_id
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Deletes every approval_tbl row for the folder id. When no rows match, the statement simply
    ''' affects nothing.
    ''' </summary>
    Public Sub ClearApprovalsForBoard(ByVal board_id As Long)
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand("DELETE FROM approval_tbl WHERE folder_id = @folder_id", conn)
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = board_id
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
    ' clear Unique Identification in DB
    Public Sub clearUserUniqueIdentification(ByVal userId As Int64)
        ' Upserts the user's authentication-state row so that login_identification becomes 0. The
        ' batch updates the row when it exists and inserts a new one otherwise, so it can be
        ' called whether or not the user already has a row.
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Dim strSQL As String = " IF EXISTS (SELECT 'x' FROM user_authentication_state_tbl WHERE user_id = @userId) " & _
                                   " BEGIN " & _
                                   " " & vbTab & "update user_authentication_state_tbl  " & _
                                   " " & vbTab & "set login_identification = 0 " & _
                                   " " & vbTab & "where user_id = @userId " & _
                                   " END " & _
                                   " ELSE " & _
                                   " BEGIN " & _
                                   " " & vbTab & "insert into user_authentication_state_tbl (user_id,login_identification) " & _
                                   " " & vbTab & "values (@userId,0) " & _
                                   " END "
            Using cmd As New SqlCommand(strSQL, conn)
                cmd.Parameters.Add("@userid", SqlDbType.BigInt).Value = userId
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same update-or-insert batch as clearUserUniqueIdentification. Here the row always
    ''' belongs to EkConstants.BuiltIn, and the stored value is the caller's loginid instead of 0.
    ''' </summary>
    Public Sub SetBuiltinUserUniqueIdentification(ByVal loginid As Integer)
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Dim strSQL As String = " IF EXISTS (SELECT 'x' FROM user_authentication_state_tbl WHERE user_id = @userId) " & _
                                    " BEGIN " & _
                                    " " & vbTab & "update user_authentication_state_tbl  " & _
                                    " " & vbTab & "set login_identification = @login_identification " & _
                                    " " & vbTab & "where user_id = @userId " & _
                                    " END " & _
                                    " ELSE " & _
                                    " BEGIN " & _
                                    " " & vbTab & "insert into user_authentication_state_tbl (user_id,login_identification) " & _
                                    " " & vbTab & "values (@userId,@login_identification) " & _
                                    " END "
            Using cmd As New SqlCommand(strSQL, conn)
                cmd.Parameters.Add("@userId", SqlDbType.BigInt).Value = EkConstants.BuiltIn
                cmd.Parameters.Add("@login_identification", SqlDbType.Int).Value = loginid
                conn.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Looks up the user_name of the EkConstants.BuiltIn user. It returns String.Empty when that
    ''' user has no row or the name is null.
    ''' </summary>
    Public Function GetBuiltinUserName() As String
        Dim userName As String = String.Empty
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand("SELECT user_name from users WHERE user_id = @user_id", conn)
                cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = EkConstants.BuiltIn
                conn.Open()
                Dim dr As SqlDataReader = cmd.ExecuteReader()
                If dr.Read AndAlso (Not IsDBNull(dr("user_name"))) Then
                    userName = dr("user_name").ToString()
                End If
            End Using
        End Using
        Return userName
    End Function

    ''' <summary>
    ''' Inserts each category into category_tbl with a newly obtained id, writes that id and the
    ''' final sort order back into the array, and returns the same array. Cats must not be Nothing;
    ''' an empty array performs no inserts. A positive SortOrder is kept as given; any other value
    ''' takes the next number from a counter that starts at 1 and advances only for those
    ''' categories. For example, sort orders 5, 0, 0 become 5, 1, 2.
    ''' </summary>
    Public Function AddCatsForDBoard(ByVal Cats() As Jallavik.Cms.DiscussionCategory) As Jallavik.Cms.DiscussionCategory()
        Dim iID As Long = 0
        Dim iSO As Integer = 1
        Dim sSQL As String

        sSQL = "INSERT INTO "
        sSQL &= "category_tbl "
        sSQL &= "(category_tbl_id, board_id, name, sort_order) "
        sSQL &= "VALUES (@category_tbl_id, @board_id, @name, @sort_order)"

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
            ' One command and one open connection are reused for every category in the loop.
            Using cmd As New SqlCommand(sSQL, conn)

                conn.Open()

                If (Cats.Length > 0) Then
                    For i As Integer = 0 To Cats.Length - 1
                        ' A fresh id is requested from MyBase.GetTableMaxID for category_tbl
                        ' before each insert, rather than once for the whole batch.
                        iID = MyBase.GetTableMaxID("category_tbl", 1)
                        ' Parameters are cleared on each pass so that every iteration binds its
                        ' own values instead of adding duplicate parameter names to the reused
                        ' command.
                        cmd.Parameters.Clear()
                        cmd.Parameters.Add("@category_tbl_id", SqlDbType.BigInt).Value = iID
                        cmd.Parameters.Add("@board_id", SqlDbType.BigInt).Value = Cats(i).BoardID
                        cmd.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(Cats(i).Name, -1, False)
                        If (0 < Cats(i).SortOrder) Then
                            ' The positive sort order is passed as a string and converted by
                            ' SqlClient to smallint. The value must therefore fit the smallint
                            ' range of -32768 to 32767.
                            cmd.Parameters.Add("@sort_order", SqlDbType.SmallInt).Value = Cats(i).SortOrder.ToString
                            ' The new id is written back into the caller's object, so the returned
                            ' array carries the database keys.
                            Cats(i).CategoryID = iID
                            Cats(i).SetSortOrder(Cats(i).SortOrder)
                        Else
                            cmd.Parameters.Add("@sort_order", SqlDbType.SmallInt).Value = iSO
                            Cats(i).CategoryID = iID
                            Cats(i).SetSortOrder(iSO)
                            ' The counter advances only after a generated sort order has been
                            ' used, so explicit sort orders do not consume counter values.
                            iSO = iSO + 1
                        End If
                        ' Each category is inserted in its own statement, so a failure part-way
                        ' through leaves the earlier categories inserted.
                        cmd.ExecuteNonQuery()
                    Next
                End If
            End Using
        End Using

        Return Cats
    End Function

    ''' <summary>
    ''' Updates name and sort_order for Cats(0) only, matched by its CategoryID; any further
    ''' elements are ignored. An empty array performs no database call. An id with no matching row
    ''' updates nothing and raises no error. The array is returned unchanged.
    ''' </summary>
    Public Function UpdateCategory(ByVal Cats() As Jallavik.Cms.DiscussionCategory) As Jallavik.Cms.DiscussionCategory()
        Dim sSQL As String

        If (Cats.Length > 0) Then  ' currenty only updates one cat.
            sSQL = "UPDATE "
            sSQL &= "category_tbl "
            sSQL &= "SET "
            sSQL &= "name = @name, "
            sSQL &= "sort_order = @sort_order "
            sSQL &= "WHERE "
            sSQL &= "category_tbl_id = @category_tbl_id"

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL, conn)
                    cmd.Parameters.Add("@category_tbl_id", SqlDbType.BigInt).Value = Cats(0).CategoryID
                    ' The sort order goes into a smallint column, so it must fit the range -32768
                    ' to 32767.
                    cmd.Parameters.Add("@sort_order", SqlDbType.SmallInt).Value = Cats(0).SortOrder
                    cmd.Parameters.Add("@name", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(Cats(0).Name, -1, False)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If

        Return Cats
    End Function


#End Region

End Class
