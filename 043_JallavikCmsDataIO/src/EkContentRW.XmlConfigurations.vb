' Reads and writes XML configuration records, their links to content items, and the inheritance
' flags on folders and content, using SQL Server stored procedures and parameterized SQL text.
' Adding, updating and deleting a configuration each run a stored procedure and then raise the
' matching after-event with the configuration ID. An added configuration gets its ID from
' GetTableMaxID before the insert. Link and inheritance methods update content or
' content_folder_tbl rows directly, usually limited to the request's content language, and return
' False early when EnsureValidLanguage fails. Folder path lookup walks a path one segment at a
' time through GetFolderIdFromName. Most Boolean results are fixed values rather than success
' flags.
Imports System.Xml
Imports System.IO
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Module
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Settings.Light
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Security
Imports Utilities

Imports Jallavik.ASM.AssetConfig.Data

Partial Public Class EkContentRW
    Inherits EkModuleRW

    #Region "Members"


    #End Region

    #Region "Package and Xml configurations"
    '
    ' Modify package for templates and edit/display
    '
    Public Function UpdateXmlPackage(ByVal xmlID As Int64, ByVal Package As String, ByVal DisplayXslt As String, ByVal StyleSheet As String, ByVal FieldList As String) As Boolean
        ' Writes the package XSLT, display XSLT, design stylesheet and field list of one
        ' configuration through cms_UpdateXmlPackage, and stamps the change with the current
        ' user's ID and name; any failure goes to EkException.ThrowException.
        Try
            Using sqlConnection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlcomm As New SqlClient.SqlCommand("cms_UpdateXmlPackage", sqlConnection)
                    sqlcomm.CommandType = CommandType.StoredProcedure
                    sqlcomm.Parameters.Add("@xml_collection_id", SqlDbType.BigInt).Value = xmlID
                    ' The stylesheet parameter is capped at 75 characters, while the three package
                    ' values use NVarChar size -1, which is unbounded nvarchar(max).
                    sqlcomm.Parameters.Add("@design_stylesheet", SqlDbType.NVarChar, 75).Value = EkFunctions.GetDbString(StyleSheet, -1, True)
                    sqlcomm.Parameters.Add("@package_xslt", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(Package, -1, False)
                    sqlcomm.Parameters.Add("@package_display_xslt", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(DisplayXslt, -1, False)
                    sqlcomm.Parameters.Add("@fieldlist", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(FieldList, -1, False)
                    ' The user is read from UserContext for the ID and for each name, so the
                    ' editor stamp comes from the current session and not from the caller's
                    ' arguments.
                    sqlcomm.Parameters.Add("@UserID", SqlDbType.BigInt).Value = Jallavik.Cms.UserContext.GetCurrentUser().Id
                    sqlcomm.Parameters.Add("@EditorFName", SqlDbType.NVarChar, -1, CStr(50)).Value = EkFunctions.GetDbString(Jallavik.Cms.UserContext.GetCurrentUser().FirstName, -1, False)
                    sqlcomm.Parameters.Add("@EditorLName", SqlDbType.NVarChar, -1, CStr(50)).Value = EkFunctions.GetDbString(Jallavik.Cms.UserContext.GetCurrentUser().LastName, -1, False)
                    ' The connection is opened only after every parameter is set, and both Using
                    ' blocks close it even when ExecuteNonQuery throws.
                    sqlConnection.Open()
                    sqlcomm.ExecuteNonQuery()
                End Using
            End Using

            ' new event
            OnAfterUpdateXmlConfiguration(xmlID, Nothing) ' Package information is not available then, so pass Nothing into object data parameter.

            ' Reached only after the procedure ran and the event fired, so callers get False on
            ' success and cannot use the result as a success flag.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ' xml manager
    Public Function AddXmlConfiguration(ByVal XmlObj As Collection) As Boolean
        ' Delegates to AddXmlConfigurationV40 and discards the new ID it returns, so callers that
        ' need the ID must call the V40 method directly. Errors there are logged and rethrown,
        ' then handed on to EkException.ThrowException here.
        Try
            AddXmlConfigurationV40(XmlObj)
            Return False 'legacy behavior
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    Public Function AddXmlConfigurationV40(ByVal XmlObj As Collection) As Long
        Dim returnValue As Long
        Dim newXmlConfigurationid As Long
        Dim m_cmdText As String = "cms_addXmlConfig"
        ' Inserts a new configuration from a keyed VB Collection through cms_addXmlConfig and
        ' returns the new ID. Indexing a Collection with a missing key throws, so every key read
        ' here is required except Type and SecondType, which are checked before they are read.
        Try
            ' The ID is taken before the insert and sent as xid, so the row is stored under the
            ' value chosen here, and the same number goes to the event and is returned. If
            ' GetTableMaxID yields 41, for example, the row is written with xid 41 and the method
            ' returns 41.
            newXmlConfigurationid = MyBase.GetTableMaxID("xml_collection_tbl", 1)
            ' The Using block disposes both the command and the connection, whether the insert
            ' completes or throws.
            Using connection As System.Data.Common.DbConnection = GetDBConnection(), cmd As System.Data.Common.DbCommand = GetDBCommand(connection, m_cmdText)
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("xid", newXmlConfigurationid, DbType.Int64, 8))
                ' The sizes set the parameter lengths sent to the procedure: 75 for the title, 255
                ' for descriptions, paths and XSLT names, and 50 for editor names. The collection
                ' key CollectionDescription feeds the CollectionDesc parameter.
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("CollectionTitle", XmlObj("CollectionTitle"), DbType.String, 75))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("CollectionDesc", XmlObj("CollectionDescription"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("EditXslt", XmlObj("EditXslt"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("SaveXslt", XmlObj("SaveXslt"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt1", XmlObj("Xslt1"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt2", XmlObj("Xslt2"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt3", XmlObj("Xslt3"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt4", XmlObj("Xslt4"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt5", XmlObj("Xslt5"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("XmlSchema", XmlObj("XmlSchema"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("XmlNameSpace", XmlObj("XmlNameSpace"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("XmlAdvConfig", XmlObj("XmlAdvConfig"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("UserID", XmlObj("UserID"), DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("EditorFName", XmlObj("EditorFName"), DbType.String, 50))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("EditorLName", XmlObj("EditorLName"), DbType.String, 50))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("PhysicalPath", XmlObj("PhysicalPath"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("LogicalPath", XmlObj("LogicalPath"), DbType.String, 255))
                ' DefaultXslt goes through Convert.ToInt32, so a value such as the string "2"
                ' becomes 2, while a non-numeric string throws before anything runs.
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("DefaultXslt", System.Convert.ToInt32(XmlObj("DefaultXslt")), DbType.Int32, 4))
                ' A new configuration starts with no package XSLT, package display XSLT or field
                ' list. UpdateXmlPackage or UpdateXmlConfiguration fills these in later.
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("PackageXlst", System.DBNull.Value, DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("PackageDisplayXslt", System.DBNull.Value, DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("FieldList", System.DBNull.Value, DbType.String, 255))
                ' Without a Type key, the configuration is stored as XmlConfigType.Tool.
                If EkFunctions.DoesKeyExist(XmlObj, "Type") Then
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("ConfigType", XmlObj("Type"), DbType.Int32, 4))
                Else
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("ConfigType", XmlConfigType.Tool, DbType.Int32, 4))
                End If
                ' secondconfig is sent only when SecondType is present; otherwise the parameter is
                ' left out altogether rather than sent as null.
                If (EkFunctions.DoesKeyExist(XmlObj, "SecondType")) Then
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("secondconfig", XmlObj("SecondType"), DbType.Int32, 4))
                End If
                connection.Open()
                cmd.ExecuteNonQuery()
            End Using
            'New event
            OnAfterPublishXmlConfiguration(newXmlConfigurationid, XmlObj)
            returnValue = newXmlConfigurationid

        Catch ex As Exception
            ' The exception is logged and then rethrown with a bare Throw, which keeps the
            ' original stack trace for the caller.
            EkException.LogException(ex)
            Throw
        End Try
        Return returnValue
    End Function
    '
    ' Update the Xml configuration data
    '
    Public Function UpdateXmlConfiguration(ByVal XmlObj As Collection) As Boolean
        ' Rewrites an existing configuration, identified by the CollectionID key, through
        ' cms_updateXmlConfig, then raises the after-update event with that ID and the caller's
        ' collection.
        Dim xmlID As Int64 = 0
        Dim m_cmdText As String = "cms_updateXmlConfig"
        Try
            ' CollectionID must be present and convertible to Int64; a missing key or a
            ' non-numeric value throws and lands in the Catch below.
            xmlID = XmlObj("CollectionID")
            Using connection As System.Data.Common.DbConnection = GetDBConnection(), cmd As System.Data.Common.DbCommand = GetDBCommand(connection, m_cmdText)
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("xid", xmlID, DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("CollectionTitle", XmlObj("CollectionTitle"), DbType.String, 75))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("CollectionDesc", XmlObj("CollectionDescription"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("EditXslt", XmlObj("EditXslt"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("SaveXslt", XmlObj("SaveXslt"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt1", XmlObj("Xslt1"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt2", XmlObj("Xslt2"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt3", XmlObj("Xslt3"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt4", XmlObj("Xslt4"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("Xslt5", XmlObj("Xslt5"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("XmlSchema", XmlObj("XmlSchema"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("XmlNameSpace", XmlObj("XmlNameSpace"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("XmlAdvConfig", XmlObj("XmlAdvConfig"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("UserID", XmlObj("UserID"), DbType.Int64, 8))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("EditorFName", XmlObj("EditorFName"), DbType.String, 50))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("EditorLName", XmlObj("EditorLName"), DbType.String, 50))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("PhysicalPath", XmlObj("PhysicalPath"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("LogicalPath", XmlObj("LogicalPath"), DbType.String, 255))
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("DefaultXslt", Convert.ToInt32(XmlObj("DefaultXslt")), DbType.Int32, 4))
                ' Unlike the add path, a missing Type key gets no default here. The parameter is
                ' simply not sent, and the same holds for SecondType, FieldList and PackageXslt.
                If (EkFunctions.DoesKeyExist(XmlObj, "Type")) Then
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("ConfigType", Convert.ToInt32(XmlObj("Type")), DbType.Int32, 4))
                End If
                If (EkFunctions.DoesKeyExist(XmlObj, "SecondType")) Then
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("secondconfig", Convert.ToInt32(XmlObj("SecondType")), DbType.Int32, 4))
                End If
                If (EkFunctions.DoesKeyExist(XmlObj, "FieldList")) Then
                    ' The parameter size is the length of the converted field list itself, so a
                    ' 3000-character list is sent with size 3000 instead of being cut at a fixed
                    ' limit.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("FieldList", EkFunctions.GetDbString(CType(XmlObj("FieldList"), String), -1, False), DbType.String, EkFunctions.GetDbString(CType(XmlObj("FieldList"), String), -1, False).Length))
                End If
                If (EkFunctions.DoesKeyExist(XmlObj, "PackageXslt")) Then
                    ' The collection key is PackageXslt, but the procedure parameter is named
                    ' PackageXlst, the same name used when adding.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("PackageXlst", EkFunctions.GetDbString(CType(XmlObj("PackageXslt"), String), -1, False), DbType.String, EkFunctions.GetDbString(CType(XmlObj("PackageXslt"), String), -1, False).Length))
                End If
                connection.Open()
                cmd.ExecuteNonQuery()
            End Using
            ' New event
            OnAfterUpdateXmlConfiguration(xmlID, XmlObj)
            ' Returns False on success. Failures are logged and rethrown below instead of being
            ' turned into a return value.
            Return False 'legacy behavior
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function
    '
    ' Delete xml configuration
    '
    Public Function DeleteXmlConfiguration(ByVal xmlID As Int64) As Boolean
        ' Deletes a configuration by ID through cms_deleteXmlConfig and then raises the
        ' after-delete event; exceptions are logged and rethrown.
        Dim returnValue As Boolean
        Dim numUpdated As Int64 = 0
        Dim m_cmdText As String = "cms_deleteXmlConfig"
        Try
            Using connection As System.Data.Common.DbConnection = GetDBConnection(), cmd As System.Data.Common.DbCommand = GetDBCommand(connection, m_cmdText)
                cmd.Parameters.Add(SqlDbParameter.SqlInParameter("xid", xmlID, DbType.Int64, 4))
                connection.Open()
                cmd.ExecuteNonQuery()
            End Using
            'New event
            OnAfterDeleteXmlConfiguration(xmlID)

            returnValue = (numUpdated <> 0)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
        Return returnValue
    End Function
    '
    ' Link Xml to a content
    '
    Public Function LinkXmlConfigToItem(ByVal XmlObj As Collection) As Boolean
        ' Points one content item, in the request's current language, at a configuration by
        ' setting its xml_config_id. Returns False early when EnsureValidLanguage reports an
        ' invalid language, and also returns False on success.
        Try
            If (EnsureValidLanguage() = False) Then Return False
            Dim strSql As String = ""
            Dim folderNameLower As String = ""

            ' A numeric FolderID sets the marker "NULL ", which suppresses the update below, so no
            ' folder link is written here. With FolderID "12" nothing changes; with a non-numeric
            ' FolderID and ContentID 30, the marker is "30 " and the row for content 30 is
            ' updated.
            If (EkFunctions.IsNumeric(XmlObj("FolderID"))) Then
                folderNameLower = XmlObj("FolderID") & " "
                strSql = "NULL "
            Else
                strSql = XmlObj("ContentID") & " "
            End If
            ' The marker is trimmed and lower-cased before the comparison. The SQL text is then
            ' replaced by a parameterized statement, so the marker value itself is never sent to
            ' the database.
            If (strSql.ToLowerInvariant.Trim <> "null") Then
                strSql = "UPDATE content SET xml_config_id = @xml_config_id WHERE content_id = @content_id AND content_language = @content_language"
                Using sqlConnection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using sqlcomm As New SqlClient.SqlCommand(strSql, sqlConnection)
                        sqlcomm.CommandType = CommandType.Text
                        sqlConnection.Open()
                        sqlcomm.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = XmlObj("CollectionID")
                        sqlcomm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = XmlObj("ContentID")
                        ' The language parameter limits the change to that one language row of the
                        ' content item.
                        sqlcomm.Parameters.Add("@content_language", SqlDbType.BigInt).Value = m_RequestInfo.ContentLanguage
                        sqlcomm.ExecuteNonQuery()
                    End Using
                End Using
            End If
            Return False 'legacy behavior
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    '
    ' Delete link between xml and content
    '

    Public Function DeleteXmlConfigToItemLink(ByVal XmlObj As Collection) As Boolean
        ' Clears the link by setting xml_config_id to 0 for one content item in the current
        ' language. Returns False whether or not a row was changed.
        Try
            If (EnsureValidLanguage() = False) Then Return False
            Dim strSql As String = ""

            ' A missing ContentID key throws here. A value whose string form is empty skips the
            ' update entirely.
            If (XmlObj("ContentID").ToString.Length > 0) Then
                strSql = "UPDATE content SET xml_config_id = 0 WHERE content_id = @content_id AND content_language = @content_language"
                Using sqlConnection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using sqlcomm As New SqlClient.SqlCommand(strSql, sqlConnection)
                        sqlcomm.CommandType = CommandType.Text
                        sqlConnection.Open()
                        sqlcomm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = XmlObj("ContentID")
                        sqlcomm.Parameters.Add("@content_language", SqlDbType.BigInt).Value = m_RequestInfo.ContentLanguage
                        sqlcomm.ExecuteNonQuery()
                    End Using
                End Using
            End If
            Return False 'legacy behavior
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    '
    ' DisableItemXmlInheritance
    '
    Public Function DisableItemXmlInheritance(ByVal ItemId As Int64, ByVal RequestType As String) As Boolean
        Dim strSql As String
        Dim InheritedFrom As Long = 0

        ' Turns off XML inheritance for a folder or a content item. RequestType is compared
        ' case-insensitively and then normalized to "folder" or "content", so any value other than
        ' "folder", such as "Content" or "", is treated as content.
        Try
            If (EnsureValidLanguage() = False) Then Return False

            If (LCase(RequestType) = "folder") Then
                RequestType = "folder"
                ' A folder with inheritance turned off records itself as the source, so for folder
                ' 55 inherit_xml_from becomes 55. Content items get 0 instead, the initial value
                ' of InheritedFrom.
                InheritedFrom = ItemId
                strSql = "UPDATE content_folder_tbl SET inherit_xml = 0,inherit_xml_from = @inherit_xml_from WHERE folder_id = @folder_id "
            Else
                RequestType = "content"
                strSql = "UPDATE content SET inherit_xml = 0,inherit_xml_from = @inherit_xml_from WHERE content_id = @content_id "
                ' A ContentLanguage of -1 adds no language filter, so the update reaches every
                ' language row of the content item; any other value limits it to that language.
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    strSql = strSql & " AND content_language= @content_language"
                End If
            End If

            Using sqlConnection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlcomm As New SqlClient.SqlCommand(strSql, sqlConnection)
                    sqlcomm.CommandType = CommandType.Text
                    sqlConnection.Open()

                    sqlcomm.Parameters.Add("@inherit_xml_from", SqlDbType.BigInt).Value = InheritedFrom

                    If (LCase(RequestType) = "folder") Then
                        sqlcomm.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = ItemId
                    Else
                        sqlcomm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ItemId
                    End If


                    ' This check mirrors the one that built the SQL text, so @content_language is
                    ' bound exactly when the statement contains that placeholder.
                    If ((RequestType = "content") And (m_RequestInfo.ContentLanguage <> -1)) Then
                        sqlcomm.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    sqlcomm.ExecuteNonQuery()
                End Using
            End Using

            Return False 'legacy behavior
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function


    ' SetItemXmlInheritance
    '
    Public Function SetItemXmlInheritance(ByVal ItemId As Int64, ByVal RequestType As String, ByVal InheritedFrom As Int64) As Boolean
        Dim strSql As String
        ' Turns XML inheritance on for a folder or content item and records InheritedFrom as its
        ' source. It uses the same RequestType normalization and the same -1 language rule as
        ' DisableItemXmlInheritance, but returns True after the update.
        Try
            If (EnsureValidLanguage() = False) Then Return False

            If (LCase(RequestType) = "folder") Then
                RequestType = "folder"
                strSql = "UPDATE content_folder_tbl SET inherit_xml = 1,inherit_xml_from = @inherit_xml_from WHERE folder_id = @folder_id "
            Else
                RequestType = "content"
                strSql = "UPDATE content SET inherit_xml = 1,inherit_xml_from = @inherit_xml_from WHERE content_id = @content_id "
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    strSql = strSql & " AND content_language= @content_language "
                End If
            End If

            Using sqlConnection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using sqlcomm As New SqlClient.SqlCommand(strSql, sqlConnection)
                    sqlcomm.CommandType = CommandType.Text
                    sqlConnection.Open()
                    sqlcomm.Parameters.Add("@inherit_xml_from", SqlDbType.BigInt).Value = InheritedFrom
                    If (LCase(RequestType) = "folder") Then
                        sqlcomm.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = ItemId
                    Else
                        sqlcomm.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ItemId
                    End If

                    If ((RequestType = "content") And (m_RequestInfo.ContentLanguage <> -1)) Then
                        sqlcomm.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    sqlcomm.ExecuteNonQuery()
                End Using
            End Using

            Return True 'legacy behavior

        Catch exp As Exception
            EkException.ThrowException(exp)
        End Try
    End Function
    '
    ' Like GetFolderIdFromName, except it takes in the path
    '
    Public Function GetFolderIdFromPathName(ByVal FolderPathName As String) As Long
        Const Backslash As String = "\"
        Dim IterationFolderPathName As String
        Dim RetValFolderId As Long = 0

        ' Resolves a folder path separated by slashes or backslashes to a folder ID. Returns 0 for
        ' an empty path, for a bare root separator, or when any segment is not found.
        Try
            ' Forward slashes are converted first, so "/A/B" and "\A\B" split the same way.
            IterationFolderPathName = FolderPathName.Replace("/", Backslash)

            ' The empty and root checks use the unconverted input. A bare "/" still ends with 0,
            ' because its split yields only empty segments, which the loop skips.
            If FolderPathName.Length <> 0 AndAlso (Not FolderPathName = Backslash) Then
                Dim folderNames() As String = IterationFolderPathName.Split(Backslash)
                Dim folderName As String
                For Each folderName In folderNames
                    ' Length is used as a Boolean, so any nonzero length counts as true, and empty
                    ' segments from doubled or trailing separators are skipped too.
                    If (folderName.Length) Then
                        ' Each segment is looked up under the ID found for the previous one,
                        ' starting at parent 0. For "/Marketing/Events" the segments are "",
                        ' "Marketing" and "Events". The empty one is skipped, "Marketing" is
                        ' found under 0, and "Events" under that ID. A segment with no match
                        ' yields 0, and the lookup stops there with 0 as the result.
                        RetValFolderId = GetFolderIdFromName(RetValFolderId, folderName)
                        If RetValFolderId = 0 Then Exit For
                    End If
                Next

            End If
        Catch exp As Exception
            EkException.ThrowException(exp)
        Finally
            ' Assigning in Finally makes RetValFolderId the function's result however the Try
            ' block is left, including after the early Exit For.
            GetFolderIdFromPathName = RetValFolderId
        End Try

    End Function
    '
    ' Like GetFolderIdFromName, but always requires a valid parent folder
    '
    Public Function GetFolderIdFromName(ByVal ParentFolderID As Long, ByVal FolderName As String) As Long
        Dim RetValFolderId As Long = 0
        Dim strSql As String

        ' Finds the child folder whose name matches exactly under the given parent and returns its
        ' ID, or 0 when no row matches. GetFolderIdFromPathName passes parent 0 for the first
        ' segment.
        Try
            strSql = "SELECT content_folder_tbl.folder_id FROM content_folder_tbl WHERE ( "
            strSql &= " content_folder_tbl.folder_name = @folder_name"
            strSql &= " AND content_folder_tbl.parent_id = @parent_id )"

            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using oCmd As New SqlCommand(strSql, cn)
                    oCmd.CommandType = CommandType.Text

                    ' Name and parent are bound as parameters, so a folder name containing quotes
                    ' is matched literally rather than altering the statement.
                    oCmd.Parameters.Add("@folder_name", SqlDbType.NVarChar).Value = FolderName
                    oCmd.Parameters.Add("@parent_id", SqlDbType.BigInt).Value = ParentFolderID

                    cn.Open()

                    Using oRead As SqlClient.SqlDataReader = oCmd.ExecuteReader
                        ' Only the first row is read. If several folders under one parent share
                        ' the name, the one returned depends on the order in which the database
                        ' returns the rows.
                        While oRead.Read
                            RetValFolderId = Convert.ToInt64(oRead.Item("folder_id"))
                            Exit While ' since there should be a unique result
                        End While
                    End Using
                End Using
            End Using
        Catch exp As Exception
            EkException.ThrowException(exp)
        Finally
            ' If an exception occurs before a row is read, RetValFolderId is still 0 when this
            ' assignment runs.
            GetFolderIdFromName = RetValFolderId
        End Try
    End Function

    #End Region

End Class
