' Turns raw keyed Collections from lower-level fetch routines into typed folder and content
' objects. GetFolderById and GetContentById each call one fetch routine, create an instance of the
' caller's chosen subclass and copy values into it key by key. Both pass the nested XML
' configuration Collection to GetXmlConfigData, which builds a one-element array. GetContentById
' also adjusts the quicklink, may replace it with a URL alias, resolves image paths, maps nested
' metadata and builds multimedia HTML. Each public method hands any exception to
' EkException.ThrowException.
Option Explicit On
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.EkConstants
Imports Jallavik.Cms.Settings.UrlAliasing
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.ApplicationExtensions

Partial Public Class EkContent
    Implements DataIO.IPermission

    ''' <summary>
    ''' Returns Nothing when the fetch returns Nothing or an empty Collection. The generic
    ''' constraint lets callers get a FolderData subclass filled with the same fields. GetTaxonomy
    ''' and GetFlag are only passed through to GetFolderInfov2_0.
    ''' </summary>
    Public Function GetFolderById(Of T As {New, FolderData})(ByVal Id As Long, ByVal GetTaxonomy As Boolean, ByVal GetFlag As Boolean) As T
        Dim rawData As Collection
        Dim returnValue As T = Nothing
        Dim XmlData() As XmlConfigData = Nothing
        Try
            rawData = GetFolderInfov2_0(Id, GetTaxonomy, GetFlag)
            ' Both the Nothing check and the Count check are needed, because the indexing below
            ' would fail on either case.
            If (Not (IsNothing(rawData)) AndAlso rawData.Count > 0) Then
                returnValue = New T()
                returnValue.Id = CType(rawData("FolderId"), Long)
                returnValue.Name = CType(rawData("FolderName"), String)
                returnValue.Description = CType(rawData("FolderDescription"), String)
                returnValue.Inherited = CType(rawData("Inherited"), Boolean)
                returnValue.InheritedFrom = CType(rawData("InheritedFrom"), Long)
                ' Of the directly indexed fields, only TotalContent is checked for presence first.
                ' The others are indexed by key, and indexing a VB Collection with a missing key
                ' throws, which sends control to the Catch block.
                If EkFunctions.DoesKeyExist(rawData, "TotalContent") Then
                    returnValue.TotalContent = CType(rawData("TotalContent"), Integer)
                End If

                returnValue.ParentId = CType(rawData("ParentID"), Long)
                returnValue.FolderType = CType(rawData("FolderType"), Integer)
                returnValue.PrivateContent = CType(rawData("PrivateContent"), Boolean)
                returnValue.XmlInherited = CType(rawData("XmlInherited"), Boolean)
                returnValue.XmlInheritedFrom = CType(rawData("XmlInheritedFrom"), Long)
                returnValue.NameWithPath = CType(rawData("NameWithPath"), String)
                ' These six fields go through GetValue with Nothing as the fallback instead of
                ' direct indexing. CType of Nothing gives 0, False or Nothing for the numeric,
                ' Boolean and String targets.
                returnValue.ApprovalMethod = CType(GetValue(rawData, "ApprovalMethod", Nothing), Int32)
                returnValue.TemplateFileName = CType(GetValue(rawData, "TemplateFileName", Nothing), String)
                returnValue.TemplateId = CType(GetValue(rawData, "TemplateId", Nothing), Long)
                returnValue.TemplateInherited = CType(GetValue(rawData, "TemplateInherited", Nothing), Boolean)
                returnValue.StyleSheet = CType(GetValue(rawData, "StyleSheet", Nothing), String)
                returnValue.StyleSheetInherited = CType(GetValue(rawData, "StyleSheetInherited", Nothing), Boolean)
                returnValue.PublishPdfEnabled = CType(rawData("PublishPdfEnabled"), Boolean)
                returnValue.PublishPdfActive = CType(rawData("PublishPdfActive"), Boolean)
                returnValue.PublishHtmlActive = CType(rawData("PublishHtmlActive"), Boolean)
                returnValue.IsDomainFolder = CType(rawData("IsDomainFolder"), Boolean)
                returnValue.IsHidden = CType(rawData("IsHidden"), Boolean)
                returnValue.DomainProduction = CType(rawData("DomainProduction"), String)
                returnValue.DomainStaging = CType(rawData("DomainStaging"), String)

                ' The XmlConfiguration entry is itself a Collection, and its Count is read
                ' late-bound. When it is empty, XmlData stays Nothing and the folder gets no
                ' configuration array. Otherwise the folder keeps the whole array that
                ' GetXmlConfigData returns.
                If (rawData("XmlConfiguration").count > 0) Then
                    XmlData = GetXmlConfigData(CType(rawData("XmlConfiguration"), Collection))
                End If
                returnValue.XmlConfiguration = XmlData
                returnValue.SitemapInherited = CType(rawData("InheritSitemap"), Integer)
                returnValue.SitemapInheritedFrom = CType(rawData("InheritSitemapFrom"), Long)
                ' SitemapPath, TaxonomyList and FlagDefList are stored in the Collection as typed
                ' arrays already. CType only casts them here, so an entry of any other type
                ' throws.
                returnValue.SitemapPath = CType(rawData("SitemapPath"), SitemapPath())
                returnValue.TaxonomyInherited = CType(rawData("InheritTaxonomy"), Boolean)
                returnValue.TaxonomyInheritedFrom = CType(rawData("InheritTaxonomyFrom"), Long)
                returnValue.CategoryRequired = CType(rawData("CategoryRequired"), Boolean)
                returnValue.FolderTaxonomy = CType(rawData("TaxonomyList"), TaxonomyBaseData())
                returnValue.MetaInherited = CType(rawData("InheritMetadata"), Integer)
                returnValue.MetaInheritedFrom = CType(rawData("InheritMetadataFrom"), Long)
                returnValue.HasChildren = CType(rawData("HasChildren"), Boolean)
                returnValue.FlagInherited = CType(rawData("InheritFlag"), Boolean)
                returnValue.FlagInheritedFrom = CType(rawData("InheritFlagFrom"), Long)
                returnValue.FolderFlags = CType(rawData("FlagDefList"), FlagDefData())
                returnValue.AliasInherited = CType(rawData("InheritAlias"), Boolean)
                returnValue.AliasInheritedFrom = CType(rawData("InheritAliasFrom"), Long)
                returnValue.AliasRequired = CType(rawData("AliasRequired"), Boolean)
                returnValue.IscontentSearchable = CType(rawData("IscontentSearchable"), Boolean)
                returnValue.IsContentSearchableInherited = CType(rawData("IsContentSearchableInherited"), Boolean)
                returnValue.IsContentSearchableInheritedFrom = CType(rawData("IsContentSearchableInheritedFrom"), Long)
                returnValue.DisplaySettings = CType(rawData("DisplaySettings"), Integer)
                returnValue.IsDisplaySettingsInherited = CType(rawData("IsDisplaySettingsInherited"), Boolean)
                returnValue.DisplaySettingsInheritedFrom = CType(rawData("DisplaySettingsInheritedFrom"), Long)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Delegates to a new EkContentRW built from the current request info. The -1 initial value is
    ''' what gets returned if the Catch path ends without throwing.
    ''' </summary>
    Public Function GetContentIDFromAssetId(ByVal AssetId As String) As Long
        Dim contentId As Long = -1
        Try
            contentId = New EkContentRW(m_RequestInfo).GetContentIDFromAssetID(AssetId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return contentId
    End Function

    ''' <summary>
    ''' Plain ContentData overload. It defaults to the published version, just like the generic
    ''' form.
    ''' </summary>
    Public Function GetContentById(ByVal Id As Long, Optional ByVal Type As ContentResultType = ContentResultType.Published) As ContentData
        Return Me.GetContentById(Of ContentData)(Id, Type)
    End Function

    ''' <summary>
    ''' Fetches either the published or the staged record and maps it into a new T. The result is
    ''' Nothing when the fetch returns an empty Collection.
    ''' </summary>
    Public Function GetContentById(Of T As {New, ContentData})(ByVal Id As Long, Optional ByVal Type As ContentResultType = ContentResultType.Published) As T
        Dim rawData As Collection
        Dim returnValue As T = Nothing
        Dim collectionHelper As EkCollectionHelper
        Dim metaList As List(Of ContentMetaData)
        Dim xmlConfigs() As XmlConfigData
        Dim metaCollection As Collection
        Dim aliasText As String
        Try
            ' Sets the instance's UserOperationMode to 1 before either fetch. The value stays set
            ' after the call returns.
            UserOperationMode = 1
            ' Only Published goes to GetContentByIDv2_0. Every other ContentResultType value reads
            ' the staged record.
            If Type = ContentResultType.Published Then
                rawData = GetContentByIDv2_0(Id)
            Else
                rawData = GetStagedContByIDv2_0(Id)
            End If
            ' The helper is used only at the end, to read the asset fields with empty-string
            ' defaults.
            collectionHelper = New EkCollectionHelper(rawData)
            metaList = New List(Of ContentMetaData)()
            xmlConfigs = Nothing
            If rawData.Count > 0 Then
                returnValue = New T()
                returnValue.Id = CLng(rawData("ContentId"))
                returnValue.ApprovalMethod = CInt(rawData("ApprovalMethod"))
                returnValue.Comment = CStr(rawData("comment"))
                returnValue.DateCreated = CDate(rawData("DateCreated"))
                returnValue.DisplayDateCreated = CStr(rawData("DisplayDateCreated"))
                returnValue.DisplayGoLive = CStr(rawData("DisplayGoLive"))
                returnValue.DisplayLastEditDate = CStr(rawData("DisplayLastEditDate"))
                returnValue.EditorFirstName = CStr(rawData("EditorFName"))
                returnValue.EditorLastName = CStr(rawData("EditorLName"))
                returnValue.FolderId = CLng(rawData("FolderId"))
                returnValue.FolderName = CStr(rawData("FolderName"))
                returnValue.GoLive = CStr(rawData("GoLive"))
                ' GoLive is stored twice: once as a string and once through DirectCast to Date?.
                ' The DirectCast succeeds only when the entry holds a boxed Date or Nothing.
                returnValue.GoLiveDate = DirectCast(rawData("GoLive"), Date?)
                ' Convert.ToString turns a Nothing EndDate into an empty string rather than
                ' Nothing.
                returnValue.EndDate = Convert.ToString(rawData("EndDate"))
                returnValue.ExpireDate = CDate(rawData("EndDate"))
                If rawData("EndDate") IsNot Nothing Then
                    returnValue.ExpireDate = CDate(rawData("EndDate"))
                End If
                returnValue.EndDateAction = CInt(rawData("EndDateAction"))
                returnValue.DisplayEndDate = CStr(rawData("DisplayEndDate"))
                ' Applies only to links that contain downloadasset.aspx, compared in lower case,
                ' and that do not already include the application path relative to the site. Such
                ' links get that path prefixed. For example, with SitePath "/site/" and
                ' ApplicationPath "/site/admin/", the prefix is "/admin/", so
                ' "downloadasset.aspx?id=5" becomes "/admin/downloadasset.aspx?id=5". The
                ' containment check, unlike the first test, is case-sensitive.
                If rawData("QuickLink").ToString().ToLower().IndexOf("downloadasset.aspx") > -1 AndAlso rawData("QuickLink").ToString().IndexOf(m_RequestInfo.ApplicationPath.Replace(m_RequestInfo.SitePath, "/").Replace("//", "/")) = -1 Then
                    returnValue.Quicklink = CStr(m_RequestInfo.ApplicationPath.Replace(m_RequestInfo.SitePath, "/").Replace("//", "/") & rawData("QuickLink"))
                Else
                    returnValue.Quicklink = CStr(rawData("QuickLink"))
                End If
                ' Inheritance and published flags are mapped only for published reads. Staged
                ' results keep the type's defaults for these three fields.
                If Type = ContentResultType.Published Then
                    returnValue.InheritedFrom = CLng(rawData("InheritedFrom"))
                    returnValue.IsInherited = CBool(rawData("Inherited"))
                    returnValue.IsPublished = CBool(rawData("Published"))
                End If
                returnValue.IsPrivate = CBool(rawData("PrivateContent"))
                returnValue.IsSearchable = CBool(rawData("IsSearchable"))
                returnValue.IsXmlInherited = CBool(rawData("XmlInherited"))
                returnValue.LanguageId = CInt(rawData("ContentLanguage"))
                returnValue.LastEditDate = CStr(rawData("LastEditDate"))
                ' Runs after Id and LanguageId are assigned because the alias lookup needs both. A
                ' non-empty alias replaces the quicklink computed above; an empty alias leaves it
                ' unchanged.
                If UrlAliasSettings.IsAliasingEnabled Then
                    aliasText = UrlAliasManager.GetAlias(returnValue.Id, returnValue.LanguageId, EkEnumeration.TargetType.Content).Alias
                    If Not String.IsNullOrEmpty(aliasText) Then
                        returnValue.Quicklink = aliasText
                    End If
                End If
                returnValue.FlagDefId = CLng(rawData("FlagDefId"))
                ' With no image, both Image and ImageThumbnail get the default path built from the
                ' site path and the application image path. Otherwise the image is qualified
                ' against the record's staging and production domains, and the thumbnail is
                ' derived from that qualified path.
                If rawData("Image") = "" Then
                    returnValue.Image = EkFunctions.AppendSitePathToContentImage("", m_RequestInfo.SitePath, m_RequestInfo.AppImgPath)
                    returnValue.ImageThumbnail = returnValue.Image
                Else
                    returnValue.Image = QualifyForDomainURL("", CStr(rawData("stagingdomain")), CStr(rawData("productiondomain")), m_RequestInfo.SitePath, CStr(rawData("Image")))
                    returnValue.ImageThumbnail = EkFunctions.GetThumbnailForContent(returnValue.Image)
                End If
                returnValue.Path = CStr(rawData("FolderPath"))
                ' Each metadata entry is a nested Collection mapped field by field into
                ' ContentMetaData. An empty metadata Collection yields an empty array, not
                ' Nothing.
                metaCollection = CType(rawData("contentmetadata"), Collection)
                For Each metaItem As Collection In metaCollection
                    Dim meta As New ContentMetaData()
                    meta.CaseSensitive = CBool(metaItem("MetaCaseSensitive"))
                    meta.DefaultText = CStr(metaItem("MetaDefault"))
                    meta.Editable = CBool(metaItem("MetaEditable"))
                    meta.MetaDisplay = CBool(metaItem("MetaDisplay"))
                    meta.RemoveDuplicate = CBool(metaItem("MetaRemoveDuplicates"))
                    meta.Required = CBool(metaItem("MetaRequired"))
                    meta.SearchAllowed = CBool(metaItem("MetaAllowSearch"))
                    meta.Separator = CStr(metaItem("MetaSeparator"))
                    meta.TagType = CInt(metaItem("MetaTagType"))
                    meta.Text = CStr(metaItem("MetaText"))
                    meta.Title = CStr(metaItem("MetaNameTitle"))
                    meta.TypeId = CLng(metaItem("MetaTypeId"))
                    meta.TypeName = CStr(metaItem("MetaTypeName"))
                    meta.Language = CInt(metaItem("MetaLanguage"))
                    meta.SelectableText = CStr(metaItem("MetaSelectableText"))
                    meta.IsSelectableOnly = CBool(metaItem("SelectableOnly"))
                    meta.AllowMulti = CBool(metaItem("AllowMulti"))
                    metaList.Add(meta)
                Next
                returnValue.MetaData = metaList.ToArray()
                returnValue.Status = CStr(rawData("ContentStatus"))
                returnValue.Title = CStr(rawData("ContentTitle"))
                returnValue.Type = CInt(rawData("ContentType"))
                returnValue.SubType = CType(CInt(rawData("ContentSubType")), EkEnumeration.CMSContentSubtype)
                returnValue.ExternalTypeId = CLng(rawData("ExternalTypeId"))
                returnValue.UserId = CLng(rawData("UserId"))
                returnValue.UserName = CStr(rawData("UserName"))
                returnValue.XmlInheritedFrom = CLng(rawData("XmlInheritedFrom"))
                ' Content keeps only the first XML configuration from the array. XmlConfiguration
                ' is Nothing when there is none.
                If rawData("XmlConfiguration").count > 0 Then
                    xmlConfigs = GetXmlConfigData(CType(rawData("XmlConfiguration"), Collection))
                End If
                If Not IsNothing(xmlConfigs) AndAlso xmlConfigs.Length > 0 Then
                    returnValue.XmlConfiguration = xmlConfigs(0)
                Else
                    returnValue.XmlConfiguration = Nothing
                End If
                ' TemplateID is optional in the record. When it is missing or not positive, an
                ' empty TemplateData is assigned instead of Nothing.
                If EkFunctions.DoesKeyExist(rawData, "TemplateID") AndAlso CLng(rawData("TemplateID")) > 0 Then
                    returnValue.TemplateConfiguration = GetTemplateInfoByID(CLng(rawData("TemplateID")))
                Else
                    returnValue.TemplateConfiguration = New TemplateData()
                End If
                ' Type 104 content that was not read as Staged gets its HTML cut after the first
                ' "</root>"; the + 7 is the length of that tag. For example, "<root>x</root>tail"
                ' has the tag at index 7, so the substring of length 14 is "<root>x</root>". The
                ' raw XML is kept in MediaText and the snippet builder produces Html.
                If returnValue.Type = 104 And Not (Type = ContentResultType.Staged) Then
                    Dim mediaText As String = String.Empty
                    mediaText = CStr(rawData("ContentHTML").Substring(0, rawData("ContentHTML").IndexOf("</root>") + 7))
                    returnValue.Html = CreateMultimediaSnippetHtml(mediaText, returnValue.Id, returnValue.IsPrivate)
                    returnValue.MediaText = mediaText
                Else
                    returnValue.Html = CStr(rawData("ContentHTML"))
                End If
                returnValue.Teaser = CStr(rawData("ContentTeaser"))
                ' AssetData is always created. Fields missing from the record become empty strings
                ' rather than Nothing.
                returnValue.AssetData = New AssetData()
                returnValue.AssetData.FileExtension = collectionHelper.GetString("FileExtension", "")
                returnValue.AssetData.Id = collectionHelper.GetString("AssetID", "")
                returnValue.AssetData.Version = collectionHelper.GetString("AssetVersion", "")
                returnValue.AssetData.MimeType = collectionHelper.GetString("MimeType", "")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns an array of the xml configurations associated with a folder
    ''' </summary>
    Public Function GetXmlConfigData(ByVal rawdata As Collection, Optional ByVal default_xml_id As Long = 0) As XmlConfigData()
        ' Builds exactly one XmlConfigData from the given Collection and returns it as a
        ' one-element array. IsDefault is set only when collectionId equals default_xml_id. Both
        ' callers in this class omit that argument, so for them it is 0, and only a configuration
        ' with Id 0 is flagged.
        Dim returnData As New ArrayList, xmlData As New XmlConfigData
        xmlData.Id = CType(rawdata("collectionId"), Long)
        xmlData.Title = CType(rawdata("CollectionTitle"), String)
        xmlData.Description = CType(rawdata("CollectionDescription"), String)
        xmlData.EditXslt = CType(rawdata("EditXslt"), String)
        xmlData.SaveXslt = CType(rawdata("SaveXslt"), String)
        xmlData.Xslt1 = CType(rawdata("Xslt1"), String)
        xmlData.Xslt2 = CType(rawdata("Xslt2"), String)
        xmlData.Xslt3 = CType(rawdata("Xslt3"), String)
        xmlData.Xslt4 = CType(rawdata("Xslt4"), String)
        xmlData.Xslt5 = CType(rawdata("Xslt5"), String)
        xmlData.XmlSchema = CType(rawdata("XmlSchema"), String)
        xmlData.XmlNameSpace = CType(rawdata("XmlNameSpace"), String)
        xmlData.DateCreated = CType(rawdata("DateCreated"), String)
        xmlData.XmlAdvConfig = CType(rawdata("XmlAdvConfig"), String)
        xmlData.DisplayDateCreated = CType(rawdata("DisplayDateCreated"), String)
        xmlData.LastEditDate = CType(rawdata("LastEditDate"), Date)
        xmlData.DisplayLastEditDate = CType(rawdata("DisplayLastEditDate"), String)
        xmlData.EditorFirstName = CType(rawdata("EditorFName"), String)
        xmlData.EditorLastName = CType(rawdata("EditorLName"), String)
        xmlData.PhysicalPath = CType(rawdata("PhysicalPath"), String)
        xmlData.LogicalPath = CType(rawdata("LogicalPath"), String)
        xmlData.DefaultXslt = CType(rawdata("DefaultXslt"), String)
        xmlData.DesignStyleSheet = CType(rawdata("DesignStyleSheet"), String)
        xmlData.PackageXslt = CType(rawdata("PackageXslt"), String)
        xmlData.PackageDisplayXslt = CType(rawdata("PackageDisplayXslt"), String)
        ' These two paths are assigned without an explicit cast, unlike the surrounding fields.
        xmlData.LogicalPathComplete = rawdata("LogicalPathComplete")
        xmlData.PhysPathComplete = rawdata("PhysPathComplete")
        If (xmlData.Id = default_xml_id) Then
            xmlData.IsDefault = True
        End If
        xmlData.FieldList = CType(rawdata("FieldList"), String)
        returnData.Add(xmlData)

        ' ToArray with a Type argument builds an array of that element type, which is what makes
        ' this CType cast to XmlConfigData() succeed.
        Return CType(returnData.ToArray(GetType(XmlConfigData)), XmlConfigData())
    End Function

End Class
