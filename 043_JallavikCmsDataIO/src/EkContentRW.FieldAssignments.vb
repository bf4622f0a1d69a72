' Provides data access for task types, fixed content-type descriptors, search property
' descriptions built from metadata types, lists of document asset type IDs, and the assignment of
' custom metadata fields to folders. Each database step opens its own SqlConnection from
' m_RequestInfo's connection string, runs one command and disposes both through Using blocks, so
' calls share no state beyond that request info. Results are mostly VB Collections whose entries
' callers read by string key, and some methods return Nothing rather than an empty collection.
' Deleting a task type first collects and unlinks its tasks, then removes the type row. Folder
' assignments are written through a stored procedure and removed by folder, by field or by both,
' optionally narrowed to one language.
Option Explicit On

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class EkContentRW
    Inherits Jallavik.Cms.DataIO.EkModuleRW

    ''' <summary>
    ''' Column name used by GetAffectedTasks both to read each task ID and to build that entry's
    ''' collection key.
    ''' </summary>
    Private Const m_cstrTblTasks_ColTaskID As String = "task_id"

    'This function deletes a task type from the database
    Public Function DeleteTaskType(ByVal lngTaskTypeID As Long) As Collection
        ' The return value is set before the delete, so the caller gets the IDs of tasks that
        ' referenced this type, or Nothing when none did; by the time the delete runs,
        ' GetAffectedTasks has already set those tasks' task_type_id to NULL.
        DeleteTaskType = Me.GetAffectedTasks(lngTaskTypeID) 'get tasks affected by this delete, so they know to refresh...
        Using dbConnect1 As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand("delete from task_type_tbl where task_type_id = @task_type_id", dbConnect1)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = lngTaskTypeID
                dbConnect1.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Runs only after the delete statement has completed, receiving the same type ID; an
        ' exception from the delete skips this call.
        OnAfterDeleteTaskCategory(lngTaskTypeID)
    End Function

    ''' <summary>
    ''' Reads the IDs of every task using the given type, then clears the type from those tasks; the
    ''' read must come first, because after the update no task row would match the type ID.
    ''' </summary>
    Private Function GetAffectedTasks(ByVal lngTaskTypeID As Long) As Collection
        Dim objColl As New Collection
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using sqlRead As New SqlClient.SqlCommand("SELECT task_id From tasks Where task_type_id = @task_type_id", dbConnect)
                sqlRead.CommandType = CommandType.Text
                sqlRead.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = lngTaskTypeID
                dbConnect.Open()
                Dim dtrRead As SqlDataReader = sqlRead.ExecuteReader()
                Do While dtrRead.Read()
                    ' Each ID is stored with the key "task_id_" followed by the ID, so task 42 is
                    ' keyed "task_id_42"; a repeated ID would make Add throw, since Collection
                    ' keys must be unique.
                    objColl.Add(CType(dtrRead(Me.m_cstrTblTasks_ColTaskID), Long), ("task_id_" & CStr(CLng(dtrRead(Me.m_cstrTblTasks_ColTaskID)))))
                Loop
            End Using
        End Using
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using sqlUpdate As New SqlClient.SqlCommand("UPDATE tasks Set task_type_id = NULL where task_type_id = @task_type_id", dbConnect)
                sqlUpdate.CommandType = CommandType.Text
                sqlUpdate.Parameters.Add("@task_type_id", SqlDbType.BigInt).Value = lngTaskTypeID
                dbConnect.Open()
                sqlUpdate.ExecuteNonQuery()
            End Using
        End Using
        ' An empty result is returned as Nothing, not as an empty collection, so callers must test
        ' for Nothing before reading Count.
        If objColl.Count > 0 Then
            Return objColl
        Else
            Return Nothing
        End If
    End Function


    ' New Function - Returns a collection that contains
    ' valid CmsTypes in it's keys.
    Public Function GetCmsTypes() As Collection
        Dim I As Int64
        Dim retval As New Collection
        Dim temp As Collection
        I = 1
        Do
            temp = GetCmsTypeInfo(I)
            retval.Add(temp, CStr(I))
            I = I + 1
        Loop While I <= 4
        Return retval
    End Function

    ''' <summary>
    ''' Builds a fixed descriptor with the keys CommonName, SystemName, ID and Icon for types 1 to
    ''' 4; ID is stored as a string, so type 3 yields "3", not the number 3.
    ''' </summary>
    Public Function GetCmsTypeInfo(ByVal CmsType As Int64) As Collection
        Dim retval As New Collection

        Select Case CmsType
            Case 1
                retval.Add("Content", "CommonName")
                retval.Add("Content", "SystemName")
                retval.Add(CStr(1), "ID")
                retval.Add("../UI/Icons/content.png", "Icon")
            Case 2
                retval.Add("Forms", "CommonName")
                retval.Add("Forms", "SystemName")
                retval.Add(CStr(2), "ID")
                retval.Add("../UI/Icons/contentForm.png", "Icon")
            Case 3
                retval.Add("Archived-Content", "CommonName")
                retval.Add("Archived-Content", "SystemName")
                retval.Add(CStr(3), "ID")
                retval.Add("../UI/Icons/contentArchived.png", "Icon")
            Case 4
                retval.Add("Archived-Forms", "CommonName")
                retval.Add("Archived-Forms", "SystemName")
                retval.Add(CStr(4), "ID")
                retval.Add("../UI/Icons/contentFormArchived.png", "Icon")
            ' Any value outside 1 to 4 ends with Err.Raise error number 1, so the caller gets the
            ' error and no collection is returned.
            Case Else
                retval.Add("", "CommonName")
                retval.Add("", "SystemName")
                retval.Add("", "ID")
                retval.Add("", "Icon")
                Err.Raise(1, "", "Error: Invalid CMS Type Requested.")
        End Select
        Return retval
    End Function

    ''' <summary>
    ''' Builds one search property description for each metadata type whose tag type is 100 or
    ''' higher, keyed by its MetaTypeID as text.
    ''' </summary>
    Public Function GetCustomSearchProperties(ByVal cParams As Collection) As Object
        Dim retval As New Collection
        Dim desc As Collection
        Dim metaTypes As Collection
        Try
            Dim contentId As Object
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cParams, "CallerID")) Then
                contentId = cParams.Item("CallerID")
            Else
                contentId = 0
            End If
            ' Only the "MetaNameTitle", "MetaTagType", "SelectableOnly", "AllowMulti",
            ' "MetaSelectableText", "MetaSeparator", "MetaTypeID", "MetaTypeName",
            ' "MetaAllowSearch" and "MetaDisplay" entries of each returned collection are read
            ' below.
            metaTypes = GetMetadataTypes("name", 0)
            Dim metaType As Collection
            For Each metaType In metaTypes
                Dim metaTitle As String
                Dim dType As String
                Dim tagType As Long
                metaTitle = CStr(metaType("MetaNameTitle"))
                tagType = CLng(metaType("MetaTagType"))
                ' Types with a tag type below 100 are skipped entirely and get no entry in the
                ' result.
                If (100 <= tagType) Then
                    ' A non-blank title, once trimmed, is used as the data type as is; a blank
                    ' title lets the flags decide: selectable and multi-select gives "select",
                    ' selectable only gives "select1", anything else gives "text".
                    dType = Trim(metaTitle)
                    If (Len(dType) = 0) Then
                        If (CBool(metaType("SelectableOnly")) = True) Then
                            If (CBool(metaType("AllowMulti")) = True) Then
                                dType = "select"
                            Else
                                dType = "select1"
                            End If
                        Else
                            dType = "text"
                        End If
                    End If
                    ' sets the available items for select datatypes:
                    Dim items As New Collection
                    Dim mselItems As Collection
                    ' Items stay empty for non-selectable types; for selectable ones the first
                    ' item is always "Any" with value "" and Selected True, so it is the default
                    ' choice.
                    If (CBool(metaType("SelectableOnly")) = True) Then
                        ' Provide "Any"
                        mselItems = New Collection '  add Any element (value="")
                        mselItems.Add("", "Value")
                        mselItems.Add("Any", "Caption")
                        mselItems.Add(True, "Selected")
                        items.Add(mselItems)

                        Dim currentSelection As String = CStr(metaType("MetaSelectableText"))
                        ' The stored text is HTML-decoded before splitting and each piece is
                        ' encoded again, so a separator written as an entity in the stored text
                        ' still splits the list; for example "Red;Blue" with separator ";" gives
                        ' the items Any, Red and Blue.
                        Dim list As String() = Split(HttpUtility.HtmlDecode(currentSelection), CStr(metaType("MetaSeparator")))
                        Dim i As Int64
                        For idx As Integer = 0 To (list.Length - 1)
                            list(idx) = EkFunctions.HtmlEncode(list(idx))
                        Next
                        For i = LBound(list) To UBound(list)
                            mselItems = New Collection
                            mselItems.Add(list(i), "Value")
                            mselItems.Add(list(i), "Caption")
                            mselItems.Add(False, "Selected")
                            items.Add(mselItems)
                        Next
                    End If
                    ' create the property:
                    desc = New Collection
                    desc.Add(metaType("MetaTypeID"), "ID")
                    desc.Add(dType, "DataType")
                    desc.Add(metaType("MetaTypeName"), "Caption")
                    desc.Add(items, "Items")
                    desc.Add(metaType("MetaAllowSearch"), "MetaAllowSearch")
                    desc.Add(metaType("MetaDisplay"), "MetaDisplay")

                    ' A second metadata type with the same ID would make this Add throw, which the
                    ' Catch below passes to EkException.ThrowException.
                    retval.Add(desc, CStr(metaType("MetaTypeID"))) ' key the collection by meta id.

                    ' as per vbol coding standard
                    mselItems = Nothing
                    items = Nothing
                End If
            Next
        Catch ex As Exception
            ' Every failure inside the loop, including a missing key in a metadata collection or a
            ' failed conversion, goes through EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            metaTypes = Nothing
            desc = Nothing
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Returns the qualifying asset_supertype_id values as one comma-separated string, or "" when
    ''' no row qualifies.
    ''' </summary>
    Public Function GetDmsTypesAsCSVofTypeIds() As String
        Dim retval As String = ""
        Dim i As Int64
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            ' The with(nolock) hint reads without taking shared locks, so rows from uncommitted
            ' changes can be included.
            Using sqlCommand As New SqlCommand("select asset_supertype_id, common_name, plugin_type from asset_supertype_tbl with(nolock) ", dbConnect)
                Dim dataread As SqlDataReader
                sqlCommand.CommandType = CommandType.Text
                dbConnect.Open()
                dataread = sqlCommand.ExecuteReader()
                Do While dataread.Read()
                    i = CType(dataread("asset_supertype_id"), Int64)
                    ' A row is kept only when its ID is above zero, its common name is not blank
                    ' and its plugin type is not "*"; for rows 1, 2 and 3 where row 2 has plugin
                    ' type "*", the result is "1,3".
                    If (i > 0) And (EkFunctions.ReadDbString(dataread("common_name")) <> "") And (EkFunctions.ReadDbString(dataread("plugin_type")) <> "*") Then
                        ' The comma is added only before the second and later IDs, so the string
                        ' has no leading or trailing separator.
                        If (retval.Length > 0) Then
                            retval = retval & ","
                        End If
                        retval = retval & i
                    End If
                Loop
            End Using
        End Using
        Return retval
    End Function

#Region " CUSTOM PROPERTIES ASSIGNMENT "

    ' Assigns/Updates custom property to folder
    Public Sub AssignFieldToFolder(ByRef colValues As Collection, ByVal LanguageId As Long)
        Dim Flagmeta As Integer

        Flagmeta = 0
        ' Any non-zero "Assigned" value, negative included, becomes the flag 1; zero becomes 0.
        If CLng(colValues("Assigned")) <> 0 Then
            Flagmeta = 1
        End If

        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand("dbo.cms_AssignFieldToFolder", dbConnect)
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(colValues("FolderID"))
                sqlCommand.Parameters.Add("@lang_id", SqlDbType.Int).Value = LanguageId
                sqlCommand.Parameters.Add("@custom_field_set_id", SqlDbType.BigInt).Value = CLng(colValues("CustomFieldID"))
                ' The "Required" value is written to the spare_int1 column, which
                ' GetMetadataByFolder reads back as Required and GetFieldsByFolder as "Required".
                sqlCommand.Parameters.Add("@spare_int1", SqlDbType.Int).Value = CInt(colValues("Required"))
                sqlCommand.Parameters.Add("@isflagassigned", SqlDbType.Int).Value = Flagmeta
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    'Delete Assignment of Custom Properties to Directory
    Public Sub DelMetaFldAssignByFolderField(ByVal FolderID As Long, ByVal FieldID As Long, ByVal LanguageId As Long)
        ' Removes the assignment of one field to one folder; the language filter is added only for
        ' a positive LanguageId, so 0 or a negative ID removes the assignment in every language.
        Dim sqlString As String
        sqlString = "DELETE FROM custom_field_folder_tbl WHERE folder_id = @folder_id And custom_field_set_id = @custom_field_set_id"

        If LanguageId > 0 Then
            sqlString = sqlString & " AND lang_id = " & LanguageId
        End If

        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand(sqlString.ToString(), dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                sqlCommand.Parameters.Add("@custom_field_set_id", SqlDbType.BigInt).Value = FieldID
                If LanguageId > 0 Then
                    sqlCommand.Parameters.Add("@lang_id", SqlDbType.Int).Value = LanguageId
                End If
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    'Delete Assignment of custom properties to directory
    Public Sub DelMetaFldAssignByFolderField(ByVal FolderID As Long, ByVal FieldID As Long)
        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand("delete from custom_field_folder_tbl where folder_id = @folder_id and custom_field_set_id = @custom_field_set_id", dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                sqlCommand.Parameters.Add("@custom_field_set_id", SqlDbType.BigInt).Value = FieldID
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Removes every field assignment of one folder, limited to one language only when LanguageId
    ''' is positive.
    ''' </summary>
    Public Sub DelMetaFldAssignByFolder(ByVal FolderID As Long, ByVal LanguageId As Long)
        Dim sqlString As String
        sqlString = "DELETE FROM custom_field_folder_tbl WHERE folder_id = @folder_id"
        If LanguageId > 0 Then
            ' The SQL text and the @lang_id parameter are both guarded by the same test, so the
            ' parameter is added exactly when the query refers to it.
            sqlString = sqlString & " AND lang_id = @lang_id"
        End If
        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand(sqlString.ToString(), dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                If LanguageId > 0 Then
                    sqlCommand.Parameters.Add("@lang_id", SqlDbType.BigInt).Value = LanguageId
                End If
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Removes the folder's assignments in all languages.
    ''' </summary>
    Public Sub DelMetaFldAssignByFolder(ByVal FolderID As Long)
        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand("DELETE FROM custom_field_folder_tbl WHERE folder_id = @folder_id", dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Removes the field from every folder, limited to one language only when LanguageId is
    ''' positive.
    ''' </summary>
    Public Sub DelMetaFldAssignByField(ByVal FieldID As Long, ByVal LanguageId As Long)
        Dim sqlString As String
        sqlString = "DELETE FROM custom_field_folder_tbl WHERE custom_field_set_id = @custom_field_set_id"
        If LanguageId > 0 Then
            sqlString = sqlString & " AND lang_id = @lang_id"
        End If
        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand(sqlString.ToString(), dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@custom_field_set_id", SqlDbType.BigInt).Value = FieldID
                If LanguageId > 0 Then
                    sqlCommand.Parameters.Add("@lang_id", SqlDbType.BigInt).Value = LanguageId
                End If
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Removes the field from every folder in all languages.
    ''' </summary>
    Public Sub DelMetaFldAssignByField(ByVal FieldID As Long)
        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand("DELETE FROM custom_field_folder_tbl WHERE custom_field_set_id = @custom_field_set_id", dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@custom_field_set_id", SqlDbType.BigInt).Value = FieldID
                dbConnect.Open()
                sqlCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Returns a list of ContentMetaData objects
    Public Function GetMetadataByFolder(ByVal folderId As Long, ByVal languageId As Long) As List(Of Jallavik.Cms.ContentMetaData)
        ' One ContentMetaData is built for each row returned by the stored procedure, in the order
        ' the rows arrive; the list is empty, never Nothing, when no row matches.
        Dim result As New List(Of Jallavik.Cms.ContentMetaData)
        Dim metadata As Jallavik.Cms.ContentMetaData
        Using dbConnect As New SqlConnection(m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlCommand("dbo.cms_GetMetadataByFolder", dbConnect)
                Dim dtrRead As SqlDataReader
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderId
                sqlCommand.Parameters.Add("@lang_id", SqlDbType.BigInt).Value = languageId
                dbConnect.Open()
                dtrRead = sqlCommand.ExecuteReader()
                Do While dtrRead.Read()
                    metadata = New Jallavik.Cms.ContentMetaData
                    metadata.AllowMulti = EkFunctions.ReadDbBool(dtrRead("allow_multi"))
                    ' Required comes from the spare_int1 column, which AssignFieldToFolder writes
                    ' from the "Required" value.
                    metadata.Required = EkFunctions.ReadDbBool(dtrRead("spare_int1"))
                    metadata.TypeId = EkFunctions.ReadDbLongNumber(dtrRead("meta_type_id"), 0)
                    metadata.TypeName = EkFunctions.ReadDbString(dtrRead("meta_name"))
                    metadata.Title = EkFunctions.ReadDbString(dtrRead("meta_name_title"))
                    metadata.DefaultText = EkFunctions.ReadDbString(dtrRead("meta_default"))
                    metadata.TagType = EkFunctions.ReadDbWholeNumber(dtrRead("meta_tag_type"))
                    metadata.Editable = EkFunctions.ReadDbBool(dtrRead("meta_editable"))
                    metadata.Separator = EkFunctions.ReadDbString(dtrRead("meta_separator"))
                    metadata.CaseSensitive = EkFunctions.ReadDbBool(dtrRead("meta_case_sensitive"))
                    metadata.RemoveDuplicate = EkFunctions.ReadDbBool(dtrRead("meta_remove_dups"))
                    metadata.SearchAllowed = EkFunctions.ReadDbBool(dtrRead("meta_allow_search"))
                    metadata.MetaDisplay = EkFunctions.ReadDbBool(dtrRead("meta_display"))
                    metadata.IsSelectableOnly = EkFunctions.ReadDbBool(dtrRead("selectable_only"))
                    metadata.AllowMulti = EkFunctions.ReadDbBool(dtrRead("allow_multi"))
                    metadata.SelectableText = EkFunctions.ReadDbString(dtrRead("meta_selectabletext"))
                    metadata.Language = EkFunctions.ReadDbWholeNumber(dtrRead("meta_language"))
                    metadata.MetaDisplayEE = EkFunctions.ReadDbBool(dtrRead("meta_display_ee"))
                    metadata.BlogMetaType = EkFunctions.ReadDbWholeNumber(dtrRead("object_type"))
                    result.Add(metadata)
                Loop
            End Using
        End Using
        Return result
    End Function

    ' Returns a collection with FieldIDs assigned to this folder
    ' Parameters
    '    FolderID - ID of folder that gets assigned fields
    ' Output is in the format of:
    '   ("CustomFieldID" 
    '   ,"CustomFieldName"
    '   ,"Required"
    '   ,"Assigned"
    '   ,"OwningFolderID"
    '   ,"DefaultValue")
    Public Function GetFieldsByFolder(ByVal FolderID As Long, ByVal LanguageId As Integer) As Collection
        ' Rows are read by equal folder and language only, with no lang_id > 0 test as in the
        ' delete methods, so a language of 0 matches only rows stored with lang_id 0.
        Dim i As Long
        Dim [cstr] As Collection
        Dim retval As New Collection
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            ' The inner join leaves out any assignment whose custom_field_set_id has no matching
            ' metadata_type row.
            Using sqlCommand As New SqlClient.SqlCommand("SELECT folder_id, lang_id, custom_field_set_id, allow_child_folder_inherit, spare_int1, meta_default, meta_name FROM custom_field_folder_tbl inner join metadata_type on meta_type_id = custom_field_set_id WHERE folder_id = @folder_id and lang_id = @lang_id", dbConnect)
                Dim rsRead As SqlDataReader
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderID
                sqlCommand.Parameters.Add("@lang_id", SqlDbType.BigInt).Value = LanguageId
                dbConnect.Open()
                rsRead = sqlCommand.ExecuteReader()
                Do While rsRead.Read()
                    [cstr] = New Collection
                    i = CLng(rsRead("custom_field_set_id"))
                    [cstr].Add(i, "CustomFieldID")
                    [cstr].Add(EkFunctions.ReadDbString(rsRead("meta_name")), "CustomFieldName")
                    [cstr].Add(CLng(rsRead("spare_int1")), "Required")
                    ' "Assigned" is always 1, because only rows present in the assignment table
                    ' are read.
                    [cstr].Add(1L, "Assigned")
                    [cstr].Add(FolderID, "OwningFolderID")
                    [cstr].Add(EkFunctions.ReadDbString(rsRead("meta_default")), "DefaultValue")
                    ' Entries are added without keys, so callers reach them by 1-based position or
                    ' For Each; the result is empty, not Nothing, when nothing is assigned.
                    retval.Add([cstr])
                    [cstr] = Nothing
                Loop
            End Using
        End Using
        Return retval
    End Function

    ' Returns Folder IDs assigned to this CF
    ' The output is in the format of:
    '   ("FolderID")
    Public Function GetFoldersByField(ByVal FieldID As Long, ByVal LanguageId As Long) As Collection
        ' Stays Nothing until the first row is read, so a field assigned to no folder in that
        ' language returns Nothing.
        Dim retval As Collection = Nothing
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlClient.SqlCommand("SELECT folder_id FROM custom_field_folder_tbl WHERE custom_field_set_id = @custom_field_set_id AND lang_id = @lang_id", dbConnect)
                Dim rsRead As SqlDataReader
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@custom_field_set_id", SqlDbType.BigInt).Value = FieldID
                sqlCommand.Parameters.Add("@lang_id", SqlDbType.BigInt).Value = LanguageId
                dbConnect.Open()
                rsRead = sqlCommand.ExecuteReader()
                Do While rsRead.Read()
                    If retval Is Nothing Then
                        retval = New Collection
                    End If
                    ' Only the first folder ID gets the key "FolderID"; later ones are unkeyed, so
                    ' for folders 10 and 20 Item("FolderID") gives 10 and Item(2) gives 20.
                    If retval.Count = 0 Then
                        retval.Add(CLng(rsRead("folder_id")), "FolderID")
                    Else
                        retval.Add(CLng(rsRead("folder_id")))
                    End If
                Loop
            End Using
        End Using
        Return retval
    End Function

    ''' <summary>
    ''' Returns the meta_name of the first matching row, or "" when no metadata type has that ID.
    ''' </summary>
    Public Function GetMetaNameById(ByVal FieldID As Long) As String
        Dim retval As String = ""
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlClient.SqlCommand("SELECT meta_name FROM metadata_type WHERE meta_type_id = @meta_type_id", dbConnect)
                sqlCommand.CommandType = CommandType.Text
                sqlCommand.Parameters.Add("@meta_type_id", SqlDbType.BigInt).Value = FieldID
                dbConnect.Open()
                Dim dtrRead As SqlDataReader = sqlCommand.ExecuteReader()
                If dtrRead.Read() Then
                    retval = CStr(dtrRead("meta_name"))
                End If
            End Using
        End Using
        Return retval
    End Function

    ' Get every ContentMetaData field.
    ' The output is in the format of:
    '   ("CustomFieldID"
    '   ,"CustomFieldName")
    Public Function GetAllFields(ByVal LanguageId As Long) As Collection
        Dim retval As New Collection
        Dim [cstr] As Collection
        Dim sqlString As String
        ' With a positive LanguageId the query becomes "WHERE (meta_language = @meta_language) AND
        ' (NOT ...)"; otherwise the WHERE holds only the object_type test, so fields of every
        ' language are returned.
        sqlString = "SELECT meta_type_id, meta_name FROM metadata_type WHERE"
        If LanguageId > 0 Then
            sqlString = sqlString & " (meta_language = @meta_language) AND "
        End If
        ' Rows whose object_type is 11, 12, 13, 14 or 100 are always left out, whatever the
        ' language.
        sqlString = sqlString & " (NOT (object_type IN (11, 12, 13, 14, 100)))"
        Using dbConnect As New SqlConnection(Me.m_RequestInfo.ConnectionString)
            Using sqlCommand As New SqlClient.SqlCommand(sqlString.ToString(), dbConnect)
                Dim rsRead As SqlDataReader
                sqlCommand.CommandType = CommandType.Text
                If LanguageId > 0 Then
                    sqlCommand.Parameters.Add("@meta_language", SqlDbType.Int).Value = CInt(LanguageId)
                End If
                dbConnect.Open()
                rsRead = sqlCommand.ExecuteReader()
                Do While rsRead.Read()
                    [cstr] = New Collection
                    [cstr].Add(CLng(rsRead("meta_type_id")), "CustomFieldID")
                    [cstr].Add(CStr(rsRead("meta_name")), "CustomFieldName")
                    ' As in GetFieldsByFolder, entries are unkeyed and an empty result is an empty
                    ' collection rather than Nothing.
                    retval.Add([cstr])
                    [cstr] = Nothing
                Loop
            End Using
        End Using
        Return retval
    End Function

#End Region

End Class
