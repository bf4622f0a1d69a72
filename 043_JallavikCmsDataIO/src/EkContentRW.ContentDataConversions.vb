' Converts content items between ContentData objects and VB Collections addressed by string keys,
' in both directions. ConvertContentDataToCollection copies the item's properties into a new
' Collection, ConvertCollectionToContentData reads back whichever keys are present, and
' PopulateExistingCollectionFromContentData refreshes a chosen set of keys in a caller's
' Collection in place. ConvertContentMetadataToCollection serves the in-place path by flattening
' metadata into positional rows. The key names are the contract between these methods and their
' callers, so renaming a key means changing it in every method that reads or writes it. Several
' keys do not match property names, for example Html is stored as ContentHtml and Id as ContentID.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports System.Collections.Generic
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework.Settings.Display

#End Region

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "special parts not using standard template"

#Region "ConvertContentDataToCollection"
    ''' <summary>
    ''' Builds a fresh Collection with one keyed entry per property; Collection.Add throws on a
    ''' repeated key, so each key here must stay distinct. Nothing values are stored as Nothing
    ''' items. The data argument is not reassigned, and a Nothing argument fails on the first
    ''' property read.
    ''' </summary>
    Public Function ConvertContentDataToCollection(ByRef data As ContentData) As Collection
        Dim cCol As New Collection
        'Normal fields
        cCol.Add(data.AssetData, "AssetData")
        cCol.Add(data.Comment, "Comment")
        cCol.Add(data.GoLive, "GoLive")
        cCol.Add(data.Html, "ContentHtml")
        ' GoLive and EndDate are copied as stored here, while
        ' PopulateExistingCollectionFromContentData prefers GoLiveDate and ExpireDate under the
        ' same keys.
        cCol.Add(data.LastEditDate, "LastEditDate")
        cCol.Add(data.EndDate, "EndDate")
        cCol.Add(data.EndDateAction, "EndDateAction")
        cCol.Add(data.ManualAlias, "ManualAlias")
        ' Html is stored a second time under SearchText. When read back, SearchText is applied
        ' after ContentHtml, so both keys must carry the same text for a round trip to keep it.
        cCol.Add(data.Html, "SearchText")
        cCol.Add(data.Title, "ContentTitle")
        cCol.Add(data.MediaText, "MediaText")
        cCol.Add(data.Approver, "Approver")
        cCol.Add(data.ApprovalMethod, "ApprovalMethod")
        cCol.Add(data.ContType, "ContentType")
        cCol.Add(data.DateCreated, "DateCreated")
        cCol.Add(data.DisplayDateCreated, "DisplayDateCreated")
        cCol.Add(data.DisplayEndDate, "DisplayEndDate")
        cCol.Add(data.DisplayGoLive, "DisplayGoLive")
        cCol.Add(data.DisplayLastEditDate, "DisplayLastEditDate")
        cCol.Add(data.EditorFirstName, "EditorFirstName")
        cCol.Add(data.EditorLastName, "EditorLastName")
        cCol.Add(data.EditorUserNames, "EditorUserNames")
        cCol.Add(data.FolderId, "FolderId")
        cCol.Add(data.FolderName, "FolderName")
        cCol.Add(data.HistoryId, "HistoryId")
        cCol.Add(data.HyperLink, "HyperLink")
        cCol.Add(data.Id, "ContentID")
        cCol.Add(data.InheritedFrom, "InheritedFrom")
        cCol.Add(data.IsInherited, "IsInherited")
        cCol.Add(data.IsMetaComplete, "IsMetaComplete")
        cCol.Add(data.IsPrivate, "IsPrivate")
        cCol.Add(data.IsPublished, "IsPublished")
        cCol.Add(data.IsSearchable, "IsSearchable")
        cCol.Add(data.IsXmlInherited, "IsXmlInherited")
        cCol.Add(data.LanguageDescription, "LanguageDescription")
        cCol.Add(data.LanguageId, "ContentLanguage")
        cCol.Add(data.LegacyData, "LegacyData")
        cCol.Add(data.ManualAliasId, "ManualAliasId")
        cCol.Add(data.MetaData, "MetaData")
        ' The reverse conversion also accepts FolderPath for this property, but a Path key is read
        ' later and therefore wins when both are present.
        cCol.Add(data.Path, "Path")
        cCol.Add(data.Permissions, "Permissions")
        cCol.Add(data.Quicklink, "Quicklink")
        cCol.Add(data.Status, "ContentStatus")
        cCol.Add(data.Teaser, "ContentTeaser")
        cCol.Add(data.TemplateConfiguration, "TemplateConfiguration")
        cCol.Add(data.Type, "Type")
        cCol.Add(data.Updates, "Updates")
        cCol.Add(data.XmlConfiguration, "XmlConfiguration")
        cCol.Add(data.XmlInheritedFrom, "XmlInheritedFrom")
        Return cCol
    End Function
#End Region

#Region "PopulateExistingCollectionFromContentData"
    ''' <summary>
    ''' Updates the caller's Collection in place; the object is passed by reference value, so
    ''' removals and additions are visible afterwards. Keys are removed before being re-added
    ''' because Collection.Add raises an error on an existing key. Every key in the list below is
    ''' present after the call even if it was absent before, and re-added keys move to the end,
    ''' which shifts any index-based access.
    ''' </summary>
    Public Sub PopulateExistingCollectionFromContentData(ByVal cCol As Collection, ByVal data As ContentData)
        'Special
        Dim metaCol As New Collection
        ' metaCol starts as an empty Collection, so with no metadata it stays empty rather than
        ' Nothing, and the check below still passes.
        If Not IsNothing(data.MetaData) Then
            metaCol = ConvertContentMetadataToCollection(data.MetaData, data.Id)
        End If
        ' ContentMetadata is only replaced, never created. When the key exists it is rebuilt from
        ' the metadata rows through pUpdateMetadataFix, even when those rows are empty.
        If Not IsNothing(metaCol) AndAlso EkFunctions.DoesKeyExist(cCol, "ContentMetadata") Then
            cCol.Remove("ContentMetadata")
            cCol.Add(pUpdateMetadataFix(metaCol, data.Id), "ContentMetadata")
        End If
        If EkFunctions.DoesKeyExist(cCol, "ContentHtml") Then
            cCol.Remove("ContentHtml")
        End If
        If EkFunctions.DoesKeyExist(cCol, "ContentTitle") Then
            cCol.Remove("ContentTitle")
        End If
        If EkFunctions.DoesKeyExist(cCol, "ContentTeaser") Then
            cCol.Remove("ContentTeaser")
        End If
        If EkFunctions.DoesKeyExist(cCol, "EditorFirstName") Then
            cCol.Remove("EditorFirstName")
        End If
        If EkFunctions.DoesKeyExist(cCol, "EditorLastName") Then
            cCol.Remove("EditorLastName")
        End If
        If EkFunctions.DoesKeyExist(cCol, "FolderId") Then
            cCol.Remove("FolderId")
        End If
        If EkFunctions.DoesKeyExist(cCol, "InheritedFrom") Then
            cCol.Remove("InheritedFrom")
        End If
        If EkFunctions.DoesKeyExist(cCol, "IsInherited") Then
            cCol.Remove("IsInherited")
        End If
        If EkFunctions.DoesKeyExist(cCol, "GoLive") Then
            cCol.Remove("GoLive")
        End If
        If EkFunctions.DoesKeyExist(cCol, "EndDate") Then
            cCol.Remove("EndDate")
        End If
        If EkFunctions.DoesKeyExist(cCol, "EndDateAction") Then
            cCol.Remove("EndDateAction")
        End If
        If EkFunctions.DoesKeyExist(cCol, "IsSearchable") Then
            cCol.Remove("IsSearchable")
        End If
        If EkFunctions.DoesKeyExist(cCol, "Comment") Then
            cCol.Remove("Comment")
        End If
        cCol.Add(data.Html, "ContentHtml")
        cCol.Add(data.Title, "ContentTitle")
        cCol.Add(data.Teaser, "ContentTeaser")
        cCol.Add(data.EditorFirstName, "EditorFirstName")
        cCol.Add(data.EditorLastName, "EditorLastName")
        cCol.Add(data.FolderId, "FolderId")
        cCol.Add(data.InheritedFrom, "InheritedFrom")
        cCol.Add(data.IsInherited, "IsInherited")
        ' The nullable GoLiveDate is preferred only when it has a value later than
        ' DateTime.MinValue. For example, an unset GoLiveDate falls back to the GoLive property.
        If data.GoLiveDate.HasValue AndAlso data.GoLiveDate > DateTime.MinValue Then
            cCol.Add(data.GoLiveDate, "GoLive")
        Else
            cCol.Add(data.GoLive, "GoLive")
        End If
        ' ExpireDate likewise wins only when later than DateTime.MinValue; otherwise the older
        ' EndDate value is stored.
        If data.ExpireDate > DateTime.MinValue Then
            cCol.Add(data.ExpireDate, "EndDate")
        Else
            cCol.Add(data.EndDate, "EndDate")
        End If
        ' The EndDateAction key is filled from EndDateActionType here, while
        ' ConvertContentDataToCollection fills it from EndDateAction.
        cCol.Add(data.EndDateActionType, "EndDateAction")
        cCol.Add(data.IsSearchable, "IsSearchable")
        cCol.Add(data.Comment, "Comment")
    End Sub
#End Region

#Region "ConvertCollectionToContentData"
    ''' <summary>
    ''' Starts from a default ContentData and assigns only the properties whose keys exist, so
    ''' absent keys leave defaults. Any exception in the body, such as Convert.ToInt64 on
    ''' non-numeric text, is caught and a new empty ContentData is returned, dropping everything
    ''' already read; callers therefore see failure and empty input the same way.
    ''' </summary>
    Public Function ConvertCollectionToContentData(ByRef contentObj As Collection) As ContentData
        Dim contentItem As New ContentData
        Try
            'Normal fields
            If EkFunctions.DoesKeyExist(contentObj, "ContentID") Then contentItem.Id = Convert.ToInt64(contentObj("ContentID"))
            If EkFunctions.DoesKeyExist(contentObj, "StyleSheet") Then contentItem.StyleSheet = contentObj("StyleSheet")
            If EkFunctions.DoesKeyExist(contentObj, "ContentTeaser") Then contentItem.Teaser = contentObj("ContentTeaser")
            'special
            If EkFunctions.DoesKeyExist(contentObj, "AssetData") AndAlso Not IsNothing(contentObj("AssetData")) Then
                Dim obj As AssetData
                obj = TryCast(contentObj("AssetData"), AssetData)
                If Not IsNothing(obj) Then
                    contentItem.AssetData = obj
                Else
                    contentItem.AssetData = New AssetData
                End If
            End If
            If EkFunctions.DoesKeyExist(contentObj, "Comment") Then contentItem.Comment = contentObj("Comment")
            If EkFunctions.DoesKeyExist(contentObj, "GoLive") Then
                ' Late-bound equality treats Nothing and values VB considers equal to Nothing,
                ' such as an empty string, alike; either clears both date properties.
                If contentObj("GoLive") = Nothing Then
                    contentItem.GoLive = Nothing
                    contentItem.GoLiveDate = Nothing
                Else
                    contentItem.GoLive = contentObj("GoLive")
                    ' GoLive keeps the raw value while GoLiveDate gets the parsed form from
                    ' EkFunctions.ReadDbDate.
                    contentItem.GoLiveDate = EkFunctions.ReadDbDate(contentObj("GoLive"))
                End If
            End If
            If EkFunctions.DoesKeyExist(contentObj, "ContentHtml") Then contentItem.Html = contentObj("ContentHtml")
            If EkFunctions.DoesKeyExist(contentObj, "LastEditDate") Then contentItem.LastEditDate = contentObj("LastEditDate")
            If EkFunctions.DoesKeyExist(contentObj, "EndDate") Then
                If contentObj("EndDate") = Nothing Then
                    contentItem.EndDate = Nothing
                    contentItem.ExpireDate = Nothing
                Else
                    contentItem.EndDate = contentObj("EndDate")
                    ' EndDate and ExpireDate follow the same raw-and-parsed pairing as GoLive and
                    ' GoLiveDate above.
                    contentItem.ExpireDate = EkFunctions.ReadDbDate(contentObj("EndDate"))
                End If
            End If
            If EkFunctions.DoesKeyExist(contentObj, "EndDateAction") Then contentItem.EndDateAction = Convert.ToInt32(contentObj("EndDateAction"))
            If EkFunctions.DoesKeyExist(contentObj, "ManualAlias") Then contentItem.ManualAlias = contentObj("ManualAlias")
            ' Overwrites the Html set from ContentHtml, so SearchText takes precedence whenever
            ' both keys exist.
            If EkFunctions.DoesKeyExist(contentObj, "SearchText") Then contentItem.Html = contentObj("SearchText")
            If EkFunctions.DoesKeyExist(contentObj, "ContentTitle") Then contentItem.Title = contentObj("ContentTitle")
            If EkFunctions.DoesKeyExist(contentObj, "MediaText") Then contentItem.MediaText = contentObj("MediaText")
            If EkFunctions.DoesKeyExist(contentObj, "Approver") Then contentItem.Approver = contentObj("Approver")
            If EkFunctions.DoesKeyExist(contentObj, "ApprovalMethod") Then contentItem.ApprovalMethod = Convert.ToInt32(contentObj("ApprovalMethod"))
            If EkFunctions.DoesKeyExist(contentObj, "ContentType") Then contentItem.ContType = Convert.ToInt32(contentObj("ContentType"))
            If EkFunctions.DoesKeyExist(contentObj, "DateCreated") Then contentItem.DateCreated = Convert.ToDateTime(contentObj("DateCreated"))
            If EkFunctions.DoesKeyExist(contentObj, "DisplayDateCreated") Then contentItem.DisplayDateCreated = contentObj("DisplayDateCreated")
            ' Unlike the other Display fields, which are copied as-is, DisplayEndDate is
            ' reformatted for the valid content language and the request's user time zone; an
            ' empty or Nothing value is skipped.
            If EkFunctions.DoesKeyExist(contentObj, "DisplayEndDate") AndAlso Not String.IsNullOrEmpty(contentObj("DisplayEndDate")) Then contentItem.DisplayEndDate = EkFunctions.FormatDisplayDate(contentObj("DisplayEndDate"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
            If EkFunctions.DoesKeyExist(contentObj, "DisplayGoLive") Then contentItem.DisplayGoLive = contentObj("DisplayGoLive")
            If EkFunctions.DoesKeyExist(contentObj, "DisplayLastEditDate") Then contentItem.DisplayLastEditDate = contentObj("DisplayLastEditDate")
            If EkFunctions.DoesKeyExist(contentObj, "EditorFirstName") Then contentItem.EditorFirstName = contentObj("EditorFirstName")
            If EkFunctions.DoesKeyExist(contentObj, "EditorLastName") Then contentItem.EditorLastName = contentObj("EditorLastName")
            If EkFunctions.DoesKeyExist(contentObj, "EditorUserNames") Then contentItem.EditorUserNames = contentObj("EditorUserNames")
            If EkFunctions.DoesKeyExist(contentObj, "FolderId") Then contentItem.FolderId = Convert.ToInt64(contentObj("FolderId"))
            If EkFunctions.DoesKeyExist(contentObj, "FolderName") Then contentItem.FolderName = contentObj("FolderName")
            ' FolderPath fills Path only until a Path key is read further down.
            If EkFunctions.DoesKeyExist(contentObj, "FolderPath") Then contentItem.Path = contentObj("FolderPath")
            If EkFunctions.DoesKeyExist(contentObj, "HistoryId") Then contentItem.HistoryId = Convert.ToInt64(contentObj("HistoryId"))
            If EkFunctions.DoesKeyExist(contentObj, "HyperLink") Then contentItem.HyperLink = contentObj("HyperLink")
            If EkFunctions.DoesKeyExist(contentObj, "InheritedFrom") Then contentItem.InheritedFrom = CLng(contentObj("InheritedFrom"))
            If EkFunctions.DoesKeyExist(contentObj, "IsInherited") Then contentItem.IsInherited = CBool(contentObj("IsInherited"))
            If EkFunctions.DoesKeyExist(contentObj, "IsMetaComplete") Then contentItem.IsMetaComplete = CBool(contentObj("IsMetaComplete"))
            If EkFunctions.DoesKeyExist(contentObj, "IsPrivate") Then contentItem.IsPrivate = CBool(contentObj("IsPrivate"))
            If EkFunctions.DoesKeyExist(contentObj, "Published") Then contentItem.IsPublished = CBool(contentObj("Published"))
            ' Applied after Published, so IsPublished decides when both keys exist.
            If EkFunctions.DoesKeyExist(contentObj, "IsPublished") Then contentItem.IsPublished = CBool(contentObj("IsPublished"))
            If EkFunctions.DoesKeyExist(contentObj, "IsSearchable") Then contentItem.IsSearchable = CBool(contentObj("IsSearchable"))
            If EkFunctions.DoesKeyExist(contentObj, "IsXmlInherited") Then contentItem.IsXmlInherited = CBool(contentObj("IsXmlInherited"))
            If EkFunctions.DoesKeyExist(contentObj, "LanguageDescription") Then contentItem.LanguageDescription = contentObj("LanguageDescription")
            If EkFunctions.DoesKeyExist(contentObj, "ContentLanguage") Then contentItem.LanguageId = Convert.ToInt32(contentObj("ContentLanguage"))
            If EkFunctions.DoesKeyExist(contentObj, "LegacyData") AndAlso Not IsNothing(contentObj("LegacyData")) Then contentItem.LegacyData = contentObj("LegacyData")
            If EkFunctions.DoesKeyExist(contentObj, "ManualAliasId") Then contentItem.ManualAliasId = Convert.ToInt64(contentObj("ManualAliasId"))
            ' A typed ContentMetaData array under MetaData takes priority; values of any other
            ' type are ignored.
            If EkFunctions.DoesKeyExist(contentObj, "MetaData") AndAlso Not IsNothing(contentObj("MetaData")) Then
                Dim msg As ContentMetaData()
                msg = TryCast(contentObj("MetaData"), ContentMetaData())
                If Not IsNothing(msg) Then contentItem.MetaData = msg
            End If
            ' ContentMetadata is consulted only when MetaData is still Nothing. VB Collection keys
            ' are case-insensitive, so ContentMetaData in the loop below addresses the same entry.
            If EkFunctions.DoesKeyExist(contentObj, "ContentMetadata") AndAlso Not IsNothing(contentObj("ContentMetadata")) AndAlso IsNothing(contentItem.MetaData) Then
                Dim msgData = TryCast(contentObj("ContentMetadata"), ContentMetaData())
                If Not IsNothing(msgData) Then
                    contentItem.MetaData = msgData
                Else
                    ' The fallback expects an enumerable of Collections each holding MetaTypeID,
                    ' MetaText and ContentLanguage, with MetaTypeName optional. A row missing a
                    ' required key throws inside the inner Try and is skipped. An element that is
                    ' not a Collection fails its cast outside that Try, so the outer handler
                    ' returns an empty ContentData.
                    Dim meta As New List(Of ContentMetaData)
                    For Each metaCol As Collection In contentObj("ContentMetaData")
                        Try
                            Dim metaData As New ContentMetaData
                            metaData.Id = metaCol("MetaTypeID")
                            metaData.Text = metaCol("MetaText")
                            metaData.Language = metaCol("ContentLanguage")
                            If EkFunctions.DoesKeyExist(metaCol, "MetaTypeName") Then metaData.Name = metaCol("MetaTypeName")
                            meta.Add(metaData)
                        Catch ex As Exception

                        End Try
                    Next
                    ' The result may be an empty array when every row was skipped, which differs
                    ' from MetaData staying Nothing.
                    contentItem.MetaData = meta.ToArray()
                End If
            End If
            If EkFunctions.DoesKeyExist(contentObj, "Path") Then contentItem.Path = contentObj("Path")
            If EkFunctions.DoesKeyExist(contentObj, "Permissions") AndAlso Not IsNothing(contentObj("Permissions")) Then
                Dim perm As PermissionData
                perm = TryCast(contentObj("Permissions"), PermissionData)
                ' Permissions of any type other than PermissionData are ignored.
                If Not IsNothing(perm) Then contentItem.Permissions = perm
            End If
            If EkFunctions.DoesKeyExist(contentObj, "Quicklink") Then contentItem.Quicklink = contentObj("Quicklink")
            If EkFunctions.DoesKeyExist(contentObj, "ContentStatus") Then contentItem.Status = contentObj("ContentStatus")
            If EkFunctions.DoesKeyExist(contentObj, "ContentTeaser") Then contentItem.Teaser = contentObj("ContentTeaser")
            If EkFunctions.DoesKeyExist(contentObj, "TemplateConfiguration") AndAlso Not IsNothing(contentObj("TemplateConfiguration")) Then
                Dim temp As TemplateData
                temp = TryCast(contentObj("TemplateConfiguration"), TemplateData)
                ' Likewise, TemplateConfiguration is kept only when it is a TemplateData instance.
                If Not IsNothing(temp) Then contentItem.TemplateConfiguration = temp
            End If
            If EkFunctions.DoesKeyExist(contentObj, "Type") Then contentItem.Type = Convert.ToInt32(contentObj("Type"))
            If EkFunctions.DoesKeyExist(contentObj, "Updates") Then contentItem.Updates = Convert.ToInt32(contentObj("Updates"))
            If EkFunctions.DoesKeyExist(contentObj, "XmlConfiguration") AndAlso Not IsNothing(contentObj("XmlConfiguration")) Then
                Dim xmlconfig As XmlConfigData
                xmlconfig = TryCast(contentObj("XmlConfiguration"), XmlConfigData)
                If Not IsNothing(xmlconfig) Then
                    contentItem.XmlConfiguration = xmlconfig
                Else
                    ' A value that is not already an XmlConfigData is handed to GetXmlConfigData,
                    ' with 0 as the second argument, to produce the configuration.
                    contentItem.XmlConfiguration = GetXmlConfigData(contentObj("XmlConfiguration"), 0)
                End If
            ElseIf EkFunctions.DoesKeyExist(contentObj, "XmlConfigID") AndAlso Not IsNothing(contentObj("XmlConfigID")) AndAlso Convert.ToInt64(contentObj("XmlConfigID")) > 0 Then
                If IsNothing(contentItem.XmlConfiguration) Then
                    Dim xmlconfig As New XmlConfigData
                    xmlconfig.Id = Convert.ToInt64(contentObj("XmlConfigID"))
                    contentItem.XmlConfiguration = xmlconfig
                End If
            End If
            If EkFunctions.DoesKeyExist(contentObj, "XmlInheritedFrom") Then contentItem.XmlInheritedFrom = Convert.ToInt64(contentObj("XmlInheritedFrom"))
            ' UserID is read here but never written by ConvertContentDataToCollection, so it
            ' survives only Collections built elsewhere.
            If EkFunctions.DoesKeyExist(contentObj, "UserID") Then contentItem.UserId = Convert.ToInt64(contentObj("UserID"))
            Return contentItem
        Catch ex As Exception
            ' Reached for any conversion failure above; the partly filled contentItem is
            ' discarded.
            Return New ContentData
        End Try
    End Function
#End Region

#Region "ConvertContentMetadataToCollection"
    ''' <summary>
    ''' Produces one unkeyed entry per metadata item, each a five-slot object array: Nothing, the
    ''' metadata Id, the owning contentId, Text and Name. Consumers rely on these positions. An
    ''' empty array gives an empty Collection, and a Nothing array throws on Length;
    ''' PopulateExistingCollectionFromContentData checks for Nothing before calling.
    ''' </summary>
    Public Function ConvertContentMetadataToCollection(contentmetadata() As ContentMetaData, contentId As Long) As Collection
        Dim cCol As New Collection
        For i As Integer = 0 To (contentmetadata.Length - 1)
            ' Entries are added without keys, so repeated metadata Ids cannot cause a
            ' duplicate-key error, and the order of the input array is kept.
            cCol.Add(New Object() {Nothing, contentmetadata(i).Id, contentId, contentmetadata(i).Text, contentmetadata(i).Name})
        Next
        Return cCol
    End Function
#End Region

#End Region

End Class
