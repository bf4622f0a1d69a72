' Translates between string-keyed VB Collection objects and typed CMS data. One method reads a
' permission record from a Collection into a UserPermissionData, and two overloads write
' FolderData fields into a Collection under fixed key names. The reader and the updating overload
' check keys with DoesKeyExist before touching them, so absent optional keys fall back to defaults
' instead of raising. The updating overload changes the caller's Collection in place, while the
' other overload builds a fresh one. The methods keep no state between calls and need no call
' order.
Imports System.Web
Imports Jallavik.Cms.Common
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.Comments
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Search.Expressions
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Events
Imports Jallavik.Cms.Framework.Context
Imports System.Security.AccessControl

#Region "Imports"

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"
#End Region

    ''' <summary>
    ''' Returns a new permission object for any input, and a Nothing or empty collection yields one
    ''' with every field at its default. FolderId/ContentId and UserID are read without a key check,
    ''' so when those keys are missing the Collection lookup throws out of this method. A flag value
    ''' that Convert.ToInt32 cannot parse also throws out of this method.
    ''' </summary>
    Public Function ConvertCollectionToPermissionData(ByRef permissionObj As Collection) As PermissionData
        Dim retPermObj As New Jallavik.Cms.UserPermissionData

        If Not permissionObj Is Nothing Then
            If permissionObj.Count > 0 Then
                ' Collection keys are matched case-insensitively, so "FolderId" and "FolderID"
                ' name the same entry. A numeric folder id other than -1 makes this a folder
                ' permission. Otherwise the record is treated as content-level and ContentId is
                ' read instead, e.g. FolderId -1 with ContentId 42 sets only ContentId, to 42.
                If (IsNumeric(permissionObj("FolderId")) AndAlso permissionObj("FolderID") <> -1) Then
                    retPermObj.FolderId = Convert.ToInt64(permissionObj("FolderId"))
                Else
                    retPermObj.ContentId = Convert.ToInt64(permissionObj("ContentId"))
                End If

                'determine if user or user group
                If (IsNumeric(permissionObj("UserID")) AndAlso (permissionObj("UserID") <> 0 And permissionObj("UserID") <> -1)) Then
                    'user
                    retPermObj.UserId = Convert.ToInt64(permissionObj("UserID"))

                    ' Reaching here means UserID was numeric and neither 0 nor -1. Any other
                    ' value, e.g. 0, takes the group branch below, so only one of UserId and
                    ' GroupId is set. The name fields are optional and stay unset when their keys
                    ' are absent.
                    If (DoesKeyExist(permissionObj, "UserName")) Then
                        retPermObj.UserName = permissionObj("UserName")
                    End If

                    If (DoesKeyExist(permissionObj, "DisplayUserName")) Then
                        retPermObj.DisplayUserName = permissionObj("DisplayUserName")
                    End If

                    ' Unlike the permission flags below, membership is true for any nonzero value,
                    ' so "2" sets IsMembershipUser while the same value in a flag key would give
                    ' False.
                    retPermObj.IsMembershipUser = (DoesKeyExist(permissionObj, "MembershipUser") AndAlso Convert.ToInt32(permissionObj("MembershipUser")) <> 0)
                Else
                    'group
                    retPermObj.GroupId = Convert.ToInt64(permissionObj("UserGroupID"))

                    ' In the group branch UserGroupID is read unconditionally, while the group
                    ' name, display name and group domain are each optional.
                    If (DoesKeyExist(permissionObj, "UserGroupName")) Then
                        retPermObj.GroupName = permissionObj("UserGroupName")
                    End If

                    If (DoesKeyExist(permissionObj, "DisplayUserGroupName")) Then
                        retPermObj.DisplayGroupName = permissionObj("DisplayUserGroupName")
                    End If

                    If (DoesKeyExist(permissionObj, "UserGroupDomain")) Then
                        retPermObj.GroupDomain = permissionObj("UserGroupDomain")
                    End If
                End If

                ' Domain is copied whichever branch ran, for users and groups alike.
                If (DoesKeyExist(permissionObj, "Domain")) Then
                    retPermObj.Domain = permissionObj("Domain")
                End If

                ' Each flag is True only when its key exists and its value converts to exactly 1.
                ' A missing key, 0, or any other number such as 2 leaves it False, e.g. Add = "1"
                ' sets CanAdd, while Add = "0" or no Add key does not.
                retPermObj.CanAdd = (DoesKeyExist(permissionObj, "Add") AndAlso Convert.ToInt32(permissionObj("Add")) = 1)
                retPermObj.CanAddFolders = (DoesKeyExist(permissionObj, "AddFolders") AndAlso Convert.ToInt32(permissionObj("AddFolders")) = 1)
                retPermObj.CanAddTask = (DoesKeyExist(permissionObj, "CanIAddTask") AndAlso Convert.ToInt32(permissionObj("CanIAddTask")) = 1)
                retPermObj.CanAddToFileLib = (DoesKeyExist(permissionObj, "AddToFileLib") AndAlso Convert.ToInt32(permissionObj("AddToFileLib")) = 1)
                retPermObj.CanAddToHyperlinkLib = (DoesKeyExist(permissionObj, "AddToHyperlinkLib") AndAlso Convert.ToInt32(permissionObj("AddToHyperlinkLib")) = 1)
                retPermObj.CanAddToImageLib = (DoesKeyExist(permissionObj, "AddToImageLib") AndAlso Convert.ToInt32(permissionObj("AddToImageLib")) = 1)
                retPermObj.CanAddToQuicklinkLib = (DoesKeyExist(permissionObj, "Edit") AndAlso Convert.ToInt32(permissionObj("Edit")) = 1)
                retPermObj.CanApprove = (DoesKeyExist(permissionObj, "CanIApprove") AndAlso Convert.ToInt32(permissionObj("CanIApprove")) = 1)
                retPermObj.CanBreakPending = (DoesKeyExist(permissionObj, "BreakPending") AndAlso Convert.ToInt32(permissionObj("BreakPending")) = 1)
                retPermObj.CanCreateTask = (DoesKeyExist(permissionObj, "CreateTask") AndAlso Convert.ToInt32(permissionObj("CreateTask")) = 1)
                retPermObj.CanDecline = (DoesKeyExist(permissionObj, "CanIDecline") AndAlso Convert.ToInt32(permissionObj("CanIDecline")) = 1)
                retPermObj.CanDelete = (DoesKeyExist(permissionObj, "Delete") AndAlso Convert.ToInt32(permissionObj("Delete")) = 1)
                retPermObj.CanDeleteFolders = (DoesKeyExist(permissionObj, "DeleteFolders") AndAlso Convert.ToInt32(permissionObj("DeleteFolders")) = 1)
                retPermObj.CanDeleteTask = (DoesKeyExist(permissionObj, "CanIDeleteTask") AndAlso Convert.ToInt32(permissionObj("CanIDeleteTask")) = 1)
                retPermObj.CanDestructTask = (DoesKeyExist(permissionObj, "DestructTask") AndAlso Convert.ToInt32(permissionObj("DestructTask")) = 1)
                retPermObj.CanEdit = (DoesKeyExist(permissionObj, "CanIEdit") AndAlso Convert.ToInt32(permissionObj("CanIEdit")) = 1)
                retPermObj.CanEditApprovals = (DoesKeyExist(permissionObj, "EditApprovals") AndAlso Convert.ToInt32(permissionObj("EditApprovals")) = 1)
                retPermObj.CanEditCollections = (DoesKeyExist(permissionObj, "CanIEditCollections") AndAlso Convert.ToInt32(permissionObj("CanIEditCollections")) = 1)
                retPermObj.CanEditFolders = (DoesKeyExist(permissionObj, "EditFolders") AndAlso Convert.ToInt32(permissionObj("EditFolders")) = 1)
                retPermObj.CanEditProperties = (DoesKeyExist(permissionObj, "EditProperties") AndAlso Convert.ToInt32(permissionObj("EditProperties")) = 1)
                retPermObj.CanEditQLinks = (DoesKeyExist(permissionObj, "EditQlinks") AndAlso Convert.ToInt32(permissionObj("EditQlinks")) = 1)
                retPermObj.CanEditSumit = (DoesKeyExist(permissionObj, "CanIEditSubmitted") AndAlso Convert.ToInt32(permissionObj("CanIEditSubmitted")) = 1)
                retPermObj.CanEditSummary = (DoesKeyExist(permissionObj, "CanIEditSummary") AndAlso Convert.ToInt32(permissionObj("CanIEditSummary")) = 1)
                retPermObj.CanHistory = (DoesKeyExist(permissionObj, "CanIHistory") AndAlso Convert.ToInt32(permissionObj("CanIHistory")) = 1)
                retPermObj.CanMetadataComplete = (DoesKeyExist(permissionObj, "MetadataComplete") AndAlso Convert.ToInt32(permissionObj("MetadataComplete")) = 1)
                retPermObj.CanOverwriteLib = (DoesKeyExist(permissionObj, "OverwriteLib") AndAlso Convert.ToInt32(permissionObj("OverwriteLib")) = 1)
                retPermObj.CanPreview = (DoesKeyExist(permissionObj, "CanIPreview") AndAlso Convert.ToInt32(permissionObj("CanIPreview")) = 1)
                retPermObj.CanPublish = (DoesKeyExist(permissionObj, "CanIPublish") AndAlso Convert.ToInt32(permissionObj("CanIPublish")) = 1)
                retPermObj.CanRedirectTask = (DoesKeyExist(permissionObj, "CanIRedirectTask") AndAlso Convert.ToInt32(permissionObj("CanIRedirectTask")) = 1)
                retPermObj.CanRestore = (DoesKeyExist(permissionObj, "Restore") AndAlso Convert.ToInt32(permissionObj("Restore")) = 1)
                retPermObj.CanSeeProperty = (DoesKeyExist(permissionObj, "SeeProperties") AndAlso Convert.ToInt32(permissionObj("SeeProperties")) = 1)
                retPermObj.CanTraverseFolders = (DoesKeyExist(permissionObj, "TransverseFolder") AndAlso Convert.ToInt32(permissionObj("TransverseFolder")) = 1)
                retPermObj.CanView = (DoesKeyExist(permissionObj, "ReadOnly") AndAlso Convert.ToInt32(permissionObj("ReadOnly")) = 1)

                ' The Is* fields follow the same rule as the Can* flags: the key must be present
                ' and its value equal to 1.
                retPermObj.IsAdmin = (DoesKeyExist(permissionObj, "IsAdmin") AndAlso Convert.ToInt32(permissionObj("IsAdmin")) = 1)
                retPermObj.IsCollections = (DoesKeyExist(permissionObj, "Collections") AndAlso Convert.ToInt32(permissionObj("Collections")) = 1)
                retPermObj.IsLoggedIn = (DoesKeyExist(permissionObj, "IsLoggedIn") AndAlso Convert.ToInt32(permissionObj("IsLoggedIn")) = 1)
                retPermObj.IsReadOnly = (DoesKeyExist(permissionObj, "IsReadOnly") AndAlso Convert.ToInt32(permissionObj("IsReadOnly")) = 1)
                retPermObj.IsReadOnlyLib = (DoesKeyExist(permissionObj, "IsReadOnlyLib") AndAlso Convert.ToInt32(permissionObj("IsReadOnlyLib")) = 1)
            End If
        End If

        Return retPermObj
    End Function

    ''' <summary>
    ''' Writes the editable folder settings from data into the caller's collection in place, so
    ''' later code reading cCol sees the new values. A VB Collection rejects Add with a key already
    ''' present, so each key is removed first when it exists; this turns every Add into an overwrite
    ''' and lets the method run repeatedly on the same collection. Exceptions are swallowed, so a
    ''' failure midway leaves the keys written before it updated and the rest as they were.
    ''' </summary>
    Public Function ConvertFolderDataToCollection(ByRef cCol As Collection, ByVal data As FolderData) As Collection

        Try

            If DoesKeyExist(cCol, "TemplateID") = True Then
                cCol.Remove("TemplateID")
            End If
            cCol.Add(data.TemplateId, "TemplateID")
            If DoesKeyExist(cCol, "FolderName") = True Then
                cCol.Remove("FolderName")
            End If
            cCol.Add(data.Name, "FolderName")
            If DoesKeyExist(cCol, "FolderDescription") = True Then
                cCol.Remove("FolderDescription")
            End If
            cCol.Add(data.Description, "FolderDescription")


            If DoesKeyExist(cCol, "break_inherit_button") Then
                cCol.Remove("break_inherit_button")
            End If
            ' The key stores the inverse of Inherited: a folder that inherits gets False, and one
            ' that breaks inheritance gets True.
            cCol.Add(Not data.Inherited, "break_inherit_button")

            If DoesKeyExist(cCol, "XmlInherited") Then
                cCol.Remove("XmlInherited")
            End If
            cCol.Add(data.XmlInherited, "XmlInherited")

            If DoesKeyExist(cCol, "TemplateFileName") Then
                cCol.Remove("TemplateFileName")
            End If
            cCol.Add(data.TemplateFileName, "TemplateFileName")

            If DoesKeyExist(cCol, "TemplateInherited") Then
                cCol.Remove("TemplateInherited")
            End If
            cCol.Add(data.TemplateInherited, "TemplateInherited")

            If DoesKeyExist(cCol, "ApprovalMethod") Then
                cCol.Remove("ApprovalMethod")
            End If
            cCol.Add(data.ApprovalMethod, "ApprovalMethod")


            If DoesKeyExist(cCol, "SitemapPathInherit") Then
                cCol.Remove("SitemapPathInherit")
            End If
            ' SitemapInherited goes under the key SitemapPathInherit, the same key name the other
            ' overload uses, so readers look it up by that name.
            cCol.Add(data.SitemapInherited, "SitemapPathInherit")

            If DoesKeyExist(cCol, "SitemapPath") = True Then
                cCol.Remove("SitemapPath")
            End If

            cCol.Add(data.SitemapPath, "SitemapPath")

            If DoesKeyExist(cCol, "InheritTaxonomy") Then
                cCol.Remove("InheritTaxonomy")
            End If
            ' Taxonomy and flag inheritance are written under InheritTaxonomy and InheritFlag,
            ' matching the keys the overload below produces.
            cCol.Add(data.TaxonomyInherited, "InheritTaxonomy")

            If DoesKeyExist(cCol, "InheritFlag") Then
                cCol.Remove("InheritFlag")
            End If
            cCol.Add(data.FlagInherited, "InheritFlag")
            'Add Category Required
            If DoesKeyExist(cCol, "CategoryRequired") Then
                cCol.Remove("CategoryRequired")
            End If
            cCol.Add(data.CategoryRequired, "CategoryRequired")

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Builds a new collection from data. Unlike the overload above, it adds each key once to an
    ''' empty collection, so no removal step is needed. Any exception, including one from a Nothing
    ''' data, ends in the Catch below.
    ''' </summary>
    Public Function ConvertFolderDataToCollection(ByRef data As FolderData) As Collection

        Dim retCol As New Collection

        Try

            retCol.Add(data.Name, "FolderName")
            retCol.Add(data.Description, "FolderDescription")
            retCol.Add(data.ParentId, "ParentID")
            retCol.Add(data.TemplateFileName, "TemplateFileName")
            retCol.Add(data.StyleSheet, "StyleSheet")
            retCol.Add(data.SitemapInherited, "SitemapPathInherit")
            retCol.Add(data.SitemapPath, "SitemapPath")
            ' FolderID is added only for a positive Id, so a folder with Id 0 yields a collection
            ' without that key, and consumers must check for it.
            If (data.Id > 0) Then
                retCol.Add(data.Id, "FolderID")
            End If

            retCol.Add(data.MetaInherited, "InheritMetadata")
            retCol.Add(data.MetaInheritedFrom, "InheritMetadataFrom")

            retCol.Add(data.XmlInherited, "XmlInherited")
            retCol.Add(data.XmlConfiguration, "XmlConfiguration")


            ' The two publish modes are made mutually exclusive, with PDF taking precedence. If
            ' both are True, the collection gets PublishPdfActive True and PublishHtmlActive
            ' False; if neither is True, both are False.
            If data.PublishPdfActive Then
                retCol.Add(True, "PublishPdfActive")
                retCol.Add(False, "PublishHtmlActive")
            ElseIf data.PublishHtmlActive Then
                retCol.Add(False, "PublishPdfActive")
                retCol.Add(True, "PublishHtmlActive")
            Else
                retCol.Add(False, "PublishPdfActive")
                retCol.Add(False, "PublishHtmlActive")
            End If

            ' This uses the same inverse mapping as the other overload, so Inherited False gives
            ' True.
            If data.Inherited = False Then
                retCol.Add(True, "break_inherit_button")
            Else
                retCol.Add(False, "break_inherit_button")
            End If
            ' Domain keys are written only for a domain folder with at least one non-empty domain.
            ' Comparing Nothing with "" is True in VB, so a Nothing domain counts as empty.
            ' Otherwise only IsDomainFolder is added, and DomainStaging and DomainProduction are
            ' absent.
            If data.IsDomainFolder AndAlso (data.DomainProduction <> "" Or data.DomainStaging <> "") Then
                retCol.Add(True, "IsDomainFolder")
                Dim stagingDomain As String = data.DomainStaging
                Dim productionDomain As String = data.DomainProduction
                ' Nothing values become "" so that the EndsWith and Substring calls below work on
                ' a string.
                If stagingDomain Is Nothing Then stagingDomain = ""
                If productionDomain Is Nothing Then productionDomain = ""
                ' One trailing slash is removed from each domain, e.g. "abc/" becomes "abc", while
                ' "abc//" loses only the last slash.
                If stagingDomain.EndsWith("/") Then
                    stagingDomain = stagingDomain.Substring(0, stagingDomain.Length - 1)
                End If
                If productionDomain.EndsWith("/") Then
                    productionDomain = productionDomain.Substring(0, productionDomain.Length - 1)
                End If
                ' An empty staging domain falls back to the trimmed production one, so with
                ' staging "" and production "abc/" both keys end up "abc".
                If stagingDomain = "" Then
                    stagingDomain = productionDomain
                End If
                retCol.Add(stagingDomain, "DomainStaging")
                retCol.Add(productionDomain, "DomainProduction")
            Else
                retCol.Add(data.IsDomainFolder, "IsDomainFolder")
            End If
            retCol.Add(data.TaxonomyInherited, "InheritTaxonomy")
            retCol.Add(data.TaxonomyInheritedFrom, "InheritTaxonomyFrom")
            retCol.Add(data.CategoryRequired, "CategoryRequired")
            ' Taxonomy ids are joined with commas and no spaces, e.g. ids 5 and 9 give "5,9". A
            ' Nothing or empty array leaves "", and the key is added in every case.
            Dim taxonomyList As String = ""
            If (data.FolderTaxonomy IsNot Nothing AndAlso data.FolderTaxonomy.Length > 0) Then
                Dim singleTaxonomy As TaxonomyBaseData
                For Each singleTaxonomy In data.FolderTaxonomy
                    If (taxonomyList.Length = 0) Then
                        taxonomyList &= singleTaxonomy.TaxonomyId
                    Else
                        taxonomyList &= "," & singleTaxonomy.TaxonomyId
                    End If
                Next

            End If
            retCol.Add(taxonomyList, "TaxonomyList")

            retCol.Add(data.FlagInherited, "InheritFlag")
            retCol.Add(data.FlagInheritedFrom, "InheritFlagFrom")
            ' Flag definition ids are joined the same way into FlagList, which is "" when there
            ' are none.
            Dim flagList As String = ""
            If (data.FolderFlags IsNot Nothing AndAlso data.FolderFlags.Length > 0) Then
                Dim singleFlag As Jallavik.Cms.FlagDefData
                For Each singleFlag In data.FolderFlags
                    If (flagList.Length = 0) Then
                        flagList &= singleFlag.ID
                    Else
                        flagList &= "," & singleFlag.ID
                    End If
                Next

            End If
            retCol.Add(flagList, "FlagList")

            Return retCol

        Catch ex As Exception
            ' A failure discards the keys added so far and returns an empty collection instead.
            Return New Collection
        End Try

    End Function

End Class
#End Region
