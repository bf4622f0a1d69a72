Imports System.IO
Imports System.Configuration
Imports Jallavik.Cms.API.Settings
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Localization
Imports System.Transactions
Imports Jallavik.Cms.BusinessObjects.Localization
Imports Jallavik.Cms.Interfaces.Permission
Imports Jallavik.Cms.DataProvider
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Widget
Imports System.Web
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.Extensions

Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Add library item for image tool.
    ''' </summary>
    ''' <param name="libraryData">The library to use.</param>
    Public Function AddLibraryItemForImageTool(ByRef libraryData As LibraryData) As Long

        Dim resultID As Long
        Dim libraryID As Long = 0

        Dim pagedata As New Collection

        ' Only "images" is accepted, in any letter case, and anything else returns -1 with no
        ' call made. A Nothing Type throws here, before the Try.
        If (libraryData.Type.ToLowerInvariant <> "images") Then
            Return -1
        End If

        Try

            pagedata.Add(libraryData.ParentId, "ParentID")
            pagedata.Add(libraryData.Type, "LibraryType")
            pagedata.Add(libraryData.Title, "LibraryTitle")
            pagedata.Add(libraryData.FileName, "LibraryFilename")
            pagedata.Add("", "ContentID")
            pagedata.Add(libraryData.LanguageId, "ContentLanguage")
            pagedata.Add(RequestInformationRef.CallerId, "UserID")
            pagedata.Add("makeunique", "TitleConflict")

            pagedata.Add(libraryData.Teaser, "ContentTeaser")

            ' Each metadata item becomes an inner collection keyed MetaTypeID and MetaText.
            ' The whole set is added only when at least one item exists.
            If Not libraryData.MetaData Is Nothing AndAlso libraryData.MetaData.Length > 0 Then

                Dim LibraryMeta As ContentMetaData
                Dim LibraryMetadata_Inner As Collection
                Dim LibraryMetadata_MetaCollection As New Collection

                For Each LibraryMeta In libraryData.MetaData

                    LibraryMetadata_Inner = New Collection
                    LibraryMetadata_Inner.Add(LibraryMeta.TypeId, "MetaTypeID")
                    LibraryMetadata_Inner.Add(LibraryMeta.Text, "MetaText")

                    LibraryMetadata_MetaCollection.Add(LibraryMetadata_Inner)

                Next

                pagedata.Add(LibraryMetadata_MetaCollection, "ContentMetadata")

            End If

            ' The new id is read back from the "LibraryID" entry only when this call returns
            ' False. If that entry is absent, the result stays 0 and libraryData.Id keeps its
            ' old value. A True result sets both to 0.
            If EkLibraryRef.AddLibraryItemv2_0(pagedata, 0) = False Then
                If EkFunctions.DoesKeyExist(pagedata, "LibraryID") Then

                    libraryData.Id = pagedata("LibraryID")
                    resultID = libraryData.Id
                End If
            Else
                libraryData.Id = libraryID
                resultID = libraryID

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return resultID

    End Function

    ''' <summary>
    ''' Update the library
    ''' </summary>
    ''' <param name="pagedata">Collection - Library data</param>
    ''' <remarks></remarks>
    Public Overloads Sub UpdateLibrarySettings(ByVal pagedata As Collection)
        Try
            EkLibraryRef.UpdateLibrarySettingsv2_0(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Update library item
    ''' </summary>
    ''' <param name="pagedata">Collection containing library data.</param>
    ''' <remarks>**OVERLOAD**</remarks>
    Public Overloads Sub UpdateLibraryItemByID(ByVal pagedata As Collection)
        Try
            EkLibraryRef.UpdateLibraryItemByIDv2_0(pagedata, 0)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Update Metadata in a library
    ''' </summary>
    ''' <param name="libraryID">Long - id of library item to update.</param>
    ''' <param name="metadata">ContentMetaData array.</param>
    ''' <remarks></remarks>
    Public Overloads Sub UpdateLibraryMetadataByID(ByVal libraryID As Long, ByVal metadata As ContentMetaData())
        Try
            Dim [lib] As Library.EkLibrary = EkLibraryRef
            Dim pagedata As New Collection
            pagedata.Add(libraryID, "LibraryID")
            ' The item is loaded first so that the update sends its stored fields back along
            ' with the new metadata.
            pagedata = [lib].GetLibraryItemByIDv4_5(pagedata, False, -9999)
            If Not pagedata Is Nothing Then
                If EkFunctions.DoesKeyExist(pagedata, "ContentMetadata") Then
                    ' The reloaded item may already carry a ContentMetadata entry, and
                    ' Collection.Add throws on a duplicate key, so the old entry is removed
                    ' before the new one is added. The removal only touches this local
                    ' collection until the update call runs.
                    pagedata.Remove("ContentMetadata")
                End If
                ' When metadata is Nothing, nothing is saved at all. An empty array still runs
                ' the update, with an empty ContentMetadata collection.
                If Not (metadata Is Nothing) Then
                    Dim i As Integer = 1
                    Dim LibraryMetadata_MetaCollection As New Collection
                    Dim MetadataItem As ContentMetaData
                    Dim LibraryMetadata As Object()

                    For Each MetadataItem In metadata
                        ' Each entry is a four-slot array used from index 1: type id, content
                        ' id, text. Slot 0 stays empty. This is a different shape from the
                        ' keyed inner collections that AddLibraryItemForImageTool builds.
                        ReDim LibraryMetadata(3)
                        LibraryMetadata(1) = MetadataItem.TypeId
                        ' The reloaded item must contain a ContentId entry, otherwise this
                        ' lookup throws. Collection keys are case-insensitive, so "ContentId"
                        ' matches "ContentID".
                        LibraryMetadata(2) = pagedata("ContentId")
                        LibraryMetadata(3) = MetadataItem.Text
                        ' The counter is passed as the key, so the keys become "1", "2", and
                        ' so on, and stay unique.
                        LibraryMetadata_MetaCollection.Add(LibraryMetadata, i)
                        i = i + 1
                    Next

                    pagedata.Add(LibraryMetadata_MetaCollection, "ContentMetadata")
                    [lib].UpdateLibraryItemByIDv2_0(pagedata, 0)
                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Delete the load balancing info of the specified image
    ''' </summary>
    ''' <param name="Id">Long - library id.</param>
    Public Sub DeleteLoadBalanceItemByID(ByVal Id As Long)
        Try
            EkLibraryRef.DeleteLBItemByID(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Add Image Load Balancing info
    ''' </summary>
    ''' <param name="Type">String.</param>
    ''' <param name="pagedata">Collection.</param>
    Public Overloads Sub AddLoadBalanceItem(ByVal Type As String, ByVal pagedata As Collection)
        Try
            EkLibraryRef.AddLBItem(Type, pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Update Load Balancing info for specified image
    ''' </summary>
    ''' <param name="Id">String - id of library ID to update.</param>
    ''' <param name="pagedata">Collection</param>
    Public Overloads Sub UpdateLoadBalanceSettingsByID(ByVal Id As String, ByVal pagedata As Collection)
        Try
            EkLibraryRef.UpdateLBSettingsByID(Id, pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    '--------End : Content Load Balancing-------------
    Public Overloads Sub DeleteLibraryItemByIDExt(ByVal pagedata As Collection)
        Try
            EkLibraryRef.DeleteLibraryItemByIDExt(pagedata)
        Catch ex As Cms.Exceptions.EventCancelledException
            Throw
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    '------Begin : Font
    ''' <summary>
    ''' Get the font specified.
    ''' </summary>
    ''' <param name="Id">Long - Id of font to get (singular font).</param>
    ''' <returns>Return type Jallavik.Cms.FontData if able, otherwise Null.</returns>
    ''' <remarks></remarks>
    Public Function GetFontById(ByVal Id As Long) As FontData
        Dim fontInfo As Collection = Nothing
        Dim fontData As FontData = Nothing
        Try
            fontInfo = EkFontRef.GetFontByIDv2_0(Id)
            ' An empty collection gives Nothing. A Nothing collection throws here and goes to
            ' EkException.ThrowException.
            If (fontInfo.Count > 0) Then
                fontData = New FontData()
                fontData.Id = fontInfo("FontID")
                fontData.Face = fontInfo("FontFace")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return fontData
    End Function
    ''' <summary>
    ''' Gets a FontData array all all the font in the database, if any.
    ''' </summary>
    ''' <returns>FontData array or nothing/null.</returns>
    ''' <remarks></remarks>
    Public Function GetAllFonts() As FontData()
        Dim fontInfo As Collection = Nothing
        Dim fontData() As FontData = Nothing
        Dim index As Integer = 0

        Try
            fontInfo = EkFontRef.GetAllFontsv2_0()
            ' With no fonts, the result is Nothing, not an empty array.
            If (fontInfo.Count > 0) Then
                ' The source collection is 1-based and the array is 0-based. For three fonts,
                ' items 1 to 3 fill slots 0 to 2.
                ReDim fontData(0 To (fontInfo.Count - 1))
                Dim FontCount As Integer = fontInfo.Count
                index = 1
                While (index <= FontCount)
                    fontData(index - 1) = New FontData()
                    fontData(index - 1).Id = fontInfo(index)("FontID")
                    fontData(index - 1).Face = fontInfo(index)("FontFace")
                    index += 1
                End While
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return fontData
    End Function
    ''' <summary>
    ''' Add a new font to the database.
    ''' </summary>
    ''' <param name="data">Collection - data for new font.</param>
    ''' <remarks></remarks>
    Public Sub AddFont(ByVal data As Collection)
        Try
            EkFontRef.AddFontv2_0(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Update the font specified in the database.
    ''' </summary>
    ''' <param name="data">Collection - font data to change.</param>
    ''' <remarks></remarks>
    Public Sub UpdateFont(ByVal data As Collection)
        Try
            EkFontRef.UpdateFontv2_0(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Delete the font specified from database.
    ''' </summary>
    ''' <param name="data">Collection - font data to delete.</param>
    ''' <remarks></remarks>
    Public Sub DeleteFont(ByVal data As Collection)
        Try
            EkFontRef.DeleteFontv2_0(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Retrieves the id of the Asset management that is set as default (if any).
    ''' </summary>
    ''' <returns>Asset management id  or empty string, if no default.</returns>
    ''' <remarks></remarks>
    Public Function GetMyAssetMgtID() As String
        Try
            Return (EkContentRef.GetMyAssetMgtID())
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' This line runs only if EkException.ThrowException returns without throwing.
            Return (Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Returns an array of Asset objects.
    ''' </summary>
    ''' <returns>Returns an array of Asset Info objects.</returns>
    ''' <remarks></remarks>
    Public Function GetAssetMgtInfo() As AssetInfoData()
        Try
            Return (EkContentRef.GetAssetMgtInfo)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Get the configuration information for the asset management
    ''' </summary>
    ''' <returns>Array of Asset configuration info</returns>
    ''' <remarks></remarks>
    Public Function GetAssetMgtConfigInfo() As AssetConfigInfo()
        Try
            Return (EkContentRef.GetAssetMgtConfigInfo)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Sets the configuration information for the asset management 
    ''' </summary>
    ''' <param name="asset_config">Asset configuration info to set for asset.</param>
    ''' <returns>Returns True if successful, otherwise False.</returns><remarks></remarks>
    Public Function SetAssetMgtConfigInfo(ByVal asset_config() As AssetConfigInfo) As Boolean
        Try
            Return (EkContentRef.SetAssetMgtConfigInfo(asset_config))
        Catch ex As Exception
            ' If ThrowException returns, this Boolean function ends without a Return and
            ' yields False.
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Gets the direct URL for an asset.
    ''' </summary>
    ''' <param name="AssetId">String - Asset id to get URL for.</param>
    ''' <param name="ContentType">Integer - type of content.</param>
    ''' <returns>Returns the URL for an asset given its Id.</returns>
    ''' <remarks></remarks>
    Public Function GetViewUrl(ByVal AssetId As String, ByVal ContentType As Integer) As String
        Try
            ' The content type is passed first here, while GetEditSnippet passes the asset id
            ' first. Each call keeps its own order.
            Return (EkContentRef.GetViewUrl(ContentType, AssetId))
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Gets a snippet for an asset.
    ''' </summary>
    ''' <param name="AssetId"></param>
    ''' <returns>String - edit snippet of asset.</returns>
    ''' <remarks></remarks>
    Public Function GetEditSnippet(ByVal AssetId As String, ByVal ContentType As Integer) As String
        Try
            Return (EkContentRef.GetEditSnippet(AssetId, ContentType))
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Adds an asset to a folder.
    ''' </summary>
    ''' <param name="inputStream">The asset file to input.</param>
    ''' <param name="assetdata">Asset data.</param>
    ''' <returns>Added asset id.</returns>
    ''' <remarks></remarks>
    Public Function AddAsset(ByVal inputStream As Stream, ByVal assetdata As AssetUpdateData) As Long
        Try

            Return (EkContentRef.AddAsset(inputStream, assetdata, True))

        Catch ex As Exception
            EkException.ThrowException(ex)
            ' A 0 id is returned only when ThrowException returns without throwing.
            Return (0)
        End Try
    End Function

    ''' <summary>
    ''' Renews an asset.
    ''' </summary>
    ''' <param name="inputStream">Asset file to renew with.</param>
    ''' <param name="assetdata">Asset data.</param>
    ''' <returns>True if renew successful, false if not.</returns>
    ''' <remarks></remarks>
    Public Function EditAsset(ByVal inputStream As Stream, ByVal assetdata As AssetUpdateData) As Boolean
        Try
            ' Any nonzero result from EditAsset counts as success.
            Return (EkContentRef.EditAsset(inputStream, assetdata) <> 0)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return (False)
        End Try
    End Function

    Private Function GetDatePattern(ByVal d As DateTime, Optional ByVal IsLongDatePattern As Boolean = False) As String
        Dim nfo As System.Globalization.CultureInfo
        Try
            ' ContentLanguage is read as a Windows culture id. If it is not numeric or not a
            ' known culture, the fallback is 1033, English (United States). Passing False
            ' ignores user overrides of the system culture settings.
            nfo = New System.Globalization.CultureInfo(Convert.ToInt32(RequestInformationRef.ContentLanguage), False)
        Catch
            nfo = New System.Globalization.CultureInfo(1033, False)
        End Try
        Dim dtf As New System.Globalization.DateTimeFormatInfo
        dtf = nfo.DateTimeFormat
        ' IIf evaluates both ToString calls, and only the chosen one is returned.
        Return CStr(IIf(IsLongDatePattern, d.ToString(dtf.LongDatePattern), d.ToString(dtf.ShortDatePattern)))
    End Function
    Private Function GetLongDatePattern(ByVal d As DateTime) As String
        Return GetDatePattern(ConvertDateTimeUtcToClient(d, CommonApi.Current.RequestInformationRef.UserTimeZone), True)
    End Function
    Private Function GetLongDatePattern(ByVal d As String) As String
        ' The string is parsed by Convert.ToDateTime with the current thread culture, and text
        ' it cannot parse throws FormatException.
        Return GetLongDatePattern(Convert.ToDateTime(d))
    End Function
    Private Function GetShortDatePattern(ByVal d As DateTime) As String
        Return GetDatePattern(ConvertDateTimeUtcToClient(d, CommonApi.Current.RequestInformationRef.UserTimeZone), False)
    End Function
    Private Function GetShortDatePattern(ByVal d As String) As String
        Return GetShortDatePattern(Convert.ToDateTime(d))
    End Function

    Private Function GetValue(ByRef obj As Object, ByVal key As String, ByVal value As Object) As Object
        ' The value argument serves as both the default and the type hint. With Nothing, the
        ' raw item comes back. With a numeric default, the item comes back as Long only when
        ' it is numeric too. Otherwise it comes back as String. For example, with col("X") =
        ' "42", GetValue(col, "X", 0) returns 42; with "abc" it returns 0.
        Dim returnvalue As Object = value
        Try
            If Not IsNothing(obj) Then
                If CType(obj, Collection).Contains(key) Then
                    If (value Is Nothing) Then
                        returnvalue = obj.item(key)
                    Else
                        If (EkFunctions.IsNumeric(value)) Then
                            If (EkFunctions.IsNumeric(obj.item(key))) Then
                                returnvalue = CType(obj.item(key), Long)
                            End If
                        Else
                            returnvalue = CType(obj.item(key), String)
                        End If
                    End If
                End If
            End If
        Catch exe As Exception

        End Try

        Return returnvalue
    End Function

    Private Function GetBooleanValue(ByRef obj As Object, ByVal key As String, ByVal value As Object) As Boolean
        ' The value argument must convert to Boolean, or the cast throws outside the Try. Any
        ' failure below, such as a missing key, a Nothing obj or a value that cannot convert,
        ' gives False whatever value was passed.
        Dim returnvalue As Boolean = CType(value, Boolean)
        Try
            returnvalue = obj(key)
        Catch exe As Exception
            returnvalue = False
        End Try

        Return returnvalue
    End Function

    ''' <summary>
    ''' Retrieves metadata belong to a specified folder.
    ''' </summary>
    ''' <param name="folderId">Integer - Id of folder to retrieve.</param>
    ''' <returns>Returns ContentMetaData() array of metadata.</returns>
    ''' <remarks></remarks>
    Public Function GetMetadataByFolder(ByVal folderId As Long) As ContentMetaData()
        Dim metadatalist As ContentMetaData() = Nothing

        Try
            metadatalist = EkContentRef.GetMetadataByFolder(folderId).ToArray()
        Catch ex As Exception
            ' Failures are logged, not rethrown, and the caller gets an empty array instead of
            ' Nothing. This also covers a Nothing list coming back from the call.
            EkException.LogException(ex)
            If IsNothing(metadatalist) Then
                metadatalist = CType(Array.CreateInstance(GetType(ContentMetaData), 0), ContentMetaData())
            End If
        Finally
            GetMetadataByFolder = metadatalist
        End Try
    End Function

    ''' <summary>
    ''' Get the metadata associated with a content.
    ''' </summary>
    ''' <param name="ContentId">The ID of the content</param>
    ''' <returns>CustomAttributeList - attributes of metadata.</returns>
    ''' <remarks></remarks>
    Public Function GetContentMetadataList(ByVal ContentId As Long) As CustomAttributeList
        Dim attributeList As New CustomAttributeList()
        Try
            ' The single-argument form always reads the non-preview metadata.
            Return GetContentMetadataList(ContentId, False)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets a list of metadata associated with a specified content ID.
    ''' </summary>
    ''' <param name="ContentId">Long - id of content to get metadata from.</param>
    ''' <returns>CustomAttributeList - attributes of metadata.</returns>
    ''' <remarks></remarks>
    Public Function GetContentMetadataList(ByVal ContentId As Long, ByVal preview As Boolean) As CustomAttributeList
        Dim MetadataCol As Collection = Nothing
        Dim MetadataColInner As Collection = Nothing
        Dim MetadataList As New CustomAttributeList()
        Dim Attributes() As CustomAttribute
        Dim i As Integer

        Try
            MetadataCol = EkContentRef.GetContentMetadataList(ContentId, preview)
            ' With a Nothing or empty result, the list comes back with AttributeList left
            ' unset rather than Nothing.
            If Not MetadataCol Is Nothing Then
                If (MetadataCol.Count > 0) Then
                    ' The array is sized from the count and filled in enumeration order from
                    ' index 0. Every inner item must hold all seven keys read below, or the
                    ' lookup throws.
                    ReDim Attributes(0 To (MetadataCol.Count - 1))
                    i = 0
                    For Each MetadataColInner In MetadataCol
                        Attributes(i) = New CustomAttribute
                        Attributes(i).ID = MetadataColInner("MetaTypeID")
                        Attributes(i).Name = MetadataColInner("MetaTypeName")
                        Attributes(i).Value = MetadataColInner("MetaText")
                        Attributes(i).Language = MetadataColInner("MetaLanguage")
                        Attributes(i).Required = MetadataColInner("MetaRequired")
                        Attributes(i).IsDisplayedInJallavikExplorer = MetadataColInner("MetaDisplayEE")
                        Attributes(i).TagType = MetadataColInner("MetaTagType")
                        i = i + 1
                    Next
                    MetadataList.AttributeList = Attributes
                End If
            End If
            Return MetadataList
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Retrieve all metadata from a given table.
    ''' </summary>
    ''' <param name="OrderBy">Column name.</param>
    ''' <returns>ContentMetadata() array</returns>
    ''' <remarks></remarks>
    Public Function GetMetaDataTypes(ByVal OrderBy As String) As ContentMetaData()
        Try
            Return (EkContentRef.GetContentMetadataTypes(OrderBy))
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gets the metadata, if any, of the type id specified.
    ''' </summary>
    ''' <param name="Id">Long - id of metadata to return.</param>
    ''' <returns>ContentMetasData or null if not found.</returns>
    ''' <remarks></remarks>
    Public Function GetMetadataTypeByID(ByVal Id As Long) As ContentMetaData
        Dim metaCol As Collection = Nothing
        Dim metaData As ContentMetaData = Nothing
        Try
            metaCol = EkContentRef.GetMetadataTypeByID(Id)
            ' An empty collection gives Nothing. The ObjectType entry is what fills
            ' BlogMetaType.
            If metaCol.Count > 0 Then
                metaData = New ContentMetaData()
                metaData.TypeId = metaCol("MetaTypeID")
                metaData.TypeName = metaCol("MetaTypeName")
                metaData.Title = metaCol("MetaNameTitle")
                metaData.DefaultText = metaCol("MetaDefault")
                metaData.Required = metaCol("MetaRequired")
                metaData.TagType = metaCol("MetaTagType")
                metaData.Editable = metaCol("MetaEditable")
                metaData.Separator = metaCol("MetaSeparator")
                metaData.CaseSensitive = metaCol("MetaCaseSensitive")
                metaData.RemoveDuplicate = metaCol("MetaRemoveDuplicates")
                metaData.SearchAllowed = metaCol("MetaAllowSearch")
                metaData.MetaDisplay = metaCol("MetaDisplay")
                metaData.IsSelectableOnly = metaCol("SelectableOnly")
                metaData.AllowMulti = metaCol("AllowMulti")
                metaData.SelectableText = metaCol("MetaSelectableText")
                metaData.Language = metaCol("MetaLanguage")
                metaData.MetaDisplayEE = metaCol("MetaDisplayEE")
                metaData.BlogMetaType = metaCol("ObjectType")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return metaData
    End Function

    ''' <summary>
    ''' Updates the metadata in database.
    ''' </summary>
    ''' <param name="pagedata">Collection - metadata info to stoe in database.</param>
    ''' <remarks></remarks>
    Public Sub UpdateMetadataTypeByID(ByVal pagedata As Collection)
        Try

            EkContentRef.UpdateMetadataTypeByID(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Add a new type of metadata to the database.
    ''' </summary>
    ''' <param name="pagedata">Collection - metadata info to stoe in database.</param>
    ''' <remarks></remarks>
    Public Sub AddMetaDataType(ByVal pagedata As Collection)
        Try
            EkContentRef.AddMetadataType(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Adds metadata to the database.
    ''' </summary>
    ''' <param name="metaDataItem">ContentMetaData object to add.  Sets typeID after creating it in the database.</param>
    ''' <remarks></remarks>
    Public Sub AddMetaDataType(ByRef metaDataItem As ContentMetaData)

        ' This collection is built outside the Try, so a Nothing item or a failed Add here is
        ' not passed to EkException.ThrowException. MetaDisplay and ObjectType, which
        ' GetMetadataTypeByID reads, are not sent.
        Dim metaDataCollection As New Collection
        metaDataCollection.Add(metaDataItem.TypeId, "MetaTypeID")
        metaDataCollection.Add(metaDataItem.TypeName, "MetaTypeName")
        metaDataCollection.Add(metaDataItem.Title, "MetaNameTitle")
        metaDataCollection.Add(metaDataItem.TagType, "MetaTagType")
        metaDataCollection.Add(metaDataItem.DefaultText, "MetaDefault")
        metaDataCollection.Add(metaDataItem.SelectableText, "MetaSelectableText")
        metaDataCollection.Add(metaDataItem.Required, "MetaRequired")
        metaDataCollection.Add(metaDataItem.Editable, "MetaEditable")
        metaDataCollection.Add(metaDataItem.Separator, "MetaSeparator")
        metaDataCollection.Add(metaDataItem.RemoveDuplicate, "MetaRemoveDuplicates")
        metaDataCollection.Add(metaDataItem.IsSelectableOnly, "SelectableOnly")
        metaDataCollection.Add(metaDataItem.AllowMulti, "AllowMulti")
        metaDataCollection.Add(metaDataItem.CaseSensitive, "MetaCaseSensitive")
        metaDataCollection.Add(metaDataItem.SearchAllowed, "MetaAllowSearch")
        metaDataCollection.Add(metaDataItem.MetaDisplayEE, "MetaDisplayEE")
        metaDataCollection.Add(metaDataItem.Language, "MetaLanguage")

        Try
            ' This follows the same convention as library items. The new id is copied back
            ' into the ByRef item from MetaTypeID only when the call returns False.
            If (EkContentRef.AddMetadataType(metaDataCollection) = False) Then
                If (EkFunctions.DoesKeyExist(metaDataCollection, "MetaTypeID")) Then

                    metaDataItem.TypeId = metaDataCollection("MetaTypeID")

                End If
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the metadata specified, if possible.
    ''' </summary>
    ''' <param name="Id">Long - id of metadata to delete.</param>
    ''' <remarks></remarks>
    Public Sub DeleteMetadataType(ByVal Id As Long)
        Try

            EkContentRef.DeleteMetadataType(Id)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Determines if the collection contains the key. 
    ''' </summary>
    ''' <param name="collectionObject">Collection - collection to check for key.</param>
    ''' <param name="keyName">String - key name to check for.</param>
    ''' <returns>Returns True if specified key exists in the collection, False otherwise.</returns>
    ''' <remarks></remarks>
    Public Function DoesColKeyExist(ByRef collectionObject As Collection, ByRef keyName As String) As Boolean
        Dim result As Boolean = EkFunctions.DoesKeyExist(collectionObject, keyName)

        Return result
    End Function
End Class
