' Maintains permission-inheritance flags on folders and content, reads library items for
' content/parent pairs, deletes a content item's library items, and records approval-chain state.
' Each write method builds its SQL text, binds parameters, opens its own SqlConnection and runs
' one statement, passing any error to EkException.ThrowException. The library read first turns
' library type names into type IDs, then queries the items in batches of 20 pairs and groups the
' rows under "ContentID-ParentID" keys. GetLibItemByContentAndParentv2_0 wraps that read for a
' single pair. The language scope comes from m_RequestInfo.ContentLanguage; a value of -1 drops
' the language filter from the content updates.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Imports Jallavik.Cms.Interfaces.Context
Imports System.Diagnostics.CodeAnalysis
#Region "EkContentRW"


Partial Public Class EkContentRW
    Inherits Jallavik.Cms.DataIO.EkModuleRW

    ''' <summary>
    ''' Turns permission inheritance off for one folder or content item by setting
    ''' inherit_permissions to 0 and rewriting inherit_permissions_from.
    ''' </summary>
    Public Function DisableItemInheritancev2_0(ByVal ItemId As Long, ByVal RequestType As String) As Boolean
        Dim TableName As String
        Dim ParentId As Long = 0

        Try
            ' Any request type other than "folder", in any letter case, is treated as content.
            ' RequestType is normalized because it becomes the column prefix, giving "folder_id"
            ' or "content_id".
            If (LCase(RequestType) = "folder") Then
                RequestType = "folder"
                TableName = "content_folder_tbl"
                ' A folder that stops inheriting records its own id as the source. Content keeps
                ' ParentId at 0.
                ParentId = ItemId
            Else
                RequestType = "content"
                TableName = "content"
            End If

            Dim sql As String
            sql = "UPDATE " & TableName & " "
            sql = sql & "SET inherit_permissions = 0, "
            ' ParentId is a Long concatenated into the text, not bound as a parameter.
            sql = sql & "inherit_permissions_from =  " & ParentId
            ' Only content rows are narrowed by language, and only when a specific language is
            ' set. With -1, every language row of the content id is updated.
            If (RequestType = "content") And (m_RequestInfo.ContentLanguage <> -1) Then
                sql = sql & " WHERE " & RequestType & "_id = @id AND content_language=@language_id"
            Else
                sql = sql & " WHERE " & RequestType & "_id = @id"
            End If

            Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlComm As New SqlCommand(sql, sqlConnection)
                    sqlComm.CommandType = System.Data.CommandType.Text

                    sqlComm.Parameters.Add("@id", System.Data.SqlDbType.BigInt).Value = ItemId
                    ' @language_id is bound even when the WHERE clause doesn't reference it.
                    sqlComm.Parameters.Add("@language_id", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage

                    sqlConnection.Open()
                    sqlComm.ExecuteNonQuery()
                End Using
            End Using

        Catch _Exception As Exception
            EkException.ThrowException(_Exception)
        End Try

    End Function

    ''' <summary>
    ''' Turns inheritance on for a folder or content item and records InheritedFrom as the source
    ''' the permissions come from.
    ''' </summary>
    Public Function SetItemInheritancev2_0(ByVal ItemId As Long, ByVal RequestType As String, ByVal InheritedFrom As Long) As Boolean
        Dim TableName As String

        Try
            If (LCase(RequestType) = "folder") Then
                RequestType = "folder"
                TableName = "content_folder_tbl"
            Else
                RequestType = "content"
                TableName = "content"
            End If

            Dim sql As String
            sql = "UPDATE " & TableName & " "
            sql = sql & "SET inherit_permissions = 1, "
            sql = sql & "inherit_permissions_from = @inherit_permissions_from "
            ' For RequestType "Folder" this yields "UPDATE content_folder_tbl SET
            ' inherit_permissions = 1, inherit_permissions_from = @inherit_permissions_from WHERE
            ' folder_id = @id".
            sql = sql & "WHERE " & RequestType & "_id = @id"
            If (RequestType = "content") And (m_RequestInfo.ContentLanguage <> -1) Then
                sql = sql & " AND content_language=@language_id"
            End If


            Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlComm As New SqlCommand(sql, sqlConnection)
                    sqlComm.CommandType = System.Data.CommandType.Text

                    sqlComm.Parameters.Add("@id", System.Data.SqlDbType.BigInt).Value = ItemId
                    sqlComm.Parameters.Add("@language_id", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    sqlComm.Parameters.Add("@inherit_permissions_from", System.Data.SqlDbType.BigInt).Value = InheritedFrom

                    sqlConnection.Open()
                    sqlComm.ExecuteNonQuery()
                End Using
            End Using

        Catch _Exception As Exception
            EkException.ThrowException(_Exception)
        End Try

    End Function

    'sp27796
    Public Function GetLibItemByContentAndParentv2_0(ByVal LibraryType As String, ByVal ContentID As Long, ByVal ParentID As Long) As Collection

        'cReturn is the collection that holds just the collection of library files created from the libtype string
        Dim cReturn As Collection = Nothing
        ' Holds the keyed result of the batch method, whose values are lists of row collections.
        Dim result As Collection


        ' Builds the same shape the batch method reads: a collection of keyed collections, each
        ' holding "ContentID" and "ParentID".
        Dim cItems As New Collection()
        Try
            cItems.Add(New Collection)
            cItems(1).Add(ContentID, "ContentID")
            cItems(1).Add(ParentID, "ParentID")
            result = GetLibItemByContentAndParentv2_2(LibraryType, cItems, False)
            ' Must match the key format built in GetLibItemByContentAndParentv2_2. For example,
            ' ContentID 30 and ParentID 5 give "30-5".
            Dim key = ContentID & "-" & ParentID
            If (EkFunctions.DoesKeyExist(result, key)) Then
                cReturn = result(key)
            Else
                ' No matching rows gives an empty collection, not Nothing.
                cReturn = New Collection()
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if ThrowException returns; the caller then gets an empty collection.
            cReturn = New Collection()
        End Try

        Return cReturn
    End Function
    ''' <summary>
    ''' Returns library items for many content/parent pairs. LibraryType is a comma-separated list
    ''' of type names, and cItems is a 1-based collection of keyed collections with "ContentID" and
    ''' "ParentID". The result is keyed "ContentID-ParentID", and each value is a collection of row
    ''' collections. bSearchInfoOnly skips the id, type, title, user, relative and edit/date fields.
    ''' Returns Nothing when EnsureValidLanguage fails.
    ''' </summary>
    <SuppressMessage("Microsoft.Security", "CA2100")> _
    Public Function GetLibItemByContentAndParentv2_2(ByVal LibraryType As String, ByRef cItems As Collection, ByVal bSearchInfoOnly As Boolean) As Collection

        Dim dr As System.Data.Common.DbDataReader = Nothing
        Dim cReturn As New Collection()
        Dim cLibShort As New Collection()
        Dim LoopCount, Loopcount2, LoopCount4 As Integer
        Dim in_typeid_string, in_parentId_string, in_parentOnly_string, Key As String
        Dim RequestString As String
        Dim id_array() As String
        Dim u_string As String

        ' new code to convert array of lib_type IDs to work with select statement
        Dim params As New List(Of SqlParameter)
        ' light dynamic values
        Dim libraryTypePlaceholders = 0
        ' Holds the resolved library type ids. They are copied into each batch's parameter list.
        Dim sparams As New List(Of SqlParameter)
        Dim splaceholders = 0

        Try
            If (Not EnsureValidLanguage()) Then
                Return Nothing
            End If

            in_typeid_string = ""
            ' Names are not trimmed, so "images, files" looks up " files" with its leading space.
            id_array = Split(LibraryType, ",")
            RequestString = "SELECT libtype.libtype_id FROM libtype "
            u_string = ""
            For LoopCount = LBound(id_array) To UBound(id_array)
                libraryTypePlaceholders += 1
                ' "images,files" binds @libType_1='images' and @libType_2='files' and yields
                ' "libtype.lib_type = @libType_1 OR libtype.lib_type = @libType_2".
                params.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@libType_" & libraryTypePlaceholders, id_array(LoopCount), DbType.String, id_array(LoopCount).Length))
                If u_string <> "" Then
                    u_string = u_string & "OR libtype.lib_type = @libType_" & libraryTypePlaceholders & " "
                Else
                    u_string = u_string & "libtype.lib_type = @libType_" & libraryTypePlaceholders & " "
                End If
            Next
            If u_string <> "" Then
                RequestString = RequestString & " WHERE " & u_string
            End If
            LoopCount = 0
            dr = ExecSQLReturnDR(RequestString, params)

            ' If no type name matches, no item query runs and the empty cReturn is returned.
            If (dr.Read) Then
                Do
                    splaceholders += 1
                    ' The resolved ids reuse the names @libType_1, @libType_2, and so on. This
                    ' doesn't clash with the lookup because each batch rebuilds params from
                    ' scratch.
                    sparams.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@libType_" & splaceholders, dr("libtype_id"), DbType.Int64, 8))

                    ' Builds the IN list text, for example "@libType_1,@libType_2".
                    If (in_typeid_string.Length = 0) Then
                        in_typeid_string = "@libType_" & splaceholders
                    Else
                        in_typeid_string = in_typeid_string & ",@libType_" & splaceholders
                    End If
                Loop Until Not dr.Read()

                dr.Close()
                dr = Nothing

                ' LOOP THROUGH 20 AT A TIME
                For LoopCount = 1 To cItems.Count Step 20
                    ' Batches hold at most 20 pairs. With 45 items, LoopCount takes 1, 21 and 41.
                    ' At 41, 45-41=4 is below 20, so LoopCount4 = 5 covers items 41 to 45.
                    params = New List(Of SqlParameter)
                    If (cItems.Count - LoopCount < 20) Then
                        LoopCount4 = cItems.Count - LoopCount + 1
                    Else
                        LoopCount4 = 20
                    End If
                    libraryTypePlaceholders = 0
                    in_parentId_string = ""
                    in_parentOnly_string = ""
                    ' Each pair adds two parameters. It adds one clause that matches
                    ' content-linked rows on parent, content and language, and one that matches on
                    ' parent only.
                    For Loopcount2 = 0 To LoopCount4 - 1
                        libraryTypePlaceholders += 1
                        params.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@parentId_" & libraryTypePlaceholders, cItems(LoopCount + Loopcount2)("ParentID"), DbType.Int64, 8))
                        params.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@contentId_" & libraryTypePlaceholders, cItems(LoopCount + Loopcount2)("ContentID"), DbType.Int64, 8))
                        in_parentId_string = in_parentId_string & "((parent_id = @parentId_" & libraryTypePlaceholders & ") AND (library.content_id = @contentId_" & libraryTypePlaceholders & ") AND (library.content_language=@contentLanguage)) OR "
                        in_parentOnly_string = in_parentOnly_string & "(parent_id = @parentId_" & libraryTypePlaceholders & ") OR "
                    Next
                    ' Strips the trailing " OR " (four characters) left by the loop.
                    in_parentId_string = Left(in_parentId_string, Len(in_parentId_string) - 4)
                    in_parentOnly_string = Left(in_parentOnly_string, Len(in_parentOnly_string) - 4)
                    ' The first branch returns library rows tied to a content item, joined on id
                    ' and language, and takes content_type from the content row.
                    RequestString = "SELECT library.lib_id, library.libtype_id, library.lib_title, filename = (Select Link FROM dbo.cms_GetUrlAliasLink(library.Content_id,library.content_language,library.filename)), library.content_id,library.content_language, library.parent_id, library.user_id, make_relative, library.last_edit_fname, library.last_edit_lname,content.content_type, " & EkFunctions.GetDateRequest("library.date_created", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("library.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & " FROM library as library, libtype,content WHERE (library.content_id =content.content_id and library.content_language=content.content_language) AND ((library.libtype_id in ( " & in_typeid_string & ")) AND (libtype.libtype_id = library.libtype_id) AND (" & in_parentId_string & ")) "
                    RequestString = RequestString & " UNION  "
                    ' The second branch returns library rows with no content id or language,
                    ' matched on parent only, with content_type fixed at 0. UNION merges both
                    ' branches and drops duplicate rows.
                    RequestString = RequestString & "SELECT library.lib_id, library.libtype_id, library.lib_title, filename = (Select Link FROM dbo.cms_GetUrlAliasLink(library.Content_id,library.content_language,library.filename)), library.content_id,library.content_language, library.parent_id, library.user_id, make_relative, library.last_edit_fname, library.last_edit_lname,0 as content_type, " & EkFunctions.GetDateRequest("library.date_created", "", m_RequestInfo.ProviderInvariantName) & ", " & EkFunctions.GetDateRequest("library.last_edit_date", "", m_RequestInfo.ProviderInvariantName) & " FROM library as library, libtype,content WHERE (library.content_id IS NULL and library.content_language IS NULL) AND ((library.libtype_id in ( " & in_typeid_string & ")) AND (libtype.libtype_id = library.libtype_id) AND (" & in_parentOnly_string & ")) "
                    params.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("@contentLanguage", m_RequestInfo.ContentLanguage, DbType.Int64, 8))
                    ' A SqlParameter belongs to one command only, so each batch gets its own copy
                    ' of the type parameters.
                    For Each parameter In sparams
                        params.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter(parameter.ParameterName, parameter.Value, DbType.Int64, 8))
                    Next
                    dr = ExecSQLReturnDR(RequestString, params)
                    Do While dr.Read()
                        ' The id, type and title are left out in search-info mode. The filename,
                        ' content, language and parent fields are always kept.
                        If Not bSearchInfoOnly Then
                            cLibShort.Add(Convert.ToInt64(dr("lib_id")), "LibraryID")
                            cLibShort.Add(CInt(dr("libtype_id")), "LibraryTypeID")
                            cLibShort.Add(EkFunctions.ReadDbString(dr("lib_title")), "LibraryTitle")
                        End If
                        cLibShort.Add(EkFunctions.ReadDbString(dr("filename")), "LibraryFilename")

                        If IsDBNull(dr("content_id")) Then
                            ' A null content id is stored as "". This makes the key for a
                            ' parent-only row "-5" when ParentID is 5, so the single-pair wrapper
                            ' never finds it under "30-5".
                            cLibShort.Add("", "ContentID")
                        Else
                            cLibShort.Add(Convert.ToInt64(dr("content_id")), "ContentID")
                        End If
                        'TFS 826813 - Don't need to determine asset type with DB knowledge, This will allow 3rd parties to over-ride an asset type ID and behave like assets. 
                        If EkConstants.IsAssetContentType(CInt(dr("content_type")), True) Then
                            cLibShort.Add(EkEnumeration.CMSContentType.AssetBinaryFile, "ContentType")
                        Else
                            cLibShort.Add(CInt(dr("content_type")), "ContentType")
                        End If

                        If IsDBNull(dr("content_language")) Then
                            cLibShort.Add("", "ContentLanguage")
                        Else
                            cLibShort.Add(CLng(dr("content_language")), "ContentLanguage")
                        End If
                        If IsDBNull(dr("parent_id")) Then
                            cLibShort.Add("", "ParentID")
                        Else
                            cLibShort.Add(Convert.ToInt64(dr("parent_id")), "ParentID")
                        End If
                        If Not bSearchInfoOnly Then
                            If IsDBNull(dr("user_id")) Then
                                cLibShort.Add("", "UserID")
                            Else
                                cLibShort.Add(Convert.ToInt64(dr("user_id")), "UserID")
                            End If
                            ' Stores the whole LibraryType input string, not the row's own type
                            ' name.
                            cLibShort.Add(LibraryType, "LibraryType")
                            If IsDBNull(dr("make_relative")) Then
                                cLibShort.Add(0, "Relative")
                            Else
                                cLibShort.Add(CInt(dr("make_relative")), "Relative")
                            End If
                            cLibShort.Add(EkFunctions.ReadDbString(dr("last_edit_fname")), "EditFname")
                            cLibShort.Add(EkFunctions.ReadDbString(dr("last_edit_lname")), "EditLname")
                            ' The date columns are read as "last_edit_date_date" and
                            ' "date_created_date", so the GetDateRequest expressions in the SELECT
                            ' have to produce those names.
                            If IsDBNull(dr("last_edit_date_date")) Then
                                cLibShort.Add("", "LastEditDate")
                                cLibShort.Add("", "DisplayLastEditDate")
                            ElseIf dr("last_edit_date_date") = "" Then
                                cLibShort.Add("", "LastEditDate")
                                cLibShort.Add("", "DisplayLastEditDate")
                            Else
                                cLibShort.Add(EkFunctions.ReadDbDate(dr("last_edit_date_date")), "LastEditDate")
                                ' The display text is derived from the stored date, using the
                                ' valid content language and the user's time zone.
                                cLibShort.Add(EkFunctions.FormatDisplayDate(cLibShort("LastEditDate"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            End If
                            If IsDBNull(dr("date_created_date")) Then
                                cLibShort.Add("", "DateCreated")
                                cLibShort.Add("", "DisplayDateCreated")
                            ElseIf dr("date_created_date") = "" Then
                                cLibShort.Add("", "DateCreated")
                                cLibShort.Add("", "DisplayDateCreated")
                            Else
                                cLibShort.Add(EkFunctions.ReadDbDate(dr("date_created_date")), "DateCreated")
                                cLibShort.Add(EkFunctions.FormatDisplayDate(cLibShort("DateCreated"), GetValidContentLanguage, m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                            End If
                        End If


                        ' Rows are grouped by the stored ContentID and ParentID, so several
                        ' library items for one pair land in the same inner collection.
                        Key = CStr(cLibShort("ContentID")) & "-" & CStr(cLibShort("ParentID"))
                        If Not EkFunctions.DoesKeyExist(cReturn, Key) Then
                            cReturn.Add(New Collection(), Key)
                        End If

                        cReturn(Key).Add(cLibShort)
                        ' A new collection is needed per row because the previous one now belongs
                        ' to cReturn.
                        cLibShort = New Collection()
                    Loop
                    dr.Close()
                    dr = Nothing
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' On normal paths dr is already Nothing here. This closes a reader left open when an
            ' exception interrupts a batch.
            CloseReader(dr)
        End Try

        Return cReturn
    End Function


    ''' <summary>
    ''' Removes every library item tied to a content item. For each id, menu entries of the File
    ''' type pointing at it are deleted first, then the library item itself. The result is False on
    ''' every path, including the failed language check, where Nothing converts to False.
    ''' </summary>
    Public Function DeleteLibraryItemByContentID(ByVal ContentID As Long) As Boolean
        Dim libids As Collection = New Collection()

        Try
            If (Not EnsureValidLanguage()) Then
                Return Nothing
            End If

            libids = GetLibraryIdsByContentID(ContentID)
            If (0 <> libids.Count) Then
                For Each t As Collection In libids
                    Dim id As Int64 = t("ID")
                    DeleteMenuItemByItemID(EkEnumeration.MenuItemType.File, id)
                    DeleteLibraryItemByIDv2_0(id)
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Writes approval-chain state for one content item from the keyed cObj1. A RequestType of
    ''' "initilize", as spelled and in any case, inserts the first row for a chain step. Any other
    ''' value updates the existing row with the next approver and approved ids. Returns False on
    ''' every path.
    ''' </summary>
    Public Function SetApprovalStatev2_0(ByVal cObj1 As Collection) As Boolean
        Dim ContentId As Long
        Dim ContentLang As Integer
        Dim UserId As Long
        Dim GroupId As Long
        Dim ChainIndex As Short
        Dim LastEditDate As DateTime
        Dim ApprovedList As String = ""
        Dim Sql As String
        Try

            ContentId = cObj1("ContentID")
            ' With no specific language, the default content language is used for the insert and
            ' for the parameter.
            If (m_RequestInfo.ContentLanguage <> -1) Then
                ContentLang = m_RequestInfo.ContentLanguage
            Else
                ContentLang = m_RequestInfo.DefaultContentLanguage
            End If
            GroupId = -1
            UserId = -1
            ' ChainIndex is stored in a Short, so values outside that range fail at this
            ' assignment.
            ChainIndex = CInt(cObj1("ChainIndex"))
            LastEditDate = DateTime.UtcNow
            If (LCase(CStr(cObj1("RequestType"))) = "initilize") Then
                '' FIRST TIME INSERT
                If (cObj1("CurrentApproverType") = "UserGroup") Then
                    ' A group approver is inserted without an existence check. The user id is set
                    ' to -1 so only the group is meaningful.
                    Sql = "INSERT INTO approval_status_tbl(content_id, content_language,group_id, user_id, chain_index, last_edit_date) " & _
                    "VALUES(@content_id, @content_language, @group_id, @user_id, @chain_index, @last_edit_date)"
                    If (EkFunctions.DoesKeyExist(cObj1, "CurrentApprover")) Then
                        GroupId = cObj1("CurrentApprover")
                    End If
                    UserId = -1
                Else
                    ' A user approver is inserted only if no row exists yet for this content,
                    ' language and chain index, so repeating the call adds no second row. The
                    ' content id and chain index are concatenated as numbers after CLng and CInt.
                    Sql = "If not exists (Select Content_id from approval_status_tbl where content_id =" & CLng(cObj1("ContentID")) & "  AND content_language=@content_language AND chain_index = " & CInt(cObj1("ChainIndex")) & ""
                    Sql = Sql & ")Begin "
                    Sql = Sql & "INSERT INTO approval_status_tbl(content_id, content_language,group_id, user_id, chain_index, last_edit_date) " & _
                    "VALUES(@content_id, @content_language, @group_id, @user_id, @chain_index, @last_edit_date) End"
                    If (EkFunctions.DoesKeyExist(cObj1, "CurrentApprover")) Then
                        UserId = cObj1("CurrentApprover")
                    End If
                    GroupId = -1
                End If
            Else
                ' ApprovedList stays "" when the key is absent.
                If (EkFunctions.DoesKeyExist(cObj1, "ApprovedIDs")) Then
                    ApprovedList = cObj1("ApprovedIDs")
                End If
                ' The update matches on content id (and language, when set) but not on chain
                ' index, so it rewrites whichever rows exist for the content.
                Sql = "UPDATE approval_status_tbl SET group_id = @group_id, user_id = @user_id,  chain_index = @chain_index, approved_ids = @approved_ids, last_edit_date = @last_edit_date WHERE content_id = @content_id"
                ' Only the matching id is kept; the other of the user and group ids is set to -1.
                ' Any type other than "usergroup", in any case, is treated as a user.
                If (LCase(cObj1("NextApproverType")) = "usergroup") Then
                    GroupId = cObj1("NextApprover")
                    UserId = -1
                Else
                    UserId = cObj1("NextApprover")
                    GroupId = -1
                End If
                ' When ContentLanguage is -1 the language clause is left off, so every language
                ' row of the content is updated.
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    Sql = Sql & " AND content_language=@content_language"
                End If
            End If


            Using sqlConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlComm As New SqlCommand(Sql, sqlConnection)
                    sqlComm.CommandType = System.Data.CommandType.Text

                    sqlComm.Parameters.Add("@content_id", System.Data.SqlDbType.BigInt).Value = ContentId
                    ' All seven parameters are bound whichever statement was built. The insert
                    ' statements don't reference @approved_ids.
                    sqlComm.Parameters.Add("@approved_ids", System.Data.SqlDbType.NVarChar).Value = ApprovedList
                    sqlComm.Parameters.Add("@content_language", System.Data.SqlDbType.Int).Value = ContentLang
                    sqlComm.Parameters.Add("@group_id", System.Data.SqlDbType.BigInt).Value = GroupId
                    sqlComm.Parameters.Add("@user_id", System.Data.SqlDbType.BigInt).Value = UserId
                    sqlComm.Parameters.Add("@chain_index", System.Data.SqlDbType.Int).Value = ChainIndex
                    ' LastEditDate holds the UTC time taken before the statement was built.
                    sqlComm.Parameters.Add("@last_edit_date", System.Data.SqlDbType.DateTime).Value = LastEditDate


                    sqlConnection.Open()
                    sqlComm.ExecuteNonQuery()
                End Using
            End Using

        Catch _Exception As Exception
            EkException.ThrowException(_Exception)
        End Try
        Return False
    End Function


End Class

#End Region
