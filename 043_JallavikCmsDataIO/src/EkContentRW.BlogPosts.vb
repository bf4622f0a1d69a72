' Reads and writes blog data for the content layer. It creates four metadata types for each
' language: "Blog Tags", "Blog Categories", "Blog TrackBack" and "Blog Pingback". It finds which
' languages already have all four, and it reads post categories, post year and month lists, and
' full post records with their comments. The metadata methods run parameterised SQL text on their
' own SqlConnection, while the post reads use the base class's connection and command helpers with
' named stored procedures. The values the metadata rows describe are read back by matching rules:
' category values are entity-decoded and split on ';', and pingback values are read as Yes/No
' text.
Imports System.Collections.Generic
Imports System.Text
Imports System.Linq
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.CompilerServices
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework.Workarea
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.BusinessObjects.Context
Imports Jallavik.Cms.Common.Interfaces
Imports System.Data.SqlClient
Imports Jallavik.Cms.Interfaces.Extensibility
Imports Jallavik.Cms.Extensibility.Content
Imports Jallavik.Cms.BusinessObjects.Extensibility.Context
Imports Jallavik.Cms.Extensibility.Taxonomy
Imports Jallavik.Cms.Interfaces.Extensibility.Events
Imports Jallavik.Cms.Framework.Extensibility.Events
Imports StatusChangedEventArgs = Jallavik.Cms.Extensibility.Content.StatusChangedEventArgs
Imports PreDeleteEventArgs = Jallavik.Cms.Extensibility.Content.PreDeleteEventArgs
Imports Jallavik.Cms.Organization
Imports System.Data.Common


Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Inserts the four blog metadata_type rows for one language, then clears the cached
    ''' metadata-type list. A LanguageID of zero or less inserts nothing, but the cache is still
    ''' invalidated.
    ''' </summary>
    Public Sub AddBlogMetaDataForLang(ByVal LanguageID As Int32)
        Dim strSQL As String = ""
        Dim MetaID As Int64 = 0
        If (LanguageID > 0) Then
            ' The id for each row comes from GetTableMaxID, which is called again before every
            ' insert. Each later call therefore runs after the previous row is already written.
            MetaID = Me.GetTableMaxID("metadata_type", 1)

            ' One INSERT text serves all four rows; only the parameter values change between
            ' executions of the same command.
            strSQL = "insert into metadata_type(meta_type_id,meta_name,meta_name_title,meta_default,meta_required,meta_tag_type,meta_editable,meta_separator,"
            strSQL += "meta_case_sensitive,meta_remove_dups,meta_allow_search,meta_display,selectable_only,allow_multi,meta_selectabletext,"
            strSQL += "meta_language,object_type,meta_display_ee) values( "
            strSQL += "@meta_type_id, @meta_name, @meta_name_title, @meta_default, @meta_required, @meta_tag_type, @meta_editable, @meta_separator,"
            strSQL += "@meta_case_sensitive,@meta_remove_dups,@meta_allow_search,@meta_display,@selectable_only,@allow_multi,@meta_selectabletext,"
            strSQL += "@meta_language,@object_type,@meta_display_ee)"


            ' All four inserts share this one connection, opened once below, and they run outside
            ' a transaction. If a later insert throws, the rows written before it stay in the
            ' table.
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(strSQL, connection)
                    'Add Blog Tags 
                    command.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaID
                    ' The parameter sizes match their values: meta_default is declared with length
                    ' 1 for an empty string here, and with length 2 for the pingback's "No".
                    command.Parameters.Add("@meta_name", SqlDbType.NVarChar, 255).Value = "Blog Tags"
                    command.Parameters.Add("@meta_name_title", SqlDbType.NVarChar, 255).Value = "text"
                    command.Parameters.Add("@meta_default", SqlDbType.NVarChar, 1).Value = ""
                    command.Parameters.Add("@meta_required", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_tag_type", SqlDbType.Int).Value = 100
                    command.Parameters.Add("@meta_editable", SqlDbType.Int).Value = -1
                    ' ';' is the separator stored for every row. The category reader in this class
                    ' splits stored values on the same character.
                    command.Parameters.Add("@meta_separator", SqlDbType.NVarChar, 1).Value = ";"
                    command.Parameters.Add("@meta_case_sensitive", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_remove_dups", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_allow_search", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_display", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@selectable_only", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@allow_multi", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_selectabletext", SqlDbType.NVarChar, -1).Value = ""
                    command.Parameters.Add("@meta_language", SqlDbType.Int).Value = LanguageID
                    ' Each of the four rows gets a different object_type: 11, 12, 13 and 14 in
                    ' insertion order. FindBlogMetaData and GetPostDataForBlog tell the rows apart
                    ' by object_type rather than by name.
                    command.Parameters.Add("@object_type", SqlDbType.Int).Value = 11
                    ' meta_display_ee is stored as a database NULL rather than as a number.
                    command.Parameters.Add("@meta_display_ee", SqlDbType.Int).Value = DBNull.Value

                    connection.Open()
                    command.ExecuteNonQuery()
                    ' The parameters are cleared so the next row can add the same parameter names
                    ' again on the reused command.
                    command.Parameters.Clear()

                    'Add Blog Categories 
                    MetaID = Me.GetTableMaxID("metadata_type", 1)
                    command.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaID
                    command.Parameters.Add("@meta_name", SqlDbType.NVarChar, 255).Value = "Blog Categories"
                    command.Parameters.Add("@meta_name_title", SqlDbType.NVarChar, 255).Value = "select"
                    command.Parameters.Add("@meta_default", SqlDbType.NVarChar, 1).Value = ""
                    command.Parameters.Add("@meta_required", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_tag_type", SqlDbType.Int).Value = 100
                    command.Parameters.Add("@meta_editable", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_separator", SqlDbType.NVarChar, 1).Value = ";"
                    command.Parameters.Add("@meta_case_sensitive", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_remove_dups", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_allow_search", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_display", SqlDbType.Int).Value = -1
                    ' Unlike tags and trackback, categories set selectable_only and allow_multi to
                    ' -1 and use the "select" title.
                    command.Parameters.Add("@selectable_only", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@allow_multi", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_selectabletext", SqlDbType.NVarChar, -1).Value = ""
                    command.Parameters.Add("@meta_language", SqlDbType.Int).Value = LanguageID
                    command.Parameters.Add("@object_type", SqlDbType.Int).Value = 12
                    command.Parameters.Add("@meta_display_ee", SqlDbType.Int).Value = DBNull.Value
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()

                    'Add Blog TrackBack 
                    MetaID = Me.GetTableMaxID("metadata_type", 1)
                    command.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaID
                    command.Parameters.Add("@meta_name", SqlDbType.NVarChar, 255).Value = "Blog TrackBack"
                    command.Parameters.Add("@meta_name_title", SqlDbType.NVarChar, 255).Value = "text"
                    command.Parameters.Add("@meta_default", SqlDbType.NVarChar, 1).Value = ""
                    command.Parameters.Add("@meta_required", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_tag_type", SqlDbType.Int).Value = 100
                    command.Parameters.Add("@meta_editable", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_separator", SqlDbType.NVarChar, 1).Value = ";"
                    command.Parameters.Add("@meta_case_sensitive", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_remove_dups", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_allow_search", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_display", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@selectable_only", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@allow_multi", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_selectabletext", SqlDbType.NVarChar, -1).Value = ""
                    command.Parameters.Add("@meta_language", SqlDbType.Int).Value = LanguageID
                    command.Parameters.Add("@object_type", SqlDbType.Int).Value = 13
                    command.Parameters.Add("@meta_display_ee", SqlDbType.Int).Value = DBNull.Value
                    command.ExecuteNonQuery()
                    command.Parameters.Clear()

                    'Add Blog Pingback 
                    MetaID = Me.GetTableMaxID("metadata_type", 1)
                    command.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = MetaID
                    command.Parameters.Add("@meta_name", SqlDbType.NVarChar, 255).Value = "Blog Pingback"
                    ' The pingback row is the only one with a non-empty default ("No") and a
                    ' selectable list. Chr(59) is ';', so the list text is "No;Yes", split by the
                    ' same separator as the other rows. GetPostDataForBlog reads pingback values
                    ' with a Yes/No conversion.
                    command.Parameters.Add("@meta_name_title", SqlDbType.NVarChar, 255).Value = "boolean"
                    command.Parameters.Add("@meta_default", SqlDbType.NVarChar, 2).Value = "No"
                    command.Parameters.Add("@meta_required", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_tag_type", SqlDbType.Int).Value = 100
                    command.Parameters.Add("@meta_editable", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@meta_separator", SqlDbType.NVarChar, 1).Value = ";"
                    command.Parameters.Add("@meta_case_sensitive", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_remove_dups", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_allow_search", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_display", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@selectable_only", SqlDbType.Int).Value = -1
                    command.Parameters.Add("@allow_multi", SqlDbType.Int).Value = 0
                    command.Parameters.Add("@meta_selectabletext", SqlDbType.NVarChar, -1).Value = "No" + Chr(59) + "Yes"
                    command.Parameters.Add("@meta_language", SqlDbType.Int).Value = LanguageID
                    command.Parameters.Add("@object_type", SqlDbType.Int).Value = 14
                    command.Parameters.Add("@meta_display_ee", SqlDbType.Int).Value = DBNull.Value
                    command.ExecuteNonQuery()

                End Using
            End Using
        End If
        'Clear Cache
        If (EkFunctions.IsContextValid()) Then
            ' Invalidating this cache key makes the next metadata-type lookup reload from the
            ' table and pick up the new rows. It runs only when a valid context exists.
            Jallavik.Cms.Common.Cache.RequestCache(Of Microsoft.VisualBasic.Collection).Invalidate("urn:Jallavik.EkContentRW.GetMetadataTypes")
        End If



    End Sub

    ''' <summary>
    ''' Returns the languages from languageList that already have rows of all four blog object
    ''' types. A caller can use this to decide where AddBlogMetaDataForLang still needs to run.
    ''' </summary>
    Public Function FindBlogMetaData(ByVal languageList As List(Of Integer)) As Integer()
        Dim i As Integer

        Dim aryLanguages As List(Of String) = New List(Of String)
        Dim datasTaxanomyLanguageList As String = ""

        For i = 0 To languageList.Count - 1
            aryLanguages.Add(CStr(languageList(i)))
        Next
        ' The languages become one comma-separated string; for example, the list {1, 3} becomes
        ' "1,3". The same string is bound to all four language parameters.
        datasTaxanomyLanguageList = Join(aryLanguages.ToArray(), ",")

        'for each Language check if the Blog Tag,Categories,TrackBack and PingBack meta data exists
        Dim sbSQL As New StringBuilder
        ' Declared with upper bound -1, so when no language qualifies the method returns an empty
        ' array, not Nothing.
        Dim aryReturnLanguages(-1) As Int32
        Dim arReturnLanguages As New ArrayList()

        sbSQL.Append("Select ")
        sbSQL.Append(vbTab & "m1.meta_language ")
        sbSQL.Append("from  ")
        sbSQL.Append(vbTab & "metadata_type m1 inner join ")
        ' The four-way self-join on meta_language keeps a language only if each alias m1 to m4
        ' finds a row. Each alias is limited to one blog object type in the WHERE clause, so a
        ' language missing any of the four types drops out.
        sbSQL.Append(vbTab & "metadata_type m2 on m1.meta_language = m2.meta_language inner join ")
        sbSQL.Append(vbTab & "metadata_type m3 on m2.meta_language = m3.meta_language inner join ")
        sbSQL.Append(vbTab & "metadata_type m4 on m3.meta_language = m4.meta_language ")

        sbSQL.Append("where  ")
        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)

            Using command2 As New SqlCommand

                ' The object type values are written into the SQL text, while the language list is
                ' passed as a parameter and split into ids by dbo.splitid.
                sbSQL.Append(vbTab & "m1.object_type = " & CType(ObjectType.BlogTags, String) & " and m1.meta_language in (select id from dbo.splitid(@taglanguages, ','))" & " and m1.meta_type_id > -1 ")
                sbSQL.Append(vbTab & "and ")
                sbSQL.Append(vbTab & "m2.object_type = " & CType(ObjectType.BlogCategories, String) & " and m2.meta_language in (select id from dbo.splitid(@categorieslanguages, ','))" & " and m2.meta_type_id > -1 ")
                sbSQL.Append(vbTab & "and ")
                sbSQL.Append(vbTab & "m3.object_type = " & CType(ObjectType.BlogTrackback, String) & " and m3.meta_language in (select id from dbo.splitid(@trackbacklanguages, ','))" & " and m3.meta_type_id > -1 ")
                sbSQL.Append(vbTab & "and ")
                sbSQL.Append(vbTab & "m4.object_type = " & CType(ObjectType.BlogPingback, String) & " and m4.meta_language in (select id from dbo.splitid(@pinglanguages, ','))" & " and m4.meta_type_id > -1 ")

                command2.Parameters.Add("@taglanguages", SqlDbType.NVarChar).Value = datasTaxanomyLanguageList
                command2.Parameters.Add("@categorieslanguages", SqlDbType.NVarChar).Value = datasTaxanomyLanguageList
                command2.Parameters.Add("@trackbacklanguages", SqlDbType.NVarChar).Value = datasTaxanomyLanguageList
                command2.Parameters.Add("@pinglanguages", SqlDbType.NVarChar).Value = datasTaxanomyLanguageList

                command2.CommandType = CommandType.Text
                command2.CommandText = sbSQL.ToString()

                command2.Connection = connection

                connection.Open()
                Using dataReader As SqlDataReader = command2.ExecuteReader()
                    While dataReader.Read()
                        ' The join returns one row per combination of matching rows. A language
                        ' with more than one row of any of the four types is added once per
                        ' combination, so the result can hold the same language more than once.
                        arReturnLanguages.Add(EkFunctions.ReadDbWholeNumber(dataReader.Item("meta_language")))
                    End While
                End Using
            End Using
        End Using
        If arReturnLanguages.Count > 0 Then
            ' ArrayList.ToArray with GetType(Integer) builds a typed Integer array, which the
            ' CType cast needs.
            aryReturnLanguages = CType(arReturnLanguages.ToArray(GetType(Integer)), Integer())
        End If
        Return aryReturnLanguages
    End Function

    ''' <summary>
    ''' Returns the category names stored for one content item in the request's language. The
    ''' categories are read from its content_meta_tbl row whose metadata type is the blog-categories
    ''' type.
    ''' </summary>
    Public Function GetBlogPostCategoryForContent(ByVal contentId As Long) As String()
        Dim strResult As String = ""
        Dim strSQL As String
        ' The nolock hints read without waiting on locks held by writers.
        strSQL = "select cm.meta_value from content_meta_tbl cm with(nolock) join  metadata_type m  with(nolock) on "
        strSQL += "(cm.meta_type_id = m.meta_type_id and m.object_type=" & CType(ObjectType.BlogCategories, Integer) & ") join content c  with(nolock) on "
        strSQL += "(cm.content_id=c.content_id and cm.content_language=c.content_language) left outer join users u on "
        strSQL += "c.user_id = u.user_id where c.content_id=@content_id and c.content_language=@content_language"

        Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSQL, connection)
                ' The request's content language is used only when it is positive; otherwise the
                ' default content language is bound.
                If (m_RequestInfo.ContentLanguage > 0) Then
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                Else
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.DefaultContentLanguage
                End If

                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentId
                command.CommandType = CommandType.Text

                connection.Open()
                ' ExecuteScalar returns only the first column of the first row. If no row matches
                ' it returns Nothing, which Convert.ToString turns into an empty string, so the
                ' split below gives a one-element array.
                strResult = System.Convert.ToString(command.ExecuteScalar())
                ' Entities are decoded before the split because the encoded forms end in the
                ' same ';' that separates categories. For example, "A&gt;B;C" becomes "A>B;C"
                ' and then {"A>B", "C"}. Splitting first would give {"A&gt", "B", "C"}.
                strResult = strResult.Replace("&#39;", "'").Replace("&quot;", """").Replace("&gt;", ">").Replace("&lt;", "<")
            End Using
        End Using

        ' Chr(59) is ';', the same separator AddBlogMetaDataForLang stores on the metadata rows.
        Return strResult.Split(Chr(59))
    End Function
    ''' <summary>
    ''' Returns one Date per row from cms_BLOG_getPostYears for the blog and language. Each Date is
    ''' January 1 of the row's year, so only its Year part carries data.
    ''' </summary>
    Public Function GetPostYears(ByVal blogID As Int64, ByVal LangID As Int32) As List(Of Date)
        Dim retvals As New List(Of Date)
        Using conn As DbConnection = MyBase.GetDBConnection()
            Using cmd As DbCommand = MyBase.GetDBCommand(conn, "cms_BLOG_getPostYears")
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("blogID", blogID, DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("LangID", LangID, DbType.Int32, 4))
                conn.Open()
                ' CommandBehavior.CloseConnection closes the connection as soon as the reader is
                ' disposed, before the outer Using disposes it.
                Using reader As DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                    While reader.Read()
                        Dim year As Integer = EkFunctions.ReadDbWholeNumber(reader("year"))
                        ' A year outside the range Date accepts makes this constructor throw,
                        ' which ends the read.
                        retvals.Add(New Date(year, 1, 1))
                    End While
                End Using
            End Using
        End Using
        Return retvals
    End Function
    ''' <summary>
    ''' Returns one Date per row from cms_BLOG_getPostMonths: day 1 of the row's month and year.
    ''' Only the year and month of each value carry data.
    ''' </summary>
    Public Function GetPostMonths(ByVal blogID As Int64, ByVal LangID As Int32) As List(Of Date)
        Dim retvals As New List(Of Date)
        Using conn As DbConnection = MyBase.GetDBConnection()
            Using cmd As DbCommand = MyBase.GetDBCommand(conn, "cms_BLOG_getPostMonths")
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("blogID", blogID, DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("LangID", LangID, DbType.Int32, 4))
                conn.Open()
                Using reader As DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                    While reader.Read()
                        Dim month As Integer = EkFunctions.ReadDbWholeNumber(reader("month"))
                        Dim year As Integer = EkFunctions.ReadDbWholeNumber(reader("year"))
                        ' New Date throws if the month column is outside 1 to 12.
                        retvals.Add(New Date(year, month, 1))
                    End While
                End Using
            End Using
        End Using
        Return retvals
    End Function
    ''' <summary>
    ''' Builds one BlogPostData per post in a blog folder and language, with the post's comments,
    ''' creator name, tags, categories, trackback URL and pingback flag. Everything is loaded from
    ''' the cms_getblogpost result sets in one round trip.
    ''' </summary>
    Public Function GetPostDataForBlog(ByVal blog_id As Int64, ByVal languageId As Int32) As BlogPostData()
        Dim AryBlogData As List(Of BlogPostData) = New List(Of BlogPostData)
        Dim ds As New DataSet
        Dim i, j, MetaType As Int32
        Dim iContentId As Long = 0
        Dim dv As DataView = Nothing
        Dim ek_blogdata As BlogPostData = Nothing
        Dim arrCategories() As String
        Dim iContentLanguage As Int32 = 0

        Using conn As DbConnection = MyBase.GetDBConnection()
            Using cmd As DbCommand = MyBase.GetDBCommand(conn, "cms_getblogpost")
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("folderid", blog_id, DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))
                conn.Open()
                ' The adapter fills every result set into ds. The code below reads post metadata
                ' from Tables(0) and comments from Tables(1).
                Dim adapter As DbDataAdapter = Provider.CreateDataAdapter()
                adapter.SelectCommand = cmd
                adapter.Fill(ds)
            End Using
        End Using

        'Get the Blog Tags,Categories,TrackBack and PingBack for this
        If ((ds.Tables Is Nothing) = False) Then
            'Get the Tags and Categories
            If (ds.Tables(0).Rows.Count > 0) Then
                ' One DataView over the comments table is reused for every post; only its
                ' RowFilter changes per post.
                dv = ds.Tables(1).DefaultView
                ' Tables(0) is read four rows at a time, one block per post. The rows at i to i+3
                ' are checked for the tags, categories, trackback and pingback object types in
                ' that order. The row count must be a multiple of four, or the Rows(i + n) reads
                ' run past the end and throw.
                For i = 0 To ds.Tables(0).Rows.Count - 1 Step 4
                    ' The post id, language and creator fields come from the first row of each
                    ' block.
                    iContentId = EkFunctions.ReadDbLongNumber(ds.Tables(0).Rows(i).Item("content_id"))
                    iContentLanguage = EkFunctions.ReadDbWholeNumber(ds.Tables(0).Rows(i).Item("content_language"))
                    MetaType = EkFunctions.ReadDbWholeNumber(ds.Tables(0).Rows(i).Item("object_type"))
                    ek_blogdata = New BlogPostData()

                    ek_blogdata.Id = iContentId
                    ek_blogdata.PostID = iContentId
                    ek_blogdata.Language = iContentLanguage

                    Dim cList As New List(Of Jallavik.Cms.BlogComment)
                    'changes made as previous one does not sort correctly
                    dv.RowFilter = " content_id = " & iContentId.ToString() & " AND content_language = " & iContentLanguage
                    For j = 0 To dv.Count - 1
                        Dim comment As New Jallavik.Cms.BlogComment
                        Dim userid As Long = 0

                        comment.DateCreated = EkFunctions.ReadDbDate(dv(j)("date_created"))
                        comment.Title = EkFunctions.ReadDbString(dv(j)("task_title"))
                        comment.ID = EkFunctions.ReadDbLongNumber(dv(j)(m_cstrTblTasks_ColTaskID))
                        comment.Message = EkFunctions.ReadDbString(dv(j)("description"))

                        'If user id= 0 then it is anonymous. If user id = 999999999 then it is deleted.
                        userid = EkFunctions.ReadDbLongNumber(dv(j)("user_id"))
                        ' For anonymous or deleted commenters, the name comes from the comment
                        ' row's own display_name column rather than from the user account columns.
                        If userid = 0 Or userid = EkConstants.BuiltIn Then
                            comment.DisplayName = EkFunctions.ReadDbString(EkFunctions.ReadDbString(dv(j)("display_name")))
                        Else
                            comment.DisplayName = EkFunctions.ReadDbString(EkFunctions.ReadDbString(dv(j)("u_display_name")))
                            ' A blank account display name falls back to "first last"; if both are
                            ' blank too, the name is a single space.
                            If Trim(comment.DisplayName) = "" Then
                                comment.DisplayName = EkFunctions.ReadDbString(EkFunctions.ReadDbString(dv(j)("first_name"))) + " " + EkFunctions.ReadDbString(EkFunctions.ReadDbString(dv(j)("last_name")))
                            End If
                        End If
                        comment.Email = EkFunctions.ReadDbString(EkFunctions.ReadDbString(dv(j)("email")))
                        comment.URI = EkFunctions.ReadDbString(EkFunctions.ReadDbString(dv(j)("uri")))

                        ' The BuiltIn id is never passed on; the comment reports UserID 0 instead,
                        ' the same as an anonymous commenter.
                        If userid = EkConstants.BuiltIn Then
                            comment.UserID = 0
                        Else
                            comment.UserID = EkFunctions.ReadDbLongNumber(dv(j)("user_id"))
                        End If
                        comment.PostID = iContentId

                        cList.Add(comment)
                    Next
                    ek_blogdata.Comments = cList.ToArray()

                    ek_blogdata.CreatorDisplayName = EkFunctions.ReadDbString(ds.Tables(0).Rows(i).Item("display_name"))
                    ek_blogdata.CreatorFName = EkFunctions.ReadDbString(ds.Tables(0).Rows(i).Item("first_name"))
                    ek_blogdata.CreatorLName = EkFunctions.ReadDbString(ds.Tables(0).Rows(i).Item("last_name"))

                    ' The creator name falls back to first and last name the same way the comment
                    ' names do.
                    If (Trim(ek_blogdata.CreatorDisplayName) = "") Then
                        ek_blogdata.CreatorDisplayName = ek_blogdata.CreatorFName + " " + ek_blogdata.CreatorLName
                    End If

                    ' Each field is filled only when its row has the expected object type. If a
                    ' row in the block has a different type, that field is left at its default and
                    ' the block is still consumed.
                    If (MetaType = ObjectType.BlogTags) Then
                        ek_blogdata.Tags = EkFunctions.ReadDbString(ds.Tables(0).Rows(i).Item("meta_value"))
                    End If

                    MetaType = EkFunctions.ReadDbWholeNumber(ds.Tables(0).Rows(i + 1).Item("object_type"))
                    If (MetaType = ObjectType.BlogCategories) Then
                        ' The same entity decoding and ';' split as GetBlogPostCategoryForContent.
                        ' For example, "A&lt;B;C" becomes {"A<B", "C"}.
                        arrCategories = Split(EkFunctions.ReadDbString(ds.Tables(0).Rows(i + 1).Item("meta_value")).Replace("&#39;", "'").Replace("&quot;", """").Replace("&gt;", ">").Replace("&lt;", "<"), Chr(59))
                        ek_blogdata.Categories = arrCategories
                    End If

                    MetaType = EkFunctions.ReadDbWholeNumber(ds.Tables(0).Rows(i + 2).Item("object_type"))
                    If (MetaType = ObjectType.BlogTrackback) Then
                        ek_blogdata.TrackBackURL = EkFunctions.ReadDbString(ds.Tables(0).Rows(i + 2).Item("meta_value"))
                    End If

                    MetaType = EkFunctions.ReadDbWholeNumber(ds.Tables(0).Rows(i + 3).Item("object_type"))
                    If (MetaType = ObjectType.BlogPingback) Then
                        ' The pingback value is read as Yes/No text, which matches the "No;Yes"
                        ' choices and the "No" default set in AddBlogMetaDataForLang.
                        ek_blogdata.Pingback = EkFunctions.GetBoolFromYesNo(EkFunctions.ReadDbString(ds.Tables(0).Rows(i + 3).Item("meta_value")))
                    End If
                    AryBlogData.Add(ek_blogdata)
                Next
            End If
        End If
        ' If Tables(0) has no rows, the result is an empty array.
        Return AryBlogData.ToArray()
    End Function
    ''' <summary>
    ''' Loads the blog posts whose ids are in PostIdList for one language, in one stored-procedure
    ''' call.
    ''' </summary>
    Public Function GetBlogPosts(ByVal PostIdList As List(Of Long), ByVal languageId As Int32) As BlogPostData()
        Dim sPostList As String = String.Empty
        Dim ds As New DataSet


        For Each postId As Long In PostIdList
            ' The ids are joined into comma-separated text. For example, {5, 7} builds "5,7," and
            ' the trailing comma is trimmed below to give "5,7". An empty list leaves an empty
            ' string.
            sPostList = String.Concat(sPostList, postId.ToString, ",")
        Next
        sPostList = sPostList.TrimEnd(",".ToCharArray)

        Using conn As DbConnection = MyBase.GetDBConnection()
            Using cmd As DbCommand = MyBase.GetDBCommand(conn, "Cms_GetBlogPostFromList")
                ' The id list is sent as one string parameter declared with size 10000.
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@PostIdList", sPostList, DbType.String, 10000))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))

                conn.Open()
                Dim adapter As DbDataAdapter = Provider.CreateDataAdapter()
                adapter.SelectCommand = cmd
                adapter.Fill(ds)

            End Using
        End Using

        ' Turning the filled result sets into BlogPostData objects is left to
        ' GetPostDataFromDataset.
        Return GetPostDataFromDataset(ds)
    End Function

End Class
