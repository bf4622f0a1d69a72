' Reads menu and calendar-link data for the content layer and returns it as Collections or a
' DataSet. Calendar links come from a provider reader, with each row turned into a keyed
' Collection. GetMenu runs a stored procedure into a DataSet and hands back an output flag through
' a ByRef argument. GetMenusForAncestor opens its own SqlConnection from the request's connection
' string and builds one keyed Collection per menu row. Every method passes its failures to
' EkException.ThrowException.
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Calendar"
    ''' <summary>
    ''' Returns one inner Collection per calendar event, keyed "event_id" and "qlink". The result is
    ''' empty when the table has no rows.
    ''' </summary>
    Public Function getaAllCalendarLinks() As Collection
        Dim strSql As String
        Dim dr As DbDataReader = Nothing
        Dim oLinkList As New Collection
        Dim aLink As New Collection
        Try
            strSql = "select event_id, qlink from calendar_event_tbl"
            dr = ExecSQLReturnDR(strSql)
            While dr.Read()
                ' Each row needs a new Collection because oLinkList keeps references. Reusing one
                ' object would make a second Add with the key "event_id" throw for a duplicate
                ' key.
                aLink = New Collection
                aLink.Add(CType(dr("event_id"), Long), "event_id")
                aLink.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("qlink")), "qlink")
                oLinkList.Add(aLink)
            End While
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs whether the loop finishes or a read or cast throws, so the reader is never left
            ' open by this method.
            CloseReader(dr)
        End Try
        Return oLinkList
    End Function

#End Region

#Region "Retrieval - Menu"

    ''' <summary>
    ''' Fills a DataSet from the menu procedure and passes the procedure's "privateexists" output
    ''' back to the caller through PrivateExists.
    ''' </summary>
    Function GetMenu(ByVal menuId As Long, ByVal languageId As Long, ByRef PrivateExists As Boolean) As DataSet
        Dim menuDs As DataSet = New DataSet()
        Dim dataAdapter As DbDataAdapter
        Dim strSQL As String = "cms_getmenu"
        Try
            ' Only a signed-in user (UserId above 0) in preview mode gets the preview procedure.
            ' Anonymous preview requests use the normal one.
            If m_RequestInfo.PreviewMode AndAlso m_RequestInfo.UserId > 0 Then
                strSQL = "cms_getmenu_preview"
            End If
            dataAdapter = Provider.CreateDataAdapter()
            Using dbAccess As DbConnection = GetDBConnection()
                Using command As DbCommand = GetDBCommand(dbAccess, strSQL)
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("menuid", menuId, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", languageId, DbType.Int32, 4))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("userid", m_RequestInfo.UserId, DbType.Int64, 8))
                    ' Declared as an output parameter, so its value can only be read from the
                    ' command after the procedure's results have been consumed.
                    command.Parameters.Add(SqlDbParameter.SqlOutParameter("privateexists", 0, DbType.Boolean, 1))
                    dbAccess.Open()
                    dataAdapter.SelectCommand = command
                    dataAdapter.Fill(menuDs)
                    ' Read after Fill because output parameters are filled only once all result
                    ' sets have been read. Reading it before Fill would give the initial value.
                    PrivateExists = Convert.ToBoolean(command.Parameters("privateexists").Value)
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return menuDs
    End Function

    ''' <summary>
    ''' Returns the menu whose id is MenuID together with every menu whose ancestor_id equals
    ''' MenuID. Each row becomes a Collection keyed MenuID, MenuLang, MenuName and so on, and the
    ''' result is empty when nothing matches.
    ''' </summary>
    Function GetMenusForAncestor(ByVal MenuID, ByVal LangID)
        Dim strSql As String
        Dim field1 As New Collection
        Dim col As New Collection
        Try
            ' A ContentLanguage of -1 means no language filter, so LangID is not used on this
            ' branch.
            If (Me.m_RequestInfo.ContentLanguage = -1) Then
                'Don't add language filter
                strSql = "SELECT " & "menu_tbl.mnu_id, " &
                                   "menu_tbl.content_language, " &
                                   "menu_tbl.mnu_name, " &
                                   "menu_tbl.mnu_type, " &
                                   "menu_tbl.mnu_link, " &
                                   "menu_tbl.parent_id, " &
                                   "menu_tbl.ancestor_id, " &
                                   "menu_tbl.folder_id, " &
                                   "menu_tbl.template_link, " &
                                   "menu_tbl.mnu_description, " &
                                   "menu_tbl.mnu_image, " &
                                   "menu_tbl.mnu_image_override, " &
                                   "menu_tbl.mnu_to_folders, " &
                                   "menu_tbl.mnu_to_templates, " &
                                   "dynamic_replication_method " &
                             " From menu_tbl" &
                             " Where (menu_tbl.mnu_id = @mnu_id) Or (menu_tbl.ancestor_id = @mnu_id) "
            Else
                ' The language test is repeated inside both OR branches, so it limits both the
                ' root menu and its descendants. Putting it only once, next to the OR, would not
                ' filter one of the two branches.
                strSql = "SELECT " & "menu_tbl.mnu_id, " &
                                   "menu_tbl.content_language, " &
                                   "menu_tbl.mnu_name, " &
                                   "menu_tbl.mnu_type, " &
                                   "menu_tbl.mnu_link, " &
                                   "menu_tbl.parent_id, " &
                                   "menu_tbl.ancestor_id, " &
                                   "menu_tbl.folder_id, " &
                                   "menu_tbl.template_link, " &
                                   "menu_tbl.mnu_description, " &
                                   "menu_tbl.mnu_image, " &
                                   "menu_tbl.mnu_image_override, " &
                                   "menu_tbl.mnu_to_folders, " &
                                   "menu_tbl.mnu_to_templates, " &
                                   "dynamic_replication_method " &
                            "From menu_tbl " &
                            " Where (menu_tbl.mnu_id = @mnu_id" &
                            " and menu_tbl.content_language= @content_language" &
                            ") Or (menu_tbl.ancestor_id = @mnu_id " &
                            " and menu_tbl.content_language= @content_language" &
                            ") "
            End If

            Using con As New SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(strSql, con)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@mnu_id", SqlDbType.BigInt).Value = MenuID
                    ' Same condition as the SQL choice above. @content_language is only added when
                    ' the query text refers to it, so the two tests must change together.
                    If (Me.m_RequestInfo.ContentLanguage <> -1) Then
                        cmd.Parameters.Add("@content_language", SqlDbType.BigInt).Value = LangID
                    End If
                    con.Open()

                    Using dataReader As SqlDataReader = cmd.ExecuteReader()
                        While dataReader.Read()
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(dataReader("mnu_id"), 0), "MenuID")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataReader("content_language")), "MenuLang")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_name")), "MenuName")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataReader("mnu_type")), "MenuType")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_link")), "MenuLink")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(dataReader("parent_id"), 0), "MenuParentID")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(dataReader("ancestor_id"), 0), "MenuAncestorID")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(dataReader("folder_id"), 0), "MenuFolderID")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("template_link")), "MenuTemplate")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_description")), "MenuDescription")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_image")), "MenuImage")
                            ' ImageOverride is True only for a non-null value equal to 1. For
                            ' example, NULL, 0 and 2 all store False.
                            If Not (IsDBNull(dataReader("mnu_image_override"))) Then
                                If (Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataReader("mnu_image_override")) = 1) Then
                                    field1.Add(True, "ImageOverride")
                                Else
                                    field1.Add(False, "ImageOverride")
                                End If
                            Else
                                field1.Add(False, "ImageOverride")
                            End If

                            ' Removes every leading and trailing semicolon but keeps the inner
                            ' separators. For example, ";12;15;" becomes "12;15" and ";;" becomes
                            ' an empty string.
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_to_folders")).TrimStart(";"c).TrimEnd(";"c), "AssociatedFolders")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("mnu_to_templates")).TrimStart(";"c).TrimEnd(";"c), "AssociatedTemplates")
                            field1.Add(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataReader("dynamic_replication_method")), "EnableReplication")

                            col.Add(field1)
                            ' A new Collection after each row keeps every entry in col as a
                            ' separate object. Without it, the next row's Add calls would fail on
                            ' duplicate keys.
                            field1 = New Collection
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return col
    End Function

    ''' <summary>
    ''' Convenience overload for callers that do not need the private-items flag. It forwards to the
    ''' four-argument overload with a local flag that is then dropped.
    ''' </summary>
    Overloads Function GetAllMenuDataForAncestor(ByVal MenuID As Object, ByVal LangID As Object, ByVal PreviewMode As Boolean)
        Dim privateExists As Boolean = False
        Return GetAllMenuDataForAncestor(MenuID, LangID, PreviewMode, privateExists)
    End Function

#End Region

End Class
