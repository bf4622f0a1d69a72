' Reads and writes menus and menu items, each public method opening its own SQL Server connection
' from m_RequestInfo.ConnectionString and running a stored procedure or a parameterized text
' query. Callers pass a VB Collection keyed by field names such as MenuID, ItemType and MenuTitle,
' and its entries are copied into command parameters. The current content language in
' m_RequestInfo drives language handling, sometimes used as given and sometimes passed through
' GetValidLanguage first. UpdateMenu chains several calls: an update, a read of the menu's rows,
' then a language-specific update or an insert. Exceptions are handed to
' EkException.ThrowException.
#Region "Imports"

Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW
    ''' <summary>
    ''' Inserts one item into a menu through cms_AddItemToEcmMenu and returns the new item's id. If
    ''' EnsureValidLanguage fails, Exit Try skips the insert and the function ends without a Return,
    ''' so the caller gets 0, the default Long. Required keys are ItemType, MenuID, ItemID,
    ''' ItemTarget, Order, ItemTitle, ItemDescription and LinkType, plus ItemLink for taxonomy
    ''' items. ItemImage and ImageOverride are optional.
    ''' </summary>
    Public Function AddItemToEcmMenu(ByVal ItemObj As Collection) As Long

        Dim nID As Long
        Dim itemLink As String = String.Empty
        Dim isLocalCMSLink As Boolean = False
        Try
            If (Not (EnsureValidLanguage())) Then
                Exit Try
            End If
            ' Only taxonomy items keep a link string. DBNull.Value.ToString() is String.Empty, so
            ' every other item type sends an empty string rather than a database NULL.
            If ItemObj("ItemType") = Common.EkEnumeration.CMSMenuItemType.ContentByTaxonomy Then
                itemLink = EkFunctions.GetDbString(CStr(ItemObj("ItemLink")), -1, True)
            Else
                itemLink = System.DBNull.Value.ToString()
            End If
            ' Content, taxonomy and form items get isLocalCMSLink = False, which makes @link_type
            ' go out as NULL for them. Every other item type sends its LinkType value.
            If ItemObj("ItemType") = Common.EkEnumeration.CMSMenuItemType.ContentByTaxonomy Or ItemObj("ItemType") = Common.EkEnumeration.CMSMenuItemType.Content Or ItemObj("ItemType") = Common.EkEnumeration.CMSMenuItemType.Form Then
                isLocalCMSLink = False
            Else
                isLocalCMSLink = True
            End If
            ' The Using blocks close the connection and dispose the command even when the
            ' procedure raises an error, before the catch block runs.
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_AddItemToEcmMenu", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(m_RequestInfo.ContentLanguage)
                    command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = ItemObj("MenuID")
                    command.Parameters.Add("@item_id", SqlDbType.BigInt).Value = ItemObj("ItemID")
                    command.Parameters.Add("@item_type", SqlDbType.Int).Value = ItemObj("ItemType")
                    command.Parameters.Add("@item_target", SqlDbType.NVarChar).Value = ItemObj("ItemTarget")
                    command.Parameters.Add("@order_loc", SqlDbType.Int).Value = ItemObj("Order")
                    command.Parameters.Add("@item_title", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ItemObj("ItemTitle")), -1, True)
                    command.Parameters.Add("@item_link", SqlDbType.NVarChar).Value = itemLink
                    If (EkFunctions.DoesKeyExist(ItemObj, "ItemImage")) Then
                        command.Parameters.Add("@item_image", SqlDbType.NVarChar).Value = ItemObj("ItemImage")
                    End If
                    ' When the ImageOverride key is absent the parameter is omitted entirely
                    ' rather than sent as 0. When it is present, True maps to 1 and anything else
                    ' to 0.
                    If (EkFunctions.DoesKeyExist(ItemObj, "ImageOverride")) Then
                        command.Parameters.Add("@item_image_override", SqlDbType.Int).Value = IIf(ItemObj("ImageOverride") = True, 1, 0)
                    End If
                    command.Parameters.Add("@item_description", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ItemObj("ItemDescription")), -1, True)
                    ' IIf evaluates both branches before choosing, so ItemObj("LinkType") is read
                    ' even for content, taxonomy and form items. The key must therefore be in the
                    ' collection, or the lookup throws.
                    command.Parameters.Add("@link_type", SqlDbType.Int).Value = IIf(isLocalCMSLink, ItemObj("LinkType"), System.DBNull.Value)
                    ' The in-out @id starts at -1 and is read back after ExecuteNonQuery to get
                    ' the new item's id. CLng throws if it comes back as DBNull.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("@id", -1, DbType.Int64, 8))
                    connection.Open()
                    command.ExecuteNonQuery()
                    nID = CLng(command.Parameters("@id").Value)
                End Using
            End Using
            Return nID
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Removes one item, identified by ID and MenuID, in the raw current content language, not
    ''' passed through GetValidLanguage. Returns False on success. True is assigned only in the
    ''' catch block and reaches the caller only if EkException.ThrowException returns without
    ''' throwing.
    ''' </summary>
    Public Function DeleteItemToEcmMenu(ByVal MenuObj As Collection) As Boolean

        Try
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_DeleteItemToEcmMenu", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = MenuObj("ID")
                    command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = MenuObj("MenuID")
                    command.Parameters.Add("@lang_id", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return (False)
        Catch Ex As Exception
            DeleteItemToEcmMenu = True
            EkException.ThrowException(Ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns the highest order_loc among a menu's items, or 0 when it has none, because MAX then
    ''' yields a single NULL row that the loop skips. Example: items ordered 1, 2 and 5 give 5.
    ''' </summary>
    Public Function GetMaxOrderForMenuID(ByVal nID As Long) As Long
        Dim strSelect As String = ""
        Dim maxOrderNumber As Integer = 0
        Try
            strSelect = "SELECT MAX(order_loc) AS maxOrderNumber FROM menu_to_item_tbl WHERE mnu_id = @mnu_id "
            ' A content language of -1 adds no language filter, so the maximum spans every
            ' language version of the menu. Any other value restricts it to that language.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                strSelect = strSelect & " AND content_language = @content_language"
            End If
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(strSelect, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = nID
                    ' The parameter is added under the same condition as the SQL clause, keeping
                    ' the query text and its parameters in step.
                    If (m_RequestInfo.ContentLanguage <> -1) Then
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    connection.Open()
                    Using rs As SqlDataReader = command.ExecuteReader()
                        Do While (rs.Read())
                            If (IsDBNull(rs("maxOrderNumber")) = False) Then
                                ' The Long is narrowed to Integer by CInt, so an order value
                                ' beyond the Int32 range raises an OverflowException before being
                                ' widened back to Long on return.
                                maxOrderNumber = CInt(CLng(rs("maxOrderNumber")))
                            End If
                        Loop
                    End Using
                End Using
            End Using
            Return maxOrderNumber
        Catch Ex As Exception
            GetMaxOrderForMenuID = 0
            EkException.ThrowException(Ex)
        End Try
    End Function

    ''' <summary>
    ''' Saves a top-level menu in three steps that must run in this order. First, cms_UpdateMenu
    ''' runs with the full field set. Next, the menu's rows are read to learn which language
    ''' versions exist. Last, either cms_UpdateMenu runs again for the current language or
    ''' cms_AddEcmMenu creates that version. The read adds MenuParentID, MenuAncestorID and MenuType
    ''' to the caller's collection, so those keys must not already be there or Collection.Add
    ''' throws. Returns False on success and True only from the catch block.
    ''' </summary>
    Public Function UpdateMenu(ByVal MenuObj As Collection) As Boolean
        Dim strSql As String = ""
        Dim bMenuExists As Boolean
        Dim AssociatedFolders As String = ""
        Dim Templates As String = ""
        Try
            ' Folder ids are wrapped in semicolons, so "3;7" is stored as ";3;7;" and every id has
            ' a delimiter on both sides. An empty list stays empty, and templates are stored
            ' unwrapped.
            If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedFolderIdList")) Then
                AssociatedFolders = CStr(MenuObj("AssociatedFolderIdList"))
                If (AssociatedFolders <> "") Then
                    AssociatedFolders = ";" & AssociatedFolders & ";"
                End If
            End If
            If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedTemplates")) Then
                Templates = CStr(MenuObj("AssociatedTemplates"))
            End If
            'Update Parent Menu items
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_UpdateMenu", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(MenuObj("UserID"))
                    command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTitle")), -1, True)
                    command.Parameters.Add("@mnu_link", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuLink")), -1, True)
                    command.Parameters.Add("@template_link", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTemplate")), -1, True)
                    command.Parameters.Add("@mnu_description", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuDescription")), -1, True)
                    command.Parameters.Add("@recursive", SqlDbType.Int).Value = CInt(MenuObj("Recursive"))
                    command.Parameters.Add("@dynamic_replication_method", SqlDbType.Int).Value = CInt(MenuObj("EnableReplication"))
                    command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("EditorFName")), -1, True)
                    command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("EditorLName")), -1, True)
                    command.Parameters.Add("@mnu_image", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuImage")), -1, True)
                    command.Parameters.Add("@mnu_image_override", SqlDbType.Int).Value = IIf(MenuObj("ImageOverride") = True, 1, 0)
                    command.Parameters.Add("@mnu_to_folders", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(AssociatedFolders, -1, True)
                    command.Parameters.Add("@mnu_to_templates", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Templates, -1, True)
                    command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = CLng(MenuObj("MenuID"))
                    command.Parameters.Add("@folderId", SqlDbType.BigInt).Value = CLng(MenuObj("FolderID"))
                    ' This first call sends the validated language as @ValidLanguage and no
                    ' @content_language. The per-language update below sends -1 and the raw
                    ' current language instead.
                    command.Parameters.Add("@ValidLanguage", SqlDbType.Int).Value = GetValidLanguage(m_RequestInfo.ContentLanguage)
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
            strSql = "SELECT * from menu_tbl where mnu_id= @mnu_id"
            ' The language clause is appended only when GetValidLanguage changes the value. When
            ' it leaves ContentLanguage unchanged, every language version of the menu is read.
            ' That is what lets the loop both detect the current language and copy structure
            ' fields from another version.
            If (GetValidLanguage(m_RequestInfo.ContentLanguage) <> m_RequestInfo.ContentLanguage) Then
                ' All languages (-1) or none (0) is no language to add a version in, so only
                ' its own rows are read, which finds none.
                strSql = strSql & " AND content_language= @content_language"
            End If
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(strSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = CLng(MenuObj("MenuID"))
                    ' @content_language is added even when the query text does not reference it.
                    ' An unused parameter in a parameterized text command does not change the
                    ' result.
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    connection.Open()
                    Using rs As SqlDataReader = command.ExecuteReader()
                        bMenuExists = False
                        Dim firstTime As Boolean = True
                        Do While (rs.Read())
                            ' The structure fields come from the first row read only. The flag
                            ' keeps Collection.Add from being called again with the same keys,
                            ' which would throw.
                            If firstTime Then
                                MenuObj.Add(CLng(rs("parent_id")), "MenuParentID")
                                MenuObj.Add(CLng(rs("ancestor_id")), "MenuAncestorID")
                                MenuObj.Add(CLng(rs("mnu_type")), "MenuType")
                                firstTime = False
                            End If
                            ' Any row in the current language marks the menu as existing. The
                            ' query has no ORDER BY, so the first row, and with it the copied
                            ' structure fields, may belong to any language.
                            If (CLng(rs("content_language")) = m_RequestInfo.ContentLanguage) Then
                                bMenuExists = True
                            End If
                        Loop
                    End Using
                End Using
            End Using
            ' If no row was read at all, the three keys were never added, and the insert branch
            ' throws when it reads MenuParentID.
            If (bMenuExists) Then
                'Update menu already exists in the current language
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlCommand("cms_UpdateMenu", connection)
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTitle")), -1, True)
                        command.Parameters.Add("@mnu_image", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuImage")), -1, True)
                        command.Parameters.Add("@mnu_image_override", SqlDbType.Int).Value = IIf(MenuObj("ImageOverride") = True, 1, 0)
                        command.Parameters.Add("@mnu_to_folders", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(AssociatedFolders, -1, True)
                        command.Parameters.Add("@mnu_to_templates", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Templates, -1, True)
                        command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = CLng(MenuObj("MenuID"))
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        ' Here @ValidLanguage is -1 and the raw current language goes in
                        ' @content_language, the reverse of the first cms_UpdateMenu call above.
                        command.Parameters.Add("@ValidLanguage", SqlDbType.Int).Value = -1
                        command.Parameters.Add("@folderId", SqlDbType.BigInt).Value = CLng(MenuObj("FolderID"))
                        connection.Open()
                        command.ExecuteNonQuery()
                    End Using
                End Using
            Else
                'Add new menu item because menu does not exist in the current language yet
                Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlCommand("cms_AddEcmMenu", connection)
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(MenuObj("UserID"))
                        command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTitle")), -1, True)
                        command.Parameters.Add("@mnu_link", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuLink")), -1, True)
                        command.Parameters.Add("@template_link", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTemplate")), -1, True)
                        command.Parameters.Add("@mnu_description", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuDescription")), -1, True)
                        command.Parameters.Add("@recursive", SqlDbType.Int).Value = CInt(MenuObj("Recursive"))
                        command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("EditorFName")), -1, True)
                        command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("EditorLName")), -1, True)
                        command.Parameters.Add("@mnu_image", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuImage")), -1, True)
                        command.Parameters.Add("@mnu_image_override", SqlDbType.Int).Value = IIf(MenuObj("ImageOverride") = True, 1, 0)
                        command.Parameters.Add("@mnu_to_folders", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(AssociatedFolders, -1, True)
                        command.Parameters.Add("@mnu_to_templates", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Templates, -1, True)
                        command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = CLng(MenuObj("MenuID"))
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        ' This procedure takes the folder as @folder_id, while cms_UpdateMenu
                        ' takes it as @folderId.
                        command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(MenuObj("FolderID"))
                        ' This branch runs when no row for the current language was read, so
                        ' MenuParentID, MenuAncestorID and MenuType come from another language
                        ' version read above.
                        command.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = CLng(MenuObj("MenuParentID"))
                        command.Parameters.Add("@ancestor_id", SqlDbType.BigInt).Value = IIf(IsDBNull(MenuObj("MenuAncestorID")), System.DBNull.Value, CLng(MenuObj("MenuAncestorID")))
                        command.Parameters.Add("@mnu_type", SqlDbType.Int).Value = MenuObj("MenuType")
                        connection.Open()
                        command.ExecuteNonQuery()
                    End Using
                End Using
            End If
            Return (False)
        Catch Ex As Exception
            UpdateMenu = True
            EkException.ThrowException(Ex)
        End Try
    End Function

    ''' <summary>
    ''' Updates a submenu through cms_UpdateSubMenu in the validated content language. Unlike
    ''' UpdateMenu and DeleteItemToEcmMenu, it returns True on success and False only from the catch
    ''' block. It requires MenuParentID, MenuAncestorID, ID, MenuID, ItemTarget, UserID,
    ''' ImageOverride and the menu text keys. AssociatedFolderIdList and AssociatedTemplates are
    ''' optional.
    ''' </summary>
    Public Function UpdateSubMenu(ByVal MenuObj As Collection) As Boolean
        Dim Templates As String = ""
        Dim AssociatedFolders As String = ""
        Try
            ' Same semicolon wrapping as in UpdateMenu, so "12" becomes ";12;", while an empty
            ' list is left empty.
            If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedFolderIdList")) Then
                AssociatedFolders = CStr(MenuObj("AssociatedFolderIdList"))
                If (AssociatedFolders <> "") Then
                    AssociatedFolders = ";" & AssociatedFolders & ";"
                End If
            End If
            If (EkFunctions.DoesKeyExist(MenuObj, "AssociatedTemplates")) Then
                Templates = CStr(MenuObj("AssociatedTemplates"))
            End If
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_UpdateSubMenu", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTitle")), -1, True)
                    command.Parameters.Add("@mnu_link", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuLink")), -1, True)
                    command.Parameters.Add("@template_link", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuTemplate")), -1, True)
                    command.Parameters.Add("@mnu_description", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuDescription")), -1, True)
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(MenuObj("UserID"))
                    command.Parameters.Add("@mnu_image", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("MenuImage")), -1, True)
                    command.Parameters.Add("@mnu_image_override", SqlDbType.Int).Value = IIf(MenuObj("ImageOverride") = True, 1, 0)
                    command.Parameters.Add("@mnu_to_folders", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(AssociatedFolders, -1, True)
                    command.Parameters.Add("@mnu_to_templates", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Templates, -1, True)
                    ' Parent and ancestor ids go through CLng, so a missing key or a DBNull value
                    ' throws before the connection is opened.
                    command.Parameters.Add("@mnu_parentid", SqlDbType.BigInt).Value = CLng(MenuObj("MenuParentID"))
                    command.Parameters.Add("@mnu_ancestorid", SqlDbType.BigInt).Value = CLng(MenuObj("MenuAncestorID"))
                    command.Parameters.Add("@item_id", SqlDbType.BigInt).Value = CLng(MenuObj("ID"))
                    command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = CLng(MenuObj("MenuID"))
                    ' The language is validated here, as in AddItemToEcmMenu, unlike the raw value
                    ' sent by DeleteItemToEcmMenu.
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(m_RequestInfo.ContentLanguage)
                    command.Parameters.Add("@item_target", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(MenuObj("ItemTarget")), -1, True)
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return (True)
        Catch Ex As Exception
            UpdateSubMenu = False
            EkException.ThrowException(Ex)
        End Try
    End Function

End Class
