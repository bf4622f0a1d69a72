' Menu records in a SQL database are added, reordered, deleted and read here, with callers passing
' and receiving string-keyed Collections. AddEcmMenu picks ids from the SaveType key and inserts
' through a stored procedure. UpdateEcmMenuOrder writes new order_loc values for items of one
' menu. DeleteMenu removes child menus recursively before the menu itself. GetMenuItemByID returns
' one menu_to_item_tbl row. Each command opens its own connection, and the request's
' ContentLanguage value of -1 gets special handling: on add it is replaced by the default
' language, and on delete and read the language filter is dropped.
Option Explicit On

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Common.EkEnumeration

Partial Public Class EkContentRW
    Inherits EkModuleRW


#Region "Member"
#End Region

#Region "Add menu(s)"
    'Returns the id of the added menu
    Public Function AddEcmMenu(ByVal MenuObj As Collection) As Object

        ' Ids start at 0 and the ancestor at the Long default of 0, so a SaveType matching no case
        ' still inserts a row with menu, parent and ancestor all 0.
        Dim _MenuId As Long = 0
        Dim _MenuParentID As Long = 0
        Dim _MenuAncestorID As Long
        Dim LangType As Integer
        Dim FolderIdList As String = ""
        Dim TemplateList As String = ""

        Try
            ' A new top menu gets an id from GetTableMaxID and is its own ancestor, with parent 0.
            ' A sub-menu gets a new id but takes parent and ancestor from the caller. A
            ' translation reuses the caller's MenuID, so the same menu id gains another row in a
            ' different language.
            Select Case CStr(MenuObj("SaveType"))
                Case "doAddMenu"
                    _MenuId = GetTableMaxID("menu_tbl", 1)
                    _MenuAncestorID = _MenuId
                    _MenuParentID = 0
                Case "doAddSubMenu"
                    _MenuId = GetTableMaxID("menu_tbl", 1)
                    _MenuAncestorID = CLng(MenuObj("MenuAncestorID"))
                    _MenuParentID = CLng(MenuObj("MenuParentID"))
                Case "doAddTransMenu"
                    _MenuId = CLng(MenuObj("MenuID"))
                    _MenuAncestorID = CLng(MenuObj("MenuAncestorID"))
                    _MenuParentID = CLng(MenuObj("MenuParentID"))
            End Select
            ' set language type
            LangType = m_RequestInfo.ContentLanguage
            ' With the value -1, the request's default language is used instead, so the inserted
            ' row always carries a concrete language.
            If LangType = -1 Then
                LangType = m_RequestInfo.DefaultContentLanguage
            End If
            If DoesKeyExist(MenuObj, "AssociatedFolderIdList") Then
                FolderIdList = CType(MenuObj("AssociatedFolderIdList"), String)
                ' Non-empty folder lists are wrapped in semicolons, so "12;15" becomes ";12;15;".
                ' An empty or missing list stays "".
                If FolderIdList <> "" Then
                    FolderIdList = ";" & FolderIdList & ";"
                End If
            End If
            ' The template list is passed exactly as given, with no delimiters added. It stays ""
            ' when the key is missing.
            If DoesKeyExist(MenuObj, "AssociatedTemplates") Then
                TemplateList = CType(MenuObj("AssociatedTemplates"), String)
            End If


            ' Insert New MenuItem
            Using _Connection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                ' Unlike the two optional keys above, the remaining keys (UserID, MenuTitle,
                ' FolderID, IsSubMenu and others) are read without a check, so a missing one
                ' raises an error that reaches the Catch.
                Using _Command As SqlClient.SqlCommand = _
                    New SqlClient.SqlCommand("cms_AddEcmMenu", _Connection)
                    _Command.CommandType = CommandType.StoredProcedure
                    _Command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(MenuObj("UserID"))
                    _Command.Parameters.Add("@mnu_name", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("MenuTitle")), -1, True)
                    _Command.Parameters.Add("@mnu_link", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("MenuLink")), -1, True)
                    _Command.Parameters.Add("@template_link", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("MenuTemplate")), -1, True)
                    _Command.Parameters.Add("@mnu_description", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("MenuDescription")), -1, True)
                    _Command.Parameters.Add("@recursive", SqlDbType.Int).Value = CLng(MenuObj("Recursive"))
                    _Command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("EditorFName")), -1, True)
                    _Command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("EditorLName")), -1, True)
                    _Command.Parameters.Add("@mnu_image", SqlDbType.NVarChar).Value = GetDbString(CStr(MenuObj("MenuImage")), -1, True)
                    ' Only an ImageOverride value equal to True stores 1; anything else stores 0.
                    _Command.Parameters.Add("@mnu_image_override", SqlDbType.Int).Value = IIf(MenuObj("ImageOverride") = True, 1, 0)
                    _Command.Parameters.Add("@mnu_to_folders", SqlDbType.NVarChar).Value = GetDbString(FolderIdList, -1, True)
                    _Command.Parameters.Add("@mnu_to_templates", SqlDbType.NVarChar).Value = GetDbString(TemplateList, -1, True)
                    _Command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = _MenuId
                    _Command.Parameters.Add("@content_language", SqlDbType.Int).Value = LangType
                    _Command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(MenuObj("FolderID"))
                    _Command.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = _MenuParentID
                    _Command.Parameters.Add("@ancestor_id", SqlDbType.BigInt).Value = IIf(IsDBNull(_MenuAncestorID), System.DBNull.Value, CType(_MenuAncestorID, Object))
                    ' The menu type comes from the caller's IsSubMenu flag, not from SaveType, so
                    ' the two can disagree.
                    _Command.Parameters.Add("@mnu_type", SqlDbType.Int).Value = IIf(CBool(MenuObj("IsSubMenu")), 1, 0)

                    _Connection.Open()
                    _Command.ExecuteNonQuery()

                End Using
            End Using
            ' Returns the id actually used; for a translation this is the caller's own MenuID.
            Return _MenuId
        Catch ex As Exception
            ' The return value is set to True before the exception is handed to
            ' EkException.ThrowException, so if that call returns, the caller receives True rather
            ' than an id.
            AddEcmMenu = True
            EkException.ThrowException(ex)
        End Try

    End Function
#End Region

#Region "Update order type of menu"
    Public Function UpdateEcmMenuOrder(ByVal NavObj As Collection) As Boolean
        Dim _MenuId As Long
        Dim _SQL As String = ""

        Try
            ' MenuID is removed from the caller's collection so that entries 1..Count are all item
            ' collections. The caller's object is changed as a result, and each remaining entry
            ' must hold "Order" and "ID" keys.
            _MenuId = CLng(NavObj("MenuID"))
            NavObj.Remove("MenuID")
            ' Each item runs its own UPDATE on its own connection. For example, a MenuID of 5 plus
            ' two items gives two statements, each matching by menu id 5, language and item id.
            For i As Integer = 1 To NavObj.Count
                _SQL = "UPDATE menu_to_item_tbl SET " & _
                    "order_loc = @order_loc " & _
                    "WHERE ((mnu_id = @mnu_id) AND (content_language = @content_language)AND (id = @id)) "
                'Update Menu item - POSSIBLY ITEM TYPE CAN BE CHANGED
                Using _Connection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using _Command As SqlClient.SqlCommand = _
                    New SqlClient.SqlCommand(_SQL, _Connection)
                        _Command.CommandType = CommandType.Text
                        _Connection.Open()
                        _Command.Parameters.Clear()
                        _Command.Parameters.Add("@order_loc", SqlDbType.Int).Value = NavObj.Item(i)("Order")
                        _Command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = _MenuId
                        ' The language is passed through GetValidLanguage rather than used raw,
                        ' unlike the -1 checks in the other methods.
                        _Command.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(m_RequestInfo.ContentLanguage)
                        _Command.Parameters.Add("@id", SqlDbType.BigInt).Value = NavObj.Item(i)("ID")
                        _Command.ExecuteNonQuery()
                    End Using
                End Using
            Next i
            ' False means success; the error path sets True, so the Boolean signals failure.
            Return False
        Catch ex As Exception
            UpdateEcmMenuOrder = True
            EkException.ThrowException(ex)
        End Try

    End Function
#End Region

#Region "delete menu , ecommerce stuff"

    Public Function DeleteMenu(ByVal nID As Long) As Boolean
        Dim _SQL As String = ""
        Dim _ArrItem As New Collection
        Dim _Collection As New Collection

        Try
            ' When EnsureValidLanguage is false, nothing is deleted and the method still returns
            ' False.
            If (EnsureValidLanguage()) Then
                'Delete sub-menu item(s)

                'Get all sub-menus of this menu
                _SQL = "SELECT item_id FROM menu_to_item_tbl WHERE mnu_id = @mnu_id AND item_type = @item_type "
                ' With language -1 the filter is left out, so sub-menus in every language are
                ' collected and deleted.
                If m_RequestInfo.ContentLanguage <> -1 Then
                    _SQL = _SQL & " AND content_language = @content_language "
                End If

                Using _Connection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using _Command As SqlClient.SqlCommand = _
                        New SqlClient.SqlCommand(_SQL, _Connection)
                        _Command.CommandType = CommandType.Text
                        _Command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = nID
                        _Command.Parameters.Add("@item_type", SqlDbType.BigInt).Value = Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType.Menu
                        If m_RequestInfo.ContentLanguage <> -1 Then
                            _Command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        End If
                        _Connection.Open()

                        Using dr As SqlClient.SqlDataReader = _Command.ExecuteReader()

                            While dr.Read
                                ' Each child id goes into its own one-entry collection under the
                                ' key "MenuID". A fresh Collection is created after every add
                                ' because keys must be unique within one collection.
                                _Collection.Add(CLng(dr("item_id")), "MenuID")
                                _ArrItem.Add(_Collection)
                                _Collection = Nothing
                                _Collection = New Collection
                            End While
                        End Using
                    End Using
                End Using

                ' Children are deleted depth-first before this menu, after the reader and its
                ' connection are closed, so each recursive call opens its own connection. If menu
                ' A holds B and B holds C, the order is C, then B, then A.
                For Each _Collection In _ArrItem
                    DeleteMenu(CLng(_Collection("MenuID")))
                Next _Collection

                Using _Connection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using _Command As SqlClient.SqlCommand = _
                        New SqlClient.SqlCommand("cms_DeleteMenu", _Connection)

                        _Command.CommandType = CommandType.StoredProcedure
                        _Command.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = nID
                        ' Both branches give the current language value when it is -1, so the
                        ' procedure receives ContentLanguage either way.
                        _Command.Parameters.Add("@content_language", SqlDbType.Int).Value = IIf((m_RequestInfo.ContentLanguage <> -1), CType(m_RequestInfo.ContentLanguage, Object), -1)
                        _Command.Parameters.Add("@item_type", SqlDbType.Int).Value = Jallavik.Cms.Common.EkEnumeration.CMSMenuItemType.Menu
                        _Command.Parameters.Add("@definition_object_id", SqlDbType.Int).Value = Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes.Menu
                        _Connection.Open()

                        _Command.ExecuteNonQuery()

                    End Using
                End Using

                ' Related metadata for the menu is cleared only after the menu row has been
                ' removed.
                ClearRelatedMetadata(8, nID, m_RequestInfo.ContentLanguage)
            End If
            Return False
        Catch ex As Exception
            DeleteMenu = True
            EkException.ThrowException(ex)
        End Try
    End Function

#End Region


#Region "GetById"

    ''' <summary>
    ''' The menu item is read from menu_to_item_tbl, left-joined to menu_tbl on both language and
    ''' menu id, so folder_id comes from the matching menu row in the same language.
    ''' </summary>
    Public Function GetMenuItemByID(ByVal MenuId As Long, ByVal Id As Long) As Collection
        Dim _MenuItem As New Collection
        Dim _SQL As String = ""
        Try
            _SQL = "SELECT menu_to_item_tbl.mnu_id, menu_to_item_tbl.item_id, menu_to_item_tbl.item_type, menu_to_item_tbl.item_title, "
            _SQL = _SQL & "menu_to_item_tbl.item_link, menu_to_item_tbl.item_target, menu_to_item_tbl.order_loc, "
            _SQL = _SQL & "menu_to_item_tbl.item_description, menu_to_item_tbl.id, menu_to_item_tbl.link_type, "
            _SQL = _SQL & "menu_to_item_tbl.content_language, menu_tbl.folder_id, menu_to_item_tbl.item_image, menu_to_item_tbl.item_image_override "
            _SQL = _SQL & "FROM menu_to_item_tbl LEFT JOIN menu_tbl ON (menu_to_item_tbl.content_language = menu_tbl.content_language) "
            _SQL = _SQL & " AND (menu_to_item_tbl.mnu_id = menu_tbl.mnu_id) "
            ' With no language set, only the row id filters, so a row in any language can match.
            If m_RequestInfo.ContentLanguage = -1 Then
                _SQL = _SQL & " WHERE (menu_to_item_tbl.id = @id)"
            Else
                ' Both sides of the OR below require content_language = @content_language, so only
                ' the row in the requested language matches.
                Dim _SQL1 As String = "select id from menu_to_item_tbl where menu_to_item_tbl.content_language=@content_language"
                _SQL = _SQL & " WHERE (((menu_to_item_tbl.id)=@id) AND ( ((menu_to_item_tbl.content_language)=@content_language"
                _SQL = _SQL & " and menu_to_item_tbl.id not in (" & _SQL1 & ")) "
                _SQL = _SQL & " Or (menu_to_item_tbl.content_language)=@content_language))"
            End If

            Using _Connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using _Command As SqlClient.SqlCommand = _
                    New SqlClient.SqlCommand(_SQL, _Connection)

                    _Command.CommandType = CommandType.Text

                    _Command.Parameters.Add("@id", SqlDbType.BigInt).Value = Id
                    ' The language parameter is added only in the branch whose SQL refers to it.
                    If (m_RequestInfo.ContentLanguage <> -1) Then
                        _Command.Parameters.Add("@content_language", SqlDbType.Int).Value = CType(m_RequestInfo.ContentLanguage, Object)
                    End If

                    _Connection.Open()

                    Using dr As SqlClient.SqlDataReader = _Command.ExecuteReader()

                        ' Loop through the results
                        While dr.Read()
                            ' Collection keys must be unique, so only the first matching row is
                            ' read. With no language set, several rows can match.
                            _MenuItem.Add(CStr(dr("id")), "ID")
                            _MenuItem.Add(CStr(dr("mnu_id")), "MenuID")
                            _MenuItem.Add(CStr(dr("item_id")), "ItemID")
                            _MenuItem.Add(CStr(dr("item_type")), "ItemType")
                            _MenuItem.Add(ReadDbString(dr("item_title")), "ItemTitle")
                            _MenuItem.Add(ReadDbString(dr("item_description")), "ItemDescription")
                            _MenuItem.Add(ReadDbString(dr("item_link")), "ItemLink")
                            _MenuItem.Add(ReadDbString(dr("link_type")), "LinkType")
                            _MenuItem.Add(ReadDbString(dr("item_target")), "ItemTarget")
                            _MenuItem.Add(CStr(dr("order_loc")), "Order")
                            _MenuItem.Add(CStr(dr("folder_id")), "FolderId")
                            ' Unlike the other numeric columns converted with CStr, the language
                            ' is read through ReadDbWholeNumber.
                            _MenuItem.Add(ReadDbWholeNumber(dr("content_language")), "ContentLanguage")
                            _MenuItem.Add(ReadDbString(dr("item_image")), "ItemImage")
                            ' ImageOverride is True only when the column holds 1; a null or any
                            ' other value gives False.
                            If (Not IsDBNull(dr("item_image_override"))) Then
                                If CInt(dr("item_image_override")) = 1 Then
                                    _MenuItem.Add(True, "ImageOverride")
                                Else
                                    _MenuItem.Add(False, "ImageOverride")
                                End If
                            Else
                                _MenuItem.Add(False, "ImageOverride")
                            End If
                            Exit While
                        End While
                    End Using
                End Using
            End Using

            ' When no row matches, an empty Collection is returned, so callers should check Count
            ' or key presence.
            Return _MenuItem
        Catch ex As Exception
            ' The error path sets an empty Collection as the return value before the exception is
            ' handed on.
            GetMenuItemByID = New Collection
            EkException.ThrowException(ex)
        End Try

    End Function

#End Region

End Class
