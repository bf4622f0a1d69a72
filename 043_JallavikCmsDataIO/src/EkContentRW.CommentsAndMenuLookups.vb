' Data-access methods for comments attached to a referenced item and for looking up menus, all
' reading and writing SQL tables through ADO.NET commands. Comments are read with a parameterized
' join whose sort clause is built from a caller-supplied string, added and deleted through stored
' procedures, and updated with a direct UPDATE. Menu lookups test whether a title is already used,
' find the menu that holds a menu as an item, and load one menu row into a keyed Collection,
' optionally with its de-duplicated items. GetAllComments, DoesMenuTitleExist and GetMenuByID
' first call EnsureValidLanguage and return an empty or False result when it fails. Caught
' exceptions are handed to EkException.ThrowException.
#Region "Imports statements"

Imports Jallavik.Cms.Search.Expression
Imports Jallavik.Cms.Common
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Text
Imports Jallavik.Cms.BusinessObjects.Synchronization
Imports Jallavik.Cms
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Search.QueryLogic
Imports Jallavik.Cms.Framework.Settings.TranslationService

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW
#Region "Declarations/Constructor"
#End Region

#Region "Comments"
    ''' <summary>
    ''' Returns a Collection holding one keyed Collection per comment row, with keys such as
    ''' COMMENT_ID, COMMENTS_TEXT and DATE_CREATED. The comment key is matched by RefId and RefType.
    ''' CommentKeyId -1 and CommentId 0 act as "any" values that leave out their filter.
    ''' </summary>
    Public Function GetAllComments(ByVal CommentKeyId As Int64, ByVal CommentId As Int64, ByVal RefId As Int64, ByVal RefType As String, ByVal UserId As Int64, OrderBy As String) As Collection
        Dim objCollection As New Collection
        Dim ReturnCollection As New Collection
        ' Default sort, kept when OrderBy is empty and restored when OrderBy fails the pattern
        ' check below.
        Dim SqlSortOrder As String = "comments_tbl.date_created DESC"

        Dim sqlCommentQuery As String = String.Empty
        Dim dr As DbDataReader = Nothing
        Try
            ' Without a valid content language the caller gets an empty collection and no query
            ' runs.
            If (Not EnsureValidLanguage()) Then
                Return ReturnCollection
            End If
            sqlCommentQuery = "SELECT commentkey_tbl.commentkey_id, commentkey_tbl.ref_id,commentkey_tbl.reference_language, comments_tbl.comment_id,comments_tbl.comment_text"
            sqlCommentQuery &= " , comments_tbl.user_id , comments_tbl.date_modified, comments_tbl.date_created,users.first_name,users.last_name"
            ' Comma-separated tables joined in the WHERE clause act as inner joins, so a comment
            ' whose user_id has no row in users is left out.
            sqlCommentQuery &= " FROM commentkey_tbl,comments_tbl ,users"

            sqlCommentQuery &= " WHERE commentkey_tbl.ref_id=@RefId AND commentkey_tbl.ref_type=@RefType"
            sqlCommentQuery &= " AND comments_tbl.user_id=users.user_id AND comments_tbl.commentkey_id=commentkey_tbl.commentkey_id "

            ' The @CommentKeyId clause is only added when CommentKeyId is not -1; the parameter is
            ' still added to the command further down.
            If CommentKeyId <> -1 Then
                sqlCommentQuery &= " AND commentkey_tbl.commentkey_id=@CommentKeyId"
            End If
            ' The @CommentId clause is only added when CommentId is not 0.
            If CommentId <> 0 Then
                sqlCommentQuery &= " AND comments_tbl.comment_id=@CommentId"
            End If
            If OrderBy IsNot Nothing AndAlso OrderBy <> "" Then
                OrderBy = OrderBy.Trim()
                ' Only the first space-separated token is used as the column, e.g. "date_created
                ' desc" gives "date_created"; the direction is worked out separately below.
                SqlSortOrder = OrderBy.Split(New Char() {" "c})(0)
                ' The token is concatenated straight into the SQL text, so it must be letters,
                ' underscores or "|", with at most one dotted prefix; anything else drops back to
                ' the default sort.
                If Not Regex.IsMatch(SqlSortOrder, "^[a-zA-Z|_]+(\.[a-zA-Z|_]+)?$") Then
                    SqlSortOrder = "comments_tbl.date_created DESC"
                Else
                    ' The direction comes from a case-insensitive search of the whole OrderBy
                    ' string, not just its second word: any "desc" gives DESC, otherwise ASC.
                    If OrderBy.ToLowerInvariant().Contains("desc") Then
                        SqlSortOrder = SqlSortOrder & " DESC"
                    Else
                        SqlSortOrder = SqlSortOrder & " ASC"
                    End If

                    ' A date_created sort without a comments_tbl prefix is qualified with that
                    ' table, e.g. "date_created desc" ends as "comments_tbl.date_created DESC".
                    If InStr(OrderBy.ToLowerInvariant(), "date_created") > 0 AndAlso Left(OrderBy, 12).ToLowerInvariant() <> "comments_tbl" Then
                        SqlSortOrder = "comments_tbl." & SqlSortOrder
                    End If
                End If
            End If
            sqlCommentQuery &= " ORDER By " & SqlSortOrder
            Using connection As DbConnection = Me.GetDBConnection()
                Using command As DbCommand = Me.GetDBCommand(connection, sqlCommentQuery.ToString())
                    command.CommandType = CommandType.Text

                    ' All four parameters are always added; the text only refers to @CommentKeyId
                    ' and @CommentId when their filters were appended above.
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@RefId", RefId, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@RefType", RefType, DbType.String, 30))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@CommentKeyId", CommentKeyId, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("@CommentId", CommentId, DbType.Int64, 8))

                    connection.Open()
                    dr = command.ExecuteReader()
                    While dr.Read()
                        ' Each row fills objCollection under fixed keys, so a new Collection is
                        ' needed for every row, since a second Add with the same key would throw.
                        objCollection.Add(Convert.ToInt64(dr("commentkey_id")), "COMMENTKEY_ID")
                        objCollection.Add(Convert.ToInt64(dr("comment_id")), "COMMENT_ID")
                        objCollection.Add(Convert.ToInt64(dr("ref_id")), "REF_ID")
                        objCollection.Add(CInt(dr("reference_language")), "REFERENCE_LANGUAGE")
                        objCollection.Add(EkFunctions.ReadDbString(dr("comment_text")), "COMMENTS_TEXT")
                        objCollection.Add(Convert.ToInt64(dr("user_id")), "USER_ID")
                        ' Both dates are passed through FormatDisplayDate with the valid content
                        ' language and the request user's time zone before they are stored.
                        objCollection.Add(EkFunctions.FormatDisplayDate(dr("date_modified"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DATE_MODIFIED")
                        objCollection.Add(EkFunctions.FormatDisplayDate(dr("date_created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DATE_CREATED")
                        objCollection.Add(EkFunctions.ReadDbString(dr("first_name")), "FIRST_NAME")
                        objCollection.Add(EkFunctions.ReadDbString(dr("last_name")), "LAST_NAME")

                        ReturnCollection.Add(objCollection)
                        ' Replaces the collection just added to the result so the next row starts
                        ' with no keys.
                        objCollection = New Collection
                    End While
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The reader is not in a Using block, so it is closed here whether the read finished
            ' or failed.
            MyBase.CloseReader(dr)
            objCollection = Nothing
        End Try
        Return (ReturnCollection)
    End Function

    Public Function AddComment(ByVal CommentKeyId As Int64, ByVal CommentId As Int64, ByVal RefId As Int64, ByVal RefType As String, ByVal UserId As Int64, ByVal CommentsText As String) As Int64
        Dim newKeyId As Int64
        Try
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_AddComment", connection)
                    command.CommandType = CommandType.StoredProcedure
                    connection.Open()


                    command.Parameters.Add("@ref_id", SqlDbType.BigInt).Value = RefId
                    command.Parameters.Add("@reference_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    command.Parameters.Add("@ref_type", SqlDbType.NChar).Value = RefType
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    ' Size -1 maps to nvarchar(max), so the parameter size does not limit the
                    ' comment length.
                    command.Parameters.Add("@comment_text", SqlDbType.NVarChar, -1).Value = CommentsText
                    command.Parameters.Add("@commentkey_id", SqlDbType.BigInt).Value = CommentKeyId
                    command.Parameters.Add("@newKeyId", SqlDbType.BigInt).Direction = ParameterDirection.Output

                    command.ExecuteNonQuery()
                    ' Output parameters are only filled once ExecuteNonQuery has run, so the value
                    ' is read after it.
                    newKeyId = Convert.ToInt64(command.Parameters("@newKeyId").Value)
                End Using
            End Using

            Return newKeyId
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Replaces a comment's text and stamps date_modified with the server's UTC time. It returns 0
    ''' once the statement runs, with no check of how many rows changed, so an unknown CommentId
    ''' also gives 0.
    ''' </summary>
    Public Function UpdateComment(ByVal CommentId As Int64, ByVal CommentsText As String) As Integer
        Dim sqlCommentQuery As String = ""
        Try

            sqlCommentQuery = "UPDATE comments_tbl set  comment_text = @comment_text, date_modified = GETUTCDATE() "
            sqlCommentQuery &= " WHERE comment_id = @comment_id"

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sqlCommentQuery, connection)
                    command.CommandType = CommandType.Text
                    connection.Open()
                    command.Parameters.Add("@comment_id", SqlDbType.BigInt).Value = CommentId
                    command.Parameters.Add("@comment_text", SqlDbType.NVarChar, -1).Value = CommentsText
                    command.ExecuteNonQuery()
                End Using
            End Using

            Return 0
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Deletes a comment through the cms_DeleteComment procedure and returns 0 once the call
    ''' completes; any other effects are decided by the procedure.
    ''' </summary>
    Public Function DeleteComment(ByVal CommentId As Int64) As Integer
        Try

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_DeleteComment", connection)
                    command.CommandType = CommandType.StoredProcedure
                    connection.Open()

                    command.Parameters.Add("@comment_id", SqlDbType.BigInt).Value = CommentId
                    command.ExecuteNonQuery()
                End Using
            End Using

            Return 0
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' True when a menu_tbl row with mnu_type 1 exists under ParentMenuID with this exact name in
    ''' the request's ContentLanguage. The language is always filtered here, even when it is -1.
    ''' </summary>
    Public Function IsSubmenuTitleExists(ByVal ParentMenuID As Int64, ByVal SubMenuTitle As String) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            Const sSql As String = "SELECT mnu_id FROM menu_tbl WHERE " _
            & "mnu_type = 1 AND parent_id = @parent_id AND content_language = " _
            & "@content_language  AND mnu_name = @mnu_name "

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = ParentMenuID
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = SubMenuTitle
                    connection.Open()
                    Using dataReader As SqlDataReader = command.ExecuteReader
                        ' Only existence matters, so reading the first row is enough.
                        If dataReader.Read Then
                            ReturnValue = True
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Looks up a menu by title and folder by calling GetMenuByID with WhereType "Title" and an ID
    ''' of 0. The arguments are reordered so that FolderID becomes FID and GetItems goes last.
    ''' </summary>
    Public Function GetChildMenuByTitle(ByVal MenuTitle As String, ByVal ReturnHTML As Integer, ByVal GetItems As Boolean, ByVal FolderID As Long) As Collection
        Try
            Return (Me.GetMenuByID("Title", MenuTitle, 0, ReturnHTML, FolderID, GetItems))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Only reached if ThrowException returns instead of throwing; the caller then gets an
        ' empty collection.
        Return (New Collection)
    End Function

    ''' <summary>
    ''' Returns the mnu_id of the menu_to_item_tbl row whose item_id is MenuId with item_type 4, or
    ''' 0 when there is none. With several such rows, only the first one read is used.
    ''' </summary>
    Public Function GetParentMenu(ByVal MenuId As Long) As Long
        Dim ParentMenuId As Long = 0
        Const sSql As String = "SELECT mnu_id FROM menu_to_item_tbl WHERE item_id= @item_id AND item_type=4"
        Try
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@item_id", SqlDbType.BigInt).Value = MenuId
                    connection.Open()
                    Using dataReader As SqlDataReader = command.ExecuteReader
                        If dataReader.Read Then
                            ParentMenuId = Convert.ToInt64(dataReader("mnu_id"))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ParentMenuId
    End Function

    ''' <summary>
    ''' True when a top-level menu (parent_id 0) with this name exists in the folder. It returns
    ''' False without querying when the language check fails.
    ''' </summary>
    Public Function DoesMenuTitleExist(title As String, folderID As Long) As Boolean
        Dim myReturnValue As Boolean = False
        Dim sqlMenuQuery As New StringBuilder()

        Try
            'ensure valid lang
            If (Not EnsureValidLanguage()) Then
                Return myReturnValue
            End If

            'verify menu title doesn't exist yet for menu parent.
            sqlMenuQuery.AppendLine("SELECT mnu_id ")
            ' AppendLine puts a line break after each fragment, so the clauses stay separated even
            ' where a fragment has no trailing space.
            sqlMenuQuery.AppendLine("FROM menu_tbl ")
            sqlMenuQuery.AppendLine("WHERE mnu_name = @mnu_name ")
            sqlMenuQuery.AppendLine("AND folder_id = @folder_id")

            ' Support all languages. Use the content language when available.
            If m_RequestInfo.ContentLanguage <> -1 Then
                sqlMenuQuery.AppendLine("AND content_language = @content_language")
            End If

            sqlMenuQuery.AppendLine("AND parent_id = 0 ")

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sqlMenuQuery.ToString(), connection)
                    command.CommandType = CommandType.Text

                    command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = title
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderID
                    ' The parameter is added under the same condition as its clause, so the text
                    ' and the parameters stay in step.
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If

                    connection.Open()

                    Using dataReader As SqlDataReader = command.ExecuteReader
                        If dataReader.Read Then
                            myReturnValue = True
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return myReturnValue
    End Function
    ''' <summary>
    ''' Loads one menu row into a Collection keyed by names such as MenuID, MenuTitle and
    ''' ParentMenuId. The row is picked by name and FID when WhereType is "title" in any case,
    ''' otherwise by nID. No matching row gives an empty collection, and with GetItems the menu's
    ''' items are added under "Items".
    ''' </summary>
    Public Function GetMenuByID(ByVal WhereType As String, ByVal Title As String, ByVal nID As Long, ByVal ReturnHTML As Integer, ByVal FID As Long, ByVal GetItems As Boolean) As Collection
        Dim ReturnValue As New Collection, ReturnItemsFromRS As New Collection
        Dim MenuItems As New Collection
        Dim TemplateLink As String = "", SqlMenu As String = ""
        Try
            If (Not EnsureValidLanguage()) Then
                Return ReturnValue
            End If
            SqlMenu = "SELECT menu_tbl.mnu_id, menu_tbl.content_language, menu_tbl.mnu_name, menu_tbl.mnu_description, menu_tbl.folder_id, menu_tbl.recursive,menu_tbl.user_id, menu_tbl.date_created, menu_tbl.last_edit_date, menu_tbl.last_edit_lname, menu_tbl.last_edit_fname, menu_tbl.mnu_type, menu_tbl.mnu_link,menu_tbl.template_link, menu_tbl.parent_id, menu_tbl.ancestor_id, menu_tbl.mnu_image, menu_tbl.mnu_image_override, menu_tbl.mnu_to_folders, menu_tbl.mnu_to_templates, menu_tbl.dynamic_replication_method  FROM menu_tbl "
            If LCase(WhereType) = "title" Then
                ' The opening "((" is closed by the ")" appended after the optional language
                ' clause, so that clause stays inside the group.
                SqlMenu = SqlMenu & "WHERE  ((menu_tbl.mnu_name = @mnu_name) AND (menu_tbl.folder_id = @folder_id )"

                ' Use language when available (i.e., NOT content language "All")
                If m_RequestInfo.ContentLanguage <> -1 Then
                    SqlMenu = SqlMenu & " AND (menu_tbl.content_language = @content_language)"
                End If

                SqlMenu = SqlMenu & ")"
            Else
                ' With ContentLanguage -1 the id can match rows in several languages; only the
                ' first row read is used.
                If m_RequestInfo.ContentLanguage = -1 Then
                    SqlMenu = SqlMenu & " WHERE (menu_tbl.mnu_id = @mnu_id )"
                Else
                    SqlMenu = SqlMenu & " WHERE (menu_tbl.mnu_id = @mnu_id AND menu_tbl.content_language = @content_language)"
                End If
            End If

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(SqlMenu, connection)
                    command.CommandType = CommandType.Text

                    If LCase(WhereType) = "title" Then
                        command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FID
                        command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = Title
                        If m_RequestInfo.ContentLanguage <> -1 Then
                            command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        End If
                    Else
                        command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = nID
                        If m_RequestInfo.ContentLanguage <> -1 Then
                            command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        End If
                    End If

                    connection.Open()

                    Using dataReader As SqlDataReader = command.ExecuteReader
                        ' Only one row is read, even when the query returns more.
                        If dataReader.Read Then
                            ReturnValue.Add(CLng(dataReader("mnu_id")), "MenuID")
                            ReturnValue.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_name"), True, False), "MenuTitle")
                            ReturnValue.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_description")), "MenuDescription")
                            ReturnValue.Add(CLng(dataReader("folder_id")), "FolderID")
                            ReturnValue.Add(CLng(dataReader("recursive")), "Recursive")
                            ReturnValue.Add(EkFunctions.ReadDbDate(dataReader("date_created")), "DateCreated")
                            ' DisplayDateCreated is built from the DateCreated entry added just
                            ' above, so that Add has to come first; the same holds for
                            ' DisplayLastEditDate.
                            ReturnValue.Add(EkFunctions.FormatDisplayDate(ReturnValue("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                            ReturnValue.Add(EkFunctions.ReadDbDate(dataReader("last_edit_date")), "LastEditDate")
                            ReturnValue.Add(EkFunctions.FormatDisplayDate(ReturnValue("LastEditDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            ReturnValue.Add(CLng(dataReader("user_id")), "UserID")
                            ReturnValue.Add(EkFunctions.ReadDbString(dataReader("last_edit_lname")), "EditorLName")
                            ReturnValue.Add(EkFunctions.ReadDbString(dataReader("last_edit_fname")), "EditorFName")
                            ' The stored mnu_type number is cast to MenuType and compared with
                            ' SubMenu to give a Boolean flag.
                            If CType(CLng(dataReader("mnu_type")), MenuType) = MenuType.SubMenu Then
                                ReturnValue.Add(True, "IsSubMenu")
                            Else
                                ReturnValue.Add(False, "IsSubMenu")
                            End If
                            ReturnValue.Add(EkFunctions.ReadDbString(dataReader("mnu_link")), "MenuLink")
                            ' The template link is kept in a local as well, because pGetMenuItem
                            ' needs it after the reader is closed.
                            TemplateLink = EkFunctions.ReadDbString(dataReader("template_link"))
                            ReturnValue.Add(TemplateLink, "MenuTemplate")
                            ReturnValue.Add(CLng(dataReader("parent_id")), "ParentMenuId")
                            ReturnValue.Add(EkFunctions.ReadDbLongNumber(dataReader("ancestor_id"), 0), "AncestorMenuId")
                            ReturnValue.Add(EkFunctions.ReadDbWholeNumber(dataReader("content_language")), "ContentLanguage")
                            ReturnValue.Add(EkFunctions.ReadDbString(dataReader("mnu_image")), "MenuImage")
                            ' ImageOverride is True only for a non-null value equal to 1; a null
                            ' or any other number gives False.
                            If Not (IsDBNull(dataReader("mnu_image_override"))) Then
                                If CInt(dataReader("mnu_image_override")) = 1 Then
                                    ReturnValue.Add(True, "ImageOverride")
                                Else
                                    ReturnValue.Add(False, "ImageOverride")
                                End If
                            Else
                                ReturnValue.Add(False, "ImageOverride")
                            End If
                            ReturnValue.Add(EkFunctions.ReadDbString(dataReader("mnu_to_folders")), "AssociatedFolderIdList")
                            ReturnValue.Add(EkFunctions.ReadDbString(dataReader("mnu_to_templates")), "AssociatedTemplates")
                            ReturnValue.Add(EkFunctions.ReadDbWholeNumber(dataReader("dynamic_replication_method")), "EnableReplication")
                        End If
                    End Using
                End Using
            End Using

            ' A non-zero Count means a menu row was found; otherwise no items are fetched and no
            ' "Items" key is added.
            If ReturnValue.Count Then
                If GetItems Then
                    ' Items are loaded by a separate call using the menu's id and its template
                    ' link.
                    MenuItems = Me.pGetMenuItem(CLng(ReturnValue("MenuID")), TemplateLink)
                    For Each foo As Collection In MenuItems
                        ' Items are de-duplicated on ID plus language, e.g. ID 42 in language 1033
                        ' gives the key "42_1033"; only the first item with a given key is kept.
                        If EkFunctions.DoesKeyExist(ReturnItemsFromRS, CStr(foo("ID")) & "_" & foo("ContentLanguage")) = False Then
                            ReturnItemsFromRS.Add(foo, CStr(foo("ID")) & "_" & foo("ContentLanguage"))
                        End If
                    Next
                    ' "Items" is present only when GetItems is True and a menu was found; callers
                    ' must check for it before reading it.
                    ReturnValue.Add(ReturnItemsFromRS, "Items")
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ReturnValue)
    End Function

End Class
