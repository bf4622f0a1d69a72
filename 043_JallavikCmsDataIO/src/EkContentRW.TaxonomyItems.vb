' Reads taxonomy data (taxonomies, their items, sub-categories, folder links, default and
' synchronized taxonomy ids) through stored procedures and maps the rows into CMS data objects,
' and also moves and imports taxonomies. Each method opens its own connection, adds typed
' parameters, reads the rows and closes everything through nested Using blocks. The paged methods
' send PageSize and CurrentPage and write the total the procedure reports into the request's
' RecordsAffected, which is read only after the reader has closed. Rows that carry an asset get
' file extension, icon, image URL and MIME type from AssetManagementService, but only when an
' asset version is present and EkFunctions.IsContextValid() allows it.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.ASM.Documents
Imports Jallavik.ASM.AssetConfig
Imports AssetManagement
Imports Jallavik.Cms.Alias

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region " Members "

#End Region

#Region " Taxonomy "

#Region " Private "

    ''' <summary>
    ''' Returns the taxonomy with one page of its items, or Nothing when the procedure returns no
    ''' taxonomy row. The procedure returns two result sets: the taxonomy row first, then the item
    ''' rows. The request is ByRef so the caller gets the total in RecordsAffected.
    ''' </summary>
    Private Function ReadTaxonomyWithItems(ByRef request As TaxonomyRequest) As TaxonomyData

        Dim retVal As TaxonomyData = Nothing

        Dim taxonomyItems As New ArrayList
        Dim items() As TaxonomyItemData = Nothing
        ' Unlike the other methods, this one uses Provider and the class-level Command member
        ' instead of GetDBCommand. The Finally disposes that command even when reading throws, and
        ' each call assigns a new one first.
        Using conn As DbConnection = Me.Provider.CreateConnection()
            conn.ConnectionString = m_RequestInfo.ConnectionString
            Command = Provider.CreateCommand()
            Try
            Command.Connection = conn
            Command.CommandType = CommandType.StoredProcedure
            ' Clearing is needed because Command is shared state: parameters left from another
            ' call would otherwise go to this procedure too.
            Command.Parameters.Clear()

            Command.CommandText = "cms_gettaxonomywithitems"

            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("taxonomylanguageid", request.TaxonomyLanguage, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pagesize", request.PageSize, DbType.Int32, 4, ParameterDirection.Input))
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("pageindex", request.CurrentPage, DbType.Int32, 4, ParameterDirection.Input))
            ' The 0 is only a placeholder. The procedure fills this output with the total item
            ' count, which is read after the reader closes.
            Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("recordsaffected", 0, DbType.Int32, 4, ParameterDirection.Output))

            conn.Open()
            Using dr As DbDataReader = Command.ExecuteReader()

                ' The first result set holds zero or one taxonomy row. GetTaxonomyDataFromReader
                ' maps it into the TaxonomyData that is returned.
                If dr.Read() Then
                    retVal = GetTaxonomyDataFromReader(dr)
                End If

                ' Moves to the second result set, the page of items. This happens even when no
                ' taxonomy row was found, so the items are still read.
                dr.NextResult()
                While dr.Read()

                    Dim taxonomyItem As New TaxonomyItemData
                    taxonomyItem.TaxonomyItemId = CType(dr("taxonomy_item_id"), Long)
                    taxonomyItem.TaxonomyItemLanguage = CType(dr("taxonomy_item_language"), Integer)
                    ' Only this method HTML-decodes the stored title. The other readers in this
                    ' class copy content_title as it is.
                    taxonomyItem.TaxonomyItemTitle = HttpUtility.HtmlDecode(dr("content_title"))
                    taxonomyItem.ContentType = dr("content_type")
                    taxonomyItem.ContentSubType = Common.EkFunctions.ReadDbWholeNumber(dr("content_subtype"))

                    taxonomyItem.AssetData = New Common.AssetData
                    ' A DBNull asset_id gives an empty string from ToString, so rows without an
                    ' asset keep an empty AssetData object rather than Nothing.
                    If dr("asset_id").ToString() <> "" Then
                        taxonomyItem.AssetData.Id = dr("asset_id")
                        taxonomyItem.AssetData.Version = dr("asset_version")

                        ' With no version, or no valid context, AssetData keeps only Id and
                        ' Version and the AssetManagementService lookup is skipped.
                        If taxonomyItem.AssetData.Version <> "" AndAlso EkFunctions.IsContextValid() Then
                            Dim afi As AssetFileInformation = (New AssetManagementService()).GetFileInformation(taxonomyItem.AssetData.Version)
                            taxonomyItem.AssetData.FileExtension = afi.FileExtension
                            taxonomyItem.AssetData.Icon = afi.ImageUrl
                            taxonomyItem.AssetData.ImageUrl = afi.ImageUrl
                            ' Audio and video files get a generic file-type icon as ImageUrl while
                            ' Icon keeps the service's URL. For example, MIME type "video/mp4"
                            ' fails the audio test, contains "video/", and gets video.png. The
                            ' test is case-insensitive because of ToLowerInvariant.
                            If afi.MimeType.ToLowerInvariant().IndexOf("audio/") > -1 Then
                                taxonomyItem.AssetData.ImageUrl = Me.AppendImagePathToImage("../UI/Icons/FileTypes/audio.png")
                            ElseIf afi.MimeType.ToLowerInvariant().IndexOf("video/") > -1 Then
                                taxonomyItem.AssetData.ImageUrl = Me.AppendImagePathToImage("../UI/Icons/FileTypes/video.png")
                            End If
                            taxonomyItem.AssetData.MimeType = afi.MimeType

                        End If

                    End If

                    taxonomyItems.Add(taxonomyItem)

                End While

                ' An empty page gives a zero-length array, not Nothing, so callers can loop over
                ' TaxonomyItems without a null check.
                If taxonomyItems.Count > 0 Then
                    items = CType(taxonomyItems.ToArray(GetType(TaxonomyItemData)), TaxonomyItemData())
                Else
                    items = CType(Array.CreateInstance(GetType(TaxonomyItemData), 0), TaxonomyItemData())
                End If
                ' Without a taxonomy row, the items that were read are dropped and the method
                ' returns Nothing.
                If retVal IsNot Nothing Then retVal.TaxonomyItems = items
                ' The reader must be closed before reading the output parameter, because ADO.NET
                ' fills output values only after all result sets have been consumed.
                dr.Close()

                request.RecordsAffected = CInt(Command.Parameters("recordsaffected").Value)

            End Using
            Finally
                Command.Dispose()
            End Try

        End Using
        Return retVal
    End Function

#End Region
    ''' <summary>
    ''' Returns one page of content that is not assigned to the given taxonomy, filtered by taxonomy
    ''' language, item type and folder, and sets request.RecordsAffected to the total. An empty
    ''' result gives an empty array.
    ''' </summary>
    Public Function ReadAllUnAssignedTaxonomyItems(ByVal request As TaxonomyRequest) As ContentData()

        Dim contentList As New List(Of ContentData)
#Region "Using conn As DbConnection = GetDBConnection()"
        Using conn As DbConnection = GetDBConnection()
#Region "DbCommand.."
            Using dbCmd As DbCommand = GetDBCommand(conn, "cms_getitemsnotintaxonomy")

                dbCmd.Parameters.Add(SqlInParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8))
                dbCmd.Parameters.Add(SqlInParameter("taxonomylanguageid", request.TaxonomyLanguage, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("taxonomytype", request.TaxonomyItemType, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("folderid", request.FolderId, DbType.Int64, 8))

                dbCmd.Parameters.Add(SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlOutParameter("recordsaffected", 0, DbType.Int32, 4))

                conn.Open()

#Region "dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)"
                ' CloseConnection closes the connection together with the reader. The outer Using
                ' also disposes it if an exception is thrown first.
                Using dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

                    Dim content As ContentData
                    While (dr.Read())

                        content = New ContentData

                        content.Id = Convert.ToInt64(dr("content_id"))
                        content.LanguageId = Convert.ToInt32(dr("content_language"))
                        content.Type = Convert.ToInt32(dr("content_type"))
                        content.Title = Convert.ToString(dr("content_title"))
                        content.SubType = EkFunctions.ReadDbWholeNumber(dr("content_subtype"))

                        content.AssetData = New Common.AssetData
                        ' Asset details are filled the same way as in ReadTaxonomyWithItems, but
                        ' there is no audio or video icon override here. ImageUrl stays the
                        ' service's URL.
                        If dr("asset_id").ToString() <> "" Then
                            content.AssetData.Id = EkFunctions.GetDbString(dr("asset_id"))
                            content.AssetData.Version = EkFunctions.GetDbString(dr("asset_version"))

                            If content.AssetData.Version <> "" AndAlso EkFunctions.IsContextValid() Then
                                Dim afi As AssetFileInformation = (New AssetManagementService()).GetFileInformation(content.AssetData.Version)
                                content.AssetData.FileExtension = afi.FileExtension
                                content.AssetData.Icon = afi.ImageUrl
                                content.AssetData.ImageUrl = afi.ImageUrl
                                content.AssetData.MimeType = afi.MimeType
                            End If
                        End If

                        contentList.Add(content)
                    End While

                    dr.Close()
                    ' Read after dr.Close() so that the output parameter holds the total count.
                    request.RecordsAffected = CInt(dbCmd.Parameters("recordsaffected").Value)

                End Using
#End Region '  dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

            End Using
#End Region '.DbCommand

        End Using 'conn As DbConnection = GetDBConnection()
#End Region 'Using conn As DbConnection = GetDBConnection()

        Return contentList.ToArray

    End Function
    ''' <summary>
    ''' Returns every taxonomy of the given assignment type that is linked to one content item, in
    ''' the request's language. It is not paged and does not report a count.
    ''' </summary>
    Public Function ReadAllAssignedCategory(ByVal contentid As Long, ByVal AssignedType As Int32) As TaxonomyBaseData()

        Dim data As New List(Of TaxonomyBaseData)
        ' Uses the content language when it is positive and the site default otherwise. For
        ' example, ContentLanguage 0 and DefaultContentLanguage 3 sends 3.
        Dim LangId As Integer = m_RequestInfo.DefaultContentLanguage
        If (m_RequestInfo.ContentLanguage > 0) Then
            LangId = m_RequestInfo.ContentLanguage
        End If
#Region "Using conn As DbConnection = GetDBConnection()"
        Using conn As DbConnection = GetDBConnection()
#Region "DbCommand.."
            Using dbCmd As DbCommand = GetDBCommand(conn, "cms_getallassignedcategory")
                dbCmd.Parameters.Add(SqlInParameter("contentid", contentid, DbType.Int64, 8))
                dbCmd.Parameters.Add(SqlInParameter("languageid", LangId, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("type", AssignedType, DbType.Int32, 4))

                conn.Open()
#Region "dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)"
                Using dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)
                    While (dr.Read())
                        ' GetTaxonomyBaseDataUseReader maps each row. The same mapper is used by
                        ' ReadAllSUbCategories and GetAllFolderTaxonomy, so all three return the
                        ' same columns.
                        data.Add(GetTaxonomyBaseDataUseReader(dr))
                    End While

                    dr.Close()

                End Using
#End Region '  dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

            End Using
#End Region '.DbCommand

        End Using 'conn As DbConnection = GetDBConnection()
#End Region 'Using conn As DbConnection = GetDBConnection()

        Return data.ToArray
    End Function

    Public Function GetDefaultTaxonomyForFolder(ByVal folderId As Long, ByVal languageId As Integer) As Long()
        'Calls a sproc to get the default taxonomy ids (if set) for the folder specified. 
        'Will return an empty array if no default set for this folder.
        Dim result As New List(Of Long)
        ' Any failure is swallowed. The method then returns the ids collected before the
        ' exception, which is an empty array if it failed before the first row.
        Try
            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = GetDBCommand(connection, "cms_getdefaulttaxonomyforfolder")
                    command.Parameters.Add(SqlInParameter("p_folderid", folderId, DbType.Int64, 8))
                    command.Parameters.Add(SqlInParameter("p_languageid", languageId, DbType.Int32, 4))
                    connection.Open()
                    Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                        While reader.Read
                            result.Add(CType(reader("taxonomy_id"), Long))
                        End While
                        reader.Close()
                    End Using ' dataReader
                End Using ' command
            End Using 'connection
        Catch ex As Exception
            ' no default tasxonomy was read.
        End Try
        Return result.ToArray
    End Function

    Public Function GetSynchTaxonomyNodeCount(ByVal taxonomyId As Long, ByVal languageId As Integer) As Long
        'Calls a sproc to get the count of the number of items that will be affected if taxonomyId synchronized with its default folder.
        'Will return 0 if nothing was read.
        Dim result As Long = 0
        ' Errors are swallowed here too, so a failed call returns 0, which looks the same as a
        ' taxonomy with nothing to synchronize.
        Try
            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = GetDBCommand(connection, "cms_getsynchtaxonomynodecount")
                    command.Parameters.Add(SqlInParameter("p_taxonomyid", taxonomyId, DbType.Int64, 8))
                    command.Parameters.Add(SqlInParameter("p_languageid", languageId, DbType.Int32, 4))
                    connection.Open()
                    Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                        ' Only the first row's sync_count is used. If there are no rows, result
                        ' keeps its starting value of 0.
                        If reader.Read Then
                            result = CType(reader("sync_count"), Long)
                        End If
                        reader.Close()
                    End Using ' dataReader
                End Using ' command
            End Using 'connection
        Catch ex As Exception
        End Try
        Return result
    End Function

    Public Function GetSynchTaxonomyIdsForContent(ByVal contentId As Long, ByVal languageId As Integer) As Long()
        'calls : cms_getsynchtaxonomyidsforcontent
        'returns : an array of taxonomy ids
        'Gets the default taxonomy ids assigned to the folder that content is assigned to.
        Dim result As New List(Of Long)
        ' As in GetDefaultTaxonomyForFolder, an exception ends the read quietly and the ids
        ' gathered so far are returned.
        Try
            Using connection As DbConnection = GetDBConnection()
                Using command As DbCommand = GetDBCommand(connection, "cms_getsynchtaxonomyidsforcontent")
                    command.Parameters.Add(SqlInParameter("p_contentid", contentId, DbType.Int64, 8))
                    command.Parameters.Add(SqlInParameter("p_languageid", languageId, DbType.Int32, 4))
                    connection.Open()
                    Using reader As DbDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                        While reader.Read
                            result.Add(CType(reader("taxonomy_id"), Long))
                        End While
                        reader.Close()
                    End Using ' dataReader
                End Using ' command
            End Using 'connection
        Catch ex As Exception
            ' no default tasxonomy was read.
        End Try
        Return result.ToArray
    End Function

    ''' <summary>
    ''' Returns one page of the folders linked to a taxonomy, with folder id, title and type, and
    ''' sets the total count in request.RecordsAffected. The request is passed by reference, but its
    ''' TaxonomyLanguage may be changed by this call.
    ''' </summary>
    Public Function GetAllAssignedCategoryFolder(ByVal request As TaxonomyBaseRequest) As TaxonomyFolderSyncData()

        Dim data As New List(Of TaxonomyFolderSyncData)
        Dim LangId As Integer = request.TaxonomyLanguage
        ' A non-positive language is replaced in the request itself, so the caller sees the
        ' resolved value afterwards. For example, 0 with ContentLanguage 5 becomes 5. When
        ' ContentLanguage is also 0 or less, DefaultContentLanguage is used.
        If (request.TaxonomyLanguage <= 0) Then
            If (m_RequestInfo.ContentLanguage > 0) Then
                request.TaxonomyLanguage = m_RequestInfo.ContentLanguage
            Else
                request.TaxonomyLanguage = m_RequestInfo.DefaultContentLanguage
            End If
        End If
        LangId = request.TaxonomyLanguage
#Region "Using conn As DbConnection = GetDBConnection()"
        Using conn As DbConnection = GetDBConnection()
#Region "DbCommand.."
            Using dbCmd As DbCommand = GetDBCommand(conn, "cms_getcategoryfolder")
                dbCmd.Parameters.Add(SqlInParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8))
                dbCmd.Parameters.Add(SqlInParameter("taxonomylanguageid", LangId, DbType.Int32, 4))

                dbCmd.Parameters.Add(SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlOutParameter("recordsaffected", 0, DbType.Int32, 4))

                conn.Open()

#Region "dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)"
                Using dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

                    While dr.Read
                        Dim folder As New TaxonomyFolderSyncData
                        folder.FolderId = CType(dr("taxonomy_folder_id"), Long)
                        folder.TaxonomyId = CType(dr("taxonomy_id"), Long)
                        folder.TaxonomyLanguage = CType(dr("taxonomy_language_id"), Integer)
                        folder.FolderTitle = CType(dr("folder_name"), String)
                        folder.FolderType = CType(dr("folder_type"), Long)
                        data.Add(folder)
                    End While

                    dr.Close()

                End Using
                ' Read after the reader's Using has ended, because the output value is available
                ' only once the reader is closed.
                request.RecordsAffected = CInt(dbCmd.Parameters("recordsaffected").Value)
#End Region '  dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)
            End Using
#End Region '.DbCommand
        End Using 'conn As DbConnection = GetDBConnection()
#End Region 'Using conn As DbConnection = GetDBConnection()

        Return data.ToArray
    End Function
    ''' <summary>
    ''' Gets the All Sub taxonomy for the specified taxonomy from the database
    ''' </summary>
    ''' <param name="request">Request thaxonomy id, language.</param>
    ''' <returns>TaxonomyBaseData</returns>
    Public Function ReadAllSUbCategories(ByVal request As TaxonomyRequest) As TaxonomyBaseData()

        ' Returns one page of sub-categories of a taxonomy, filtered by type and search text and
        ' sorted by SortOrder. The total count goes into request.RecordsAffected.
        Dim data As New List(Of TaxonomyBaseData)

#Region "Using conn As DbConnection = GetDBConnection()"
        Using conn As DbConnection = GetDBConnection()
#Region "DbCommand.."
            Using dbCmd As DbCommand = GetDBCommand(conn, "cms_getallsubcategories")

                dbCmd.Parameters.Add(SqlInParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8))
                dbCmd.Parameters.Add(SqlInParameter("taxonomylanguageid", request.TaxonomyLanguage, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("taxonomytype", request.TaxonomyType, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4))
                dbCmd.Parameters.Add(SqlInParameter("pageindex", request.CurrentPage, DbType.Int32, 4))
                ' SearchText and SortOrder must not be Nothing, because their Length sets the
                ' parameter size. An empty string gives a size-0 parameter.
                dbCmd.Parameters.Add(SqlInParameter("searchtext", request.SearchText, DbType.String, request.SearchText.Length))
                dbCmd.Parameters.Add(SqlInParameter("sortorder", request.SortOrder, DbType.String, request.SortOrder.Length))
                dbCmd.Parameters.Add(SqlOutParameter("recordsaffected", 0, DbType.Int32, 4))

                conn.Open()

#Region "dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)"
                Using dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

                    While (dr.Read())
                        data.Add(GetTaxonomyBaseDataUseReader(dr))
                    End While

                    dr.Close()

                End Using
#End Region '  dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

                request.RecordsAffected = CInt(dbCmd.Parameters("recordsaffected").Value)

            End Using
#End Region '.DbCommand
        End Using 'conn As DbConnection = GetDBConnection()
#End Region 'Using conn As DbConnection = GetDBConnection()

        Return data.ToArray

    End Function
    ''' <summary>
    ''' Lists every taxonomy linked to a folder, using the same language fallback as
    ''' ReadAllAssignedCategory: ContentLanguage when it is positive, otherwise
    ''' DefaultContentLanguage. There is no paging and no count.
    ''' </summary>
    Public Function GetAllFolderTaxonomy(ByVal FolderId As Long) As TaxonomyBaseData()

        Dim data As New List(Of TaxonomyBaseData)
        Dim LangId As Integer = m_RequestInfo.DefaultContentLanguage
        If (m_RequestInfo.ContentLanguage > 0) Then
            LangId = m_RequestInfo.ContentLanguage
        End If

#Region "Using conn As DbConnection = GetDBConnection()"
        Using conn As DbConnection = GetDBConnection()
#Region "DbCommand.."
            Using dbCmd As DbCommand = GetDBCommand(conn, "cms_getalltaxonomybyfolder")


                dbCmd.Parameters.Add(SqlInParameter("folderid", FolderId, DbType.Int64, 8))
                dbCmd.Parameters.Add(SqlInParameter("languageid", LangId, DbType.Int32, 4))

                conn.Open()

#Region "dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)"
                Using dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

                    While (dr.Read())
                        data.Add(GetTaxonomyBaseDataUseReader(dr))
                    End While

                    dr.Close()

                End Using
#End Region '  dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

            End Using
#End Region '.DbCommand
        End Using 'conn As DbConnection = GetDBConnection()
#End Region 'Using conn As DbConnection = GetDBConnection()

        Return data.ToArray
    End Function


    ''' <summary>
    ''' Returns one sorted page of content in the taxonomy, filtered by content type and depth and
    ''' run with the caller's user id. It also builds each item's quicklink, teaser, HTML and last
    ''' edit date, and sets request.RecordsAffected to the total.
    ''' </summary>
    Public Function GetAllAssignedTaxonomyItems(ByVal taxonomyId As Long, ByVal contentType As EkEnumeration.CMSContentType, ByVal depth As Integer, ByRef request As SortRequest) As List(Of ContentData)
        Dim contentList As New List(Of ContentData)
#Region "Using conn As SqlConnection = GetDBConnection()"
        ' Declaring the variables as SqlConnection and SqlCommand converts what GetDBConnection
        ' and GetDBCommand return, so both must really be SQL Server objects or the conversion
        ' throws.
        Using conn As SqlConnection = GetDBConnection()
#Region "DbCommand.."
            Using dbCmd As SqlCommand = GetDBCommand(conn, "cms_getalltaxonomycontent")
                dbCmd.Parameters.Add("@taxonomyid", SqlDbType.BigInt).Value = taxonomyId
                ' Unlike the other readers, this one sends ContentLanguage as it is, with no
                ' fallback to DefaultContentLanguage when it is 0 or less.
                dbCmd.Parameters.Add("@languageid", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                dbCmd.Parameters.Add("@depth", SqlDbType.Int).Value = depth
                dbCmd.Parameters.Add("@type", SqlDbType.Int).Value = contentType
                dbCmd.Parameters.Add("@userid", SqlDbType.BigInt).Value = m_RequestInfo.CallerId

                dbCmd.Parameters.Add("@pagesize", SqlDbType.Int).Value = request.PageSize
                dbCmd.Parameters.Add("@pageindex", SqlDbType.Int).Value = request.CurrentPage
                dbCmd.Parameters.Add("@sortorder", SqlDbType.NVarChar).Value = request.SortOrder
                dbCmd.Parameters.Add("@sortdirection", SqlDbType.NVarChar).Value = request.SortDirection
                ' Only the direction is set. The procedure supplies the value, and it is read
                ' after the reader closes.
                dbCmd.Parameters.Add("@recordsaffected", SqlDbType.Int).Direction = ParameterDirection.Output

                conn.Open()

#Region "dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)"
                Using dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)
                    While (dr.Read())
                        Dim content As New ContentData
                        content.Id = Convert.ToInt64(dr("content_id"))
                        content.LanguageId = Convert.ToInt32(dr("content_language"))
                        content.Type = Convert.ToInt32(dr("content_type"))
                        content.Title = Convert.ToString(dr("content_title"))
                        content.SubType = EkFunctions.ReadDbWholeNumber(dr("content_subtype"))
                        ' Only this reader loads content_html and, below, privacy, alias and
                        ' quicklink data, so it returns the fullest ContentData of the methods in
                        ' this class.
                        content.Html = EkFunctions.ReadDbString(dr("content_html"))

                        content.AssetData = New Common.AssetData
                        If dr("asset_id").ToString() <> "" Then
                            content.AssetData.Id = EkFunctions.GetDbString(dr("asset_id"))
                            content.AssetData.Version = EkFunctions.GetDbString(dr("asset_version"))

                            If content.AssetData.Version <> "" AndAlso EkFunctions.IsContextValid() Then
                                Dim afi As AssetFileInformation = (New AssetManagementService()).GetFileInformation(content.AssetData.Version)
                                content.AssetData.FileExtension = afi.FileExtension
                                content.AssetData.Icon = afi.ImageUrl
                                content.AssetData.ImageUrl = afi.ImageUrl
                                content.AssetData.MimeType = afi.MimeType
                            End If
                        End If
                        content.IsPrivate = Convert.ToBoolean(dr("private"))
                        Dim AliasFileName As String = EkFunctions.ReadDbString(dr("AliasFileName"))
                        ' The quicklink is built from the stored link, id, language, type, privacy
                        ' flag and alias file name, with three empty strings passed for the other
                        ' GetQuicklink arguments.
                        content.Quicklink = GetQuicklink(Convert.ToString(dr("content_link")), content.Id, content.LanguageId, content.Type, String.Empty, String.Empty, String.Empty, content.IsPrivate, AliasFileName)
                        content.LastEditDate = Convert.ToString(dr("last_edit_date"))
                        content.Teaser = Convert.ToString(dr("content_teaser"))

                        contentList.Add(content)
                    End While

                    dr.Close()
                End Using
#End Region 'dr As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection)

                ' Done after the reader's End Using, so the output parameter holds the total
                ' matching row count for paging.
                request.RecordsAffected = Convert.ToInt32(dbCmd.Parameters("@recordsaffected").Value)
            End Using
#End Region 'DbCommand..
        End Using 'conn As SqlConnection = GetDBConnection()
#End Region 'Using conn As SqlConnection = GetDBConnection()

        Return contentList
    End Function

    ''' <param name="TaxonomyXml">TaxonomyXml to be copied</param>
    ''' <param name="Title">Title for the copied taxonomy</param>
    Public Function ImportTaxonomy(ByVal TaxonomyXml As String, ByVal Title As String) As Long
        ' Nothing for a Long is 0, so the three-argument overload starts with id 0. Its return
        ' value is what this method returns.
        Dim taxonomyId As Long = Nothing
        taxonomyId = ImportTaxonomy(TaxonomyXml, Title, taxonomyId)
        Return taxonomyId
    End Function


    ''' <param name="TaxonomyXml">TaxonomyXml to be copied</param>
    ''' <param name="Title">Title for the copied taxonomy</param>
    Public Function ImportTaxonomyCollection(ByVal TaxonomyXml As String, ByVal Title As String) As Long
        ' Same pattern as ImportTaxonomy: the id starts at 0 and the result of the three-argument
        ' overload is returned.
        Dim taxonomyId As Long = Nothing
        taxonomyId = ImportTaxonomyCollection(TaxonomyXml, Title, taxonomyId)
        Return taxonomyId
    End Function

    ''' <summary>
    ''' Runs cms_movetaxonomy to move the source taxonomy to the destination, and moveItems is
    ''' passed to the procedure as a flag. It builds its own SqlConnection from the request's
    ''' connection string instead of using GetDBConnection.
    ''' </summary>
    Public Sub MoveTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal moveItems As Boolean)
        Try

            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("cms_movetaxonomy", con)
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is 3600 seconds, or one hour, which allows for moving large
                    ' trees. The default command timeout is much shorter.
                    cmd.CommandTimeout = 3600
                    cmd.Parameters.Add("@source_taxonomy_id", SqlDbType.BigInt).Value = sourceId
                    cmd.Parameters.Add("@target_taxonomy_id", SqlDbType.BigInt).Value = destinationId
                    cmd.Parameters.Add("@moveitems", SqlDbType.BigInt).Value = moveItems

                    con.Open()
                    cmd.ExecuteNonQuery()

                End Using
            End Using
        Catch ex As Exception
            ' Throw with no argument rethrows the same exception with its stack trace kept, so
            ' callers still see why the move failed.
            Throw
        End Try
    End Sub

#End Region 'taxonomy


End Class
