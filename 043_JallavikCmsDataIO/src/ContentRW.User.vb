' Reads and writes menu, menu-item, collection, folder and blog rows for the content layer, each
' method opening its own database connection and closing it when done. Some methods build
' parameterized SQL text over SqlClient, while others run stored procedures through the base
' class's connection and command helpers or its Provider. Most menu reads take the request's
' ContentLanguage, where -1 means no language filter. GetAllChildMenuElements depends on the
' caller passing in the submenu items it has already built, which it matches through
' FindMySubMenu. The blog writers assign blog roll ids from MyBase.GetTableMaxID before inserting.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Menus"

#Region "Menu Methods"

    ''' <summary>
    ''' Returns one ArrayList entry per item row of the given menu in the request's ContentLanguage,
    ''' in order_loc order. Submenu rows are not rebuilt but taken from myTempArray, so the caller
    ''' must build those submenus first; a submenu with no match there is left out. Other rows
    ''' become new AxMenuItemData objects with HasChildren False. The LEFT JOINs mean library and
    ''' content columns can be DBNull when an item points to neither.
    ''' </summary>
    Public Overloads Function GetAllChildMenuElements(ByVal MenuID As Long, ByVal LangID As Integer, ByVal myTempArray As ArrayList) As ArrayList
        Dim sql As String = ""
        Dim rsReader As IDataReader = Nothing
        Dim AxParentMenuItemData As AxMenuItemData = Nothing
        Dim lcv As Integer
        Dim AllChilds As New ArrayList
        Dim ContentType As Integer

        ' The column list is built first and the FROM, WHERE and ORDER BY parts are appended
        ' inside the Using block below; the aliases (mti_, con_, lib_) are the names the reader
        ' loop reads.
        sql = sql & " SELECT m.ancestor_id as mti_ancestor_id, "
        sql = sql & " m.content_language as con_content_language,"
        sql = sql & " m.parent_id as mti_parent_id,"
        sql = sql & " m.template_link as mti_menu_template,"
        sql = sql & " mi.content_language as mti_content_language,"
        sql = sql & " mi.mnu_id as mti_mnu_id,"
        sql = sql & " mi.item_id as mti_item_id,"
        sql = sql & " mi.item_type as mti_item_type,"
        sql = sql & " mi.item_title as mti_item_title,"
        sql = sql & " mi.item_image as mti_item_image,"
        sql = sql & " mi.item_image_override as mti_item_image_override,"
        sql = sql & " mi.item_link as mti_item_link,"
        sql = sql & " mi.item_target as mti_item_target,"
        sql = sql & " mi.order_loc as mti_order_loc,"
        sql = sql & " mi.item_description as mti_item_description,"
        sql = sql & " mi.id as mti_id,"
        sql = sql & " mi.link_type as mti_link_type,"
        sql = sql & " c.content_title as con_content_title,"
        sql = sql & " c.content_type as con_content_type,"
        sql = sql & " c.content_subtype as con_content_subtype,"
        sql = sql & " c.content_status as con_content_status,"
        sql = sql & " c.private_content as con_private_content,"
        sql = sql & " c.published as con_published,"
        sql = sql & " l1.filename as con_filename,"
        ' Date columns go through EkFunctions.GetDateRequest with the provider's invariant name,
        ' so the date expression matches the configured database provider.
        sql = sql & " " & EkFunctions.GetDateRequest("c.go_live", "con_go_live", Me.m_RequestInfo.ProviderInvariantName) & ","
        sql = sql & " " & EkFunctions.GetDateRequest("c.end_date", "con_end_date", Me.m_RequestInfo.ProviderInvariantName) & ","
        sql = sql & " l.lib_title as lib_lib_title,"
        sql = sql & " l.filename as lib_filename,"
        sql = sql & " l.content_id as lib_to_content_id,"
        sql = sql & " l.libtype_id as lib_to_lib_type"

        Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using command As New SqlCommand
                ' The WHERE filter on m turns the RIGHT JOIN into rows of this menu only, and
                ' mi.content_language=m.content_language keeps only items in the menu's own
                ' language.
                sql = sql & " FROM (((menu_tbl m RIGHT JOIN menu_to_item_tbl mi ON (m.content_language = mi.content_language) AND (m.mnu_id = mi.mnu_id)) "
                sql = sql & " LEFT JOIN library l ON mi.item_id = l.lib_id) LEFT JOIN content c ON (mi.content_language = c.content_language) AND (mi.item_id = c.content_id)) "
                sql = sql & " LEFT JOIN library l1 ON (c.content_language = l1.content_language) AND (c.content_id = l1.content_id and c.content_type= l1.content_type)"
                sql = sql & " Where (m.mnu_id=@mnu_id) And (m.content_language=@content_language) And (mi.content_language=m.content_language )"
                command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = MenuID
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                sql = sql & " ORDER BY mi.order_loc"
                command.CommandType = CommandType.Text
                command.CommandText = sql.ToString()
                command.Connection = connection
                connection.Open()
                rsReader = command.ExecuteReader
                Using rsReader
                    While rsReader.Read
                        ' A submenu entry is found by its mti_item_id, the id of the child menu,
                        ' compared with ItemID of the already-built entries.
                        If rsReader.Item("mti_item_type") = Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType.Menu Then
                            AxParentMenuItemData = FindMySubMenu(myTempArray, EkFunctions.ReadDbString(rsReader.Item("mti_item_id")))
                            If Not AxParentMenuItemData Is Nothing Then
                                AllChilds.Add(AxParentMenuItemData)
                            End If
                        Else
                            AxParentMenuItemData = New AxMenuItemData
                            ' ItemID is taken from mti_mnu_id, the id of the menu this row belongs
                            ' to, not from the item's own id.
                            AxParentMenuItemData.ItemID = EkFunctions.ReadDbString(rsReader.Item("mti_mnu_id"))
                            AxParentMenuItemData.ID = rsReader.Item("mti_id")
                            ' TreeID is the row id with a leading minus, so a menu_to_item_tbl id
                            ' of 42 gives "-42".
                            AxParentMenuItemData.TreeID = "-" & CLng(rsReader.Item("mti_id")).ToString()
                            AxParentMenuItemData.ItemImage = EkFunctions.ReadDbString(rsReader.Item("mti_item_image"))
                            AxParentMenuItemData.ItemLink = EkFunctions.ReadDbString(rsReader.Item("mti_item_link"))
                            AxParentMenuItemData.ItemTarget = EkFunctions.ReadDbString(rsReader.Item("mti_item_target"))
                            ' An empty item title falls back to the linked content's title; if
                            ' both are missing the title stays empty.
                            If EkFunctions.ReadDbString(rsReader.Item("mti_item_title")) <> "" Then
                                AxParentMenuItemData.ItemTitle = EkFunctions.ReadDbString(rsReader.Item("mti_item_title"))
                            Else
                                AxParentMenuItemData.ItemTitle = EkFunctions.ReadDbString(rsReader.Item("con_content_title"))
                            End If
                            AxParentMenuItemData.ItemType = CType(CLng(rsReader.Item("mti_item_type")), Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType)
                            ' Only a stored value of exactly 1 turns the image override on; DBNull
                            ' and any other number leave it False.
                            If Not IsDBNull(rsReader.Item("mti_item_image_override")) Then
                                If EkFunctions.ReadDbWholeNumber(rsReader.Item("mti_item_image_override")) = 1 Then
                                    AxParentMenuItemData.ItemImageOverride = True
                                Else
                                    AxParentMenuItemData.ItemImageOverride = False
                                End If
                            Else
                                AxParentMenuItemData.ItemImageOverride = False
                            End If
                            ' ContentType starts as the linked content's type and is replaced by 8
                            ' only when a library row is joined, the type lies in 100 to 2099, the
                            ' library type is not 2 and the library row has a content id.
                            ContentType = EkFunctions.ReadDbWholeNumber(rsReader.Item("con_content_type"))
                            If Not IsDBNull(rsReader.Item("lib_to_lib_type")) Then
                                lcv = EkFunctions.ReadDbWholeNumber(rsReader.Item("lib_to_lib_type"))
                                ' The two ranges together cover 100 through 2099, so for example a
                                ' content type of 1500 passes this test.
                                If (ContentType >= 100 And ContentType <= 1099) Or _
                                (ContentType >= 1100 And ContentType <= 2099) Then
                                    ' With whole-number types, lcv > 1 And lcv < 3 holds only for
                                    ' 2, so library type 2 keeps the original content type.
                                    ' Example: type 105 with library type 1 and a content id gives
                                    ' 8; with library type 2 it stays 105.
                                    If Not (lcv > 1 And lcv < 3) Then
                                        If Not IsDBNull(rsReader.Item("lib_to_content_id")) Then
                                            ContentType = 8
                                        End If
                                    End If
                                End If
                            End If
                            AxParentMenuItemData.ItemSubType = ContentType
                            AxParentMenuItemData.ItemContentSubType = EkFunctions.ReadDbWholeNumber(rsReader.Item("con_content_subtype"))
                            AxParentMenuItemData.ContentLanguage = rsReader.Item("mti_content_language")
                            AxParentMenuItemData.HasChildren = False
                            AllChilds.Add(AxParentMenuItemData)
                        End If
                    End While
                End Using
            End Using
        End Using
        Return AllChilds
    End Function

    ''' <summary>
    ''' Runs cms_getmenucontentbylanguage for one menu and maps each row to an AxMenuItemData, with
    ''' numeric columns defaulting to 0 when null. Unlike GetAllChildMenuElements it does not join
    ''' submenus or work out a subtype, and every item comes back with HasChildren False.
    ''' </summary>
    Public Function GetMenuContent(ByVal MenuID As Long, ByVal LangID As Integer) As List(Of AxMenuItemData)
        Dim retMenuItems As New List(Of AxMenuItemData)
        Dim MultilingualEnabled As Boolean = (m_RequestInfo.ContentLanguage <> -1)  'this can only be true from V8.5 sites
        Dim sqlText As String = ""

        sqlText = "cms_getmenucontentbylanguage"

        Using cn As DbConnection = GetDBConnection()
            Using cmd As DbCommand = GetDBCommand(cn, sqlText)
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("menuid", MenuID, DbType.Int64, 8))

                ' The language parameter is sent only when ContentLanguage is not -1; otherwise
                ' the procedure is called with menuid alone.
                If MultilingualEnabled Then
                    cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageid", m_RequestInfo.ContentLanguage, DbType.Int32, 4, ParameterDirection.Input))
                End If
                cn.Open()
                ' CommandBehavior.CloseConnection closes the connection as soon as the reader
                ' closes, ahead of the outer Using disposing it.
                Using rdr As DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                    While rdr.Read
                        Dim menuItemData As New AxMenuItemData
                        ' ID here is the item id (mti_item_id), where GetAllChildMenuElements
                        ' fills ID from the menu_to_item_tbl row id instead.
                        menuItemData.ID = EkFunctions.ReadDbLongNumber(rdr.Item("mti_item_id"), 0)
                        menuItemData.ContentLanguage = EkFunctions.ReadDbLongNumber(rdr.Item("con_content_language"), 0)
                        menuItemData.ItemTitle = EkFunctions.ReadDbString(rdr.Item("mti_item_title"))
                        menuItemData.ItemImage = EkFunctions.ReadDbString(rdr.Item("mti_item_image"))
                        menuItemData.ItemLink = EkFunctions.ReadDbString(rdr.Item("mti_item_link"))
                        menuItemData.ItemTarget = EkFunctions.ReadDbString(rdr.Item("mti_item_target"))
                        menuItemData.HasChildren = False
                        menuItemData.ItemType = CType(EkFunctions.ReadDbLongNumber(rdr.Item("mti_item_type"), 0), EkEnumeration.CMSMenuItemType)
                        If Not IsDBNull(rdr.Item("mti_item_image_override")) Then
                            menuItemData.ItemImageOverride = (EkFunctions.ReadDbWholeNumber(rdr.Item("mti_item_image_override")) = 1)
                        Else
                            menuItemData.ItemImageOverride = False
                        End If
                        retMenuItems.Add(menuItemData)
                    End While
                    rdr.Close()
                End Using
            End Using
        End Using

        Return retMenuItems
    End Function

    ''' <summary>
    ''' Get a list of all the menus which are children of the specified menu.
    ''' </summary>
    ''' <param name="MenuID">The menu id of the menu for which to get the children.</param>
    ''' <param name="LangID">The language for which to get the children.</param>
    Public Function GetSubMenus(ByVal MenuID As Long, ByVal LangID As Integer) As List(Of AxMenuData)
        ' Each row read is one child menu, so every result gets Type set to Menu.
        Dim retMenus As New List(Of AxMenuData)
        Dim MultilingualEnabled As Boolean = (m_RequestInfo.ContentLanguage <> -1)  'this can only be true from V8.5 sites
        Dim sqlText As String = ""

        ' With a language set, the language-aware procedure is used and gets languageid; with -1
        ' the plain cms_getsubmenus runs with parentid only.
        If MultilingualEnabled Then
            sqlText = "cms_getsubmenusbylanguage"
        Else
            sqlText = "cms_getsubmenus"
        End If

        Using cn As DbConnection = GetDBConnection()
            Using cmd As DbCommand = GetDBCommand(cn, sqlText)
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("parentid", MenuID, DbType.Int64, 8))

                If MultilingualEnabled Then
                    cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageid", m_RequestInfo.ContentLanguage, DbType.Int32, 4, ParameterDirection.Input))
                End If
                cn.Open()
                Using rdr As DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                    While rdr.Read
                        Dim menuData As New AxMenuData
                        menuData.ID = EkFunctions.ReadDbLongNumber(rdr.Item("mnu_id"), 0)
                        menuData.ContentLanguage = EkFunctions.ReadDbLongNumber(rdr.Item("content_language"), 0)
                        menuData.Title = EkFunctions.ReadDbString(rdr.Item("mnu_name"))
                        menuData.Description = EkFunctions.ReadDbString(rdr.Item("mnu_description"))
                        menuData.FolderID = EkFunctions.ReadDbLongNumber(rdr.Item("folder_id"), 0)
                        ' Convert.ToBoolean needs haschildren to be non-null; a bit or a number of
                        ' 0 gives False and any non-zero number gives True.
                        menuData.HasChildren = Convert.ToBoolean(rdr.Item("haschildren"))
                        menuData.Type = EkEnumeration.CMSMenuItemType.Menu
                        menuData.ParentID = EkFunctions.ReadDbLongNumber(rdr.Item("parent_id"), 0)
                        menuData.ItemCount = EkFunctions.ReadDbLongNumber(rdr.Item("item_count"), 0)
                        menuData.AncestorID = EkFunctions.ReadDbLongNumber(rdr.Item("ancestor_id"), 0)
                        retMenus.Add(menuData)
                    End While
                    rdr.Close()
                End Using
            End Using
        End Using
        Return retMenus
    End Function

    ''' <summary>
    ''' Passing -1 reads the menu without filtering by language.
    ''' </summary>
    Public Function GetSubMenuData(ByVal MenuID As Long) As SubMenuTitleLink
        Return GetSubMenuData(MenuID, -1)
    End Function
    ''' <summary>
    ''' Returns the name, link and language of one menu. When no row matches, the SubMenuTitleLink
    ''' is still returned with its default values rather than Nothing.
    ''' </summary>
    Public Function GetSubMenuData(ByVal MenuID As Long, ByVal LanguageId As Integer) As SubMenuTitleLink


        Dim strsql As String
        Dim item As New SubMenuTitleLink()

        strsql = "SELECT mnu_name,mnu_link,content_language FROM menu_tbl "

        Using con As New SqlConnection(m_RequestInfo.ConnectionString)
            Using com As New SqlCommand()

                strsql = strsql & " WHERE mnu_id = @mnu_id"
                com.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = MenuID

                ' With a language of -1 and several language rows for the same menu id, only the
                ' first row the reader returns is used.
                If LanguageId <> -1 Then
                    strsql = strsql & " AND content_language = @content_language"
                    com.Parameters.Add("@content_language", SqlDbType.Int).Value = LanguageId
                End If
                com.CommandType = CommandType.Text
                com.CommandText = strsql.ToString
                com.Connection = con
                con.Open()

                Using dr As SqlDataReader = com.ExecuteReader()
                    If dr.Read Then
                        item.MenuTitle = EkFunctions.ReadDbString(dr("mnu_name"))
                        item.MenuLink = EkFunctions.ReadDbString(dr("mnu_link"))
                        item.ContentLanguage = CLng(dr("content_language"))
                    End If
                End Using
            End Using
        End Using

        Return (item)
    End Function
    ''' <summary>
    ''' Linear search of myTempArray for the first entry whose ItemID equals itemID; returns Nothing
    ''' when none matches. Every element must be an AxMenuItemData or the CType cast throws.
    ''' </summary>
    Private Function FindMySubMenu(ByVal myTempArray As ArrayList, ByVal itemID As Long) As AxMenuItemData


        Dim i As Integer
        Dim AxParentMenuItemData As AxMenuItemData = Nothing

        For i = 0 To myTempArray.Count - 1
            If CType(myTempArray(i), AxMenuItemData).ItemID = itemID Then
                AxParentMenuItemData = CType(myTempArray(i), AxMenuItemData)
                Exit For
            End If
        Next
        Return AxParentMenuItemData
    End Function

    ''' <summary>
    ''' Returns the mnu_to_templates text of one menu, filtered by the request's language unless
    ''' that language is -1. If EnsureValidLanguage fails, no query runs and an empty string is
    ''' returned.
    ''' </summary>
    Public Function GetMenuAssociatedTemplates(ByVal submenuId As Long) As String
        Dim strsql As String
        Dim listOfTemplate = String.Empty
        If EnsureValidLanguage() = False Then Return listOfTemplate

        strsql = "SELECT mnu_to_templates FROM menu_tbl"
        Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using command As New SqlCommand
                strsql = strsql & " WHERE mnu_id = @mnu_id"
                command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = submenuId
                If m_RequestInfo.ContentLanguage <> -1 Then
                    strsql = strsql & " AND content_language = @content_language"
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                command.CommandType = CommandType.Text
                command.CommandText = strsql.ToString()
                command.Connection = connection
                connection.Open()
                ' ExecuteScalar takes the first column of the first row; a DBNull value turns into
                ' an empty string through ToString.
                listOfTemplate = command.ExecuteScalar().ToString()
            End Using
        End Using

        Return listOfTemplate
    End Function
    ''' <summary>
    ''' Runs cms_FindParentRecursive for a folder and returns the string it writes to the outPath
    ''' output parameter. The command is stored in the class's Command member, not in a local, so it
    ''' replaces whatever that member held before.
    ''' </summary>
    Public Function GetFolderParentFolderIdRecursive(ByVal folderid As Long) As String
        Dim Item As Object
        Dim strSpName As String = "cms_FindParentRecursive"
        Dim con As DbConnection = Nothing
        Try

            con = Provider.CreateConnection
            con.ConnectionString = Me.m_RequestInfo.ConnectionString

            Command = Provider.CreateCommand

            Command.Connection = con
            Command.CommandText = strSpName
            Command.CommandType = CommandType.StoredProcedure

            ' Clearing first drops any parameters left on the shared Command before the two for
            ' this call are added.
            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("CurrentFolderId", folderid, DbType.Int64, 8, ParameterDirection.Input))
            ' outPath is declared with a size of 500, which limits the length of the path the
            ' procedure can hand back.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("outPath", "", DbType.String, 500, ParameterDirection.Output))

            con.Open()
            Command.ExecuteNonQuery()
            Item = Command.Parameters("outPath").Value
            Return (Item)
        Catch ex As Exception
            ' Any failure is passed to EkException.ThrowException; the empty string is returned
            ' only if that call returns without throwing. The Finally block closes the connection
            ' on both paths.
            EkException.ThrowException(ex)
            Return ("")
        Finally
            If IsNothing(con) = False Then
                con.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the name and description of one nav_tbl row into a CollectionBaseData, with Id set
    ''' from the argument; returns Nothing when no row has that id.
    ''' </summary>
    Public Function ReadCollection(ByVal CollectionId As Long) As CollectionBaseData

        Dim collection As CollectionBaseData = Nothing

        Dim sqlstr = "select nav_name,nav_description from nav_tbl where nav_id=@nav_id"

        Using con As New SqlConnection(m_RequestInfo.ConnectionString)
            Using com As New SqlCommand(sqlstr, con)
                com.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = CollectionId

                com.CommandType = CommandType.Text
                con.Open()
                Using dr As SqlDataReader = com.ExecuteReader()

                    If dr.Read Then
                        collection = New CollectionBaseData
                        collection.Id = CollectionId
                        collection.Title = EkFunctions.ReadDbString(dr.Item("nav_name"))
                        collection.Description = EkFunctions.ReadDbString(dr.Item("nav_description"))

                    End If
                End Using
            End Using
        End Using

        Return (collection)
    End Function
    ''' <summary>
    ''' Reads the name and description of one content folder; returns Nothing when the folder id
    ''' does not exist.
    ''' </summary>
    Public Function ReadFolder(ByVal FolderId As Long) As FolderData

        Dim folder As FolderData = Nothing

        Dim sqlstr = "select folder_name,folder_description from content_folder_tbl where folder_id=@folder_id"

        Using con As New SqlConnection(m_RequestInfo.ConnectionString)
            Using com As New SqlCommand(sqlstr, con)
                com.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId

                com.CommandType = CommandType.Text
                con.Open()
                Using dr As SqlDataReader = com.ExecuteReader()

                    If dr.Read Then
                        folder = New FolderData
                        ' Id is set through a cast to CmsData(Of FolderData), so it is assigned on
                        ' that base type and not on any Id member FolderData may declare itself.
                        DirectCast(folder, CmsData(Of FolderData)).Id = FolderId
                        folder.Name = EkFunctions.ReadDbString(dr.Item("folder_name"))
                        folder.Description = EkFunctions.ReadDbString(dr.Item("folder_description"))

                    End If
                End Using
            End Using
        End Using

        Return (folder)
    End Function

#End Region

#End Region

#Region "Blog"

    ''' <summary>
    ''' Inserts one blogs_tbl row from the keyed values in BlogObj and then one blog_roll_tbl row
    ''' for each non-null BlogRollItem under the "blogroll" key. ID, BlogTitle, BlogVisible,
    ''' CommentEnable, CommentModerate and CommentRequire must be present; blogcategories and
    ''' blogroll are optional. Every path that returns gives False, so failures show up only as
    ''' exceptions.
    ''' </summary>
    Public Function AddBlog(ByVal BlogObj As Collection) As Boolean

        Dim strSql As String
        Dim BlogId As Long = 0
        Dim BlogRollId As Long = 0
        Dim i As Integer
        Dim BlogRollArray As BlogRollItem()


        ' The same id is stored as both blog_id and folder_id, so the blog row shares its id with
        ' a folder.
        BlogId = CType(BlogObj("ID"), Long)
        strSql = "INSERT INTO blogs_tbl (blog_id, blog_title, visibility,posts_visible,notify_url,enable_comments,moderate_comments,require_authentication,folder_id,categories) "

        strSql = strSql & "VALUES (@blog_id, @blog_title, @visibility,@posts_visible,@notify_url,@enable_comments,@moderate_comments,@require_authentication,@folder_id,@categories) "
        Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSql, connection)
                command.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = BlogId
                command.Parameters.Add("@blog_title", SqlDbType.NVarChar, 75).Value = EkFunctions.GetDbString((CType(BlogObj("BlogTitle"), String)), -1, True)
                command.Parameters.Add("@visibility", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("BlogVisible"))
                ' posts_visible is always written as 7 and notify_url as an empty string; the
                ' caller cannot set either.
                command.Parameters.Add("@posts_visible", SqlDbType.Int).Value = 7
                command.Parameters.Add("@notify_url", SqlDbType.NVarChar, 255).Value = ""
                command.Parameters.Add("@enable_comments", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("CommentEnable"))
                command.Parameters.Add("@moderate_comments", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("CommentModerate"))
                command.Parameters.Add("@require_authentication", SqlDbType.Int).Value = Convert.ToInt32(BlogObj("CommentRequire"))
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = BlogId

                ' Without a blogcategories key, categories is stored as an empty string.
                If EkFunctions.DoesKeyExist(BlogObj, "blogcategories") Then
                    command.Parameters.Add("@categories", SqlDbType.NVarChar, 1000).Value = EkFunctions.GetDbString((CStr(BlogObj("blogcategories"))), -1, False)
                Else
                    command.Parameters.Add("@categories", SqlDbType.NVarChar, 1).Value = ""
                End If


                connection.Open()
                command.ExecuteNonQuery()

                If EkFunctions.DoesKeyExist(BlogObj, "blogroll") Then
                    If Not BlogObj("blogroll") Is Nothing Then
                        ' The blogroll value must be a BlogRollItem array, or the CType cast
                        ' throws after the blog row is already inserted.
                        BlogRollArray = CType(BlogObj("blogroll"), BlogRollItem())

                        If BlogRollArray.Length > 0 Then
                            ' The first blog roll id is read once and then increased per inserted
                            ' link. Example: a start of 10 with items a, Nothing, b gives a id 10
                            ' and b id 11, because skipped null entries use no id.
                            BlogRollId = MyBase.GetTableMaxID("blog_roll_tbl", 1)
                            strSql = "INSERT INTO blog_roll_tbl"
                            strSql = strSql & " (blog_id,link_name,url,short_description,relationship,blog_roll_id)"
                            strSql = strSql & " VALUES (@blog_id,@link_name,@url,@short_description,@relationship,@blog_roll_id)"
                            ' The blog insert's command and still-open connection are reused, so
                            ' its parameters are cleared and re-added for each link.
                            command.CommandText = strSql

                            For i = 0 To BlogRollArray.Length - 1

                                If Not (BlogRollArray(i) Is Nothing) Then
                                    command.Parameters.Clear()
                                    command.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = BlogId
                                    command.Parameters.Add("@link_name", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(BlogRollArray(i).LinkName, -1, False)
                                    command.Parameters.Add("@url", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(BlogRollArray(i).URL, -1, False)
                                    command.Parameters.Add("@short_description", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(BlogRollArray(i).ShortDescription, -1, False)
                                    command.Parameters.Add("@relationship", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(BlogRollArray(i).Relationship, -1, False)
                                    command.Parameters.Add("@blog_roll_id", SqlDbType.BigInt).Value = BlogRollId
                                    BlogRollId = BlogRollId + 1

                                    command.ExecuteNonQuery()
                                End If
                            Next
                        End If
                    End If
                End If
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Inserts one blog roll link and returns the id it was stored under. The id comes from
    ''' MyBase.GetTableMaxID before the insert. Unlike AddBlog, the text values are passed to the
    ''' parameters as given, without going through EkFunctions.GetDbString.
    ''' </summary>
    Public Function AddBlogRollLink(ByVal blogId As Long, ByVal linkName As String, ByVal url As String, ByVal shortDescription As String, ByVal relationship As String) As Long

        Dim blogRollId As Long = 0
        blogRollId = MyBase.GetTableMaxID("blog_roll_tbl", 1)
        Dim strSql As String = "INSERT INTO blog_roll_tbl"
        strSql = strSql & " (blog_id,link_name,url,short_description,relationship,blog_roll_id)"
        strSql = strSql & " VALUES (@blog_id,@link_name,@url,@short_description,@relationship,@blog_roll_id)"

        Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSql, connection)
                command.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = blogId
                command.Parameters.Add("@link_name", SqlDbType.NVarChar, 255).Value = linkName
                command.Parameters.Add("@url", SqlDbType.NVarChar, 255).Value = url
                command.Parameters.Add("@short_description", SqlDbType.NVarChar, 255).Value = shortDescription
                command.Parameters.Add("@relationship", SqlDbType.NVarChar, 255).Value = relationship
                command.Parameters.Add("@blog_roll_id", SqlDbType.BigInt).Value = blogRollId
                connection.Open()
                command.ExecuteNonQuery()
                Return blogRollId
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Adds a subject to a blog's semicolon-separated categories text. The current value is read
    ''' first to decide between appending and replacing. Example: "News" plus "Tech" gives
    ''' "News;Tech", while an empty or blank value becomes just "Tech".
    ''' </summary>
    Public Sub AddBlogSubject(ByVal blogId As Long, ByVal Subject As String)

        Dim strSql As String = ""
        strSql = "SELECT categories FROM blogs_tbl WHERE blog_id = @blog_id"

        Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using command As New SqlCommand(strSql, connection)
                command.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = blogId

                connection.Open()
                ' ExecuteScalar's result goes through ToString, which turns a DBNull value into an
                ' empty string, and then Trim, so a blank value also counts as empty.
                Dim StrTemp As String = command.ExecuteScalar().ToString().Trim()
                ' The read and the update share one command, so the read's parameter is cleared
                ' before the update's parameters are added.
                command.Parameters.Clear()

                If StrTemp <> "" Then
                    ' Appending is done in SQL against the stored value, not the trimmed copy read
                    ' above, so any surrounding spaces in the stored text are kept.
                    strSql = "UPDATE blogs_tbl SET categories = categories + ';' + @categories WHERE blog_id = @blog_id "
                Else
                    strSql = "UPDATE blogs_tbl SET categories = @categories WHERE blog_id = @blog_id "
                End If

                command.Parameters.Add("@blog_id", SqlDbType.BigInt).Value = blogId
                command.Parameters.Add("@categories", SqlDbType.NVarChar, 1000).Value = EkFunctions.GetDbString(Subject, -1, False)
                command.CommandText = strSql

                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

#End Region


End Class
