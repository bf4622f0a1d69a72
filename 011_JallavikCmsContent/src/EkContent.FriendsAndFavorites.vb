' Gives EkContent a facade over friend, favorite, favorite-link, workspace-share and taxonomy
' operations, plus taxonomy custom fields and file handling for image assets. Most public methods
' build a fresh EkContentRW from the shared m_RequestInfo on each call, forward their arguments,
' and pass any exception to EkException.ThrowException. The taxonomy custom-field methods go
' through the ICustomProperty and ICustomPropertyObject managers from ObjectFactory instead. They
' pair a per-language field definition with a per-taxonomy value binding and convert between
' CMSDataType and CustomPropertyItemDataType. The asset methods use GetAssetImageFilePath to turn
' a content item's asset file name into a physical path, then rotate, copy or move the image, its
' thumbnail and its orig_ backup through the storage client.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Core.CustomProperty

Partial Public Class EkContent
    Implements IPermission

#Region "Friends/Favorites Management"

    ''' <summary>
    ''' Delete friend mapped for taxonomy by friend userId
    ''' </summary>
    ''' <param name="taxonomyId">primary key for taxonomy record</param>
    ''' <param name="userId">best connection's userid from the friends table</param>
    Public Sub DeleteFriendMappingForTaxonomy(ByVal taxonomyId As Long, ByVal userId As Long)
        ' The friend and favorite wrappers all follow this shape. A new EkContentRW is built per
        ' call from m_RequestInfo, so no data-layer object is kept between calls, and any
        ' exception is handed to EkException.ThrowException.
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            dataIO.DeleteFriendMappingForTaxonomy(taxonomyId, userId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteFriendForUser(ByVal FriendId As Long, ByVal UserId As Long)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The data layer takes the user first and the friend second, the reverse of this
            ' method's parameters. DeleteFriendForUser(7, 3) therefore removes friend 7 from user
            ' 3.
            dataIO.DeleteFriendForUser(UserId, FriendId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteSelectedFriendForUser(ByVal FriendId As Long, ByVal UserId As Long)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The user and friend are swapped into data-layer order here as well, just as in
            ' DeleteFriendForUser.
            dataIO.DeleteSelectedFriendForUser(UserId, FriendId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub MoveFriend(ByVal DirectoryId As Long, ByVal UserId As Long, ByVal FriendId As Long)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Arguments keep their order here, unlike the delete wrappers, which swap user and
            ' friend.
            dataIO.MoveFriend(DirectoryId, UserId, FriendId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteFavoritesForUser(ByVal ContentId As Long, ByVal UserId As Long)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' ContentId comes first in the signature but second in the data-layer call, which
            ' takes the user and then the content.
            dataIO.DeleteFavoritesForUser(UserId, ContentId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Function IsFriendForUser(ByVal UserId As Long, ByVal FriendId As Long) As Boolean
        ' False remains the result only if EkException.ThrowException returns without throwing; on
        ' success the data layer's answer replaces it.
        Dim returnValue As Boolean = False
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.IsFriendForUser(UserId, FriendId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (returnValue)
    End Function

    Public Function GetFriendStatus(ByVal UserId As Long, ByVal FriendId As Long) As Jallavik.Cms.Common.EkEnumeration.FriendStatus
        ' Left unassigned, so if the exception handler returns instead of throwing, the caller
        ' gets the enumeration's default value.
        Dim returnValue As EkEnumeration.FriendStatus
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.GetFriendStatus(UserId, FriendId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    Public Function IsSelectedFriendForUser(ByVal UserId As Long, ByVal FriendId As Long) As Boolean
        Dim returnValue As Boolean = False
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Answered by its own data-layer query, separate from IsFriendForUser, matching the
            ' separate DeleteSelectedFriendForUser path.
            returnValue = dataIO.IsSelectedFriendForUser(UserId, FriendId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (returnValue)
    End Function

    Public Function IsFavoriteForUser(ByVal UserId As Long, ByVal FavoriteId As Long) As Boolean
        Dim returnValue As Boolean = False
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.IsFavoriteForUser(UserId, FavoriteId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (returnValue)
    End Function

    Public Function GetFavoriteId(ByVal favoriteName As String, ByVal favoriteUri As String, ByVal userId As Long) As Long
        ' Zero stays the result only when the exception handler returns. Otherwise the data layer
        ' resolves the id from the name, URI and user together.
        Dim returnValue As Long = 0
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.GetFavoriteId(favoriteName, favoriteUri, userId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    Public Sub SetWorkSpaceShare(ByVal Id As Long, ByVal Type As Jallavik.Cms.Common.EkEnumeration.WorkSpace, ByVal param As List(Of String))
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The param list is handed over as is. SetWorkSpaceShare and GetWorkSpaceShare both
            ' key on the same Id and WorkSpace Type pair.
            dataIO.SetWorkSpaceShare(Id, Type, param)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Function GetWorkSpaceShare(ByVal Id As Long, ByVal Type As Jallavik.Cms.Common.EkEnumeration.WorkSpace) As List(Of String)
        ' Starts as an empty list, so a returning exception handler still leaves a non-null
        ' result; a successful call replaces it with the data layer's list.
        Dim returnValue As List(Of String) = New List(Of String)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.GetWorkSpaceShare(Id, Type)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

#End Region

#Region "Taxonomy Management"

    ''' <summary>
    ''' Maps Date to DateTime, Number to WholeNumber and YesNo to YesNo; any other input leaves
    ''' cmsDataType at the enumeration's default. Because the reverse function sends both
    ''' FloatingPoint and WholeNumber to Number, a FloatingPoint type passed through both functions
    ''' comes back as WholeNumber.
    ''' </summary>
    Private Shared Function ConvertCPDataTypeToCmsDataType(ByVal cpDataType As EkEnumeration.CustomPropertyItemDataType) As EkEnumeration.CMSDataType
        Dim cmsDataType As EkEnumeration.CMSDataType

        If (cpDataType = EkEnumeration.CustomPropertyItemDataType.Date) Then
            cmsDataType = EkEnumeration.CMSDataType.DateTime
        ElseIf (cpDataType = EkEnumeration.CustomPropertyItemDataType.Number) Then
            cmsDataType = EkEnumeration.CMSDataType.WholeNumber
        ElseIf (cpDataType = EkEnumeration.CustomPropertyItemDataType.YesNo) Then
            cmsDataType = EkEnumeration.CMSDataType.YesNo
        End If
        Return cmsDataType
    End Function

    ''' <summary>
    ''' This mapping is many-to-one, since FloatingPoint and WholeNumber both become Number. CMS
    ''' types other than DateTime, FloatingPoint, WholeNumber and YesNo leave cpDataType at the
    ''' enumeration's default.
    ''' </summary>
    Private Shared Function Convert_CMS_to_CP_DataType(ByVal cmsDataType As EkEnumeration.CMSDataType) As EkEnumeration.CustomPropertyItemDataType

        Dim cpDataType As EkEnumeration.CustomPropertyItemDataType
        If cmsDataType = EkEnumeration.CMSDataType.DateTime Then
            cpDataType = EkEnumeration.CustomPropertyItemDataType.Date
        ElseIf cmsDataType = EkEnumeration.CMSDataType.FloatingPoint Or cmsDataType = EkEnumeration.CMSDataType.WholeNumber Then
            cpDataType = EkEnumeration.CustomPropertyItemDataType.Number
        ElseIf cmsDataType = EkEnumeration.CMSDataType.YesNo Then
            cpDataType = EkEnumeration.CustomPropertyItemDataType.YesNo
        End If

        Return cpDataType
    End Function

    ''' <summary>
    ''' Use Jallavik.Cms.Core.CustomProperty.Add method instead
    ''' </summary>
    <Obsolete("This method has been depricated and will be removed in the next release. Please use Jallavik.Cms.Framework.Core.CustomProperty.CustomPropertyObject.Add method instead")>
    Public Sub AddTaxonomyCustomField(ByVal TaxonomyId As Long, ByVal TaxonomyLanguageId As Integer, ByVal FieldName As String, ByVal FieldType As Jallavik.Cms.Common.EkEnumeration.CMSDataType, ByVal FieldValue As String)
        ' The field definition is keyed by name, item type, the Taxonomy object type and the
        ' language. It is created before the per-taxonomy binding because the binding copies its
        ' PropertyId.
        Dim tempCustomProperty As CustomPropertyData = New CustomPropertyData(FieldName, Convert_CMS_to_CP_DataType(FieldType), Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy, TaxonomyLanguageId)
        Dim tempCustomPropertyObject As CustomPropertyObjectData = New CustomPropertyObjectData()
        Dim manager As ICustomProperty = ObjectFactory.GetCustomProperty(m_RequestInfo)
        Dim managerCustomPropObject As ICustomPropertyObject = ObjectFactory.GetCustomPropertyObject(m_RequestInfo)

        tempCustomProperty.IsEditable = True
        tempCustomProperty.IsEnabled = True

        ' The binding reads PropertyId from tempCustomProperty only after this Add. Setting up the
        ' binding before it would copy the id the definition had before being stored.
        manager.Add(tempCustomProperty)

        tempCustomPropertyObject.ObjectId = TaxonomyId
        tempCustomPropertyObject.LanguageId = TaxonomyLanguageId
        tempCustomPropertyObject.PropertyId = tempCustomProperty.PropertyId
        tempCustomPropertyObject.CmsObjectType = Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy
        tempCustomPropertyObject.PropertyDataType = Convert_CMS_to_CP_DataType(FieldType)
        tempCustomPropertyObject.IsEnabled = True
        tempCustomPropertyObject.IsEditable = True
        ' The string value is turned into a typed object first. YesNo and any type that is not a
        ' date or number are stored as the original string.
        tempCustomPropertyObject.AddItem(ConvertSafeType(FieldValue, FieldType))
        managerCustomPropObject.Add(tempCustomPropertyObject)
    End Sub
    ''' <summary>
    ''' Parses FieldValue by CMS type using the Convert class under the current culture. For
    ''' example, "42" with WholeNumber gives 42 as a Long, while "4.2" with WholeNumber raises a
    ''' FormatException. A Nothing value yields DateTime.MinValue, 0.0 or 0 for the three parsed
    ''' types, and every other type, YesNo included, returns the string unchanged.
    ''' </summary>
    Private Function ConvertSafeType(ByVal FieldValue As String, ByVal FieldType As Jallavik.Cms.Common.EkEnumeration.CMSDataType) As Object
        If FieldType = EkEnumeration.CMSDataType.DateTime Then
            Return Convert.ToDateTime(FieldValue)
        ElseIf FieldType = EkEnumeration.CMSDataType.FloatingPoint Then
            Return Convert.ToDouble(FieldValue)
        ElseIf FieldType = EkEnumeration.CMSDataType.WholeNumber Then
            Return Convert.ToInt64(FieldValue)
        Else
            Return FieldValue
        End If
    End Function

    ''' <summary>
    ''' Use Jallavik.Cms.Core.CustomProperty.Update method instead
    ''' </summary>
    <Obsolete("This method has been depricated and will be removed in the next release. Please use Jallavik.Cms.Framework.Core.CustomProperty.CustomPropertyObject.Update method instead")>
    Public Sub UpdateTaxonomyCustomField(ByVal TaxonomyId As Long, ByVal TaxonomyLanguageId As Integer, ByVal FieldName As String, ByVal FieldType As Jallavik.Cms.Common.EkEnumeration.CMSDataType, ByVal FieldValue As String)
        Dim managerCustomProp As ICustomProperty = ObjectFactory.GetCustomProperty(m_RequestInfo)
        ' The definition is found by name, language and the Taxonomy object type. This method
        ' therefore cannot rename a field: PropertyName is set back to the same FieldName.
        Dim newCP As CustomPropertyData = managerCustomProp.GetItem(FieldName, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy)
        newCP.PropertyName = FieldName
        ' The definition was looked up without a taxonomy id, so the data-type change applies to
        ' the definition itself, not only to TaxonomyId's value.
        newCP.PropertyDataType = Convert_CMS_to_CP_DataType(FieldType)
        managerCustomProp.Update(newCP)

        Dim managerCustomPropObject As ICustomPropertyObject = ObjectFactory.GetCustomPropertyObject(m_RequestInfo)
        Dim newCPO As CustomPropertyObjectData = managerCustomPropObject.GetItem(TaxonomyId, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy, newCP.PropertyId)
        ' Clearing before adding keeps the binding at exactly one item, the form that
        ' GetAllTaxonomyCustomFields and GetTaxonomyCustomField read through Items(0).
        newCPO.Items.Clear()
        newCPO.AddItem(ConvertSafeType(FieldValue, FieldType))
        managerCustomPropObject.Update(newCPO)
    End Sub

    ''' <summary>
    ''' Use Jallavik.Cms.Core.CustomProperty.Delete method instead
    ''' </summary>
    <Obsolete("This method has been depricated and will be removed in the next release. Please use Jallavik.Cms.Framework.Core.CustomProperty.CustomPropertyObject.Delete method instead")>
    Public Sub DeleteTaxonomyCustomField(ByVal TaxonomyId As Long, ByVal TaxonomyLanguageId As Integer, ByVal FieldName As String)
        Dim managerCPO As ICustomProperty = ObjectFactory.GetCustomProperty(m_RequestInfo)
        ' Lookup is by name and language, as in the update path; the resulting PropertyId keys
        ' both deletes below.
        Dim singleCP As CustomPropertyData = managerCPO.GetItem(FieldName, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy)
        Dim managerCustomList As ICustomPropertyObject = ObjectFactory.GetCustomPropertyObject(m_RequestInfo)
        ' The taxonomy's value binding is removed first. The definition is then removed for this
        ' language, and it is keyed only by PropertyId and language, not by TaxonomyId.
        managerCustomList.Delete(TaxonomyId, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy, singleCP.PropertyId)
        managerCPO.Delete(singleCP.PropertyId, TaxonomyLanguageId)
    End Sub

    ''' <summary>
    ''' Use Jallavik.Cms.Core.CustomProperty.GetList method instead
    ''' </summary>
    <Obsolete("This method has been depricated and will be removed in the next release. Please use Jallavik.Cms.Framework.Core.CustomProperty.CustomPropertyObject.GetList method instead")>
    Public Function GetAllTaxonomyCustomFields(ByVal TaxonomyId As Long, ByVal TaxonomyLanguageId As Integer) As TaxonomyCustomFieldsData()
        Dim temp As New List(Of TaxonomyCustomFieldsData)()
        ' A default PagingInfo is passed, so paging follows its defaults. An empty list yields an
        ' empty array.
        Dim customList As List(Of CustomPropertyObjectData) = ObjectFactory.GetCustomPropertyObject(m_RequestInfo).GetList(TaxonomyId, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy, New PagingInfo())
        For Each item As CustomPropertyObjectData In customList
            Dim tcf As New TaxonomyCustomFieldsData()
            tcf.FieldName = item.PropertyName
            tcf.FieldType = item.PropertyDataType
            ' Only the first item of each binding is read, and CType casts it to String, so a date
            ' or number comes back as its string form. The add and update paths store one item per
            ' binding.
            tcf.FieldValue = CType(item.Items(0).PropertyValue, String)
            temp.Add(tcf)
        Next
        Return temp.ToArray
    End Function

    ''' <summary>
    ''' Use Jallavik.Cms.Core.CustomProperty.GetItem method instead
    ''' </summary>
    <Obsolete("This method has been depricated and will be removed in the next release. Please use Jallavik.Cms.Framework.Core.CustomProperty.CustomPropertyObject.GetItem method instead")>
    Public Function GetTaxonomyCustomField(ByVal TaxonomyId As Long, ByVal TaxonomyLanguageId As Integer, ByVal FieldName As String) As TaxonomyCustomFieldsData
        Dim singlefield As New TaxonomyCustomFieldsData()
        ' Two lookups are chained. The definition found by name and language gives the PropertyId,
        ' which then selects this taxonomy's binding.
        Dim singleCP As CustomPropertyData = ObjectFactory.GetCustomProperty(m_RequestInfo).GetItem(FieldName, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy)
        Dim singleCPo As CustomPropertyObjectData = ObjectFactory.GetCustomPropertyObject(m_RequestInfo).GetItem(TaxonomyId, TaxonomyLanguageId, Jallavik.Cms.Common.EkEnumeration.CustomPropertyObjectType.Taxonomy, singleCP.PropertyId)
        singlefield.FieldName = singleCPo.PropertyName
        singlefield.FieldType = singleCPo.PropertyDataType
        singlefield.FieldValue = CType(singleCPo.Items(0).PropertyValue, String)
        Return (singlefield)
    End Function

    ''' <summary>
    ''' Both overloads send an id, the language and the type to the same data-layer query. The path
    ''' overload first resolves TaxonomyPath to an id with GetTaxonomyIdByPath for the same
    ''' TaxonomyType.
    ''' </summary>
    Public Function GetTaxonomyRecursiveToParent(ByVal TaxonomyId As Long, ByVal TaxonomyLanguageId As Integer, ByVal TaxonomyType As Integer) As Jallavik.Cms.TaxonomyBaseData()
        Dim returnValue As TaxonomyBaseData()
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.GetTaxonomyRecursiveToParent(TaxonomyId, TaxonomyLanguageId, TaxonomyType)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Nothing is the result whenever the exception handler returns, so callers must allow
            ' a null array.
            returnValue = Nothing
        End Try
        Return returnValue
    End Function

    Public Function GetTaxonomyRecursiveToParent(ByVal TaxonomyPath As String, ByVal TaxonomyLanguageId As Integer, ByVal TaxonomyType As Integer) As Jallavik.Cms.TaxonomyBaseData()
        Dim returnValue As TaxonomyBaseData()
        Try
            Dim taxonomyId As Long = GetTaxonomyIdByPath(TaxonomyPath, TaxonomyType)
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.GetTaxonomyRecursiveToParent(taxonomyId, TaxonomyLanguageId, TaxonomyType)
        Catch ex As Exception
            EkException.ThrowException(ex)
            returnValue = Nothing
        End Try
        Return returnValue
    End Function

    Public Function GetFriendsCount(ByVal userId As Long) As Integer
        Dim returnValue As Integer = 0
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' The count comes straight from the data layer; zero remains only when the exception
            ' handler returns.
            returnValue = dataIO.GetFriendsCount(userId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    Public Function GetFavoritesCount(ByVal userId As Long) As Integer
        Dim returnValue As Integer = 0
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            ' Counted the same way as GetFriendsCount, through the data layer's favorites query.
            returnValue = dataIO.GetFavoritesCount(userId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    Public Function LoadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
        Dim dataIO As EkContentRW = Nothing
        Dim returnValue As TaxonomyData = Nothing
        Dim originalId As Long = Nothing
        Try
            'backup the original request since we are going to update taxonomy id with categories & parent categories in data io method
            originalId = request.TaxonomyId
            dataIO = New EkContentRW(m_RequestInfo)
            ' The data layer rewrites the request's id while it works. The restore below sits
            ' inside the Try after this call, so if the call fails, the request keeps whatever id
            ' the data layer last wrote.
            returnValue = dataIO.LoadTaxonomy(request)
            'assign original before leaving load state.
            request.TaxonomyId = originalId
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Same backup and restore of TaxonomyId as the TaxonomyRequest overload, applied to a
    ''' workspace group request.
    ''' </summary>
    Public Function LoadTaxonomy(ByRef request As WorkSpaceGroupRequest) As TaxonomyData
        Dim dataIO As EkContentRW = Nothing
        Dim returnValue As TaxonomyData = Nothing
        Dim originalId As Long = Nothing
        Try
            'backup the original request since we are going to update taxonomy id with categories & parent categories in data io method
            originalId = request.TaxonomyId
            dataIO = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.LoadTaxonomy(request)
            'assign original before leaving load state.
            request.TaxonomyId = originalId
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    Public Function LoadTaxonomy(ByRef request As WorkSpaceUserRequest) As TaxonomyData
        Dim dataIO As EkContentRW = Nothing
        Dim returnValue As TaxonomyData = Nothing
        Dim originalId As Long = Nothing
        Try
            'backup the original request since we are going to update taxonomy id with categories & parent categories in data io method
            originalId = request.TaxonomyId
            dataIO = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.LoadTaxonomy(request)
            'assign original before leaving load state.
            request.TaxonomyId = originalId
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' DirectoryId is the field saved and restored in this overload, since this request type
    ''' carries no TaxonomyId.
    ''' </summary>
    Public Function LoadTaxonomy(ByRef request As DirectoryContentRequest) As TaxonomyData
        Dim dataIO As EkContentRW = Nothing
        Dim returnValue As TaxonomyData = Nothing
        Dim originalId As Long = Nothing
        Try
            'backup the original request since we are going to update taxonomy id with categories & parent categories in data io method
            originalId = request.DirectoryId
            dataIO = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.LoadTaxonomy(request)
            'assign original before leaving load state.
            request.DirectoryId = originalId
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the mapped categories and, through the ByRef categorypath, the category path, both
    ''' read from one EkContentRW. typeId is narrowed with CInt, so a value outside the Integer
    ''' range raises an OverflowException. If the first call fails, categorypath keeps the caller's
    ''' value.
    ''' </summary>
    Public Function GetMapCategory(ByVal categoryid As Long, ByVal typeId As Long, ByRef categorypath As String) As MapCategoryData()
        Dim iplib As EkContentRW = Nothing
        Dim MapCatResult() As MapCategoryData = Nothing
        Try
            iplib = New EkContentRW(m_RequestInfo)
            MapCatResult = iplib.GetMapCategory(categoryid, CInt(typeId))
            categorypath = iplib.GetPathByCatId(categoryid, CInt(typeId))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return MapCatResult
    End Function

#End Region

#Region "Assets "
    ''' <summary>
    ''' Rotates the stored image and its thumbnail by the same angle so they stay in step. The
    ''' thumbnail path is derived from the image path rather than looked up separately.
    ''' </summary>
    Public Sub RotateAssetImage(ByVal contentid As Long, ByVal angle As Integer)

        Dim imagefilepath As String = GetAssetImageFilePath(contentid)
        Dim ThumbnailFilePath As String = EkFunctions.GetThumbnailForContent(imagefilepath)

        Dim imageResizer As ImageGalleryInterop.CImageResizerClass = New ImageGalleryInterop.CImageResizerClass
        imageResizer.RotateImageFile(imagefilepath, angle)
        imageResizer.RotateImageFile(ThumbnailFilePath, angle)

    End Sub
    Friend Function GetAssetImageFilePath(ByVal contentid As Long) As String

        ' Loads the content item with the second argument False and takes its asset file name.
        ' Missing asset info or an empty name gives "".
        Dim contentdata As ContentBase = LoadContent(contentid, False)
        Dim imagefilepath As String = ""

        If contentdata.AssetInfo IsNot Nothing Then

            imagefilepath = contentdata.AssetInfo.FileName

            If imagefilepath <> "" Then

                ' The file name holds a full URL. If "://" sits at position 5, the search for "/"
                ' starts at 8, past both slashes, and finds the slash after the host. Mid then
                ' keeps the path from that slash on. With no "://", InStr gives 0 and the search
                ' starts at 3.
                Dim foundlocation As Integer = InStr(imagefilepath, "://")
                imagefilepath = Mid(imagefilepath, InStr(foundlocation + 3, imagefilepath, "/"))

                ' Only paths under the site root, compared case-insensitively, are mapped to disk;
                ' any other path is returned as a URL path. For SitePath "/site/" and path
                ' "/site/uploads/a.jpg", Mid from 7 gives "uploads/a.jpg", which becomes
                ' PhysicalSitePath followed by "uploads\a.jpg".
                If imagefilepath.ToLower.StartsWith(m_RequestInfo.SitePath.ToLower) Then

                    imagefilepath = Mid(imagefilepath, Len(m_RequestInfo.SitePath) + 1)
                    imagefilepath = m_RequestInfo.PhysicalSitePath & Replace(imagefilepath, "/", "\")

                End If

            End If

        End If

        Return imagefilepath

    End Function
    ''' <summary>
    ''' Builds the backup name by prefixing the file name with orig_, so "img\a.jpg" becomes
    ''' "img\orig_a.jpg". A path with no file-name part returns "".
    ''' </summary>
    Private Function GetOrigImageFilePath(ByVal imagefilepath As String) As String

        Dim fn As String = System.IO.Path.GetFileName(imagefilepath)
        Dim origpath As String = ""

        If fn <> "" Then
            origpath = imagefilepath.Replace(fn, "orig_" & fn)
        Else
            origpath = fn
        End If

        Return origpath

    End Function
    ''' <summary>
    ''' Copies an old content item's image and thumbnail onto a new content item, keeping the new
    ''' item's own image as its orig_ backup.
    ''' </summary>
    Public Sub CopyAssetImageThumbnail(ByVal oldcontentid As Long, ByVal newcontentid As Long)

        Dim oldimagefilepath As String = GetAssetImageFilePath(oldcontentid)
        Dim oldthumbnailimagefilepath As String = EkFunctions.GetThumbnailForContent(oldimagefilepath)

        ' Nothing happens unless the old thumbnail exists, so a missing thumbnail leaves the new
        ' item's files untouched.
        If Not IsNothing(oldthumbnailimagefilepath) AndAlso oldthumbnailimagefilepath <> "" AndAlso _
            Jallavik.Storage.StorageClient.Context.File.Exists(oldthumbnailimagefilepath) Then

            Dim newimagefilepath As String = GetAssetImageFilePath(newcontentid)
            Dim newthumbnailimagefilepath As String = EkFunctions.GetThumbnailForContent(newimagefilepath)
            Dim neworiginalfilepath As String = GetOrigImageFilePath(newimagefilepath)

            ' An earlier orig_ backup of the new image is removed first, so the move below can
            ' place the current image under that name.
            If Jallavik.Storage.StorageClient.Context.File.Exists(neworiginalfilepath) Then
                Jallavik.Storage.StorageClient.Context.File.Delete(neworiginalfilepath)
            End If

            Dim fn As String = ""

            fn = System.IO.Path.GetFileName(newimagefilepath)

            Try
                ' The new image is moved aside to its orig_ name before the old image is copied
                ' onto its path, so the copy does not overwrite it.
                Jallavik.Storage.StorageClient.Context.File.Move(newimagefilepath, newimagefilepath.Replace(fn, "orig_" & fn))
                Jallavik.Storage.StorageClient.Context.File.Copy(oldimagefilepath, newimagefilepath, True)


                If Jallavik.Storage.StorageClient.Context.File.Exists(newthumbnailimagefilepath) Then
                    Jallavik.Storage.StorageClient.Context.File.Delete(newthumbnailimagefilepath)
                End If
                ' The thumbnail is replaced last, after any existing one at the new path is
                ' deleted.
                Jallavik.Storage.StorageClient.Context.File.Copy(oldthumbnailimagefilepath, newthumbnailimagefilepath, True)
            Catch ex As Exception
                ' Any failure in these steps is logged as a warning and swallowed. Steps already
                ' done are not undone, so the new image may already sit under its orig_ name.
                EkException.WriteToEventLog("Thumbnail not generated since content awaiting Approval", EventLogEntryType.Warning)
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Moves an image, given by path, and its thumbnail onto the new content item's paths, then
    ''' removes the old image, its orig_ backup and its thumbnail. Unlike CopyAssetImageThumbnail,
    ''' this overwrites the new item's own image instead of keeping it as orig_.
    ''' </summary>
    Public Sub MoveAssetImageThumbnail(ByVal oldimagefilepath As String, ByVal newcontentid As Long)

        Dim oldthumbnailimagefilepath As String = EkFunctions.GetThumbnailForContent(oldimagefilepath)

        ' As in the copy, the old thumbnail's existence gates the whole move.
        If Jallavik.Storage.StorageClient.Context.File.Exists(oldthumbnailimagefilepath) Then

            Dim newimagefilepath As String = GetAssetImageFilePath(newcontentid)
            Dim newthumbnailimagefilepath As String = EkFunctions.GetThumbnailForContent(newimagefilepath)

            If Jallavik.Storage.StorageClient.Context.File.Exists(newthumbnailimagefilepath) Then
                Jallavik.Storage.StorageClient.Context.File.Delete(newthumbnailimagefilepath)
            End If

            Try
                Jallavik.Storage.StorageClient.Context.File.Copy(oldthumbnailimagefilepath, newthumbnailimagefilepath, True)
                If Jallavik.Storage.StorageClient.Context.File.Exists(newimagefilepath) Then
                    Jallavik.Storage.StorageClient.Context.File.Delete(newimagefilepath)
                End If
                Jallavik.Storage.StorageClient.Context.File.Copy(oldimagefilepath, newimagefilepath, True)
            Catch ex As Exception
                EkException.WriteToEventLog("Thumbnail not generated since content awaiting Approval", EventLogEntryType.Warning)
                ' Returning here skips the deletes below, so on failure the old files remain, and
                ' the new thumbnail path may already hold the copied thumbnail.
                Return
            End Try
            ' These deletes sit outside the Try and run only when the copies above
            ' succeeded.
            If Jallavik.Storage.StorageClient.Context.File.Exists(oldimagefilepath) Then
                Jallavik.Storage.StorageClient.Context.File.Delete(oldimagefilepath)
            End If
            ' The old image's orig_ backup is named the same way CopyAssetImageThumbnail names it,
            ' through GetOrigImageFilePath.
            Dim origpath2delete As String = GetOrigImageFilePath(oldimagefilepath)

            If Jallavik.Storage.StorageClient.Context.File.Exists(origpath2delete) Then
                Jallavik.Storage.StorageClient.Context.File.Delete(origpath2delete)
            End If
            If Jallavik.Storage.StorageClient.Context.File.Exists(oldthumbnailimagefilepath) Then
                Jallavik.Storage.StorageClient.Context.File.Delete(oldthumbnailimagefilepath)
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Returns the new favorite link's id from the data layer, or 0 when the exception handler
    ''' returns. The directory id and language are passed along with the link's name, URI and
    ''' description.
    ''' </summary>
    Public Function AddFavoriteLink(ByVal userId As Long, ByVal directoryId As Long, ByVal directoryLanguage As Integer, ByVal uriName As String, ByVal Uri As String, ByVal uriDescription As String) As Long
        Dim returnValue As Long = 0

        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            returnValue = dataIO.AddFavoriteLink(userId, directoryId, directoryLanguage, uriName, Uri, uriDescription)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' The link is addressed by favoriteId together with userId, which the data layer receives
    ''' alongside the new name, URI and description.
    ''' </summary>
    Public Sub UpdateFavoriteLink(ByVal favoriteId As Long, ByVal userId As Long, ByVal uriName As String, ByVal Uri As String, ByVal uriDescription As String)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            dataIO.UpdateFavoriteLink(favoriteId, userId, uriName, Uri, uriDescription)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the favorite id is passed; no user id reaches the data layer for this delete.
    ''' </summary>
    Public Sub DeleteFavoriteLink(ByVal favoriteId As Long)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            dataIO.DeleteFavoriteLink(favoriteId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The favorite id, the source directory and the destination directory are passed to the data
    ''' layer in that order.
    ''' </summary>
    Public Sub MoveFavoriteLink(ByVal favoriteId As Long, ByVal sourceDir As Long, ByVal destinationDir As Long)
        Try
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            dataIO.MoveFavoriteLink(favoriteId, sourceDir, destinationDir)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

End Class
