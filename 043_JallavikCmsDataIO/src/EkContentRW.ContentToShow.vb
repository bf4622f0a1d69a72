' Loads content items, language records and item permissions from the database and hands each back
' as a VB Collection keyed by string names. GetContentToShow runs the cms_GetContentToShow stored
' procedure and copies each column into named keys. It adds derived display dates, rewrites staged
' links and, for asset content, replaces the stored HTML with the asset view UI and adds file
' details. MakeLinksRelative and ConvertToRelative strip scheme and host from absolute URLs in
' that asset HTML when no staging or production domain is set. The language methods and
' GetOrderedItemPermissionsv2_0 follow the same read-rows-into-collections pattern against the
' connection string in m_RequestInfo.
Imports System.Text
Imports System.Web
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.Common
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Environment
Imports Jallavik.Cms.Extensions.Objects
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Components.WebAlerts
Imports Jallavik.Cms.Content.Localization
Imports Jallavik.Cms.Content.Localization.Mappings
Imports Jallavik.Cms.Connectors
Imports Jallavik.Cms.Framework.Content.Connectors

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Shared across all instances and used by MakeLinksRelative; its pattern must define a group
    ''' named url, because ConvertToRelative reads that group from every match.
    ''' </summary>
    Private Shared MakeLinksRelativeRegex As Regex

    ''' <summary>
    ''' Any exception raised while replacing, including a Uri that cannot be parsed inside
    ''' ConvertToRelative, makes the whole input come back unchanged rather than partly rewritten.
    ''' </summary>
    Public Function MakeLinksRelative(ByVal html As String) As String
        Try
            Return MakeLinksRelativeRegex.Replace(html, AddressOf ConvertToRelative)
        Catch ex As Exception
            Return html
        End Try
    End Function

    Private Function ConvertToRelative(ByVal input As Match) As String
        Dim searchText As String = input.Groups("url").Value

        If searchText.IndexOf("http://") <> -1 OrElse searchText.IndexOf("https://") <> -1 Then
            Dim uri As System.Uri = New Uri(input.Groups("url").Value)
            Return String.Format("src='{0}'", uri.PathAndQuery & uri.Fragment)
        Else
            Return input.Value
        End If
    End Function

    ''' <summary>
    ''' Shorthand for the Content subtype without analytics data.
    ''' </summary>
    Public Function GetContentToShow(ByVal [Id] As Long) As Collection
        Return GetContentToShow([Id], CMSContentSubtype.Content)
    End Function

    Public Function GetContentToShow(Id As Long, subType As CMSContentSubtype) As Collection
        Return GetContentToShow(Id, subType, False)
    End Function

    ''' <summary>
    ''' Only Id values above zero or exactly -100 reach the database; any other Id, or a failed
    ''' EnsureValidLanguage check, returns an empty Collection. When the procedure returns several
    ''' rows, tmpContent is rebuilt on each row, so only the last row's collection is returned.
    ''' </summary>
    Public Function GetContentToShow(Id As Long, subType As CMSContentSubtype, GetAnalyticsData As Boolean) As Collection
        Dim tmpContent As New Collection
        Dim results As New Collection
        Dim xmlConfigID As Long
        Dim templateID As Long
        Dim htmlContent As String = ""
        Dim teaserContent As String = ""
        Dim domains As List(Of FolderDomainData) = Nothing

        ' Language choice: Id -100 forces 1033; otherwise the request's ContentLanguage is used
        ' unless it is -1, in which case the default applies, so ContentLanguage -1 with
        ' DefaultContentLanguage 5 sends 5.
        Dim contentLanguage As Integer = 0
        If (Id > 0 OrElse Id = -100) Then
            Try
                If (Not EnsureValidLanguage()) Then
                    Exit Try
                End If

                If Id = -100 Then
                    contentLanguage = 1033
                ElseIf Not (m_RequestInfo.ContentLanguage = -1) Then
                    contentLanguage = m_RequestInfo.ContentLanguage
                Else
                    contentLanguage = m_RequestInfo.DefaultContentLanguage
                End If

                ' Domains are fetched once before the reader loop because ReplaceLinks needs them
                ' for every staged row; outside staging domains stays Nothing and ReplaceLinks is
                ' never called.
                If m_RequestInfo.IsStaging Then
                    'get domains for staged content
                    domains = GetMultiSiteList()
                End If

                Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)

                    Using cmd As New SqlClient.SqlCommand("cms_GetContentToShow", con)
                        cmd.CommandType = CommandType.StoredProcedure
                        ' The default language is sent alongside the chosen one, so the procedure
                        ' receives both values.
                        cmd.Parameters.Add("@contentId", DbType.Int64).Value = Id
                        cmd.Parameters.Add("@languageId", DbType.Int32).Value = contentLanguage
                        cmd.Parameters.Add("@DefaultLanguageId", DbType.Int32).Value = m_RequestInfo.DefaultContentLanguage
                        cmd.Parameters.Add("@ContentSubType", DbType.Int32).Value = CInt(subType)
                        cmd.Parameters.Add("@includeAnalyticsData", DbType.Boolean).Value = GetAnalyticsData
                        cmd.Parameters.Add("@excludestaged", DbType.Boolean).Value = 0

                        con.Open()

                        Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                            While reader.Read()
                                tmpContent = New Collection
                                ' ContentID is the Id passed in, not a column read from the row.
                                tmpContent.Add(Id, "ContentID")
                                tmpContent.Add(CType(reader("content_language"), Long), "ContentLanguage")
                                tmpContent.Add(EkFunctions.ReadDbString(EkFunctions.HtmlDecode(CType(reader("content_title"), String))), "ContentTitle")

                                'Get permissions for private content
                                If CType(reader("inherit_permissions"), Boolean) Then
                                    tmpContent.Add(CType(reader("private_folder"), Integer), "PrivateContent")
                                Else
                                    tmpContent.Add(CType(reader("private"), Integer), "PrivateContent")
                                End If

                                tmpContent.Add(EkFunctions.ReadDbString(reader("content_status")), "ContentStatus")
                                ' Null go_live is stored as Nothing so the GoLive key always
                                ' exists for the display-date lookup below.
                                If IsDBNull(reader("go_live")) <> True Then
                                    tmpContent.Add(System.Convert.ToDateTime(reader("go_live")), "GoLive")
                                Else
                                    tmpContent.Add(Nothing, "GoLive")
                                End If
                                ' Each Display date is formatted from the raw key just added, so
                                ' the raw key must be added first; a Collection lookup on a
                                ' missing key throws.
                                tmpContent.Add(EkFunctions.FormatDisplayDate(tmpContent("GoLive"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayGoLive")

                                If IsDBNull(reader("end_date")) <> True Then
                                    tmpContent.Add(System.Convert.ToDateTime(reader("end_date")), "EndDate")
                                Else
                                    tmpContent.Add(Nothing, "EndDate")
                                End If
                                tmpContent.Add(EkFunctions.FormatDBDate(reader("last_edit_date_date")), "DateModified")
                                tmpContent.Add(EkFunctions.FormatDisplayDate(tmpContent("DateModified"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateModified")

                                tmpContent.Add(EkFunctions.FormatDBDate(reader("date_created_date")), "DateCreated")
                                tmpContent.Add(EkFunctions.FormatDisplayDate(tmpContent("DateCreated"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayDateCreated")

                                tmpContent.Add(EkFunctions.FormatDisplayDate(tmpContent("EndDate"), GetValidContentLanguage(), m_RequestInfo.UserTimeZone), "DisplayEndDate")
                                ' A null end_date_action defaults to 1 so EndDateAction is always
                                ' a Long.
                                If (IsDBNull(reader("end_date_action"))) Then
                                    tmpContent.Add(1L, "EndDateAction")
                                Else
                                    tmpContent.Add(CType(reader("end_date_action"), Long), "EndDateAction")
                                End If
                                tmpContent.Add(System.Convert.ToInt64(reader("folder_id")), "FolderID")
                                tmpContent.Add(System.Convert.ToInt64(reader("user_id")), "UserID")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("last_edit_lname")), "LastEditorLname")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("last_edit_fname")), "LastEditorFname")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("last_edit_comment")), "Comment")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("inherit_xml")), "XmlInherited")
                                ' Unlike the other string reads, this one passes True as the
                                ' second ReadDbString argument.
                                tmpContent.Add(EkFunctions.ReadDbString(reader("inherit_xml_from"), True), "XmlInheritedFrom")
                                tmpContent.Add(CType(reader("published"), Integer), "Published")
                                tmpContent.Add(CType(reader("content_type"), Long), "ContentType")
                                tmpContent.Add(CType(reader("content_subtype"), Integer), "ContentSubType")

                                ' Staged link replacement applies only in staging mode, for
                                ' subtypes other than 1 and content types 1 through 4;
                                ' ReplaceLinks takes the html and teaser strings and the stored
                                ' values are read from them after the call.
                                If (m_RequestInfo.IsStaging AndAlso tmpContent("ContentSubType") <> 1 AndAlso (tmpContent("ContentType") = 1 OrElse tmpContent("ContentType") = 2 OrElse tmpContent("ContentType") = 3 OrElse tmpContent("ContentType") = 4)) Then
                                    'Replace links for staged content
                                    htmlContent = EkFunctions.ReadDbString(reader("content_html"))
                                    teaserContent = EkFunctions.ReadDbString(reader("content_teaser"))
                                    ReplaceLinks(htmlContent, teaserContent, domains)
                                    tmpContent.Add(htmlContent, "ContentHtml")
                                    tmpContent.Add(teaserContent, "ContentTeaser")
                                Else
                                    tmpContent.Add(EkFunctions.ReadDbString(reader("content_html")), "ContentHtml")
                                    tmpContent.Add(EkFunctions.ReadDbString(reader("content_teaser")), "ContentTeaser")
                                End If

                                ' A missing or null xml_config_id reads as 0, which skips the XML
                                ' configuration lookup.
                                xmlConfigID = EkFunctions.ReadDbLongNumber(reader("xml_config_id"), 0)
                                If xmlConfigID > 0 Then
                                    ' results is declared outside the loop, so a row with no
                                    ' configuration still stores whatever results held before it.
                                    results = pGetXmlConfiguration(xmlConfigID, 0)
                                End If
                                templateID = EkFunctions.ReadDbLongNumber(reader("template_id"), 0)
                                tmpContent.Add(templateID, "TemplateID")
                                tmpContent.Add(results, "XmlConfiguration")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("image")), "Image")
                                ' The asset block below reads the AssetID and AssetVersion keys,
                                ' which this method does not add itself; ReadAssetFields is called
                                ' before that block.
                                ReadAssetFields(reader, tmpContent, False)

                                tmpContent.Add(EkFunctions.ReadDbString(reader("filename")), "QuickLink")
                                tmpContent.Add(EkFunctions.ReadDbBool(reader("private")), "Private")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("staginghost_domain_name")), "StagingDomain")
                                tmpContent.Add(EkFunctions.ReadDbString(reader("productionhost_domain_name")), "ProductionDomain")

                                ' Analytics values are only added when requested, so callers must
                                ' check for these keys before reading them; they are stored as
                                ' strings.
                                If GetAnalyticsData Then
                                    tmpContent.Add(EkFunctions.ReadDbString(reader("content_view_count")), "ContentViewCount")
                                    tmpContent.Add(EkFunctions.ReadDbString(reader("content_rating_average")), "ContentRatingAverage")
                                    tmpContent.Add(EkFunctions.ReadDbString(reader("content_rating_count")), "ContentRatingCount")
                                End If


                                ' Asset handling runs only for asset content types, with True
                                ' passed as the second IsAssetContentType argument, and only when
                                ' EkFunctions.IsContextValid holds.
                                If (EkConstants.IsAssetContentType(tmpContent("ContentType"), True) AndAlso EkFunctions.IsContextValid) Then
                                    ' Type 104 keeps the ContentHtml read from the database; every
                                    ' other asset type has it replaced by the rendered view UI.
                                    If tmpContent("ContentType") <> 104 Then
                                        ' If the content is not grouped content, then set the html to the ViewUI.
                                        Dim htmlTarget As String = ""
                                        Dim myAsset As New AssetManagement.AssetManagementService
                                        ' An unpublished item seen by a signed-in user in preview
                                        ' mode with a site path gets the edit-instance preview of
                                        ' its AssetVersion; everyone else gets the live view of
                                        ' the latest version.
                                        If (tmpContent("Published") = 0 AndAlso m_RequestInfo.UserId <> 0 AndAlso m_RequestInfo.SitePath <> "" AndAlso m_RequestInfo.PreviewMode = True) Then
                                            htmlTarget = myAsset.GetViewUI(tmpContent("AssetID"), ASM.AssetConfig.InstanceType.Edit, tmpContent("AssetVersion"), ASM.AssetConfig.UIType.Preview)
                                        Else
                                            Try
                                                htmlTarget = myAsset.GetViewUI(tmpContent("AssetID"), ASM.AssetConfig.InstanceType.Live, "", ASM.AssetConfig.UIType.View)
                                            Catch ex As Exception
                                                ' A live-view failure is only logged as a warning,
                                                ' leaving htmlTarget empty, so ContentHtml ends up
                                                ' as an empty string instead of the call failing.
                                                EkException.WriteToEventLog(ex.Message.ToString & "[AssetID: " & tmpContent("AssetID"), EventLogEntryType.Warning)
                                            End Try
                                        End If

                                        'Convert paths based on settings
                                        If (tmpContent("ProductionDomain") = "" AndAlso tmpContent("StagingDomain") = "") Then
                                            ' Links become relative only when neither a production
                                            ' nor a staging domain is set for the item.
                                            htmlTarget = MakeLinksRelative(htmlTarget)
                                        End If

                                        ' Collection keys cannot be overwritten, and Add with an
                                        ' existing key throws, so the old ContentHtml entry is
                                        ' removed before the new one is added.
                                        tmpContent.Remove("ContentHtml")
                                        tmpContent.Add(htmlTarget, "ContentHtml")
                                    End If
                                    Dim objAsmService As New AssetManagement.AssetManagementService
                                    ' File details come from the asset version; the same ImageUrl
                                    ' is stored under both Icon and ImageUrl.
                                    Dim fileInfo As ASM.AssetConfig.AssetFileInformation = objAsmService.GetFileInformation(tmpContent("AssetVersion"))
                                    tmpContent.Add(fileInfo.ImageUrl, "Icon")
                                    tmpContent.Add(fileInfo.ImageUrl, "ImageUrl")
                                    tmpContent.Add(fileInfo.FileExtension, "FileExtension")
                                    tmpContent.Add(fileInfo.MimeType, "MimeType")

                                    ' In preview mode FileName always points at the preview URL
                                    ' for the specific asset version.
                                    If m_RequestInfo.PreviewMode() Then
                                        tmpContent.Add(GetViewUrlForPreview(tmpContent("ContentType"), tmpContent("AssetID"), tmpContent("AssetVersion")), "FileName")
                                    Else
                                        Try
                                            tmpContent.Add(GetViewUrlNoLog(tmpContent("ContentType"), tmpContent("AssetID")), "FileName")
                                        Catch exp As Exception
                                            ' If the live URL cannot be built, a signed-in user
                                            ' still gets the preview URL; an anonymous request
                                            ' rethrows, which the outer catch hands to
                                            ' EkException.ThrowException.
                                            If (m_RequestInfo.UserId > 0) Then
                                                'fall back to preview link if live link fails and check is the minimum rights to view
                                                tmpContent.Add(GetViewUrlForPreview(tmpContent("ContentType"), tmpContent("AssetID"), tmpContent("AssetVersion")), "FileName")
                                            Else
                                                'user can't see anyway; throw exception
                                                Throw exp
                                            End If
                                        End Try
                                    End If
                                End If
                            End While

                        End Using

                    End Using
                End Using

            Catch ex As Exception
                ' Every failure inside the Try, including SQL errors, is passed to
                ' EkException.ThrowException; the final Return is reached only when that call does
                ' not throw.
                EkException.ThrowException(ex)
            End Try
        End If
        ' Returns an empty Collection when nothing was read, otherwise the keyed values of the
        ' last row.
        Return tmpContent

    End Function

    ''' <summary>
    ''' Returns one Collection per language row, ordered by language_id, each with the keys ID,
    ''' Name, ImagePath, Charset and activated.
    ''' </summary>
    Public Function GetAllLanguages() As Collection
        Dim tmpLanguage As New Collection
        Dim results As New Collection

        Dim datareader As DbDataReader = Nothing
        Dim sQuery As String = ""

        Try
            sQuery = "SELECT language_id, language_name, language_image_path, display_charset, activated FROM language_type "
            sQuery = sQuery & " ORDER BY language_id"

            ' The reader comes from the base class and is closed in Finally whether or not reading
            ' succeeds.
            datareader = MyBase.ExecSQLReturnDR(sQuery)

            While datareader.Read()
                tmpLanguage.Add(CType(datareader("language_id"), Integer), "ID")
                tmpLanguage.Add(EkFunctions.ReadDbString(datareader("language_name")), "Name")
                tmpLanguage.Add(EkFunctions.ReadDbString(datareader("language_image_path")), "ImagePath")
                tmpLanguage.Add(EkFunctions.ReadDbString(datareader("display_charset")), "Charset")
                tmpLanguage.Add(CType(datareader("activated"), Integer), "activated")

                results.Add(tmpLanguage)
                ' A new Collection is created after each row is stored, so every entry in results
                ' is a separate object rather than the same one refilled.
                tmpLanguage = New Collection
            End While
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            CloseReader(datareader)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Returns a single keyed Collection for the language, or an empty Collection when no row has
    ''' that id.
    ''' </summary>
    Public Function GetLanguageByID(ByVal [Id] As Long) As Collection
        Dim tmpLanguage As New Collection

        Dim sQuery As String = ""


        Try
            sQuery = "SELECT language_id,language_name,language_image_path,display_charset,activated,browser_code,reading_direction FROM language_type "
            sQuery = sQuery & " WHERE language_id=@language_id ORDER BY language_id"
            Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sQuery, con)
                    cmd.CommandType = CommandType.Text
                    ' The id goes in as a parameter rather than being concatenated into the SQL
                    ' text.
                    cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = Id
                    con.Open()
                    Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader
                        If reader.Read() Then

                            Dim myLang As Integer = CType(reader("language_id"), Integer)
                            tmpLanguage.Add(CType(reader("language_id"), Integer), "ID")
                            tmpLanguage.Add(EkFunctions.ReadDbString(reader("language_name")), "Name")
                            tmpLanguage.Add(EkFunctions.ReadDbString(reader("language_image_path")), "ImagePath")
                            tmpLanguage.Add(EkFunctions.ReadDbString(reader("display_charset")), "Charset")
                            tmpLanguage.Add(CType(reader("activated"), Integer), "activated")
                            ' BrowserCode and ReadingDirection are trimmed, and an empty string is
                            ' stored when the column is null, so both keys are always present on a
                            ' match.
                            If (Not IsDBNull(reader("browser_code"))) Then
                                tmpLanguage.Add(Convert.ToString(reader("browser_code")).Trim(), "BrowserCode")
                            Else
                                tmpLanguage.Add("", "BrowserCode")
                            End If
                            If (Not IsDBNull(reader("reading_direction"))) Then
                                tmpLanguage.Add(Convert.ToString(reader("reading_direction")).Trim(), "ReadingDirection")
                            Else
                                tmpLanguage.Add("", "ReadingDirection")
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return tmpLanguage
    End Function
    ''' <summary>
    ''' Returns the language name, or an empty string when no row matches, the value is null or any
    ''' error occurs, because the catch block swallows every exception.
    ''' </summary>
    Public Function GetLanguageNameByID(ByVal ID As Integer) As String
        Dim Name As String = ""
        Dim sQuery As String = ""
        Try
            sQuery = "SELECT language_name FROM language_type "
            sQuery = sQuery & " WHERE language_id=@language_id"
            Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sQuery, con)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = ID
                    con.Open()
                    Name = Convert.ToString(cmd.ExecuteScalar())
                End Using
            End Using

        Catch ex As Exception


        End Try

        Return Name
    End Function

    ''' <summary>
    ''' Same shape as GetAllLanguages but limited to rows with activated = 1 and ordered by
    ''' language_name instead of language_id.
    ''' </summary>
    Public Function GetAllActiveLanguages() As Collection
        Dim tmpLanguage As New Collection
        Dim results As New Collection

        Dim datareader As DbDataReader = Nothing
        Dim sQuery As String = ""

        Try
            sQuery = "SELECT language_id, language_name, language_image_path, display_charset, activated FROM language_type "
            sQuery = sQuery & " WHERE activated=1 ORDER BY language_name"

            datareader = MyBase.ExecSQLReturnDR(sQuery)

            While datareader.Read()
                tmpLanguage.Add(CType(datareader("language_id"), Integer), "ID")
                tmpLanguage.Add(EkFunctions.ReadDbString(datareader("language_name")), "Name")
                tmpLanguage.Add(EkFunctions.ReadDbString(datareader("language_image_path")), "ImagePath")
                tmpLanguage.Add(EkFunctions.ReadDbString(datareader("display_charset")), "Charset")
                tmpLanguage.Add(CType(datareader("activated"), Integer), "activated")

                results.Add(tmpLanguage)
                tmpLanguage = New Collection
            End While
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            CloseReader(datareader)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Runs the content or folder permission procedure for one item and returns one Collection per
    ''' permission row, in the order the procedure returns them.
    ''' </summary>
    Public Function GetOrderedItemPermissionsv2_0(ByVal UserId As Object, ByVal PermissionList As String, ByVal ItemId As Long, ByVal RequestType As String) As Collection
        Dim result As New Collection

        Dim conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
        Dim cmd As System.Data.SqlClient.SqlCommand
        Dim StoredProcName As String
        Dim objType As String
        Dim Permission As Collection

        ' RequestType is matched case-insensitively; only folder selects the folder procedure, and
        ' any other value, including content, uses the content procedure.
        objType = LCase(RequestType)
        Select Case objType
            Case "content"
                StoredProcName = "cms_GetContentPermissions"
            Case "folder"
                StoredProcName = "cms_GetFolderPermissions"
            Case Else
                StoredProcName = "cms_GetContentPermissions"
        End Select

        Using conn
            'Look up user permissions...
            cmd = New SqlClient.SqlCommand(StoredProcName, conn)
            Using cmd
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@id", System.Data.SqlDbType.BigInt).Value = ItemId
                ' UserId is an Object compared late-bound against 0; a value of 0 or less sends
                ' Nothing as the parameter value instead of the id.
                cmd.Parameters.Add("@userid", System.Data.SqlDbType.BigInt).Value = IIf(UserId > 0, UserId, Nothing)
                ' The request's ContentLanguage is sent as is, unlike GetContentToShow, which
                ' replaces -1 with the default language.
                cmd.Parameters.Add("@languageid", System.Data.SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                cmd.Parameters.Add("@usergroupids", SqlDbType.NVarChar).Value = PermissionList
                conn.Open()
                Using datareader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    While datareader.Read()
                        ' Each row's object_type chooses the reader for a user or a group
                        ' permission; any other value throws, abandoning the rows already
                        ' collected.
                        Select Case (Convert.ToInt32(datareader("object_type")))
                            Case EkEnumeration.PermissionLevel.User
                                Permission = ReadUserPermission(datareader)
                            Case EkEnumeration.PermissionLevel.Group
                                Permission = ReadGroupPermission(datareader)
                            Case Else
                                Throw New Exception("Unknown permission type")
                        End Select
                        result.Add(Permission)
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function
End Class
