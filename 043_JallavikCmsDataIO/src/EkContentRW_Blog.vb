' Reads and writes blog settings, blog rolls, blog post metadata, post dates and comment counts in
' SQL Server for this partial content class. Each method opens its own connection from
' m_RequestInfo.ConnectionString, runs parameterized SQL or a stored procedure, and returns a
' late-bound Collection, a Hashtable or a typed object. UpdateBlog saves the settings row and the
' blog roll, and GetBlogData and GetBlogRoll read them back. GetBlogPostData first calls
' pGetContentStatus to decide which metadata table to read. Most queries take their language from
' m_RequestInfo.ContentLanguage unless a caller passes an explicit one.
Imports Jallavik.Cms.Common.EkConstants
Imports System.Data.SqlClient
Imports System.Text
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Private Variables"
#End Region


#Region "Blog Folder"

    '''<summary>
    ''' Updates blog properties
    '''</summary>
    ''' <param name="BlogObj">collection object containing blog properties</param>
    Function UpdateBlog(ByVal BlogObj As Collection) As Boolean
        ' Updates the blogs_tbl row for BlogObj("blogID") and then replaces its whole blog roll,
        ' running every statement on one connection and one command object. BlogObj must hold the
        ' keys read below; a missing required key fails before any SQL runs. Returns True once all
        ' statements have run.
        Dim strSql As String
        Dim id As Long = 0
        Dim maxblogrollid As Long = 0

        id = CType(BlogObj("blogID"), Long)

        strSql = "UPDATE blogs_tbl Set "
        strSql &= "blog_title = @blog_title, "
        strSql &= "visibility = @visibility, "
        strSql &= "posts_visible = @posts_visible, "
        strSql &= "notify_url = @notify_url, "
        strSql &= "enable_comments = @enable_comments, "
        strSql &= "moderate_comments = @moderate_comments, "
        strSql &= "require_authentication = @require_authentication, "
        strSql &= "categories = @categories "
        strSql &= "WHERE blog_id = @blog_id"

        Dim arBlogRolls As Jallavik.Cms.BlogRollItem()

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As SqlCommand = New SqlCommand(strSql, connection)
                cmd.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = id

                ' The NVarChar lengths given here (75, 255, 1000) set the parameter sizes sent to
                ' the server.
                cmd.Parameters.Add("@blog_title", SqlDbType.NVarChar, 75).Value = EkFunctions.GetDbString(CType(BlogObj("BlogTitle"), String), -1, True)

                cmd.Parameters.Add("@visibility", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("blog_visibility"))

                cmd.Parameters.Add("@posts_visible", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("postsvisible"))

                cmd.Parameters.Add("@notify_url", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(CType(BlogObj("notifyurl"), String), -1, True)

                cmd.Parameters.Add("@enable_comments", SqlDbType.Int).Value = CType(BlogObj("enablecomments"), Integer)

                cmd.Parameters.Add("@moderate_comments", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("moderatecomments"))

                cmd.Parameters.Add("@require_authentication", SqlDbType.Int).Value = CType(BlogObj("requireauthentication"), Integer)

                ' Categories are optional in BlogObj. When the key is absent the column is set to
                ' an empty string, not left as it was.
                If (EkFunctions.DoesKeyExist(BlogObj, "blogcategories")) Then

                    cmd.Parameters.Add("@categories", SqlDbType.NVarChar, 1000).Value = EkFunctions.GetDbString(CType(BlogObj("blogcategories"), String), -1, False)
                Else

                    cmd.Parameters.Add("@categories", SqlDbType.NVarChar, 1).Value = ""
                End If

                ' The connection opens only after all parameters are built, so a bad cast in
                ' BlogObj throws before anything is written.
                connection.Open()
                cmd.ExecuteNonQuery()

                ' Delete all the Blog Rolls with this blog and Recreate
                strSql = "DELETE FROM blog_roll_tbl WHERE blog_id = @blog_id"
                ' The command is reused, so the old parameters must be cleared before the delete.
                ' Otherwise @blog_id would be added a second time next to the UPDATE's parameters.
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = id
                cmd.CommandText = strSql
                ' All existing rows are deleted before any insert. Passing no "blogroll" entry, or
                ' an empty array, therefore leaves the blog with no blog roll.
                cmd.ExecuteNonQuery()

                ' The value must be a BlogRollItem array; a different type makes CType throw after
                ' the delete has already run.
                If (Not BlogObj("blogroll") Is Nothing) Then
                    arBlogRolls = CType(BlogObj("blogroll"), Jallavik.Cms.BlogRollItem())
                    If (arBlogRolls.Length > 0) Then

                        strSql = "INSERT INTO blog_roll_tbl" & _
                        " (blog_id,link_name,url,short_description,relationship,blog_roll_id)" & _
                        " VALUES (@blog_id,@link_name,@url,@short_description,@relationship,@blog_roll_id)"
                        cmd.CommandText = strSql

                        ' Nothing entries in the array are skipped, so an array like {item,
                        ' Nothing, item} inserts two rows.
                        For intCount As Integer = 0 To arBlogRolls.Length - 1
                            If (Not arBlogRolls(intCount) Is Nothing) Then

                                ' The new row's blog_roll_id comes from GetTableMaxID, called
                                ' again for each item just before its own insert, so every row
                                ' receives its own value from that call.
                                maxblogrollid = GetTableMaxID("blog_roll_tbl", 1)
                                cmd.Parameters.Clear() ' Need to clear the parameters so they can be reused every time though the loop
                                cmd.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = id
                                cmd.Parameters.Add("@link_name", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(arBlogRolls(intCount).LinkName, -1, False)
                                cmd.Parameters.Add("@url", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(arBlogRolls(intCount).URL, -1, False)
                                cmd.Parameters.Add("@short_description", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(arBlogRolls(intCount).ShortDescription, -1, False)
                                cmd.Parameters.Add("@relationship", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(arBlogRolls(intCount).Relationship, -1, False)
                                cmd.Parameters.Add("@blog_roll_id", SqlDbType.BigInt).Value = maxblogrollid

                                cmd.ExecuteNonQuery()

                            End If
                        Next
                    End If
                End If

                ' Returning from inside both Using blocks still disposes the command and closes
                ' the connection.
                Return True

            End Using
        End Using
        Return False
    End Function


    ''' <summary>
    ''' Used to get the data of Blog/BlogPost
    ''' </summary>
    ''' <param name="blogpostID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overloads Function GetBlogPostData(ByVal blogpostID As Long, Optional ByVal LanguageID As Int32 = -1) As Collection
        ' Builds one Collection per metadata row for a blog post. Each item is keyed ObjectType,
        ' MetaTypeID, ContentID, ContentLanguage, MetaValue and MetaName, and items are added
        ' without keys in reader order.
        Dim strSql As String
        Dim objMetadataItem As Collection = New Collection
        Dim objMetadataCollection As Collection = New Collection
        Dim id As Long = 0

        id = blogpostID

        strSql = "SELECT mt.meta_type_id,a.object_type, a.content_id, a.content_language, a.meta_value, a.meta_name FROM metadata_type mt LEFT JOIN ("
        strSql &= " SELECT m.object_type, cm.meta_type_id, cm.content_id, cm.content_language, cm.meta_value, m.meta_name "
        ' The content's status decides the source table: status "A" reads content_meta_tbl and any
        ' other status reads edit_meta_tbl. pGetContentStatus also returns "A" when no content row
        ' is found.
        strSql &= IIf(pGetContentStatus(blogpostID, LanguageID) = "A", "FROM content_meta_tbl cm ", "FROM edit_meta_tbl cm ")
        strSql &= "INNER JOIN metadata_type m ON cm.meta_type_id = m.meta_type_id "
        strSql &= "WHERE (cm.content_id = @content_id) AND (m.object_type IN (select id from dbo.splitid(@object_types, ','))) "
        strSql &= "AND content_language = @content_language "
        ' The outer query lists the metadata types in the request's language and left-joins the
        ' post's stored values on object_type. Values are matched in @content_language, while
        ' types are listed in @desti_language.
        strSql &= ")a ON a.object_type = mt.object_type WHERE  mt.meta_language = @desti_language "
        strSql &= "AND (mt.object_type IN (select id from dbo.splitid(@object_types, ','))) "

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As SqlCommand = New SqlCommand(strSql, connection)
                ' An explicit LanguageID above zero overrides the request language for the values
                ' only. For example, LanguageID 2 with request language 1 reads values stored in
                ' language 2 against types defined in language 1.
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = IIf(LanguageID > 0, LanguageID, m_RequestInfo.ContentLanguage)
                cmd.Parameters.Add("@desti_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = id
                ' Both IN clauses use this comma-separated list of four object types, which
                ' dbo.splitid splits into rows. GetBlankBlogPostData sends the same list.
                cmd.Parameters.Add("@object_types", SqlDbType.NVarChar).Value = ObjectType_t.BlogPost & "," & ObjectType_t.MetadataTypeArticleBlogPost & "," & ObjectType_t.MetadataTypeArticleBlog & "," & ObjectType_t.MetadataTypeArticle
                connection.Open()

                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read
                        objMetadataItem = New Collection
                        objMetadataItem.Add(CLng(reader("object_type")), "ObjectType")
                        objMetadataItem.Add(CLng(reader("meta_type_id")), "MetaTypeID")
                        objMetadataItem.Add(CLng(reader("content_id")), "ContentID")
                        objMetadataItem.Add(CLng(reader("content_language")), "ContentLanguage")
                        objMetadataItem.Add(EkFunctions.ReadDbString(reader("meta_value")), "MetaValue")
                        objMetadataItem.Add(EkFunctions.ReadDbString(reader("meta_name")), "MetaName")
                        objMetadataCollection.Add(objMetadataItem)
                    End While
                    Return objMetadataCollection
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads content_status for one content item and language and returns it. The default "A" is
    ''' returned when EnsureValidLanguage fails or no row matches.
    ''' </summary>
    Private Function pGetContentStatus(ByVal ID As Int64, Optional ByVal LanguageID As Int32 = -1) As String
        Dim content_status As String = "A"
        If (Not EnsureValidLanguage()) Then
            Return content_status
        End If
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As SqlCommand = New SqlCommand("select content_status from content where content_id = @content_id and content_language = @content_language", connection)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ID
                ' Uses the same rule as GetBlogPostData: a LanguageID above zero wins, and
                ' otherwise the request language is used, so both methods look at the same
                ' language row.
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = IIf(LanguageID > 0, LanguageID, m_RequestInfo.ContentLanguage)
                connection.Open()
                Dim reader As SqlDataReader = cmd.ExecuteReader()
                If reader.Read Then
                    content_status = EkFunctions.ReadDbString(reader("content_status"))
                End If
                Return content_status
            End Using
        End Using
        Return content_status
    End Function

    ''' <summary>
    ''' Calls the stored procedure blog_GetPostDates for a blog and language. Each returned row's
    ''' year, month and day columns become one Date, kept in reader order.
    ''' </summary>
    Public Function GetBlogPostDates(ByVal blogId As Long, ByVal languageId As Integer) As List(Of Date)
        Const PROCNAME As String = "blog_GetPostDates"
        Dim result As New List(Of Date)

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            connection.Open()

            Using cmd As SqlCommand = connection.CreateCommand()

                cmd.CommandText = PROCNAME
                cmd.CommandType = CommandType.StoredProcedure

                ' The parameter names here have no "@" prefix and are passed to
                ' SqlDbParameter.SqlInParameter with explicit DbTypes and byte sizes (8 for Int64,
                ' 4 for Int32).
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("blogId", blogId, DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageId", languageId, DbType.Int32, 4))

                Using reader As SqlDataReader = cmd.ExecuteReader()

                    While reader.Read

                        Dim Year As Integer = EkFunctions.ReadDbWholeNumber(reader("year"))
                        Dim Month As Integer = EkFunctions.ReadDbWholeNumber(reader("month"))
                        Dim Day As Integer = EkFunctions.ReadDbWholeNumber(reader("day"))

                        ' The Date constructor throws ArgumentOutOfRangeException if a row holds
                        ' an impossible combination, such as month 13 or day 31 in April.
                        result.Add(New Date(Year, Month, Day))
                    End While
                End Using

            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Lists the metadata types a new blog post can use, in the request's language, without any
    ''' stored values. Each item carries only ObjectType and MetaTypeID, matching the first two keys
    ''' of GetBlogPostData's items.
    ''' </summary>
    Function GetBlankBlogPostData() As Collection
        Dim strSql As String
        Dim objMetadataItem As Collection = New Collection
        Dim objMetadataCollection As Collection = New Collection
        strSql = "SELECT meta_type_id, object_type "
        strSql &= "FROM metadata_type "
        strSql &= "WHERE object_type IN (select id from dbo.splitid(@object_types, ',')) "
        strSql &= "AND meta_language = @meta_language "

        Using con As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As SqlCommand = New SqlCommand(strSql, con)
                cmd.Parameters.Add("@meta_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                cmd.Parameters.Add("@object_types", SqlDbType.NVarChar).Value = ObjectType_t.BlogPost & "," & ObjectType_t.MetadataTypeArticleBlogPost & "," & ObjectType_t.MetadataTypeArticleBlog & "," & ObjectType_t.MetadataTypeArticle
                con.Open()
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read
                        objMetadataItem = New Collection
                        objMetadataItem.Add(CLng(dr("object_type")), "ObjectType")
                        objMetadataItem.Add(CLng(dr("meta_type_id")), "MetaTypeID")
                        objMetadataCollection.Add(objMetadataItem)
                    End While
                    Return objMetadataCollection
                End Using
            End Using
        End Using
    End Function

    Function GetBlogData(ByVal blogID As Long) As Collection
        Dim strSql As StringBuilder = New StringBuilder()
        Dim objBlogCollection As Collection = New Collection
        Dim id As Long = 0

        id = blogID

        ' Content rows in this folder are moved from content_type 1 to 3 when the folder has
        ' folder_type 1, end_date_action is 1 and end_date is already past in UTC. This runs
        ' before the read, on every call.
        strSql.AppendLine("UPDATE c")
        strSql.AppendLine(" SET content_type = 3")
        strSql.AppendLine(" FROM content c")
        strSql.AppendLine(" INNER JOIN content_folder_tbl f on c.folder_id = f.folder_id ")
        strSql.AppendLine(" WHERE c.folder_id = @folder_id AND f.folder_type = 1")
        strSql.AppendLine(" AND content_type = 1")
        strSql.AppendLine(" AND end_date_action = 1")
        strSql.AppendLine(" AND end_date IS NOT NULL")
        strSql.AppendLine(" AND end_date <= GETUTCDATE()")

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As SqlCommand = New SqlCommand(strSql.ToString, connection)
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = id
                connection.Open()
                cmd.ExecuteNonQuery()

                ' The same command is reused for the SELECT. @folder_id stays bound, which is why
                ' the parameters are not cleared here.
                strSql = New StringBuilder()

                strSql.AppendLine("SELECT ")
                strSql.AppendLine("blog_id, blog_title, visibility, posts_visible, notify_url, enable_comments, moderate_comments, require_authentication, folder_id, categories ")
                strSql.AppendLine("FROM blogs_tbl ")
                strSql.AppendLine("WHERE folder_id = @folder_id")

                cmd.CommandText = strSql.ToString
                Using reader As SqlDataReader = cmd.ExecuteReader()

                    ' Only the first matching row is read. If no blog uses the folder, an empty
                    ' Collection is returned rather than Nothing.
                    If reader.Read() Then
                        ' VB Collection keys ignore case, so "blogtitle" can also be read as
                        ' "BlogTitle". Integer columns are stored as Long here, while UpdateBlog
                        ' reads them back with Convert.ToInt32 or CType.
                        objBlogCollection.Add(CLng(reader("blog_id")), "BlogID")
                        objBlogCollection.Add(EkFunctions.ReadDbString(reader("blog_title")), "blogtitle")
                        objBlogCollection.Add(CLng(reader("visibility")), "visibility")
                        objBlogCollection.Add(CLng(reader("posts_visible")), "postsvisible")
                        objBlogCollection.Add(EkFunctions.ReadDbString(reader("notify_url")), "notifyurl")
                        objBlogCollection.Add(CLng(reader("enable_comments")), "enablecomments")
                        objBlogCollection.Add(CLng(reader("moderate_comments")), "moderatecomments")
                        objBlogCollection.Add(CLng(reader("require_authentication")), "requireauthentication")
                        objBlogCollection.Add(CLng(reader("folder_id")), "folderid")
                        objBlogCollection.Add(EkFunctions.ReadDbString(reader("categories")), "categories")
                    End If
                    Return objBlogCollection
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the number of comments for blog posts
    ''' </summary>
    ''' <param name="blog_id">ID of blog to tally comments for</param>
    ''' <returns>Hashtable with content_id-language as keys and array with number of comments and content_language</returns>
    ''' <remarks>Records need not be Content Server approved to be counted.</remarks>
    Function TallyCommentsForBlogPosts(ByVal blog_id As Long) As Hashtable
        ' Counts task rows with task_type_id 12 and a state of Assigned or Active for each content
        ' item in the folder, grouped by content ID and language. The blog_id argument is bound as
        ' @folder_id.
        Dim strQuery As New StringBuilder
        Dim commentInfo As New Hashtable
        Dim result() As String

        strQuery.Append("SELECT content_id, content_language, COUNT(content_id) AS comment_total, SUM(state) AS comment_sum ")
        strQuery.Append("FROM tasks ")
        strQuery.Append("WHERE (content_id IN ")
        strQuery.Append("(SELECT content.content_id ")
        strQuery.Append("FROM content_folder_tbl INNER JOIN ")
        strQuery.Append("content ON content_folder_tbl.folder_id = content.folder_id ")
        strQuery.Append("WHERE (content_folder_tbl.folder_id = @folder_id))) AND (task_type_id = 12) ")

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = blog_id
                ' The language filter is added only when the request language is above zero.
                ' Otherwise every language is counted, with one entry per language. The string is
                ' built in order, so this clause must come before the state filter and GROUP BY.
                If (m_RequestInfo.ContentLanguage > 0) Then
                    strQuery.Append("AND (content_language = @content_language) ")
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                strQuery.Append("AND (state IN (select id from dbo.splitid(@states, ','))) ")
                strQuery.Append("GROUP BY content_id, content_language ")
                ' Sends the two TaskState values as one comma-separated string, which dbo.splitid
                ' expands for the IN clause.
                cmd.Parameters.Add("@states", SqlDbType.NVarChar).Value = EkEnumeration.TaskState.Assigned & "," & EkEnumeration.TaskState.Active
                cmd.CommandType = CommandType.Text
                cmd.CommandText = strQuery.ToString
                cmd.Connection = connection
                connection.Open()
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    While dr.Read
                        ' ReDim creates a new array for each row, so every Hashtable entry owns
                        ' its own array. Indexes 0 to 2 hold the count, the sum of state and the
                        ' language.
                        ReDim result(3)
                        result(0) = CStr(dr("comment_total"))
                        result(1) = CStr(dr("comment_sum"))
                        result(2) = CStr(dr("content_language"))
                        ' Keys have the form content_id & "-" & content_language. For example,
                        ' content 42 in language 1 gives "42-1". GROUP BY makes each pair unique,
                        ' so Hashtable.Add does not meet a duplicate key.
                        commentInfo.Add((dr("content_id") & "-" & dr("content_language")), result)
                    End While
                End Using
            End Using
        End Using

        Return commentInfo

    End Function

#End Region

    ''' <summary>
    ''' Loads every blog_roll_tbl row for the blog into a BlogRoll, in the order the reader returns
    ''' them. This is the read side of what UpdateBlog writes.
    ''' </summary>
    Function GetBlogRoll(ByVal blog_id As Long) As Jallavik.Cms.BlogRoll
        Dim strBlog As New Text.StringBuilder
        ' Starts as a zero-length array so Items is an empty array, never Nothing, when the blog
        ' has no roll entries.
        Dim arBlogRoll As Jallavik.Cms.BlogRollItem() = Array.CreateInstance(GetType(Jallavik.Cms.BlogRollItem), 0)
        Dim arList As New ArrayList
        Dim objBlogRoll As New Jallavik.Cms.BlogRoll

        strBlog.Append("SELECT")
        strBlog.Append(" blog_roll_id, url, link_name, short_description, relationship")
        strBlog.Append(" FROM")
        strBlog.Append(" blog_roll_tbl")
        strBlog.Append(" WHERE")
        strBlog.Append(" blog_id = @blog_id")

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(strBlog.ToString, connection)
                cmd.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = blog_id
                cmd.CommandType = CommandType.Text
                connection.Open()

                Using rr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Dim objBlogRollItem As Jallavik.Cms.BlogRollItem
                    While rr.Read()
                        objBlogRollItem = New Jallavik.Cms.BlogRollItem
                        objBlogRollItem.ID = Convert.ToInt64(rr("blog_roll_id"))
                        objBlogRollItem.LinkName = EkFunctions.ReadDbString(rr("link_name"))
                        objBlogRollItem.Relationship = EkFunctions.ReadDbString(rr("relationship"))
                        objBlogRollItem.ShortDescription = EkFunctions.ReadDbString(rr("short_description"))
                        objBlogRollItem.URL = EkFunctions.ReadDbString(rr("url"))
                        arList.Add(objBlogRollItem)
                    End While

                    If (arList.Count > 0) Then
                        ' ArrayList.ToArray with the element type builds a typed BlogRollItem
                        ' array. Otherwise the result would be an Object array.
                        arBlogRoll = arList.ToArray(GetType(Jallavik.Cms.BlogRollItem))
                    End If

                    objBlogRoll.Items = arBlogRoll
                    Return objBlogRoll
                End Using
            End Using
        End Using
    End Function
End Class
