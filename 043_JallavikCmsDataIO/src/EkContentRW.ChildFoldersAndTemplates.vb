' Reads and updates folder, domain and template data through stored procedures and direct
' SqlClient queries, each call opening its own connection. GetChildFolders lists a folder's
' subfolders through cms_LoadFolderList, checks each row against permissions from LoadPermission
' and can recurse into subfolders, while GetAllChildFoldersIdsForFolderID returns child IDs as one
' comma-terminated string. Domain lookups choose the staging or production hostname column through
' pGetDomainHostnameColumn, according to IsStagingServer. Template methods read a content item's
' XML configuration and template IDs, trying content_edit before content, and rewrite a folder's
' template links in folder_to_template_tbl. The provider-based methods share the inherited Command
' field, which LoadPermission and nested GetChildFolders calls reassign while an outer call is
' still reading its results.
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Organization
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports Jallavik.Cms.BusinessObject
Imports Jallavik.Cms.DataIO.LicenseManager
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports ContentEnums = Jallavik.Cms.Common.EkEnumeration

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Private Members"

#End Region


#Region "Folders"

''' <summary>
''' Non-recursive listing ordered by name; like the full overload it returns Nothing, not an empty
''' array, when no child qualifies.
''' </summary>
Public Function GetChildFolders(ByVal Id As Long) As FolderData()
Return GetChildFolders(Id, False, Common.EkEnumeration.FolderOrderBy.Name)
End Function

''' <summary>
''' Same as the full overload, with ordering fixed to folder name.
''' </summary>
Public Function GetChildFolders(ByVal Id As Long, ByVal Recursive As Boolean) As FolderData()
Return GetChildFolders(Id, Recursive, Common.EkEnumeration.FolderOrderBy.Name)
End Function

''' <summary>
''' Returns an array of FolderData objects which contain data to folders objects.
''' </summary>
''' <param name="Id">Folder ID of the parent folder.</param>
''' <returns>Returns an array of folder data.</returns>
Public Function GetChildFolders(ByVal Id As Long, ByVal Recursive As Boolean, ByVal OrderBy As Common.EkEnumeration.FolderOrderBy) As FolderData()
' Data stays Nothing until the first row is accepted, so the result is Nothing when the parent
' cannot be traversed or when every row is filtered out.
Dim Data As FolderData() = Nothing
Dim sp As String = "cms_LoadFolderList"
Dim dr As DbDataReader = Nothing
Dim db_readonly_conn As DbConnection = Nothing

Dim GrantTraverse As Boolean = False
Dim GrantRead As Boolean = False
Dim GrantLibRead As Boolean = False
' CanAddToFileLib and CanAddToImageLib keep these False values, so child rows that inherit
' permissions get False for both.
Dim CanAddToFileLib As Boolean = False
Dim CanAddToImageLib As Boolean = False
Dim f As PermissionData = Nothing
Dim OrderString As String = "Name"

    Try
        Dim j As Int32 = 0
        ' Maps the enum to the column name sent as the Order parameter, e.g. FolderOrderBy.Count
        ' becomes "SubFolderCount"; any other enum value keeps the default "Name".
        Select Case OrderBy
            Case Common.EkEnumeration.FolderOrderBy.FolderId
                OrderString = "Id"
            Case Common.EkEnumeration.FolderOrderBy.Name
                OrderString = "Name"
            Case Common.EkEnumeration.FolderOrderBy.Count
                OrderString = "SubFolderCount"
        End Select

        ' The parent's permissions decide two things: whether the child list is queried at all
        ' (traverse), and which flags are copied to child rows that inherit permissions.
        f = Me.LoadPermission(Id)
        GrantTraverse = f.CanTraverseFolders
        GrantRead = f.IsReadOnly
        GrantLibRead = f.IsReadOnlyLib

        If GrantTraverse Then
            ' Each call opens its own connection, so a recursive call at 125 opens another
            ' connection while this one's reader is still open.
            db_readonly_conn = Provider.CreateConnection
            db_readonly_conn.ConnectionString = m_RequestInfo.ConnectionString
            Command = Provider.CreateCommand()
            Command.Connection = db_readonly_conn
            Command.CommandText = sp
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("FolderId", Id, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("UserId", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("LoginToken", m_RequestInfo.UniqueId, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Order", OrderString, DbType.String, 50, ParameterDirection.Input))
            db_readonly_conn.Open()
            ' CloseConnection makes closing the reader close the connection. The command can be
            ' disposed at 84 because the reader already holds the result set.
            dr = Command.ExecuteReader(CommandBehavior.CloseConnection)
            Command.Dispose()

            Do While (dr.Read())
                ' A row with inherit_permissions = 0 gets its own permissions through another
                ' LoadPermission call. Any other value gets a fresh PermissionData built from the
                ' parent's three flags.
                If Convert.ToInt32(dr("inherit_permissions")) = 0 Then
                    f = Me.LoadPermission(dr("folder_id"))
                Else
                    f = New PermissionData
                    f.CanTraverseFolders = GrantTraverse
                    f.IsReadOnly = GrantRead
                    f.IsReadOnlyLib = GrantLibRead
                    f.CanAddToFileLib = CanAddToFileLib
                    f.CanAddToImageLib = CanAddToImageLib
                End If

                ' A row is kept only if at least one of traverse, read or library read is granted;
                ' otherwise it is skipped without advancing j.
                If f.CanTraverseFolders Or f.IsReadOnly Or f.IsReadOnlyLib Then
                    ' The two branches fill FolderData in the same way and differ only in their
                    ' condition: any folder_type other than 9 is kept, and type 9 is kept only
                    ' when LicenseManager reports the eCommerce feature as enabled.
                    If (dr("folder_type") IsNot Nothing) And (dr("folder_type") <> 9) Then

                        ' The array grows by one slot per accepted row. For example, the third
                        ' accepted row runs ReDim Preserve Data(2), giving length 3, with earlier
                        ' entries kept.
                        ReDim Preserve Data(j)
                        Data(j) = New FolderData()
                        Data(j).Id = dr("folder_id")
                        Data(j).ParentId = dr("parent_id")
                        Data(j).Name = dr("folder_name")
                        Data(j).Description = Common.EkFunctions.ReadDbString(dr("folder_description"))
                        Data(j).SitemapInherited = Common.EkFunctions.ReadDbLong(dr("inherit_sitemap"))
                        Data(j).SitemapInheritedFrom = Common.EkFunctions.ReadDbLong(dr("inherit_sitemap_from"))
                        ' With inherit_sitemap = 1 and inherit_sitemap_from = 40, the path comes
                        ' from folder 40 in the current content language. Otherwise it comes from
                        ' the row's own folder_id.
                        If Data(j).SitemapInherited = 1 Then
                            Data(j).SitemapPath = GetFolderSitemapPath(Data(j).SitemapInheritedFrom, m_RequestInfo.ContentLanguage)
                        Else
                            Data(j).SitemapPath = GetFolderSitemapPath(Data(j).Id, m_RequestInfo.ContentLanguage)
                        End If
                        ' HasChildren is set only when the row grants traverse. Without it the
                        ' flag keeps FolderData's default, and that value also decides whether the
                        ' recursion at 124 runs.
                        If f.CanTraverseFolders Then
                            Data(j).HasChildren = dr("subfolderexists")
                        End If
                        Data(j).Permissions = f
                        ' The PermissionData now belongs to this FolderData. Both branches at
                        ' 87-95 assign f again on the next row, so it is never shared between
                        ' rows.
                        f = Nothing
                        'Get FolderType
                        Try
                            ' A folder_type that cannot be assigned is ignored, leaving FolderType
                            ' at its default; the row is still added.
                            Data(j).FolderType = dr("folder_type")
                        Catch ex As Exception
                        End Try
                        ' The recursive call repeats the whole process for the child, including a
                        ' fresh LoadPermission on the child's ID, and keeps the same Recursive and
                        ' OrderBy, so every level is sorted the same way.
                        If Recursive And Data(j).HasChildren Then
                            Data(j).ChildFolders = GetChildFolders(Data(j).Id, Recursive, OrderBy)
                        End If
                        j = j + 1
                    ElseIf (dr("folder_type") IsNot Nothing) And (dr("folder_type") = 9) AndAlso LicenseManager.LicenseManager.IsFeatureEnable(m_RequestInfo, Feature.eCommerce) Then

                        ReDim Preserve Data(j)
                        Data(j) = New FolderData()
                        Data(j).Id = dr("folder_id")
                        Data(j).ParentId = dr("parent_id")
                        Data(j).Name = dr("folder_name")
                        Data(j).Description = Common.EkFunctions.ReadDbString(dr("folder_description"))
                        Data(j).SitemapInherited = Common.EkFunctions.ReadDbLong(dr("inherit_sitemap"))
                        Data(j).SitemapInheritedFrom = Common.EkFunctions.ReadDbLong(dr("inherit_sitemap_from"))
                        If Data(j).SitemapInherited = 1 Then
                            Data(j).SitemapPath = GetFolderSitemapPath(Data(j).SitemapInheritedFrom, m_RequestInfo.ContentLanguage)
                        Else
                            Data(j).SitemapPath = GetFolderSitemapPath(Data(j).Id, m_RequestInfo.ContentLanguage)
                        End If
                        If f.CanTraverseFolders Then
                            Data(j).HasChildren = dr("subfolderexists")
                        End If
                        Data(j).Permissions = f
                        f = Nothing

                        'Get FolderType
                        Try
                            Data(j).FolderType = dr("folder_type")
                        Catch ex As Exception
                        End Try

                        If Recursive And Data(j).HasChildren Then
                            Data(j).ChildFolders = GetChildFolders(Data(j).Id, Recursive, OrderBy)
                        End If
                        j = j + 1
                    End If
                End If
            Loop
            ' On the normal path the connection and reader are closed here; the Finally block
            ' disposes the reader and closes the connection again, and a second Close on a closed
            ' connection has no effect.
            db_readonly_conn.Close()
            dr.Close()
        End If

    Catch ex As Exception
        EkException.ThrowException(ex)
    Finally
        ' The reader is only non-null once ExecuteReader succeeded, so Command is disposed here
        ' only in that case.
        If Not (IsNothing(dr)) Then
            dr.Dispose()

            Command.Dispose()
        End If
        If db_readonly_conn IsNot Nothing Then db_readonly_conn.Close()

    End Try
    Return Data
End Function


''' <summary>
''' Convenience overload that includes hidden folders (SkipHiddenFolders = False).
''' </summary>
Public Function GetAllChildFoldersIdsForFolderID(ByVal Id As Long, Optional ByVal Recursive As Boolean = False, Optional ByVal PermissionCheck As Integer = 0) As String
    Return GetAllChildFoldersIdsForFolderID(Id, Recursive, PermissionCheck, False)
End Function

Public Function GetAllChildFoldersIdsForFolderID(ByVal Id As Long, ByVal Recursive As Boolean, ByVal PermissionCheck As Integer, ByVal SkipHiddenFolders As Boolean) As String
    Dim sp As String = "cms_GetAllChildFolders"
    Dim dr As DbDataReader = Nothing
    Dim db_readonly_conn As DbConnection = Nothing
    ' The result stays "" if the procedure returns no rows or the call fails before reading.
    Dim strReturn As String = ""

    Try
        db_readonly_conn = Provider.CreateConnection
        db_readonly_conn.ConnectionString = m_RequestInfo.ConnectionString
        Command = Provider.CreateCommand()
        Command.Connection = db_readonly_conn
        Command.CommandText = sp
        Command.CommandType = CommandType.StoredProcedure
        Command.Parameters.Clear()
        Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("FolderId", Id, DbType.Int64, 8, ParameterDirection.Input))
        ' The Boolean is sent as an Int32 parameter.
        Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("Recursive", Recursive, DbType.Int32, 4, ParameterDirection.Input))
        Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("PermissionCheck", PermissionCheck, DbType.Int32, 4, ParameterDirection.Input))
        Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("UserId", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
        Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("LoginNumber", m_RequestInfo.UniqueId, DbType.Int32, 4, ParameterDirection.Input))
        ' p_hidden is sent, with value 0, only when hidden folders must be skipped. Otherwise the
        ' parameter is left out of the call entirely.
        If (SkipHiddenFolders) Then
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("p_hidden", 0, DbType.Int32, 4, ParameterDirection.Input))
        End If

        db_readonly_conn.Open()
        dr = Command.ExecuteReader(CommandBehavior.CloseConnection)
        Command.Dispose()
        Dim sb As New StringBuilder()

        ' Each ID is followed by a comma, so IDs 12 and 15 give "12,15," with a trailing comma
        ' that callers must allow for.
        Do While (dr.Read())
            sb.Append(Convert.ToString(dr("FolderId")) & ",")
        Loop

        strReturn = sb.ToString
        db_readonly_conn.Close()
        dr.Close()

    Catch ex As Exception
        EkException.ThrowException(ex)
    Finally
        If dr IsNot Nothing Then
            dr.Dispose()
        End If
        If db_readonly_conn IsNot Nothing Then db_readonly_conn.Close()
    End Try

    Return strReturn
End Function

''' <summary>
''' Returns read, library-read and traverse flags for one item and the current user; GetChildFolders
''' calls it for the parent and for each child with its own permissions.
''' </summary>
Private Function LoadPermission(ByVal Id As Long) As PermissionData

    Dim f As New PermissionData
    Dim sp As String = "cms_LoadPermission"
    Dim db_readonly_conn As DbConnection = Nothing

    Try

        ' The InternalAdmin caller is granted all three flags without querying the database.
        If m_RequestInfo.CallerId = EkConstants.InternalAdmin Then
            f.IsReadOnly = True
            f.IsReadOnlyLib = True
            f.CanTraverseFolders = True
        Else
            db_readonly_conn = Provider.CreateConnection
            db_readonly_conn.ConnectionString = m_RequestInfo.ConnectionString
            Command = Provider.CreateCommand()
            Command.Connection = db_readonly_conn
            Command.CommandText = sp
            Command.CommandType = CommandType.StoredProcedure
            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("ItemId", Id, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("UserId", m_RequestInfo.UserId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("LoginNumber", m_RequestInfo.UniqueId, DbType.Int32, 4, ParameterDirection.Input))
            ' The three grants come back as Int32 output parameters and are converted to the
            ' Boolean properties at 262-264.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("GrantRead", 0, DbType.Int32, 4, ParameterDirection.Output))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("GrantLibRead", 0, DbType.Int32, 4, ParameterDirection.Output))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("GrantTraverse", 0, DbType.Int32, 4, ParameterDirection.Output))
            db_readonly_conn.Open()
            Command.ExecuteNonQuery()
            ' Output parameter values are available once ExecuteNonQuery returns, so the
            ' connection can be closed before they are read.
            db_readonly_conn.Close()
            f.IsReadOnly = Command.Parameters("GrantRead").Value
            f.IsReadOnlyLib = Command.Parameters("GrantLibRead").Value
            f.CanTraverseFolders = Command.Parameters("GrantTraverse").Value
        End If
    Catch ex As Exception
        EkException.ThrowException(ex)
    Finally
        If db_readonly_conn IsNot Nothing Then db_readonly_conn.Close()
        Command.Dispose()
    End Try
    Return f
End Function

#End Region

#Region "Web 2.0"

    ''' <summary>
    ''' The two strings are ByRef, so the caller's variables can receive the text as rewritten for
    ''' the given folder domains by ReplaceDomainsLinks.ReplaceProductionLinks.
    ''' </summary>
    Public Shared Function ReplaceLinks(ByRef ContentHtml As String, _
                               ByRef ContentTeaser As String, ByVal sites As List(Of FolderDomainData)) As Boolean
        Dim linkReplacer As Jallavik.Cms.Common.ReplaceDomainsLinks = New ReplaceDomainsLinks(sites)
        linkReplacer.ReplaceProductionLinks(ContentHtml, ContentTeaser)
    End Function

    Public Function IsStagingServer() As Boolean
        Return EkDataAccess.IsStaging
    End Function

''' <summary>
''' Returns one of two fixed column names. Only these literals can reach the SQL text that
''' GetDomainList builds by concatenation.
''' </summary>
Private Function pGetDomainHostnameColumn() As String
    Dim domainField As String

    If IsStagingServer() Then
        domainField = "staginghost_domain_name"
    Else
        domainField = "productionhost_domain_name"
    End If

    Return domainField
End Function

''' <summary>
''' Returns the distinct hostnames from the column matching the server role, restricted to
''' folder_type = 2, each stored as both key and value.
''' </summary>
Public Function GetDomainList() As System.Collections.SortedList
    Dim list As New System.Collections.SortedList
    Dim dedupStagingField As String

    dedupStagingField = pGetDomainHostnameColumn()

    ' DISTINCT and IS NOT NULL matter here: SortedList.Add throws on a duplicate or null key, so
    ' one repeated hostname would abort the whole call.
    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As New SqlClient.SqlCommand( _
            "SELECT distinct " & dedupStagingField & " " & _
            " FROM content_subfolder" & _
            " WHERE " & dedupStagingField & " IS NOT NULL" & _
            " AND folder_type=2", _
            connection)

            command.CommandType = CommandType.Text

            connection.Open()
            Dim dataReader As SqlClient.SqlDataReader = command.ExecuteReader()

            While dataReader.Read
                list.Add(dataReader(dedupStagingField), dataReader(dedupStagingField))
            End While
        End Using
    End Using

    Return list
End Function

''' <summary>
''' Reads both hostname columns for the folder but returns only the one chosen by
''' pGetDomainHostnameColumn.
''' </summary>
Public Function GetDomainForFolderID(ByVal folderID As Long) As String
    Dim domain As String = Nothing
    Dim hostnameColumn As String

    hostnameColumn = pGetDomainHostnameColumn()

    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As New SqlClient.SqlCommand( _
            "SELECT productionhost_domain_name,staginghost_domain_name" & _
            " FROM content_folder_tbl" & _
            " WHERE folder_id = @folder_id", _
            connection)

            command.CommandType = CommandType.Text

            command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderID

            connection.Open()
            Dim dataReader As SqlClient.SqlDataReader = command.ExecuteReader()

            ' If no folder row matches, domain stays Nothing.
            If dataReader.Read() Then
                domain = Common.EkFunctions.ReadDbString(dataReader(hostnameColumn))
            End If

        End Using
    End Using

    Return domain
End Function

''' <summary>
''' Resolves the content's folder first; a folder ID of -1 from GetFolderIDForContent is treated as
''' not found and returns Nothing without a domain query.
''' </summary>
Public Function GetDomainForContentID(ByVal contentID As Long) As String
    Dim domain As String
    Dim folderID As Long

    folderID = GetFolderIDForContent(contentID)

    If folderID = -1 Then
        domain = Nothing
    Else
        domain = GetDomainForFolderID(folderID)
    End If
    Return domain
End Function
''' <summary>
''' Fills the ByRef collections with the content's XML configuration and template (ID and file
''' name). Either collection is left untouched when the matching ID is missing.
''' </summary>
Public Sub GetContentMultiTemplate(ByVal contentid As Object, ByRef xmlconfig As Collection, ByRef asptemplate As Collection)
    Dim xmlConfigId As Long = -1
    Dim templateID As Long = -1
    Dim res As Boolean = False
    Dim language_id As Integer
    ' A ContentLanguage of -1 means none is set, so the site's default content language is used
    ' instead.
    If m_RequestInfo.ContentLanguage <> -1 Then
        language_id = m_RequestInfo.ContentLanguage
    Else
        language_id = m_RequestInfo.DefaultContentLanguage
    End If

    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As New SqlClient.SqlCommand

            command.CommandType = CommandType.Text
            command.CommandText = "SELECT xml_config_id, template_id FROM content_edit WHERE content_id = @content_id AND content_language = @content_language"
            command.Connection = connection
            command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentid
            command.Parameters.Add("@content_language", SqlDbType.BigInt).Value = language_id
            connection.Open()
            Dim dataReader As SqlClient.SqlDataReader
            dataReader = command.ExecuteReader()
            res = dataReader.Read()
            ' If content_edit has no row for this content and language, the content table is tried
            ' with the same parameters. The first reader must be closed before another command
            ' runs on this connection.
            If res = False Then
                ' try the content table
                command.CommandText = "SELECT xml_config_id, template_id FROM content WHERE content_id = @content_id AND content_language = @content_language"
                dataReader.Close()
                dataReader = command.ExecuteReader()
                res = dataReader.Read()
            End If
            If res = True Then
                ' xml_config_id is read before the reader is closed at 412. A NULL leaves
                ' xmlconfig as the caller passed it.
                If Not IsDBNull(dataReader("xml_config_id")) Then
                    xmlConfigId = dataReader("xml_config_id")
                    xmlconfig = GetXmlConfiguration(xmlConfigId)
                End If
                If Not IsDBNull(dataReader("template_id")) Then
                    templateID = dataReader("template_id")
                    ' The same command object is reused for the template lookup, so the old
                    ' parameters must be cleared before @template_id is added.
                    command.CommandText = "SELECT template_filename FROM templates_tbl WHERE template_id = @template_id"
                    command.Parameters.Clear()
                    command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = templateID
                    dataReader.Close()
                    dataReader = command.ExecuteReader()
                    ' Once template_id is non-null, asptemplate is always replaced. It gets
                    ' "TemplateID" and "TemplateFileName" only if templates_tbl has the row, and
                    ' stays empty otherwise.
                    asptemplate = New Collection
                    If dataReader.Read() Then
                        asptemplate.Add(templateID, "TemplateID")
                        asptemplate.Add(Common.EkFunctions.ReadDbString(dataReader("template_filename")), "TemplateFileName")

                    End If
                End If
            End If
        End Using
    End Using
End Sub
''' <summary>
''' Returns True for every input; neither argument is read.
''' </summary>
Public Function MultiConfigExists(ByVal content_id As Long, ByVal language_id As Integer) As Boolean
    Return True
End Function
''' <summary>
''' Updates xml_config_id and template_id on an existing content row for that language. If no row
''' matches, nothing is inserted and nothing changes.
''' </summary>
Public Sub CreateMulticonfigEntry(ByVal content_id As Long, ByVal folder_id As Long, ByVal content_language As Integer, ByVal template_id As Long, ByVal xml_id As Long)
    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As SqlCommand = New SqlClient.SqlCommand( _
            "UPDATE content" & _
            " SET xml_config_id = @xml_config_id," & _
            " template_id = @template_id" & _
            " WHERE content_id = @content_id" & _
            " AND content_language = @content_language", _
            connection)

            command.CommandType = CommandType.Text

            command.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = xml_id
            command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
            command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
            command.Parameters.Add("@content_language", SqlDbType.Int).Value = content_language

            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Using
End Sub

''' <summary>
''' Always returns a new MultiConfigData. Its fields are filled only when the content row exists;
''' otherwise the object keeps its defaults.
''' </summary>
Public Function GetXmlConfig(ByVal content_id As Long, ByVal language_id As Integer) As Jallavik.Cms.MultiConfigData
    Dim config As Jallavik.Cms.MultiConfigData = New Jallavik.Cms.MultiConfigData

    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As SqlCommand = New SqlClient.SqlCommand( _
            "SELECT xml_config_id, template_id" & _
            " FROM content WHERE content_id = @content_id" & _
            " AND content_language = @content_language", _
            connection)

            command.CommandType = CommandType.Text

            command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
            command.Parameters.Add("@content_language", SqlDbType.Int).Value = language_id

            connection.Open()
            Dim dataReader As SqlClient.SqlDataReader
            dataReader = command.ExecuteReader()
            If dataReader.Read Then
                config.ContentID = content_id
                config.LanguageID = language_id
                ' A NULL column becomes 0. For example, xml_config_id NULL and template_id 7 give
                ' XmlID 0 and TemplateID 7. GetInt64 requires both columns to be bigint.
                If Not dataReader.IsDBNull(0) Then
                    config.XmlID = dataReader.GetInt64(0)
                Else
                    config.XmlID = 0
                End If
                If Not dataReader.IsDBNull(1) Then
                    config.TemplateID = dataReader.GetInt64(1)
                Else
                    config.TemplateID = 0
                End If
            End If

        End Using
    End Using

    Return config
End Function
''' <summary>
''' Only non-default links are deleted (isDefault = 0), so a folder's default template cannot be
''' removed through this method.
''' </summary>
Public Sub UnAssignTemplate(ByVal folderId As Long, ByVal templateId As Long)
    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As SqlCommand = New SqlClient.SqlCommand( _
            "DELETE FROM folder_to_template_tbl" & _
            " WHERE folder_id = @folder_id and template_id = @template_id and isDefault = 0", _
            connection)

            command.CommandType = CommandType.Text

            command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folderId
            command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = templateId

            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Using
End Sub
''' <summary>
''' Replaces all of a folder's template links: it deletes every existing row, then inserts one row
''' per listed template. Each statement runs on its own connection without a shared transaction, so
''' a failure partway leaves only the rows written so far.
''' </summary>
Public Sub UpdateFolderTemplateList(ByVal folder_id As Long, ByVal default_template_id As Long, ByVal template_list As Collection)
    Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As SqlCommand = New SqlClient.SqlCommand( _
            "DELETE FROM folder_to_template_tbl" & _
            " WHERE folder_id = @folder_id", _
            connection)

            command.CommandType = CommandType.Text

            command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id

            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Using
    ' With a Nothing or empty list, the folder ends up with no template links, and neither the
    ' default update nor UpdateTemplateInheritance runs.
    If Not template_list Is Nothing AndAlso template_list.Count > 0 Then
        ' Each Collection item is converted to Long, so the list must hold numeric template IDs.
        For Each template_id As Long In template_list
            ' For list {3, 5, 8} with default 5, this writes rows (3, 0), (5, 1) and (8, 0).
            If default_template_id <> template_id Then
                Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As SqlCommand = con.CreateCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "INSERT INTO folder_to_template_tbl (folder_id, template_id, isDefault) VALUES (@folder_id, @template_id, 0)"
                        cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                        cmd.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
                        con.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Else
                Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As SqlCommand = con.CreateCommand
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "INSERT INTO folder_to_template_tbl (folder_id, template_id, isDefault) VALUES (@folder_id, @template_id, 1)"
                        cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                        cmd.Parameters.Add("@template_id", SqlDbType.BigInt).Value = template_id
                        con.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using

            End If
        Next
        ' Marks the default template's row. If default_template_id was not in template_list, no
        ' row matches and the folder has no default.
        Using con As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As SqlCommand = con.CreateCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "UPDATE folder_to_template_tbl SET isDefault = 1 WHERE folder_id = @folder_id and template_id = @template_id"
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                cmd.Parameters.Add("@template_id", SqlDbType.BigInt).Value = default_template_id
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Runs only after the folder's template rows have been rewritten.
        UpdateTemplateInheritance(folder_id, False)
    End If

End Sub

Public Sub UpdateBoardQuicklinks(ByVal folder_id As Long, ByVal old_template_name As String, ByVal new_template_name As String, ByVal new_template_id As Long)
    Using connection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Using command As SqlCommand = New SqlClient.SqlCommand("dbo.cms_UpdateBoardQuicklinks", connection)
            command.CommandType = CommandType.StoredProcedure
            command.Parameters.Add("@old_template_name", SqlDbType.NVarChar, 255).Value = old_template_name
            command.Parameters.Add("@new_template_name", SqlDbType.NVarChar, 255).Value = new_template_name
            command.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = folder_id
            command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = new_template_id
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Using
End Sub

#End Region

End Class
