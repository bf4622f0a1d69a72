' Reads menu records and their items from the CMS database and returns them as nested VB
' Collections, with each row held as a Collection of values under string keys. pGetMenuItem
' returns the items of one menu. GetAllMenuInfo lists menus of type 0, then runs one extra query
' per menu and attaches that menu's items under the "ItemInfo" key. GetMenuReport instead calls a
' stored procedure for a paged, searchable list and writes the total row count back into the
' caller's PageRequestData. Every query is scoped by m_RequestInfo.ContentLanguage, where -1 drops
' the language filter, and caught exceptions are handed to EkException.ThrowException.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.DataIO.LibraryDataProvider
Imports Jallavik.Cms.ContentJsonSerializer
Imports Jallavik.Cms.Comments
Imports Jallavik.Cms.Content.Calendar

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Implements"

#Region "Menu"
    ''' <summary>
    ''' Returns one keyed Collection per menu_to_item_tbl row of the given menu, in order_loc order;
    ''' TemplateLink is used as the item link only for rows whose link_type is 1.
    ''' </summary>
    Private Function pGetMenuItem(ByVal MenuId As Int64, Optional ByVal TemplateLink As String = "") As Collection

        Dim aReturnValue As Collection = New Collection
        Dim sSql As String = ""
        Dim aMenu As Collection

        Try

            ' A ContentLanguage of -1 means no language filter; any other value adds a
            ' content_language condition, and the matching parameter is added below under the same
            ' test so the SQL text and the parameter list stay in step.
            If (m_RequestInfo.ContentLanguage = -1) Then
                sSql = "SELECT * FROM menu_to_item_tbl WHERE mnu_id = @mnu_id ORDER BY order_loc"
            Else
                sSql = "SELECT menu_to_item_tbl.* From menu_to_item_tbl " _
                    & "WHERE menu_to_item_tbl.mnu_id = @mnu_id AND menu_to_item_tbl.content_language= @content_language " _
                    & "ORDER BY menu_to_item_tbl.order_loc"
            End If

            Using connExec As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdExec As New SqlClient.SqlCommand(sSql, connExec)
                    cmdExec.CommandType = CommandType.Text
                    ' MenuId is bound as BigInt to match the Int64 argument; @content_language is
                    ' added only when the SQL above references it.
                    cmdExec.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = MenuId
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        cmdExec.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    connExec.Open()
                    Using dr As SqlClient.SqlDataReader = cmdExec.ExecuteReader()
                        While dr.Read()
                            ' A fresh Collection per row is required because Collection.Add throws
                            ' on a duplicate key, and every row reuses the same keys such as "ID"
                            ' and "ItemTitle".
                            aMenu = New Collection
                            aMenu.Add(CStr(dr("id")), "ID")
                            aMenu.Add(CStr(dr("mnu_id")), "MenuID")
                            aMenu.Add(CStr(dr("item_id")), "ItemID")
                            aMenu.Add(CStr(dr("item_type")), "ItemType")

                            ' A NULL content_language is stored as an empty string, so the
                            ' "ContentLanguage" key is always present for callers.
                            If Not IsDBNull(dr("content_language")) Then
                                aMenu.Add(CStr(dr("content_language")), "ContentLanguage")
                            Else
                                aMenu.Add("", "ContentLanguage")
                            End If

                            aMenu.Add(EkFunctions.ReadDbString(dr("item_title")), "ItemTitle")
                            aMenu.Add(EkFunctions.ReadDbString(dr("item_description")), "ItemDescription")
                            If Not IsDBNull(dr("link_type")) Then
                                ' With link_type 1, ItemLink comes from the TemplateLink argument,
                                ' not the stored item_link, so calling with the default "" gives
                                ' an empty link; any other non-NULL link_type uses item_link.
                                ' LinkType keeps the column value, while a NULL link_type falls to
                                ' the Else branch, which uses item_link and reports LinkType "0".
                                If Convert.ToInt32(dr("link_type")) = 1 Then

                                    aMenu.Add(TemplateLink, "ItemLink")
                                Else
                                    aMenu.Add(EkFunctions.ReadDbString(dr("item_link")), "ItemLink")

                                End If
                                aMenu.Add(EkFunctions.ReadDbString(dr("link_type")), "LinkType")

                            Else
                                aMenu.Add(EkFunctions.ReadDbString(dr("item_link")), "ItemLink")
                                aMenu.Add("0", "LinkType")
                            End If
                            aMenu.Add(EkFunctions.ReadDbString(dr("item_target")), "ItemTarget")
                            aMenu.Add(CStr(dr("order_loc")), "Order")
                            aMenu.Add(EkFunctions.ReadDbString(dr("item_image")), "ItemImage")
                            ' ImageOverride is True only when item_image_override is exactly 1; 0,
                            ' any other number, or NULL all give False.
                            If Not IsDBNull(dr("item_image_override")) Then
                                If CInt(dr("item_image_override")) = 1 Then
                                    aMenu.Add(True, "ImageOverride")
                                Else
                                    aMenu.Add(False, "ImageOverride")
                                End If
                            Else
                                aMenu.Add(False, "ImageOverride")
                            End If


                            ' Rows are appended in reader order, so index 1 of the result is the
                            ' item with the lowest order_loc.
                            aReturnValue.Add(aMenu)
                            aMenu = Nothing
                        End While

                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure while building or reading is passed to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
        Return aReturnValue
    End Function
    ''' <summary>
    ''' Lists menus whose mnu_type is 0, either for one folder or across all folders, and gives each
    ''' menu an "ItemInfo" Collection of its items.
    ''' </summary>
    Public Function GetAllMenuInfo(ByVal FolderID As Int64, ByVal selByFolder As Boolean, ByVal OrderBy As String) As Collection

        Dim aReturnValue As Collection = New Collection
        Dim aItemInfo As Collection = New Collection
        Dim aReturnMenuItemValue As Collection = New Collection
        Dim aMenuInfo As Collection
        Dim sWhere As String = ""
        Dim x As Integer
        Dim sMenuSql As String = ""

        Try
            ' If EnsureValidLanguage fails, an empty Collection is returned and no query runs.
            If Not EnsureValidLanguage() Then
                Return aReturnValue
            End If

            If (m_RequestInfo.ContentLanguage = -1) Then
                sWhere = " WHERE mnu_type = 0 "
            Else
                sWhere = " WHERE menu_tbl.mnu_type = 0 " _
                        & " AND menu_tbl.content_language = @content_language "
            End If

            sMenuSql = "SELECT menu_tbl.mnu_id,menu_tbl.content_language," _
                & " mnu_name, mnu_description, folder_id, recursive, user_id, date_created, last_edit_date, last_edit_lname, last_edit_fname, last_edit_fname, mnu_image, mnu_image_override, dynamic_replication_method" _
                & " FROM menu_tbl "

            ' sWhere holds both the filters and the ORDER BY clause, so it must be appended last.
            ' OrderBy is compared in lower case: "Date" sorts by last_edit_date DESC, "name" by
            ' editor last then first name, and an unknown value falls back to mnu_name. Without
            ' selByFolder, FolderID is ignored and menus are sorted by folder_id.
            If (selByFolder) Then
                sWhere += " AND (menu_tbl.folder_id = @folder_id ) "
                Select Case LCase(OrderBy)
                    Case "title"
                        sWhere += " ORDER BY mnu_name"
                    Case "date"
                        sWhere += " ORDER BY last_edit_date DESC"
                    Case "collectionid"
                        sWhere += " ORDER BY mnu_id"
                    Case "name"
                        sWhere += " ORDER By last_edit_lname,last_edit_fname"
                    Case Else
                        sWhere += " ORDER BY mnu_name"
                End Select
            Else
                sWhere += " ORDER By folder_id"
            End If
            sMenuSql = sMenuSql & sWhere
            Using connExec As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdExec As New SqlClient.SqlCommand(sMenuSql, connExec)
                    cmdExec.CommandType = CommandType.Text
                    ' @folder_id is added in both cases, but the SQL text references it only when
                    ' selByFolder is True.
                    cmdExec.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        cmdExec.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    connExec.Open()
                    Using dr As SqlClient.SqlDataReader = cmdExec.ExecuteReader()
                        While dr.Read()
                            aMenuInfo = New Collection
                            aMenuInfo.Add(CLng(dr("mnu_id")), "MenuID")
                            ' CLng on content_language, folder_id, recursive and user_id expects
                            ' non-NULL columns; unlike the image override, these are not checked
                            ' for DBNull.
                            aMenuInfo.Add(CLng(dr("content_language")), "ContentLanguage")
                            aMenuInfo.Add(EkFunctions.ReadDbString(dr("mnu_name"), True, False), "MenuTitle")
                            aMenuInfo.Add(EkFunctions.ReadDbString(dr("mnu_description")), "MenuDescription")
                            aMenuInfo.Add(CLng(dr("folder_id")), "FolderID")
                            aMenuInfo.Add(CLng(dr("recursive")), "Recursive")
                            aMenuInfo.Add(EkFunctions.ReadDbDate(dr("date_created")), "DateCreated")
                            ' The display date is built from the value stored just above, so
                            ' DateCreated must be added before DisplayDateCreated; it is formatted
                            ' for the valid content language and the user's time zone.
                            ' LastEditDate follows the same order.
                            aMenuInfo.Add(EkFunctions.FormatDisplayDate(aMenuInfo.Item("DateCreated"), Me.GetValidContentLanguage(), Me.m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                            aMenuInfo.Add(EkFunctions.ReadDbDate(dr("last_edit_date")), "LastEditDate")
                            aMenuInfo.Add(EkFunctions.FormatDisplayDate(aMenuInfo.Item("LastEditDate"), Me.GetValidContentLanguage(), Me.m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            aMenuInfo.Add(CLng(dr("user_id")), "UserID")
                            aMenuInfo.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFName")
                            aMenuInfo.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLName")
                            aMenuInfo.Add(EkFunctions.ReadDbString(dr("mnu_image")), "MenuImage")
                            If Not IsDBNull(dr("mnu_image_override")) Then
                                If CInt(dr("mnu_image_override")) = 1 Then
                                    aMenuInfo.Add(True, "ImageOverride")
                                Else
                                    aMenuInfo.Add(False, "ImageOverride")
                                End If
                            Else
                                aMenuInfo.Add(False, "ImageOverride")
                            End If
                            ' EnableReplication holds dynamic_replication_method as read by
                            ' ReadDbWholeNumber.
                            aMenuInfo.Add(EkFunctions.ReadDbWholeNumber(dr("dynamic_replication_method")), "EnableReplication")
                            aReturnValue.Add(aMenuInfo)
                            aMenuInfo = Nothing
                        End While
                    End Using
                End Using
            End Using
            ' Items are loaded in a second pass after the menu reader is closed, using one new
            ' connection and query per menu, so N menus cost N+1 queries.
            If aReturnValue.Count <> 0 Then
                For x = 1 To aReturnValue.Count
                    ' This item query has no language filter and does not read link_type, so
                    ' ItemLink here is always the stored item_link and no LinkType or
                    ' ContentLanguage key is added.
                    sMenuSql = "SELECT id, mnu_id, item_id, item_title, item_type, item_link, item_target, item_description, order_loc, item_image," _
                        & " item_image_override" _
                        & " FROM menu_to_item_tbl" _
                        & " WHERE" _
                        & " (mnu_id = @mnu_id)" _
                        & " ORDER BY order_loc "
                    Using connExec As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmdExec As New SqlClient.SqlCommand(sMenuSql, connExec)
                            cmdExec.CommandType = CommandType.Text
                            ' Collection indexes are 1-based, matching the 1 To Count loop; the
                            ' menu id comes from the "MenuID" key stored in the first pass.
                            cmdExec.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = aReturnValue.Item(x)("MenuID")
                            connExec.Open()
                            Using dr As SqlClient.SqlDataReader = cmdExec.ExecuteReader()
                                While dr.Read()
                                    aReturnMenuItemValue.Add(CStr(dr("id")), "ID")
                                    aReturnMenuItemValue.Add(CStr(dr("mnu_id")), "MenuID")
                                    aReturnMenuItemValue.Add(CStr(dr("item_id")), "ItemID")
                                    aReturnMenuItemValue.Add(CStr(dr("item_type")), "ItemType")

                                    aReturnMenuItemValue.Add(EkFunctions.ReadDbString(dr("item_title")), "ItemTitle")
                                    aReturnMenuItemValue.Add(EkFunctions.ReadDbString(dr("item_description")), "ItemDescription")
                                    aReturnMenuItemValue.Add(EkFunctions.ReadDbString(dr("item_link")), "ItemLink")
                                    ' item_target is read with CStr here, not ReadDbString as in
                                    ' pGetMenuItem.
                                    aReturnMenuItemValue.Add(CStr(dr("item_target")), "ItemTarget")
                                    aReturnMenuItemValue.Add(CStr(dr("order_loc")), "Order")
                                    aReturnMenuItemValue.Add(EkFunctions.ReadDbString(dr("item_image")), "ItemImage")
                                    If Not IsDBNull(dr("item_image_override")) Then
                                        If CInt(dr("item_image_override")) = 1 Then
                                            aReturnMenuItemValue.Add(True, "ImageOverride")
                                        Else
                                            aReturnMenuItemValue.Add(False, "ImageOverride")
                                        End If
                                    Else
                                        aReturnMenuItemValue.Add(False, "ImageOverride")

                                    End If
                                    ' After each row is added, a new Collection replaces the old
                                    ' one so the next row's keys do not collide.
                                    aItemInfo.Add(aReturnMenuItemValue)
                                    aReturnMenuItemValue = Nothing
                                    aReturnMenuItemValue = New Collection
                                End While
                            End Using
                        End Using
                    End Using
                    ' Each menu gets its own "ItemInfo" Collection, and aItemInfo is then replaced
                    ' so menus never share item lists; a menu with no items gets an empty
                    ' Collection.
                    aReturnValue.Item(x).Add(aItemInfo, "ItemInfo")
                    aItemInfo = New Collection
                Next

            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return aReturnValue
    End Function
    ''' <summary>
    ''' Returns one page of menus from a stored procedure, filtered by SearchText; request supplies
    ''' PageSize and CurrentPage and receives RecordsAffected, the total count reported by the
    ''' procedure.
    ''' </summary>
    Public Function GetMenuReport(ByVal FolderID As Int64, ByVal selByFolder As Boolean, ByVal OrderBy As String, ByVal SearchText As String, ByRef request As PageRequestData) As Collection

        Dim aReturnValue As Collection = New Collection
        Dim aItemInfo As Collection = New Collection
        Dim aReturnMenuItemValue As Collection = New Collection
        Dim aMenuInfo As Collection

        Try
            ' As in GetAllMenuInfo, an invalid language returns an empty Collection without
            ' touching the database.
            If Not EnsureValidLanguage() Then
                Return aReturnValue
            End If

            ' This method uses the class's Connection and Command members created through
            ' Provider, not local Using blocks, so those members are overwritten by each call.
            ' Clearing the parameters ensures that only the ones added below are sent.
            Me.Connection = Provider.CreateConnection
            Me.Connection.ConnectionString = Me.m_RequestInfo.ConnectionString
            Me.Command = Provider.CreateCommand
            Me.Command.Connection = Me.Connection
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Clear()

            ' The procedure is chosen by language, and only cms_getallmenubylanguage receives the
            ' language parameter.
            If (m_RequestInfo.ContentLanguage = -1) Then
                Command.CommandText = "cms_getallmenu"
            Else
                Command.CommandText = "cms_getallmenubylanguage"
                Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("language", m_RequestInfo.ContentLanguage, DbType.Int32, 4, ParameterDirection.Input))
            End If
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pagesize", request.PageSize, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pageindex", request.CurrentPage, DbType.Int32, 4, ParameterDirection.Input))
            ' SearchText must not be Nothing, because its Length sets the parameter size; an empty
            ' string gives a size of 0.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("searchtext", SearchText, DbType.String, SearchText.Length, ParameterDirection.Input))
            ' recordsaffected is an output parameter, so its value can be read only after the
            ' procedure's results have been consumed.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("recordsaffected", 0, DbType.Int32, 4, ParameterDirection.Output))

            Connection.Open()
            ' CloseConnection makes closing the reader also close the connection. With SqlClient,
            ' output parameters are filled only once the reader is closed, which is why
            ' RecordsAffected is read after this block.
            Using dr As System.Data.Common.DbDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    aMenuInfo = New Collection
                    aMenuInfo.Add(CLng(dr("mnu_id")), "MenuID")
                    aMenuInfo.Add(CLng(dr("content_language")), "ContentLanguage")
                    aMenuInfo.Add(EkFunctions.ReadDbString(dr("mnu_name"), True, False), "MenuTitle")
                    aMenuInfo.Add(EkFunctions.ReadDbString(dr("mnu_description")), "MenuDescription")
                    aMenuInfo.Add(CLng(dr("folder_id")), "FolderID")
                    aMenuInfo.Add(CLng(dr("recursive")), "Recursive")
                    ' The procedures return the dates as date_created_date and
                    ' last_edit_date_date, not the menu_tbl column names used in GetAllMenuInfo.
                    aMenuInfo.Add(EkFunctions.ReadDbDate(dr("date_created_date")), "DateCreated")
                    aMenuInfo.Add(EkFunctions.FormatDisplayDate(aMenuInfo.Item("DateCreated"), Me.GetValidContentLanguage(), Me.m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                    aMenuInfo.Add(EkFunctions.ReadDbDate(dr("last_edit_date_date")), "LastEditDate")
                    aMenuInfo.Add(EkFunctions.FormatDisplayDate(aMenuInfo.Item("LastEditDate"), Me.GetValidContentLanguage(), Me.m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                    aMenuInfo.Add(CLng(dr("user_id")), "UserID")
                    aMenuInfo.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditorFName")
                    aMenuInfo.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditorLName")
                    aMenuInfo.Add(EkFunctions.ReadDbString(dr("mnu_image")), "MenuImage")
                    If Not IsDBNull(dr("mnu_image_override")) Then
                        If CInt(dr("mnu_image_override")) = 1 Then
                            aMenuInfo.Add(True, "ImageOverride")
                        Else
                            aMenuInfo.Add(False, "ImageOverride")
                        End If
                    Else
                        aMenuInfo.Add(False, "ImageOverride")
                    End If

                    ' Compared with GetAllMenuInfo, each row also carries Path, HasChildren,
                    ' ParentID, ItemCount and AncestorID, but no "ItemInfo" item list.
                    aMenuInfo.Add(EkFunctions.ReadDbString(dr("folder_path")), "Path")
                    aMenuInfo.Add(EkFunctions.ReadDbWholeNumber(dr("dynamic_replication_method")), "EnableReplication")
                    aMenuInfo.Add(Convert.ToBoolean(dr("haschildren")), "HasChildren")

                    aMenuInfo.Add(CLng(dr("parent_id")), "ParentID")
                    aMenuInfo.Add(CLng(dr("item_count")), "ItemCount")
                    aMenuInfo.Add(CLng(dr("ancestor_id")), "AncestorID")
                    aReturnValue.Add(aMenuInfo)
                    aMenuInfo = Nothing
                End While
                dr.Close()
            End Using
            Connection.Close()
            Connection.Dispose()
            ' The total row count is converted with CInt, so the procedure must set the output
            ' value; a NULL value would fail the conversion.
            request.RecordsAffected = CInt(Command.Parameters("recordsaffected").Value)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The Finally block runs on both the success and failure paths; closing and disposing
            ' an ADO.NET connection a second time is allowed, so the earlier Close and Dispose do
            ' not conflict.
            Connection.Close()
            Command.Dispose()
            Connection.Dispose()
            aMenuInfo = Nothing
        End Try

        Return aReturnValue
    End Function

#End Region

#End Region

End Class
