' Reads and changes ECM collection records and XML configuration records in the CMS database for
' the EkContentRW class. The collection methods run fixed SQL batches or a stored procedure
' against the nav tables, keyed by one @nav_id parameter, and all four return False once their
' statements have run. The configuration readers build parameterized SELECTs over config_tbl,
' xml_collection_tbl and folder_to_xml_tbl. Each row is copied into either a VB Collection of
' named values or an XmlConfigData object. Each method that queries directly opens and disposes
' its own connection with Using, so no connection or reader is shared between calls. m_RequestInfo
' supplies the connection string, content language, user time zone and site paths.
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.ContentMetaDataAPI
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Search.Helper
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content.EkContentProperty
Imports Jallavik.Cms.Core.Settings.Context
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Extensions.DotNet.System
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.DocumentProcessing
Imports System.IO

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Sets status 'O' on the collection in both the live and the staging table within one batch,
    ''' and returns False once the batch has run; exceptions are passed to
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function ApprovalDeclineEcmCollection(ByVal collectionId As Long) As Boolean
        Try
            ' Preset to True so that leaving before the final assignment reports the update as not
            ' completed.
            ApprovalDeclineEcmCollection = True
            Dim sbSql As New StringBuilder
            ' Both statements share the single @nav_id parameter, so one value targets the same
            ' collection id in nav_tbl and nav_stage_tbl.
            sbSql.Append("update nav_tbl set status = 'O' where nav_id = @nav_id; update nav_stage_tbl set status = 'O' where nav_id = @nav_id ")
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sbSql.ToString, connection)
                    command.CommandType = CommandType.Text
                    connection.Open()
                    command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                    command.ExecuteNonQuery()
                End Using
            End Using
            ApprovalDeclineEcmCollection = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Marks the collection with status 'M', first in the staging table and then in the live table,
    ''' in one batch; returns False once the batch has run, and exceptions go to
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function SubmitDeleteEcmCollection(ByVal collectionId As Long) As Boolean
        Try
            Dim sbSql As New StringBuilder
            sbSql.Append("update nav_stage_tbl set status = 'M' where nav_id = @nav_id; update nav_tbl set status = 'M' where nav_id = @nav_id ")
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sbSql.ToString, connection)
                    command.CommandType = CommandType.Text
                    connection.Open()
                    command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                    command.ExecuteNonQuery()
                End Using
            End Using
            SubmitDeleteEcmCollection = False
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>This function deletes an ECM collection's staging records.
    ''' </summary>
    ''' <param name="collectionId">Contains the value of an ECM collection id.</param>
    '''<returns>A boolean value</returns>
    ''' <remarks>
    ''' If the deletion of an ECM collection's staging records from the CMS database is successful,
    '''   the return value for this function is False; otherwise, the return value is True.
    ''' </remarks>
    Public Function DeleteEcmStageCollection(ByVal collectionId As Long) As Boolean
        Dim sbSql As String = ""
        Try
            ' Removes the collection's content links from nav_to_content_stage_tbl before its row
            ' in nav_stage_tbl, both in one batch; the live tables are not touched.
            sbSql = "delete from nav_to_content_stage_tbl where nav_id = @nav_id; delete from nav_stage_tbl where nav_id = @nav_id"
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(sbSql, connection)
                    command.CommandType = CommandType.Text
                    connection.Open()
                    command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                    command.ExecuteNonQuery()
                End Using
            End Using
            DeleteEcmStageCollection = False
        Catch ex As Exception
            ' Any exception is caught here and reported only as True, without being rethrown or
            ' logged, so callers must check the result.
            DeleteEcmStageCollection = True
        End Try
    End Function

    Public Function PublishEcmCollection(ByVal collectionId As Long) As Boolean
        Try
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand("cms_PublishEcmCollection", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
            PublishEcmCollection = False
        Catch ex As Exception
            PublishEcmCollection = True
        End Try
    End Function

    ''' <summary>
    ''' Returns the config_tbl rows that match every supplied filter, one Collection per row. A
    ''' filter is skipped when it is empty: UserId or ContentID of 0, or UserGroups or Folders of
    ''' zero length. The group and folder filters take comma-separated id lists, which the query
    ''' expands through dbo.splitid.
    ''' </summary>
    Public Function GetConfigOptions(ByVal UserId As Long, ByVal UserGroups As String, ByVal Folders As String, ByVal ContentID As Long) As Collection
        Dim ColRet As New Collection
        Dim ColVal As New Collection
        Dim cSQL As String
        Dim sQuery As String = ""

        Try
            ' When EnsureValidLanguage reports false, no query runs and the empty result is
            ' returned.
            If Not EnsureValidLanguage() Then
                Return ColRet
            End If

            If UserId <> 0 Then
                sQuery = "(user_id = @user_id) "
            End If

            ' Len returns an Integer that VB treats as True when nonzero, so these tests mean the
            ' string is non-empty; Len of Nothing is 0.
            If Len(UserGroups) Then
                ' AND is added only when an earlier clause exists. For example, UserId 5,
                ' UserGroups empty, Folders "3,7" and ContentID 0 give (user_id = @user_id) AND
                ' (folder_id IN(select id from dbo.splitid(@folder_id, ','))).
                If Len(sQuery) Then
                    sQuery = sQuery & "AND "
                End If
                sQuery = sQuery & "(usergroup_id IN(select id from dbo.splitid(@usergroup_id, ','))) "
            End If
            If Len(Folders) Then
                If Len(sQuery) Then
                    sQuery = sQuery & "AND "
                End If
                sQuery = sQuery & "(folder_id IN(select id from dbo.splitid(@folder_id, ','))) "
            End If
            If ContentID <> 0 Then
                If Len(sQuery) Then
                    sQuery = sQuery & "AND "
                End If
                sQuery = sQuery & "(content_id = @content_id)"
                ' The language clause belongs only to the content filter; a ContentLanguage of -1
                ' keeps rows in every language.
                If m_RequestInfo.ContentLanguage <> -1 Then
                    sQuery = sQuery & " AND content_language= @content_language"
                End If
            End If

            ' With no filter at all, the method returns an empty Collection instead of reading the
            ' whole table.
            If Len(sQuery) = 0 Then
                Return ColRet
            End If

            ' sQuery holds only fixed SQL text; every caller value reaches the server as a
            ' parameter.
            cSQL = "SELECT config_id, user_id, usergroup_id, folder_id, content_id, site, config_xml " _
                & "FROM config_tbl WHERE (" & sQuery & ") "
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(cSQL, connection)
                    command.CommandType = CommandType.Text
                    ' Each parameter is added under the same condition that produced its clause,
                    ' so every placeholder in cSQL has a value.
                    If Len(UserGroups) Then
                        command.Parameters.Add("@usergroup_id", SqlDbType.NVarChar).Value = UserGroups
                    End If
                    If Len(Folders) Then
                        command.Parameters.Add("@folder_id", SqlDbType.NVarChar).Value = Folders
                    End If
                    If ContentID <> 0 Then
                        command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = ContentID
                    End If
                    If UserId <> 0 Then
                        command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    End If
                    If m_RequestInfo.ContentLanguage <> -1 Then
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    connection.Open()
                    Using reader As SqlDataReader = command.ExecuteReader
                        While reader.Read
                            ' The first non-null column among user_id, usergroup_id, folder_id,
                            ' content_id and site decides ID and ConfigType, checked in that
                            ' order. A row with all five null gets only the ConfigXML entry.
                            If Not IsDBNull(reader.Item("user_id")) Then
                                ColVal.Add(Convert.ToInt64(reader("user_id")), "ID")
                                ColVal.Add("user", "ConfigType")
                            ElseIf Not IsDBNull(reader.Item("usergroup_id")) Then
                                ColVal.Add(Convert.ToInt64(reader("usergroup_id")), "ID")
                                ColVal.Add("usergroup", "ConfigType")
                            ElseIf Not IsDBNull(reader.Item("folder_id")) Then
                                ColVal.Add(Convert.ToInt64(reader("folder_id")), "ID")
                                ColVal.Add("folder", "ConfigType")
                            ElseIf Not IsDBNull(reader.Item("content_id")) Then
                                ColVal.Add(Convert.ToInt64(reader("content_id")), "ID")
                                ColVal.Add("content", "ConfigType")
                            ElseIf Not IsDBNull(reader.Item("site")) Then
                                ' The site id is read with CInt, so it is an Integer, unlike the
                                ' Int64 ids of the other branches.
                                ColVal.Add(CInt(reader("site")), "ID")
                                ColVal.Add("site", "ConfigType")
                            End If
                            ColVal.Add(EkFunctions.ReadDbString(reader("config_xml")), "ConfigXML")
                            ' Rows are added without keys, in the order the reader returns them;
                            ' the query has no ORDER BY.
                            ColRet.Add(ColVal)
                            ' A new Collection is needed for each row because keys must be unique
                            ' within one instance. Reusing ColVal would fail on the second "ID"
                            ' add and would also change the row already stored in ColRet.
                            ColVal = New Collection
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ColRet
    End Function

    ''' <summary>
    ''' Passing no type selects only configurations whose config_type is 0 or null.
    ''' </summary>
    Public Function GetAllXmlConfigurations(ByVal OrderBy As String) As Collection
        Return GetAllXmlConfigurations(OrderBy, Nothing)
    End Function

    ''' <summary>
    ''' Lists xml_collection_tbl rows as keyed Collections, filtered by config_type and sorted
    ''' according to OrderBy.
    ''' </summary>
    Public Function GetAllXmlConfigurations(ByVal OrderBy As String, ByVal Type As XmlConfigType?) As Collection
        Dim ColVal As New Collection
        Dim ColRet As New Collection
        Dim cSQL As String
        Dim cOrder As String

        Try
            ' OrderBy is matched case-insensitively against a fixed list, and only the mapped
            ' column text enters the SQL; unknown or empty values fall back to title order. For
            ' example, "LastEditDate" becomes "lasteditdate" and sorts by last_edit_date DESC,
            ' newest first.
            cOrder = LCase(OrderBy)
            Select Case cOrder
                Case "title"
                    cOrder = "collection_title "
                Case "datecreated"
                    cOrder = "date_created "
                Case "lasteditdate"
                    cOrder = "last_edit_date DESC "
                Case "editor"
                    cOrder = "last_edit_lname,last_edit_fname "
                Case "collectionid"
                    cOrder = "xml_collection_id "
                Case Else
                    cOrder = "collection_title "
            End Select
            cSQL = "SELECT xml_collection_id, collection_title, collection_description, edit_xslt, save_xslt, "
            cSQL = cSQL & "display_xslt1, display_xslt2, display_xslt3, display_xslt4, display_xslt5, "
            cSQL = cSQL & "xml_schema, xml_namespace, xml_adv_config, date_created, last_edit_date, "
            cSQL = cSQL & "user_id, last_edit_fname, last_edit_lname, physical_path, logical_path, config_type, default_xslt "
            cSQL = cSQL & "FROM xml_collection_tbl "
            ' A supplied type filters on its exact value through @config_type; without one, rows
            ' with type 0 and rows with no type both match.
            If Type.HasValue Then
                cSQL &= "WHERE config_type = @config_type "
            Else
                cSQL &= "WHERE (config_type = 0 OR config_type is null)"
            End If
            cSQL = cSQL & " ORDER BY " & cOrder
            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(cSQL, connection)
                    command.CommandType = CommandType.Text
                    If Type.HasValue Then
                        command.Parameters.Add("@config_type", SqlDbType.Int).Value = Type.GetValueOrDefault
                    End If
                    connection.Open()
                    Using reader As SqlDataReader = command.ExecuteReader
                        While reader.Read
                            ColVal.Add(Convert.ToInt64(reader.Item("xml_collection_id")), "CollectionID")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("collection_title")), "CollectionTitle")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("collection_description")), "CollectionDescription")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("edit_xslt")), "EditXslt")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("save_xslt")), "SaveXslt")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("display_xslt1")), "Xslt1")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("display_xslt2")), "Xslt2")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("display_xslt3")), "Xslt3")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("display_xslt4")), "Xslt4")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("display_xslt5")), "Xslt5")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("xml_schema")), "XmlSchema")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("xml_namespace")), "XmlNameSpace")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("xml_adv_config")), "XmlAdvConfig")
                            ' Each date is stored twice: as a DateTime, and as a display string
                            ' that FormatDisplayDate builds from the valid content language and
                            ' the user's time zone.
                            ColVal.Add(Convert.ToDateTime(reader.Item("date_created")), "DateCreated")
                            ColVal.Add(EkFunctions.FormatDisplayDate(reader.Item("date_created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")
                            ColVal.Add(Convert.ToDateTime(reader.Item("last_edit_date")), "LastEditDate")
                            ColVal.Add(EkFunctions.FormatDisplayDate(reader.Item("last_edit_date"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            ColVal.Add(Convert.ToInt64(reader.Item("user_id")), "UserID")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("last_edit_fname")), "EditorFName")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("last_edit_lname")), "EditorLName")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("physical_path")), "PhysicalPath")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("logical_path")), "LogicalPath")
                            ColVal.Add(EkFunctions.ReadDbString(reader.Item("default_xslt")), "DefaultXslt")
                            ' config_type can be null in the unfiltered case, so it is read
                            ' through ReadDbWholeNumber rather than a direct conversion.
                            ColVal.Add(EkFunctions.ReadDbWholeNumber(reader.Item("config_type")), "Type")
                            ' Each row is keyed by its collection id as a string, so callers can
                            ' fetch one with ColRet.Item("12"); a repeated id would make Add
                            ' throw.
                            ColRet.Add(ColVal, CType(ColVal.Item("CollectionID"), String))
                            ColVal = New Collection
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ColRet
    End Function

    ''' <summary>
    ''' Returns one XmlConfigData for each folder_to_xml_tbl link of the folder, in reader order,
    ''' with the collection details joined in.
    ''' </summary>
    Public Function GetXmlConfigsForFolder(ByVal folder_id As Long) As XmlConfigData()
        ' retVal starts as a one-element array holding Nothing and is replaced only after all rows
        ' are read; with no rows, ToArray yields an empty array.
        Dim retVal(0) As XmlConfigData
        Dim m As XmlConfigData = Nothing
        Dim _configs As New ArrayList(0)

        Dim _sb As New StringBuilder
        Dim PhysicalSitePath As String = ""
        ' PhysicalPath on every result comes from the request settings, not from the row. It is
        ' PhysicalSitePath plus XmlPath, with the first occurrence of SitePath removed from
        ' XmlPath when SitePath is set. For example, SitePath "/site/" and XmlPath
        ' "/site/xmlfiles/" append "xmlfiles/".
        Dim SitePath As String = m_RequestInfo.SitePath

        'Setup Physical Site Path
        If SitePath = "" Then
            PhysicalSitePath = m_RequestInfo.PhysicalSitePath & m_RequestInfo.XmlPath
        Else
            PhysicalSitePath = m_RequestInfo.PhysicalSitePath & Replace(m_RequestInfo.XmlPath, SitePath, "", 1, 1)
        End If

        ' Adds a trailing backslash when one is missing. An empty path stays empty, since
        ' LastIndexOf returns -1 and Length - 1 is also -1.
        If PhysicalSitePath.LastIndexOf("\") <> (PhysicalSitePath.Length - 1) Then
            PhysicalSitePath = PhysicalSitePath & "\"
        End If

        Try
            _sb.Append("SELECT    folder_to_xml_tbl.folder_id, folder_to_xml_tbl.xml_id, folder_to_xml_tbl.isDefault AS is_default, xml_collection_tbl.collection_title, ")
            _sb.Append("                      xml_collection_tbl.collection_description, xml_collection_tbl.date_created, xml_collection_tbl.edit_xslt, xml_collection_tbl.save_xslt, ")
            _sb.Append("                      xml_collection_tbl.display_xslt1, xml_collection_tbl.display_xslt2, xml_collection_tbl.display_xslt3, xml_collection_tbl.display_xslt4, ")
            _sb.Append("                      xml_collection_tbl.xml_schema, xml_collection_tbl.display_xslt5, xml_collection_tbl.xml_adv_config, xml_collection_tbl.xml_namespace, ")
            _sb.Append("                      xml_collection_tbl.user_id, xml_collection_tbl.last_edit_fname, xml_collection_tbl.last_edit_lname, xml_collection_tbl.last_edit_date, ")
            _sb.Append("                      xml_collection_tbl.physical_path, xml_collection_tbl.logical_path, xml_collection_tbl.default_xslt, xml_collection_tbl.design_stylesheet, ")
            _sb.Append("                      xml_collection_tbl.package_xslt, xml_collection_tbl.package_display_xslt, xml_collection_tbl.fieldlist ")
            _sb.Append("FROM      folder_to_xml_tbl ")
            ' The LEFT OUTER JOIN keeps every link row even when no xml_collection_tbl row
            ' matches, so the collection columns can be null.
            _sb.Append("                      LEFT OUTER JOIN ")
            _sb.Append("                      xml_collection_tbl ON folder_to_xml_tbl.xml_id = xml_collection_tbl.xml_collection_id ")
            _sb.Append("WHERE     folder_to_xml_tbl.folder_id = @folder_id")

            Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(_sb.ToString, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = folder_id
                    connection.Open()
                    Using reader As SqlDataReader = command.ExecuteReader
                        While reader.Read
                            m = New XmlConfigData
                            ' A link with xml_id 0 still produces an entry, but only IsDefault is
                            ' filled; every other field keeps its XmlConfigData default.
                            If CLng(reader.Item("xml_id")) <> 0 Then
                                m.Id = CLng(reader.Item("xml_id"))
                                m.Title = EkFunctions.ReadDbString(reader.Item("Collection_Title"))
                                m.Description = EkFunctions.ReadDbString(reader.Item("Collection_Description"))
                                m.EditXslt = EkFunctions.ReadDbString(reader.Item("Edit_Xslt"))
                                m.SaveXslt = EkFunctions.ReadDbString(reader.Item("Save_Xslt"))
                                m.Xslt1 = EkFunctions.ReadDbString(reader.Item("display_Xslt1"))
                                m.Xslt2 = EkFunctions.ReadDbString(reader.Item("display_Xslt2"))
                                m.Xslt3 = EkFunctions.ReadDbString(reader.Item("display_Xslt3"))
                                m.Xslt4 = EkFunctions.ReadDbString(reader.Item("display_Xslt4"))
                                m.Xslt5 = EkFunctions.ReadDbString(reader.Item("display_Xslt5"))
                                m.XmlSchema = EkFunctions.ReadDbString(reader.Item("Xml_Schema"))
                                m.XmlNameSpace = EkFunctions.ReadDbString(reader.Item("Xml_NameSpace"))
                                m.XmlAdvConfig = EkFunctions.ReadDbString(reader.Item("Xml_Adv_Config"))
                                ' DateCreated is stored as a string through CStr, so its format
                                ' follows the current culture, while LastEditDate keeps a
                                ' DateTime.
                                m.DateCreated = CStr(Convert.ToDateTime(reader.Item("Date_Created")))
                                m.DisplayDateCreated = EkFunctions.FormatDisplayDate(reader.Item("Date_Created"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                                m.LastEditDate = Convert.ToDateTime(reader.Item("Last_Edit_Date"))
                                m.DisplayLastEditDate = EkFunctions.FormatDisplayDate(reader.Item("Last_Edit_Date"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                                m.EditorFirstName = EkFunctions.ReadDbString(reader.Item("last_edit_fname"))
                                m.EditorLastName = EkFunctions.ReadDbString(reader.Item("last_edit_lname"))
                                m.LogicalPath = EkFunctions.ReadDbString(reader.Item("Logical_Path"))
                                m.PhysicalPath = PhysicalSitePath
                                m.DefaultXslt = EkFunctions.ReadDbString(reader.Item("Default_Xslt"))
                                m.DesignStyleSheet = EkFunctions.ReadDbString(reader.Item("Design_StyleSheet"))
                                m.PackageXslt = EkFunctions.ReadDbString(reader.Item("Package_Xslt"))
                                m.PackageDisplayXslt = EkFunctions.ReadDbString(reader.Item("Package_Display_Xslt"))
                                m.FieldList = EkFunctions.ReadDbString(reader.Item("FieldList"))
                            End If

                            ' IsDefault is read in its own Try, so an unreadable value gives False
                            ' for that entry instead of aborting the whole list.
                            Try
                                m.IsDefault = EkFunctions.ReadDbBool(reader.Item("is_default"))
                            Catch ex As Exception
                                m.IsDefault = False
                            End Try

                            _configs.Add(m)
                        End While
                    End Using
                End Using
            End Using
            ' Passing the element type to ToArray gives a typed XmlConfigData array rather than an
            ' Object array.
            retVal = _configs.ToArray(GetType(XmlConfigData))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Delegates to pGetXmlConfiguration with Id and 0, and returns an empty Collection if
    ''' EkException.ThrowException returns instead of throwing.
    ''' </summary>
    Public Function GetXmlConfiguration(ByVal Id As Long) As Collection
        Try
            Return (pGetXmlConfiguration(Id, 0))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return New Collection
    End Function

End Class
