' Builds the editing and state views of a content block by copying entries from a keyed Collection
' into typed data objects. The Collection comes from the lower-level GetContentForEditingv2_0 and
' GetContentStatev2_0 calls. GetContentForEditing reads the full record and turns the nested
' metadata collections into a ContentMetaData array. It also rebuilds the quick link when domain
' data allows, chooses one XML configuration from multi-template data or the record's own list,
' and fills in asset details. GetContentState reads a smaller record that pairs working values
' with their Current-prefixed counterparts. Both methods return Nothing for an empty record and
' hand any exception to EkException.ThrowException.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Collections.ObjectModel
Imports System.Web
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Messaging
Imports System.Web.Caching
Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.BizObject
Imports CMSContracts = Jallavik.Cms.Core.Contracts
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Client
Imports Newtonsoft.Json

#End Region

Partial Public Class EkContent
    Implements IPermission

#Region "Declarations"

#End Region

#Region "Get Functions"

#Region "Get Content"
    ''' <summary>
    ''' Retrieves the properties of a content block for editing so the user can update it.
    ''' </summary>
    ''' <param name="Id">The ID of the content block.</param>
    ''' <returns>AN ContentEditData object.</returns>
    ''' <remarks>GetContentForEditing is called by the browser-based CMS user interface (UI), 
    ''' and may also be called from the UI to the OM when building a custom CMS UI.</remarks>
    Public Function GetContentForEditing(ByVal Id As Long) As ContentEditData
        ' result stays Nothing unless the fetched collection has entries, so a caller receives
        ' Nothing when no record was found.
        Dim result As ContentEditData = Nothing
        Dim myContentCollection As Collection = Nothing
        ' The helper wraps the same collection and is used only for fields read with a fallback
        ' value through GetInteger, GetBoolean or GetString; every other field is read directly
        ' from the collection by key.
        Dim content As Common.EkCollectionHelper = Nothing

        Try
            myContentCollection = Me.GetContentForEditingv2_0(Id)
            content = New Common.EkCollectionHelper(myContentCollection)
            Dim oMeta() As ContentMetaData
            Dim oXmlConfig() As XmlConfigData = Nothing

            ' An empty collection skips all mapping and leaves result as Nothing.
            If (myContentCollection.Count > 0) Then
                result = New ContentEditData
                result.Id = myContentCollection("ContentId")

                result.ApprovalMethod = myContentCollection("ApprovalMethod")
                result.Comment = myContentCollection("comment")
                result.DateCreated = myContentCollection("DateCreated")
                result.DisplayGoLive = myContentCollection("DisplayGoLive")
                result.DisplayLastEditDate = myContentCollection("DisplayLastEditDate")
                result.EditorFirstName = myContentCollection("EditorFName")
                result.EditorLastName = myContentCollection("EditorLName")
                result.FolderId = myContentCollection("FolderId")
                ' When the GoLive entry compares equal to Nothing, GoLive is cleared and
                ' GoLiveDate is left unset. Otherwise GoLive takes the raw value and GoLiveDate
                ' takes a nullable DateTime cast of it, so a non-empty GoLive entry must be a date
                ' or the cast fails into the Catch block.
                If myContentCollection("GoLive") = Nothing Then
                    result.GoLive = Nothing
                Else
                    result.GoLive = myContentCollection("GoLive")
                    result.GoLiveDate = DirectCast(myContentCollection("GoLive"), System.DateTime?)
                End If
                ' A present end date is copied into both EndDate and ExpireDate, so the two stay
                ' equal after this method.
                If myContentCollection("EndDate") = Nothing Then
                    result.EndDate = Nothing
                Else
                    result.EndDate = myContentCollection("EndDate")
                    result.ExpireDate = myContentCollection("EndDate")
                End If
                result.EndDateAction = myContentCollection("EndDateAction")
                result.DisplayEndDate = myContentCollection("DisplayEndDate")
                ' Inherited is read as an integer with a fallback of 0, and any nonzero value
                ' counts as inherited; for example, 1 or -1 gives True and 0 gives False.
                result.InheritedFrom = content.GetInteger("InheritedFrom", 0)
                result.IsInherited = (content.GetInteger("Inherited", 0) <> 0)
                result.IsPrivate = myContentCollection("PrivateContent")
                result.IsPublished = content.GetBoolean("Published", False)
                result.IsSearchable = myContentCollection("IsSearchable")
                result.IsXmlInherited = myContentCollection("XmlInherited")
                result.LanguageId = myContentCollection("ContentLanguage")
                result.LastEditDate = myContentCollection("LastEditDate")
                result.StyleSheet = myContentCollection("StyleSheet")
                result.Image = myContentCollection("Image")
                ' The thumbnail path is derived from the image value that was just read, so Image
                ' must be assigned first.
                result.ImageThumbnail = Common.EkFunctions.GetThumbnailForContent(result.Image)
                ' The quick link is rebuilt only when the QuickLink key exists and both QuickLink
                ' and StagingDomain are non-empty strings; in every other case the stored value is
                ' copied as-is. Keys of a Visual Basic Collection are case-insensitive, so
                ' "Quicklink" and "QuickLink" address the same entry.
                If (Common.EkFunctions.DoesKeyExist(myContentCollection, "QuickLink") AndAlso
                     CStr(Convert.ToString(myContentCollection("QuickLink"))) <> "" AndAlso
                     CStr(Convert.ToString(myContentCollection("StagingDomain"))) <> "") Then

                    Dim originalDomainName As String = ""
                    ' The host name comes from the current request's HTTP_HOST. It stays empty
                    ' when there is no HTTP context, such as a call made outside a web request, or
                    ' when the header is blank.
                    If HttpContext.Current IsNot Nothing AndAlso HttpContext.Current.Request IsNot Nothing AndAlso HttpContext.Current.Request.ServerVariables("HTTP_HOST") <> "" Then
                        originalDomainName = HttpContext.Current.Request.ServerVariables("HTTP_HOST")
                    End If

                    ' The quick link is built with the content's own type.
                    result.Quicklink = GetQuicklink(myContentCollection("QuickLink"), result.Id, result.LanguageId, myContentCollection("ContentType"), originalDomainName, CStr(myContentCollection("StagingDomain")), myContentCollection("ProductionDomain"), False)
                Else
                    result.Quicklink = myContentCollection("Quicklink")
                End If
                ' LockedContentLink is assigned only when the record carries that key; otherwise
                ' it keeps the default of ContentEditData.
                If Common.EkFunctions.DoesKeyExist(myContentCollection, "LockedContentLink") Then
                    result.LockedContentLink = CBool(myContentCollection("LockedContentLink"))
                End If

                ' The array is sized to the nested metadata count, and the loop below runs from 1
                ' because Collection indexes are 1-based. Each item goes into slot index - 1; for
                ' example, 3 metadata entries fill slots 0 to 2. With 0 entries, ReDim to -1
                ' yields an empty array and the loop body never runs.
                ReDim oMeta(myContentCollection("contentmetadata").count - 1)

                Dim index As Integer = 0
                Dim icnt As Integer = myContentCollection("contentmetadata").count
                For index = 1 To icnt
                    oMeta(index - 1) = New ContentMetaData
                    Dim tempColl As New Collection
                    tempColl = myContentCollection("contentmetadata").Item(index)
                    oMeta(index - 1).CaseSensitive = tempColl("MetaCaseSensitive")
                    oMeta(index - 1).DefaultText = tempColl("MetaDefault")
                    oMeta(index - 1).Editable = tempColl("MetaEditable")
                    oMeta(index - 1).MetaDisplay = tempColl("MetaDisplay")
                    oMeta(index - 1).RemoveDuplicate = tempColl("MetaRemoveDuplicates")
                    oMeta(index - 1).Required = tempColl("MetaRequired")
                    oMeta(index - 1).SearchAllowed = tempColl("MetaAllowSearch")
                    oMeta(index - 1).Separator = tempColl("MetaSeparator")
                    oMeta(index - 1).TagType = tempColl("MetaTagType")
                    oMeta(index - 1).Text = tempColl("MetaText")
                    oMeta(index - 1).Title = tempColl("MetaNameTitle")
                    oMeta(index - 1).TypeId = tempColl("MetaTypeId")
                    oMeta(index - 1).TypeName = tempColl("MetaTypeName")
                    oMeta(index - 1).Language = tempColl("MetaLanguage")
                    oMeta(index - 1).SelectableText = tempColl("MetaSelectableText")
                    oMeta(index - 1).AllowMulti = tempColl("AllowMulti")
                    oMeta(index - 1).IsSelectableOnly = tempColl("SelectableOnly")
                Next

                ' result.MetaData is assigned an array even when the record has no metadata, just
                ' an empty one.
                result.MetaData = oMeta
                result.Status = myContentCollection("ContentStatus")
                result.Title = myContentCollection("ContentTitle")
                result.Type = myContentCollection("ContentType")
                result.SubType = myContentCollection("ContentSubtype")
                result.ContType = myContentCollection("ContentType")
                result.UserId = myContentCollection("UserId")
                result.UserName = myContentCollection("UserName")
                result.XmlInheritedFrom = myContentCollection("XmlInheritedFrom")
                ' GetContentMultiTemplate fills multiTemplates and allTemplates through ByRef
                ' arguments. Only multiTemplates is used: a non-empty list wins after
                ' pCompleteXmlPaths completes its paths. When it is Nothing or empty, the record's
                ' own XmlConfiguration collection is used if it has entries.
                Dim contentrw As New EkContentRW(m_RequestInfo)
                Dim multiTemplates As Collection = Nothing
                Dim allTemplates As Collection = Nothing
                contentrw.GetContentMultiTemplate(Id, multiTemplates, allTemplates)
                If Not multiTemplates Is Nothing Then
                    If multiTemplates.Count > 0 Then
                        Me.pCompleteXmlPaths(multiTemplates)
                        oXmlConfig = Me.GetXmlConfigData(multiTemplates, 0)
                    ElseIf myContentCollection("XmlConfiguration").count > 0 Then
                        oXmlConfig = Me.GetXmlConfigData(myContentCollection("XmlConfiguration"), 0)
                    End If
                ElseIf myContentCollection("XmlConfiguration").count > 0 Then
                    oXmlConfig = Me.GetXmlConfigData(myContentCollection("XmlConfiguration"), 0)
                End If

                ' Only the first converted configuration is kept. A Nothing or zero-length result
                ' leaves XmlConfiguration as Nothing.
                If Not IsNothing(oXmlConfig) AndAlso oXmlConfig.Length > 0 Then
                    result.XmlConfiguration = oXmlConfig(0)
                Else
                    result.XmlConfiguration = Nothing
                End If

                result.Html = myContentCollection("ContentHTML")
                result.Teaser = myContentCollection("ContentTeaser")
                result.CurrentStatus = myContentCollection("CurrentContentStatus")
                ' NumberOfSaves falls back to 0 through the helper, while the two size limits
                ' below use CInt directly, so a non-numeric size value throws into the Catch
                ' block.
                result.NoOfSaves = content.GetInteger("NumberOfSaves", 0)
                result.MaxContentSize = CInt(myContentCollection("MaxContentSize"))
                result.MaxSummarySize = CInt(myContentCollection("MaxSummarySize"))
                result.Path = CStr(myContentCollection("Path"))
                result.AssetData = New Common.AssetData()
                result.AssetData.FileExtension = content.GetString("FileExtension", "")
                result.AssetData.Id = content.GetString("AssetID", "")
                result.AssetData.Version = content.GetString("AssetVersion", "")
                ' MimeType goes through GetSafeHelperValue so that a failure reading it produces
                ' an empty string instead of aborting the whole method.
                result.AssetData.MimeType = GetSafeHelperValue(content, "MimeType", "")
            End If
        Catch ex As Exception
            ' Any failure during fetch or mapping is passed to EkException.ThrowException, and the
            ' method then returns whatever result holds at that point.
            EkException.ThrowException(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns objCol.GetString(key, "") and swallows any exception it raises. defVal is returned
    ''' only when that call throws; otherwise the value from GetString, with its own empty-string
    ''' fallback, is passed back.
    ''' </summary>
    Private Function GetSafeHelperValue(ByRef objCol As Common.EkCollectionHelper, ByVal key As String, ByVal defVal As String) As String
        Dim result As String = defVal

        Try
            result = CType(objCol.GetString(key, ""), String)
        Catch ex As Exception

        End Try

        Return result
    End Function

#End Region

#Region "Get Content State"

    ''' <summary>
    ''' Retrieves a limited set of properties for a content block.
    ''' </summary>
    ''' <param name="Id">The ID of the content block.</param>
    ''' <returns>A ContentStateData object.</returns>
    ''' <remarks>A limited set of properties is used by the browser-based CMS user
    ''' interface (UI), and may also be used in a custom UI.</remarks>
    Public Function GetContentState(ByVal Id As Long) As ContentStateData
        ' Follows the same pattern as GetContentForEditing on a smaller record: Nothing when the
        ' fetched collection is empty, field-by-field copy otherwise.
        Dim result As ContentStateData = Nothing
        Dim myContentCollection As Collection = Nothing
        Dim content As Common.EkCollectionHelper = Nothing

        Try
            myContentCollection = GetContentStatev2_0(Id)
            If myContentCollection.Count > 0 Then

                content = New Common.EkCollectionHelper(myContentCollection)
                result = New ContentStateData

                ' Id is taken from the argument rather than from the record.
                result.Id = Id
                result.LanguageId = myContentCollection("ContentLanguage")
                result.Status = myContentCollection("ContentStatus")
                result.Comment = myContentCollection("Comment")
                result.Title = myContentCollection("ContentTitle")
                result.DisplayGoLive = myContentCollection("DisplayGoLive")
                result.DisplayLastEditDate = myContentCollection("DisplayLastEditDate")
                result.EditorFirstName = myContentCollection("EditorFName")
                result.EditorLastName = myContentCollection("EditorLName")
                result.FolderId = myContentCollection("FolderId")
                result.GoLive = myContentCollection("GoLive")
                result.UserId = myContentCollection("UserId")

                ' EndDate is assigned only when the entry's string form is non-empty. A null or
                ' empty stored value becomes Nothing instead of reaching the assignment.
                If CStr(Convert.ToString(myContentCollection("EndDate"))) <> "" Then
                    result.EndDate = myContentCollection("EndDate")
                Else
                    result.EndDate = Nothing
                End If

                result.DisplayEndDate = myContentCollection("DisplayEndDate")

                result.LastEditDate = myContentCollection("LastEditDate")
                ' These flags are converted with CBool, so each entry must hold a
                ' Boolean-compatible value such as True, False or a number; an empty string would
                ' throw into the Catch block.
                result.IsFolderPrivate = CBool(myContentCollection("FolderPrivateContent"))
                result.IsPrivate = CBool(myContentCollection("PrivateContent"))
                result.IsInherited = CBool(myContentCollection("Inherited"))
                result.IsMetaComplete = CBool(myContentCollection("MetaComplete"))
                result.Type = myContentCollection("ContentType")

                result.CurrentTitle = myContentCollection("CurrentContentTitle")
                result.CurrentEditorFirstName = myContentCollection("CurrentEditorFname")
                result.CurrentEditorLastName = myContentCollection("CurrentEditorLname")
                result.CurrentComment = myContentCollection("CurrentComment")
                result.PreviousStatus = myContentCollection("PreviousContentStatus")
                ' The CurrentUserID key is handed to GetLong as its first argument, with 0
                ' as the fallback.
                result.CurrentUserId = content.GetLong("CurrentUserID", 0)
                result.CurrentFolderId = content.GetLong("CurrentFolderID", 0)
                ' The Current-prefixed fields come from separate keys of the same record, so the
                ' result holds two parallel sets of dates, editor names and status. Note that the
                ' display keys reverse the word order, for example DisplayCurrentEndDate.
                result.CurrentGoLive = myContentCollection("CurrentGoLive")
                result.CurrentDisplayEndDate = myContentCollection("DisplayCurrentEndDate")
                result.CurrentDisplayGoLive = myContentCollection("DisplayCurrentGoLive")
                result.CurrentDisplayLastEditDate = myContentCollection("DisplayCurrentLastEditDate")

                result.CurrentEndDate = myContentCollection("CurrentEndDate")
                result.CurrentLastEditDate = myContentCollection("CurrentLastEditDate")
                ' CurrentMetaComplete is converted only when its string form is non-empty, because
                ' CBool on an empty string throws. Otherwise the property keeps its default.
                If CStr(Convert.ToString(myContentCollection("CurrentMetaComplete"))) <> "" Then
                    result.CurrentMetaComplete = CBool(myContentCollection("CurrentMetaComplete"))
                End If

            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' A caller must check for Nothing, which is returned when the state record was empty.
        Return result
    End Function

#End Region

#End Region
End Class
