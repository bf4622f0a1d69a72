' Reads and updates blog data for the content layer: it builds BlogPostData objects carrying tags,
' categories, trackback URL, pingback flag and comments, rewrites a comment's poster details, and
' lists blog folders. GetPostDataForBlogPost runs two queries over one connection and command,
' copies each reader into an in-memory DataSet through ConvertDataReaderToDataSet, then filters
' DataViews to fill a single post. GetPostDataFromDataset instead takes a prepared DataSet whose
' first table holds metadata rows in groups of four per post and whose second table holds
' comments. Metadata kinds are told apart by the numbers 11 to 14.
#Region "Imports"

Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Private Declarations"

#End Region


#Region "Posts"

#Region "Post data helper"
    ''' <summary>
    ''' Table 0 must list each post as four consecutive rows, checked in the order 11, 12, 13, 14.
    ''' Each row's object_type is tested before its value is used, so a row of another type leaves
    ''' that property unset. Table 1 is required whenever table 0 has rows.
    ''' </summary>
    Private Function GetPostDataFromDataset(ByVal ds As System.Data.DataSet) As BlogPostData()
        Dim bpdColl As New System.Collections.Generic.List(Of BlogPostData)

        Dim metaobjecttype As Integer = 0
        Dim bpdid As Long = 0L
        Dim bpdilang As Integer = 0
        Dim strCatsArray() As String
        Dim drv As DataView = Nothing
        Dim objBPD As BlogPostData = Nothing

        ' A DataSet whose first table is empty yields an empty array, not Nothing.
        If (Not (ds.Tables) Is Nothing) AndAlso ds.Tables(0).Rows.Count > 0 Then
            drv = ds.Tables(1).DefaultView

            ' Post id, language and creator come from the first row of each group. For example, 8
            ' rows give i = 0 and i = 4, which is two posts.
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1 Step 4
                bpdid = ReadDbLongNumber(ds.Tables(0).Rows(i).Item("content_id"), 0)
                bpdilang = ReadDbWholeNumber(ds.Tables(0).Rows(i).Item("content_language"))
                metaobjecttype = ReadDbWholeNumber(ds.Tables(0).Rows(i).Item("object_type"))

                objBPD = New BlogPostData
                objBPD.Id = bpdid
                objBPD.PostID = bpdid
                objBPD.Language = bpdilang

                Dim comColl As New System.Collections.Generic.List(Of BlogComment)
                ' The filter is replaced on every pass, so each post sees only comments that match
                ' both its id and its language.
                drv.RowFilter = " content_id = " & bpdid.ToString & " AND content_language = " & bpdilang
                For drvRow As Integer = 0 To drv.Count - 1
                    Dim objBC As New BlogComment
                    Dim bcuid As Long = 0
                    objBC.DateCreated = ReadDbDate(drv(drvRow).Item("date_created"))
                    objBC.Title = ReadDbString(drv(drvRow).Item("task_title"))
                    objBC.ID = ReadDbLongNumber(drv(drvRow).Item(m_cstrTblTasks_ColTaskID), 0)
                    objBC.Message = ReadDbString(drv(drvRow).Item("description"))
                    bcuid = ReadDbLongNumber(drv(drvRow).Item("user_id"), 0)
                    ' Anonymous post
                    If bcuid = 0 Or bcuid = EkConstants.BuiltIn Then
                        ' For user id 0 or BuiltIn only the stored display_name is used, even when
                        ' it is blank.
                        objBC.DisplayName = ReadDbString(ReadDbString(drv(drvRow).Item("display_name")))
                    Else
                        ' Registered post
                        objBC.DisplayName = ReadDbString(ReadDbString(drv(drvRow).Item("display_name")))
                        ' Registered commenters fall back from display_name to u_display_name to
                        ' "first last". If both names are empty, the result is a single space.
                        If Trim(objBC.DisplayName) = "" Then
                            objBC.DisplayName = ReadDbString(ReadDbString(drv(drvRow).Item("u_display_name")))
                            If Trim(objBC.DisplayName) = "" Then
                                objBC.DisplayName = ReadDbString(ReadDbString(drv(drvRow).Item("first_name"))) & " " & ReadDbString(ReadDbString(drv(drvRow).Item("last_name")))
                            End If
                        End If
                    End If
                    objBC.Email = ReadDbString(ReadDbString(drv(drvRow).Item("email")))
                    objBC.URI = ReadDbString(ReadDbString(drv(drvRow).Item("uri")))
                    ' A BuiltIn author is reported as UserID 0, so callers cannot tell it apart
                    ' from an anonymous one.
                    If bcuid = EkConstants.BuiltIn Then
                        objBC.UserID = 0
                    Else
                        objBC.UserID = ReadDbLongNumber(drv(drvRow).Item("user_id"), 0)
                    End If
                    objBC.PostID = bpdid
                    comColl.Add(objBC)
                Next
                objBPD.Comments = comColl.ToArray()

                objBPD.CreatorDisplayName = ReadDbString(ds.Tables(0).Rows(i).Item("display_name"))
                objBPD.CreatorFName = ReadDbString(ds.Tables(0).Rows(i).Item("first_name"))
                objBPD.CreatorLName = ReadDbString(ds.Tables(0).Rows(i).Item("last_name"))

                'Check if creator's DisplayName available
                If Trim(objBPD.CreatorDisplayName) = "" Then
                    ' With no creator display name, a name such as "Ann" plus "Lee" becomes "Ann
                    ' Lee".
                    objBPD.CreatorDisplayName = objBPD.CreatorFName & " " & objBPD.CreatorLName
                End If
                ' The group's first row was already read above, so its object_type is reused here
                ' instead of being read again.
                If metaobjecttype = 11 Then
                    objBPD.Tags = ReadDbString(ds.Tables(0).Rows(i).Item("meta_value"))
                End If

                metaobjecttype = ReadDbWholeNumber(ds.Tables(0).Rows(i + 1).Item("object_type"))
                If metaobjecttype = 12 Then
                    ' Entities are replaced before the split on ";". An empty value gives a
                    ' one-element array holding "", not an empty array, e.g. "a&#39;b;c"
                    ' becomes {"a'b", "c"}.
                    strCatsArray = Split(ReadDbString(ds.Tables(0).Rows(i + 1).Item("meta_value")).Replace("&#39;", "'").Replace("&quot;", """").Replace("&gt;", ">").Replace("&lt;", "<"), ";")
                    objBPD.Categories = strCatsArray
                End If
                metaobjecttype = ReadDbWholeNumber(ds.Tables(0).Rows(i + 2).Item("object_type"))
                If metaobjecttype = 13 Then
                    objBPD.TrackBackURL = ReadDbString(ds.Tables(0).Rows(i + 2).Item("meta_value"))
                End If
                metaobjecttype = ReadDbWholeNumber(ds.Tables(0).Rows(i + 3).Item("object_type"))
                If metaobjecttype = 14 Then
                    Dim metavalue As String = ReadDbString(ds.Tables(0).Rows(i + 3).Item("meta_value"))
                    ' Pingback is set from the yes/no text only when the fourth row is of type 14.
                    ' Otherwise it keeps the default of a new BlogPostData.
                    objBPD.Pingback = GetBoolFromYesNo(metavalue)
                End If
                bpdColl.Add(objBPD)
            Next
        End If
        Return bpdColl.ToArray()
    End Function
#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Passes get_post = False, so only task rows with task_type_id 12 and state 7 become comments.
    ''' </summary>
    Public Function GetPostDataForBlogPost(ByVal blogpost_id As Long) As BlogPostData()
        Return GetPostDataForBlogPost(blogpost_id, False)
    End Function

    ''' <summary>
    ''' Always returns a one-element array, even when no metadata or tasks exist. Both queries take
    ''' the language from m_RequestInfo.ContentLanguage, not from the caller.
    ''' </summary>
    Public Function GetPostDataForBlogPost(ByVal blogpost_id As Long, ByVal get_post As Boolean) As BlogPostData()
        Dim strSQL As String
        Dim objBPD() As BlogPostData = Nothing


        Dim dvMeta As New DataView
        Dim dvCategory As New DataView


        Dim drv As DataRowView
        Dim objBPDID As Long = 0
        Dim strCatsArray() As String
        Dim i As Integer = 0
        Dim c As Integer = 0

        strSQL = New System.Text.StringBuilder().ToString()

        ' The metadata numbers are joined into the text as literals. Only the content id and
        ' language are bound as parameters.
        strSQL = "SELECT cm.meta_type_id, cm.content_id, cm.content_language, cm.meta_value, m.object_type" & _
                 " FROM content_meta_tbl cm INNER JOIN" & _
                 "  metadata_type m ON cm.meta_type_id = m.meta_type_id" & _
                 " WHERE (m.object_type IN (" & 11 & ", " & 12 & ", " & 13 & ", " & 14 & ")) AND" & _
                 "  cm.content_id = @content_id AND (cm.content_language = @content_language)"


        Using objSQLConn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using objCmd As New SqlCommand(strSQL, objSQLConn)
                objCmd.CommandType = CommandType.Text
                ' These parameters stay on the command and are reused by the second query, which
                ' names the same two placeholders.
                objCmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                objCmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = blogpost_id

                objSQLConn.Open()
                Using reader = objCmd.ExecuteReader
                    ' The reader is disposed at End Using before the same command is run again on
                    ' the same open connection.
                    dvMeta = ConvertDataReaderToDataSet(reader).Tables(0).DefaultView
                End Using
                strSQL = ""
                ' With get_post False, only tasks of type 12 in state 7 are read. With True, every
                ' task for the content and language is read. Both lists come oldest first.
                If Not (get_post) Then
                    strSQL = "SELECT task_id, content_id, task_title, content_language, description, date_created, state, task_type_id, display_name, email, uri, created_by" & _
                             " FROM tasks" & _
                             " WHERE (task_type_id = " & 12 & ") AND" & _
                             "  (content_id = @content_id) AND (content_language = @content_language) AND (state = " & 7 & ")"
                    strSQL &= " order by date_created asc "
                Else
                    strSQL = "SELECT task_id, content_id, task_title, content_language, description, date_created, state, task_type_id, display_name, email, uri, created_by" & _
                            " FROM tasks" & _
                            " WHERE " & _
                            "  (content_id = @content_id) AND (content_language = @content_language)"
                    strSQL &= " order by date_created asc "
                End If
                objCmd.CommandText = strSQL
                Using reader = objCmd.ExecuteReader
                    dvCategory = ConvertDataReaderToDataSet(reader).Tables(0).DefaultView

                End Using
            End Using
        End Using

        ' Starting from an empty array, ReDim Preserve to index 0 gives exactly one slot.
        objBPD = DirectCast(Array.CreateInstance(GetType(BlogPostData), 0), BlogPostData())
        ReDim Preserve objBPD(i)
        objBPDID = blogpost_id
        objBPD(i) = New BlogPostData

        objBPD(i).PostID = objBPDID

        ' META - TAG
        dvMeta.RowFilter = " meta_type_id = " & 11 & " AND content_id = " & objBPDID.ToString
        ' The view filters on meta_type_id, while the SQL filtered on object_type. If several rows
        ' match, the last value read wins.
        For Each drv In dvMeta
            objBPD(i).Tags = ReadDbString(drv.Row("meta_value"))
        Next
        dvMeta.RowFilter = Nothing

        ' META - CATEGORY
        dvMeta.RowFilter = " meta_type_id = " & 12 & " AND content_id = " & objBPDID.ToString
        For Each drv In dvMeta
            ' Can possibly be storing more than 1 category.
            strCatsArray = Split(ReadDbString(drv.Row("meta_value")), ";")
            objBPD(i).Categories = strCatsArray
        Next
        dvMeta.RowFilter = Nothing

        ' META - TRACKBACK URL
        dvMeta.RowFilter = " meta_type_id = " & 13 & " AND content_id = " & objBPDID.ToString
        For Each drv In dvMeta
            objBPD(i).TrackBackURL = ReadDbString(drv.Row("meta_value"))
        Next
        dvMeta.RowFilter = Nothing
        ' META - PINGBACK FLAG
        dvMeta.RowFilter = " meta_type_id = " & 14 & " AND content_id = " & objBPDID.ToString
        For Each drv In dvMeta
            objBPD(i).Pingback = GetBoolFromYesNo(ReadDbString(drv.Row("meta_value")))
        Next
        dvMeta.RowFilter = Nothing

        ' Starts empty and grows by one slot per task row, so a post without tasks gets a
        ' zero-length Comments array.
        Dim objBC() As BlogComment = DirectCast(Array.CreateInstance(GetType(BlogComment), 0), BlogComment())

        c = 0
        dvCategory.RowFilter = Nothing
        ' Only content_id is filtered here, because the SQL already limited the rows to one
        ' language.
        dvCategory.RowFilter = " content_id = " & objBPDID.ToString
        For Each drv In dvCategory
            ReDim Preserve objBC(c)
            objBC(c) = New BlogComment
            objBC(c).DateCreated = ReadDbDate(drv.Row.Item("date_created"))
            objBC(c).Title = ReadDbString(drv.Row.Item("task_title"))
            objBC(c).ID = Convert.ToInt64(drv.Row.Item(m_cstrTblTasks_ColTaskID))
            objBC(c).Message = ReadDbString(drv.Row.Item("description"))
            objBC(c).DisplayName = ReadDbString(drv.Row.Item("display_name"))
            objBC(c).Email = ReadDbString(drv.Row.Item("email"))
            objBC(c).URI = ReadDbString(drv.Row.Item("uri"))
            ' The author comes from created_by, not from the user_id column used by
            ' GetPostDataFromDataset, and no display-name fallback is applied.
            objBC(c).UserID = ReadDbLongNumber(drv.Row.Item("created_by"), 0)
            objBC(c).PostID = objBPDID
            c += 1
        Next
        objBPD(i).Comments = objBC
        i += 1
        Return objBPD
    End Function
    ''' <summary>
    ''' Returns True once ExecuteNonQuery finishes. The affected row count is not checked, so an
    ''' unknown commentID also gives True, and database errors propagate instead of returning False.
    ''' </summary>
    Public Function UpdatePostComment(ByVal commentID As Long, ByVal DisplayName As String, ByVal Email As String, ByVal URI As String) As Boolean
        Dim strSQL As String
        strSQL = New System.Text.StringBuilder().ToString()
        strSQL = ""
        Dim successful As Boolean = False

        strSQL = "UPDATE tasks"
        strSQL &= " SET"
        strSQL &= " display_name = @display_name, "
        strSQL &= " email = @email, "
        strSQL &= " uri = @uri "
        strSQL &= " WHERE"
        strSQL &= " task_id = @task_id "

        Using objSQLConn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using objCmd As New SqlCommand(strSQL, objSQLConn)
                objCmd.CommandType = CommandType.Text
                ' The parameters are declared with sizes of 50, 50 and 500 characters.
                objCmd.Parameters.Add("@display_name", SqlDbType.NVarChar, 50).Value = GetDbString(DisplayName, -1, True)
                objCmd.Parameters.Add("@email", SqlDbType.NVarChar, 50).Value = GetDbString(Email, -1, True)
                objCmd.Parameters.Add("@uri", SqlDbType.NVarChar, 500).Value = GetDbString(URI, -1, True)
                objCmd.Parameters.Add("@task_id", SqlDbType.BigInt).Value = commentID
                objSQLConn.Open()
                objCmd.ExecuteNonQuery()
                successful = True
            End Using
        End Using
        Return successful
    End Function

#End Region

    ''' <summary>
    ''' Runs the stored procedure cms_blog_sel with no parameters and maps each row to a BlogData.
    ''' It returns an empty array, not Nothing, when no rows come back.
    ''' </summary>
    Public Function GetAllBlogs(ByVal blank As String) As BlogData()
        Dim blogs As BlogData() = DirectCast(Array.CreateInstance(GetType(BlogData), 0), BlogData())
        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim keyList As ArrayList = New ArrayList()
        Dim sql As String = "cms_blog_sel"
        Dim objBlogData As BlogData = Nothing
        Using conn As System.Data.Common.DbConnection = Provider.CreateConnection()
            conn.ConnectionString = m_RequestInfo.ConnectionString
            ' Command is an inherited member, so this call overwrites whatever command the
            ' instance held before.
            Command = Provider.CreateCommand()
            Command.Connection = conn
            Command.CommandText = sql
            Command.CommandType = System.Data.CommandType.StoredProcedure
            Command.Parameters.Clear()
            conn.Open()

            ' CloseConnection ties the connection's lifetime to the reader, and the Using block
            ' disposes the connection as well.
            dr = Command.ExecuteReader(CommandBehavior.CloseConnection)
            Command.Dispose()
            While dr.Read()
                objBlogData = New BlogData()
                objBlogData.Id = Convert.ToInt64(dr("folder_id"))
                objBlogData.FolderType = Convert.ToInt32(dr("folder_type"))
                objBlogData.ParentId = Convert.ToInt64(dr("parent_id"))
                objBlogData.Name = ReadDbString(dr("folder_name"))
                objBlogData.Description = ReadDbString(dr("folder_description"))
                objBlogData.StyleSheet = ReadDbString(dr("style_sheet"))
                objBlogData.Title = ReadDbString(dr("blog_title"))
                objBlogData.FolderType = Convert.ToInt32(dr("folder_type"))
                objBlogData.PostsVisible = Convert.ToInt32(dr("posts_visible"))
                objBlogData.Visibility = CType(Convert.ToInt32(dr("visibility")), EkEnumeration.BlogVisibility)
                objBlogData.NotifyURL = ReadDbString(dr("notify_url"))
                ' Flags are stored as integers, so any nonzero value becomes True.
                objBlogData.RequiresAuthentication = Convert.ToBoolean(Convert.ToInt32(dr("require_authentication")))
                objBlogData.ModerateComments = Convert.ToBoolean(Convert.ToInt32(dr("moderate_comments")))
                objBlogData.EnableComments = Convert.ToBoolean(Convert.ToInt32(dr("enable_comments")))
                ' Categories are split on ";". An empty string still gives a one-element array.
                objBlogData.Categories = Split(ReadDbString(dr("categories")), ";")
                ' Posts are not loaded here. Content is set to an empty array.
                objBlogData.Content = DirectCast(Array.CreateInstance(GetType(BlogPostData), 0), BlogPostData())
                objBlogData.TemplateId = ReadDbLongNumber(dr("template_id"), 0)
                objBlogData.TemplateFileName = ReadDbString(dr("template_filename"))
                objBlogData.PrivateContent = Convert.ToBoolean(dr("private_content"))
                objBlogData.Inherited = Convert.ToBoolean(dr("inherit_permissions"))
                objBlogData.InheritedFrom = Convert.ToInt64(dr("inherit_permissions_from"))
                keyList.Add(objBlogData)
            End While
            If keyList.Count > 0 Then
                blogs = DirectCast(keyList.ToArray(GetType(BlogData)), BlogData())
            End If
        End Using
        Return blogs
    End Function
    ''' <summary>
    ''' Copies the reader's current result set into one DataTable. Column names and types come from
    ''' GetSchemaTable, and values are copied by ordinal. The reader is read to its end but is not
    ''' closed here, and only the first result set is copied.
    ''' </summary>
    Public Function ConvertDataReaderToDataSet(ByVal objDR As System.Data.Common.DbDataReader) As DataSet
        Dim objDS As New DataSet()
        Dim objDT As DataTable
        Dim objDC As DataColumn
        Dim objDR_Schema As DataTable = objDR.GetSchemaTable()
        Dim objDRow_schema As DataRow
        Dim objNewRow As DataRow
        Dim i As Integer
        Dim strColName As String

        objDT = New DataTable
        For Each objDRow_schema In objDR_Schema.Rows
            strColName = CStr(objDRow_schema.Item("ColumnName"))
            objDC = New DataColumn(strColName, CType(objDRow_schema.Item("DataType"), System.Type))
            objDT.Columns.Add(objDC)
        Next

        objDS.Tables.Add(objDT)

        While objDR.Read()
            objNewRow = objDT.NewRow()
            For i = 0 To objDR.FieldCount - 1
                objNewRow.Item(i) = objDR.GetValue(i)
            Next i
            objDT.Rows.Add(objNewRow)
        End While
        Return objDS
    End Function
    ''' <summary>
    ''' Returns the ids of folders with folder_type 1 as a one-based VB Collection. It returns an
    ''' empty Collection when there are none, and Nothing if EkException.ThrowException returns
    ''' after an error.
    ''' </summary>
    Public Function GetAllBlogs() As Collection
        Dim dr As System.Data.Common.DbDataReader = Nothing


        Try
            dr = ExecSQLReturnDR("SELECT folder_id FROM content_folder_tbl WHERE folder_type = 1")

            ' The first Read tells an empty result apart from a filled one. The id column must be
            ' a 64-bit integer for GetInt64.
            If (dr.Read()) Then
                'Initialize the collection
                Dim collContentsOnPage As New Collection()

                'put the first one in
                collContentsOnPage.Add(dr.GetInt64(0))

                'and all the others
                While (dr.Read())
                    collContentsOnPage.Add(dr.GetInt64(0))
                End While

                Return collContentsOnPage
            Else
                Return New Collection()
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)

            Return Nothing
        Finally
            ' The reader is closed through CloseReader on success, on the empty path and after an
            ' exception alike.
            Me.CloseReader(dr)
        End Try
    End Function
#End Region

End Class
