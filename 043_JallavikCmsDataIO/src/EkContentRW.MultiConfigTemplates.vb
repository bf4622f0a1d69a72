' Reads and writes which XML configurations and templates are enabled for each folder, which
' template and XML configuration each content item uses, and wraps calls to the asset management
' service. Folder lookups that find no rows for a folder call GetParentIdByFolderId and repeat on
' the parent until they reach folder 0. At folder 0 an empty result means no restriction. Every
' database statement opens its own SqlConnection from m_RequestInfo.ConnectionString, so a
' multi-step write such as UpdateFolderXmlList runs as separate commands. Most asset methods first
' check IsContextValid, create a new AssetManagementService for each call, and pass failures to
' EkException.ThrowException.
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms
Imports Jallavik.Cms.EkConstants
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.CommonApi
Imports ContentAPI = Jallavik.Cms.ContentAPI
Imports AssetMgt = Jallavik.ASM.AssetConfig.ConfigManager
Imports Jallavik.Cms.Organization
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms.Workarea

#Disable Warning IDE0011 ' Add braces
#Region "Content Class"

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ' Folder XML config rw
    Public Sub UpdateFolderXmlList(ByVal folder_id As Int64, ByVal default_xml_id As Int64, ByVal xml_list As Collection)
        ' Clears every folder_to_xml_tbl row for the folder before inserting. A call with
        ' default_xml_id = -1 and an empty xml_list therefore leaves the folder with no rows, and
        ' the lookups below then treat the folder as inheriting from its parent.
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("DELETE FROM folder_to_xml_tbl WHERE folder_id = @folder_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using

        ' -1 means "no default", so no isDefault = 1 row is written. Example: default 5 with list
        ' {5, 7} gives rows (5, isDefault 1) and (7, isDefault 0).
        If default_xml_id <> -1 Then
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand("INSERT INTO folder_to_xml_tbl (folder_id, xml_id, isDefault) VALUES (@folder_id, @default_xml_id, 1)", connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                    command.Parameters.Add("@default_xml_id", SqlDbType.BigInt).Value = default_xml_id
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
        End If

        ' Each item is converted to Int64 as the loop runs. A non-numeric item throws partway
        ' through, after the delete and any earlier inserts have already committed. Duplicate ids
        ' in xml_list are not filtered, so each one produces its own row.
        For Each xml_id As Int64 In xml_list
            ' Skips the default id so it is not inserted a second time with isDefault = 0.
            If (xml_id <> default_xml_id) Then
                Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlClient.SqlCommand("INSERT INTO folder_to_xml_tbl (folder_id, xml_id, isDefault) VALUES (@folder_id, @xml_id, 0)", connection)
                        command.CommandType = CommandType.Text
                        command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                        command.Parameters.Add("@xml_id", SqlDbType.BigInt).Value = xml_id
                        connection.Open()
                        command.ExecuteNonQuery()
                    End Using
                End Using
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends a single folder-to-XML row and leaves the existing rows in place, unlike
    ''' UpdateFolderXmlList. is_default is stored as the integer 1 or 0.
    ''' </summary>
    Public Sub AssignXmlConfigToFolder(ByVal folder_id As Int64, ByVal xml_id As Int64, ByVal is_default As Boolean)
        Dim folderIsDefault As Integer

        If is_default Then
            folderIsDefault = 1
        Else
            folderIsDefault = 0
        End If

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("INSERT INTO folder_to_xml_tbl (folder_id, xml_id, isDefault) VALUES (@folder_id, @xml_id, @isdefault)", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                command.Parameters.Add("@xml_id", SqlDbType.BigInt).Value = xml_id
                command.Parameters.Add("@isdefault", SqlDbType.Int).Value = folderIsDefault
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Folder Template rw
    Private Sub SetDisabledTemplateToDefault(ByVal content_id As Int64, ByVal language_id As Int32, ByVal default_template_id As Int64)
        ' Only the content table is changed. Because GetSelectedTemplateByContent reads
        ' content_edit first, a content_edit row for the same item still takes precedence when
        ' that method reads the template.
        Dim strSQL As String = "UPDATE content SET template_id = @template_id WHERE content_id = @content_id AND content_language = @content_language"

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(strSQL.ToString, connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = default_template_id
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = language_id
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' cms_deletetemplate runs between the two hooks. OnAfterDeleteTemplate is reached only if the
    ''' procedure call does not throw, and OnBeforeDeleteTemplate has already run by then in either
    ''' case.
    ''' </summary>
    Public Sub PurgeTemplate(ByVal template_id As Int64)
        OnBeforeDeleteTemplate(template_id)

        Using db As System.Data.Common.DbConnection = GetDBConnection()
            Using com As System.Data.Common.DbCommand = GetDBCommand(db, "cms_deletetemplate")

                ' The id is passed as a 64-bit input parameter named templateid with size 8.
                com.Parameters.Add(SqlDbParameter.SqlInParameter("templateid", template_id, DbType.Int64, 8))
                db.Open()
                com.ExecuteNonQuery()
            End Using
        End Using

        OnAfterDeleteTemplate(template_id)
    End Sub

    ''' <summary>
    ''' Builds an InvalidOperationException whose message names the xml id, template id and folder
    ''' id, and hands it to EkException.ThrowException.
    ''' </summary>
    Private Sub AnnounceIllegalMulticonfigAttempt(ByVal xml_id As Int64, ByVal template_id As Int64, ByVal folder_id As Int64)
        EkException.ThrowException(New InvalidOperationException("The xml_id=" & xml_id & " or template_id=" & template_id & " you have specified is not enabled on folder=" & folder_id))
    End Sub

    ''' <summary>
    ''' Returns the template ids enabled for the nearest folder in the ancestry that has any
    ''' folder_to_template_tbl rows. Example: folder 12 has no rows and its parent 4 has templates 3
    ''' and 9, so the result is {3, 9}. If no folder up to 0 has rows, the result is an empty array,
    ''' meaning no restriction. Each level of recursion keeps its connection open until the whole
    ''' chain returns.
    ''' </summary>
    Public Function GetEnabledTemplatesByFolder(ByVal folder_id As Int64) As Int64()
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT template_id FROM folder_to_template_tbl WHERE folder_id = @folder_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                ' Reading here both tests for rows and leaves the reader on the first row, which
                ' ExtractLongArray needs.
                Dim rowFound As Boolean = results.Read

                ' The recursion ends only at folder 0, so every parent chain must eventually reach
                ' 0.
                If Not rowFound And folder_id <> 0 Then
                    ' MUST BE WORKING W/ SYNC=OFF, SO ADOPT PARENT:
                    Return GetEnabledTemplatesByFolder(GetParentIdByFolderId(folder_id))
                ElseIf Not rowFound And folder_id = 0 Then
                    ' PARENT IS NOT DEFINED, SO ALL TEMPLATES ARE VALID:
                    Return New Int64(-1) {}
                Else
                    ' The reader is already on its first row here, so ExtractLongArray starts
                    ' collecting from that row.
                    Return ExtractLongArray(results)
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Finds the folder's isDefault = 1 XML configuration, searching parent folders when the folder
    ''' has none. 0 means no default was found anywhere up to the root. Example: folder 8 has no
    ''' default row and its parent 2 has default 15, so the result is 15.
    ''' </summary>
    Public Function GetDefaultXmlConfig(ByVal folder_id As Int64) As Int64
        Dim default_xml_id As Int64 = 0

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT xml_id FROM folder_to_xml_tbl WHERE folder_id = @folder_id AND isDefault = 1", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                connection.Open()

                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                If results.Read Then
                    ' Only the first default row is read, so if a folder had several isDefault = 1
                    ' rows, the row the database returns first wins.
                    default_xml_id = ReadDbLongNumber(results.Item("xml_id"), 0)
                ElseIf folder_id = 0 Then
                    ' At the root with no default row, 0 is returned directly and the search
                    ' stops.
                    Return 0
                Else
                    ' The parent's result, including a 0 from the root, becomes this folder's
                    ' answer.
                    default_xml_id = GetDefaultXmlConfig(GetParentIdByFolderId(folder_id))
                End If
            End Using
        End Using

        Return default_xml_id
    End Function

    ''' <summary>
    ''' Returns the XML configuration ids enabled for a folder, using the same inheritance walk as
    ''' GetEnabledTemplatesByFolder but over folder_to_xml_tbl. Default and non-default rows are
    ''' both included.
    ''' </summary>
    Public Function GetEnabledXmlConfigsByFolder(ByVal folder_id As Int64) As Int64()
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT xml_id FROM folder_to_xml_tbl WHERE folder_id = @folder_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                Dim rowFound As Boolean = results.Read

                ' With no rows on a non-root folder, the parent's list is adopted, including the
                ' parent's own inherited list.
                If Not rowFound And folder_id <> 0 Then
                    ' MUST BE WORKING W/ SYNC=OFF, SO ADOPT PARENT
                    Return GetEnabledXmlConfigsByFolder(GetParentIdByFolderId(folder_id))
                ElseIf Not rowFound And folder_id = 0 Then
                    ' PARENT IS NOT DEFINED, SO ALL TEMPLATES ARE VALID
                    Return New Int64(-1) {}
                Else
                    ' Reads the values from column 0 starting at the row already reached by the
                    ' earlier Read.
                    Return ExtractLongArray(results)
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Precondition: the reader must already be on a row. GetInt32(0) is called before the next
    ''' Read, so a reader with no current row fails on the first read. Column 0 must hold a 32-bit
    ''' integer.
    ''' </summary>
    Private Function ExtractIntegerArray(ByVal results As System.Data.Common.DbDataReader) As Int32()
        Dim temp As New Collection
        Dim more As Boolean
        more = True
        ' Adds the current row's value, then advances. Example: three rows give three Add calls
        ' and a final Read that returns False.
        Do While more
            temp.Add(results.GetInt32(0))
            more = results.Read
        Loop
        ' Count is at least 1 here because the first row is always added, so the array has at
        ' least one element.
        Dim rtn(temp.Count - 1) As Int32
        Dim item As Int32
        Dim index As Integer = 0
        For Each item In temp
            rtn(index) = item
            index += 1
        Next
        ' Closes the caller's reader through the base class, so the reader cannot be used after
        ' this call.
        MyBase.CloseReader(results)
        Return rtn
    End Function

    ''' <summary>
    ''' Same contract as ExtractIntegerArray, but column 0 must be a bigint, because GetInt64 does
    ''' not convert from smaller integer types. This is what GetEnabledTemplatesByFolder and
    ''' GetEnabledXmlConfigsByFolder rely on.
    ''' </summary>
    Private Function ExtractLongArray(ByVal results As System.Data.Common.DbDataReader) As Int64()
        Dim temp As New Collection
        Dim more As Boolean
        more = True
        Do While more
            temp.Add(results.GetInt64(0))
            more = results.Read
        Loop
        ' An array of Count elements (upper bound Count - 1), filled in the order the rows were
        ' read.
        Dim rtn(temp.Count - 1) As Int64
        Dim item As Int64
        Dim index As Integer = 0
        For Each item In temp
            rtn(index) = item
            index += 1
        Next
        MyBase.CloseReader(results)
        Return rtn
    End Function

    ''' <summary>
    ''' Returns False only when a non-root folder has its own default template row. Folder 0 always
    ''' reports True. Only isDefault = 1 rows count here, so a folder that has enabled templates but
    ''' no default still reports that it inherits.
    ''' </summary>
    Public Function IsInheritingTemplateMultiConfig(ByVal folder_id As Int64) As Boolean
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("select template_id from folder_to_template_tbl where folder_id = @folder_id and isDefault = 1", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                Dim rowFound As Boolean = results.Read
                ' And (not AndAlso) evaluates both sides. That is harmless here because both
                ' operands are plain Boolean values.
                If rowFound And folder_id <> 0 Then
                    Return False
                Else
                    Return True
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Unlike the template check, any folder_to_xml_tbl row for the folder counts as its own
    ''' configuration, whether it is marked default or not. Folder 0 always reports True.
    ''' </summary>
    Public Function IsInheritingXmlMultiConfig(ByVal folder_id As Int64) As Boolean
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("select xml_id from folder_to_xml_tbl where folder_id = @folder_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                Dim rowFound As Boolean = results.Read
                If rowFound And folder_id <> 0 Then
                    Return False
                Else
                    Return True
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' template_id is an Object that must convert to a 64-bit integer, both for the BigInt
    ''' parameter and for the CType that sets Id. When no row matches, the returned TemplateData is
    ''' newly constructed and none of these fields is set, Id included.
    ''' </summary>
    Public Function GetTemplateInfoByID(ByVal template_id As Object) As Cms.TemplateData
        Dim tdata As New Jallavik.Cms.TemplateData()
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT template_filename, type, subtype, thumbnail, description, layout_id, template_name FROM templates_tbl WHERE template_id = @template_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
                connection.Open()

                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                If (results.Read) Then
                    tdata.FileName = ReadDbString(results.Item("template_filename"))
                    tdata.Type = ReadDbWholeNumber(results.Item("type"))
                    tdata.SubType = ReadDbWholeNumber(results.Item("subtype"))
                    tdata.Thumbnail = ReadDbString(results.Item("thumbnail"))
                    tdata.Description = ReadDbString(results.Item("description"))
                    tdata.TemplateName = ReadDbString(results.Item("template_name"))
                    tdata.Id = CType(template_id, Int64)
                    ' A NULL layout_id is stored as -1, so callers can tell "no master layout"
                    ' apart from a real layout id.
                    If results.IsDBNull(results.GetOrdinal("layout_id")) Then
                        tdata.MasterLayoutID = CType(-1, Int64)
                    Else
                        tdata.MasterLayoutID = ReadDbLong(results.Item("layout_id"))
                    End If
                End If
            End Using
        End Using

        Return tdata
    End Function

    ''' <summary>
    ''' Returns the template for one content item and language, checking content_edit first and then
    ''' content. Example: if content_edit has no row, the method calls itself with "content", and if
    ''' that table has no row either, it returns 0.
    ''' </summary>
    Public Function GetSelectedTemplateByContent(ByVal content_id As Int64, ByVal language_id As Int32, Optional ByVal table_name As String = "content_edit") As Int64
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            ' The table name is wrapped in brackets, and any ] inside it is doubled, so the name
            ' stays inside one bracketed identifier.
            Using command As New SqlClient.SqlCommand("SELECT template_id FROM [" & Replace(table_name, "]", "]]") & "] WHERE content_id = @content_id AND content_language = @content_language", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = language_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                If results.Read Then
                    Try
                        ' GetInt64 throws on a NULL or non-bigint template_id, and the Catch turns
                        ' either case into 0.
                        Return results.GetInt64(0)
                    Catch ex As Exception
                        Return 0
                    End Try
                ElseIf table_name = "content" Then
                    Return 0
                Else
                    Return GetSelectedTemplateByContent(content_id, language_id, "content")
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads xml_config_id from the content table only. When no row matches, ExecuteScalar returns
    ''' Nothing, which Convert.ToInt64 turns into 0.
    ''' </summary>
    Public Function GetSelectedConfigByContent(ByVal content_id As Int64, ByVal language_id As Int32) As Int64
        Dim config_id As Int64 = 0

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT xml_config_id FROM content WHERE content_id = @content_id AND content_language = @content_language", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = language_id
                connection.Open()

                config_id = Convert.ToInt64(command.ExecuteScalar)
            End Using
        End Using

        Return config_id
    End Function

    ''' <summary>
    ''' All update logic lives in the stored procedure cms_updatetemplatebycontentid. This method
    ''' only passes the content id, the language and the new template id.
    ''' </summary>
    Public Sub UpdateTemplate(ByVal content_id As Int64, ByVal language_id As Int32, ByVal template_id As Int64)
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("dbo.cms_updatetemplatebycontentid", connection)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = language_id
                command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Lists the folders where this template is the default. Callers can use it to see which
    ''' folders are affected before changing or removing the template.
    ''' </summary>
    Public Function GetTemplateDefaultFolderUsage(ByVal template_id As Int64) As Int64()
        Dim temp As New Collection
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT folder_id FROM folder_to_template_tbl WHERE template_id = @template_id AND isDefault = 1", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                Do While results.Read
                    temp.Add(results.GetInt64(0))
                Loop
            End Using
        End Using

        ' With no rows, Count is 0, so the upper bound is -1 and the result is an empty array
        ' rather than Nothing.
        Dim rtn(temp.Count - 1) As Int64
        Dim item As Int64
        Dim index As Integer = 0
        For Each item In temp
            rtn(index) = item
            index += 1
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Returns one inner Collection per content row, keyed "content_id" (Int64) and "language_id"
    ''' (Int32). Only the content table is searched, not content_edit.
    ''' </summary>
    Public Function GetTemplateContentBlockUsage(ByVal template_id As Int64) As Collection
        Dim rtn As New Collection
        Dim row As Collection
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("SELECT content_id, content_language FROM content WHERE template_id = @template_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
                connection.Open()
                Dim results As SqlClient.SqlDataReader = command.ExecuteReader
                Do While results.Read
                    row = New Collection
                    row.Add(results.GetInt64(0), "content_id")
                    ' The language column is read with GetInt32, so content_language must be a
                    ' 32-bit integer column.
                    row.Add(results.GetInt32(1), "language_id")
                    rtn.Add(row)
                Loop
            End Using
        End Using

        Return rtn
    End Function

    ''' <summary>
    ''' Writes the xml_config_id that GetSelectedConfigByContent later reads back for the same
    ''' content id and language.
    ''' </summary>
    Public Sub UpdateMultiConfigToXml(ByVal content_id As Int64, ByVal language_id As Int32, ByVal xml_id As Int64)
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("UPDATE content SET xml_config_id = @xml_config_id WHERE content_id = @content_id AND content_language = @content_language", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = xml_id
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
                command.Parameters.Add("@content_language", SqlDbType.Int).Value = language_id
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub


    'Asset Mgt

    Public Function GetMyAssetMgtID() As String
        ' A new GUID string is generated and passed to cms_getmyassetmgtid. The method returns
        ' this generated value, and nothing the procedure returns is read.
        Dim myAMgtID As String = System.Guid.NewGuid.ToString.Replace("{", "")

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand("dbo.cms_getmyassetmgtid", connection)
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Add("@MyAssetMgtID", SqlDbType.NVarChar).Value = myAMgtID
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using

        Return myAMgtID
    End Function

    ''' <summary>
    ''' Builds the asset's publish name from its ID, a dot, and the extension taken from its Handle,
    ''' passing PublishName to GetPublishAssetName. When the context is not valid, the result is "".
    ''' </summary>
    Public Function GetPublishFileName(ByVal AssetID As String) As String
        Dim rtn As String = ""
        Try
            If (IsContextValid() = True) Then
                Dim siteRW As New EkSiteRW(m_RequestInfo)
                Dim amgr As New AssetManagement.AssetManagementService()
                Dim ad As Jallavik.ASM.AssetConfig.AssetData = amgr.GetInfo(AssetID)
                Dim ext As String = AssetMgt.GetExtensionFromName(ad.Handle)
                Return AssetMgt.GetPublishAssetName(ad.ID & "." & ext, ad.PublishName)
            End If
        Catch ex As Exception
            ' If EkException.ThrowException returns instead of throwing, execution continues and
            ' the empty rtn is returned.
            EkException.ThrowException(ex)
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Returns the location-based edit UI only when GetAssetMgtInfo returns exactly one entry for
    ''' this supertype. In every other case, including an invalid context, the result is "".
    ''' </summary>
    Public Function GetEditUI(ByVal AssetSupertype As Integer, ByVal AssetID As String) As String
        Dim rtn As String = ""
        Try
            If (IsContextValid()) Then
                Dim siteRW As New EkSiteRW(m_RequestInfo)
                Dim amgr As New AssetManagement.AssetManagementService
                If (siteRW.GetAssetMgtInfo(False, AssetSupertype).Length = 1) Then
                    rtn = amgr.GetEditUI(AssetID, Jallavik.ASM.AssetConfig.UIType.LocationBased)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Unlike the other view methods, this one does not check IsContextValid. It asks for the
    ''' context-based UI of the Working instance, still only when exactly one entry exists.
    ''' </summary>
    Public Function GetViewUI(ByVal AssetSupertype As Integer, ByVal AssetID As String) As String
        Dim rtn As String = ""
        Try
            Dim siteRW As New EkSiteRW(m_RequestInfo)
            Dim amgr As New AssetManagement.AssetManagementService
            If (siteRW.GetAssetMgtInfo(False, AssetSupertype).Length = 1) Then
                rtn = amgr.GetViewUI(AssetID, Jallavik.ASM.AssetConfig.InstanceType.Working, "", Jallavik.ASM.AssetConfig.UIType.ContextBased)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Returns the location-based view of the Working instance when at least one asset management
    ''' entry exists for the supertype (Length &gt; 0, not exactly one as in GetEditUI).
    ''' </summary>
    Public Function GetViewUrl(ByVal AssetSupertype As Integer, ByVal AssetID As String) As String
        Dim rtn As String = ""
        Try
            If (IsContextValid() = True) Then
                Dim siteRW As New EkSiteRW(m_RequestInfo)
                Dim amgr As New AssetManagement.AssetManagementService
                If (siteRW.GetAssetMgtInfo(False, AssetSupertype).Length > 0) Then
                    rtn = amgr.GetViewUI(AssetID, Jallavik.ASM.AssetConfig.InstanceType.Working, "", Jallavik.ASM.AssetConfig.UIType.LocationBased)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Builds the same result as GetViewUrl, but an exception is rethrown with Throw instead of
    ''' being passed to EkException.ThrowException.
    ''' </summary>
    Public Function GetViewUrlNoLog(ByVal AssetSupertype As Integer, ByVal AssetID As String) As String
        Dim rtn As String = ""
        Try
            If (IsContextValid() = True) Then
                Dim siteRW As New EkSiteRW(m_RequestInfo)
                Dim amgr As New AssetManagement.AssetManagementService
                If (siteRW.GetAssetMgtInfo(False, AssetSupertype).Length > 0) Then
                    rtn = amgr.GetViewUI(AssetID, Jallavik.ASM.AssetConfig.InstanceType.Working, "", Jallavik.ASM.AssetConfig.UIType.LocationBased)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' Asks for a specific stored version by passing InstanceType.Version together with
    ''' AssetVersion. The other view methods pass an empty version string.
    ''' </summary>
    Public Function GetViewUrlForPreview(ByVal AssetSupertype As Integer, ByVal AssetID As String, ByVal AssetVersion As String) As String
        Dim rtn As String = ""
        Try
            If (IsContextValid() = True) Then
                Dim siteRW As New EkSiteRW(m_RequestInfo)
                Dim amgr As New AssetManagement.AssetManagementService
                If (siteRW.GetAssetMgtInfo(False, AssetSupertype).Length > 0) Then
                    rtn = amgr.GetViewUI(AssetID, Jallavik.ASM.AssetConfig.InstanceType.Version, AssetVersion, Jallavik.ASM.AssetConfig.UIType.LocationBased)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Same as GetViewUrl, but it asks for the Live instance instead of the Working one.
    ''' </summary>
    Public Function GetViewCurrentUrl(ByVal AssetSupertype As Integer, ByVal AssetID As String) As String
        Dim rtn As String = ""
        Try
            If (IsContextValid() = True) Then
                Dim siteRW As New EkSiteRW(m_RequestInfo)
                Dim amgr As New AssetManagement.AssetManagementService
                If (siteRW.GetAssetMgtInfo(False, AssetSupertype).Length > 0) Then
                    rtn = amgr.GetViewUI(AssetID, Jallavik.ASM.AssetConfig.InstanceType.Live, "", Jallavik.ASM.AssetConfig.UIType.LocationBased)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rtn
    End Function

    ''' <summary>
    ''' When the context is not valid, nothing is deleted and no error is raised.
    ''' </summary>
    Public Sub DeleteAsset(ByVal AssetID As String)
        Try
            If (IsContextValid() = True) Then
                Dim amgr As New AssetManagement.AssetManagementService()
                amgr.Delete(AssetID)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Restores the asset to the given AssetVersion. When the context is not valid, nothing
    ''' happens.
    ''' </summary>
    Public Sub RestoreHistory(ByVal AssetID As String, ByVal AssetVersion As String)
        Try
            If (IsContextValid() = True) Then
                Dim amgr As New AssetManagement.AssetManagementService()
                amgr.RestoreHistory(AssetID, AssetVersion)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

End Class
#End Region
#Enable Warning IDE0011
