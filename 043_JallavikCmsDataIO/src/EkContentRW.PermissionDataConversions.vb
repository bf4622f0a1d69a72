' Turns raw key/value records into typed data objects for this partial class. One helper copies a
' Collection of XML-configuration fields into an XmlConfigData. A public method maps a Hashtable
' of permission entries into a UserPermissionData, which it returns as PermissionData. Neither
' method keeps state or writes to its argument. Each always returns an object; when the input
' lacks the expected data, that object keeps its default field values.
Imports System.Security
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Common
Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Helpers"

    ''' <summary>
    ''' Builds an XmlConfigData from a Collection row, and returns an unpopulated object when the
    ''' row has no "collectionId" key. Only that key is tested, so any row that has it must carry
    ''' every other key read below, because Collection.Item raises an error for a missing key. The
    ''' default_xml_id argument marks which configuration is the default one.
    ''' </summary>
    Private Function GetXmlConfigData(ByVal rawdata As Collection, Optional ByVal default_xml_id As Long = 0) As XmlConfigData
        Dim aRet As New ArrayList()
        Dim retData As XmlConfigData
        retData = New XmlConfigData()
        ' All copying depends on this single key check; a row from a different query shape is
        ' returned as an empty XmlConfigData instead of failing.
        If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(rawdata, "collectionId")) Then
            retData.Id = rawdata.Item("collectionId")
            retData.Title = rawdata.Item("CollectionTitle")
            retData.Description = rawdata.Item("CollectionDescription")
            retData.EditXslt = rawdata.Item("EditXslt")
            retData.SaveXslt = rawdata.Item("SaveXslt")
            retData.Xslt1 = rawdata.Item("Xslt1")
            retData.Xslt2 = rawdata.Item("Xslt2")
            retData.Xslt3 = rawdata.Item("Xslt3")
            retData.Xslt4 = rawdata.Item("Xslt4")
            retData.Xslt5 = rawdata.Item("Xslt5")
            retData.XmlSchema = rawdata.Item("XmlSchema")
            retData.XmlNameSpace = rawdata.Item("XmlNameSpace")
            retData.DateCreated = rawdata.Item("DateCreated")
            retData.XmlAdvConfig = rawdata.Item("XmlAdvConfig")
            retData.DisplayDateCreated = rawdata.Item("DisplayDateCreated")
            retData.LastEditDate = rawdata.Item("LastEditDate")
            retData.DisplayLastEditDate = rawdata.Item("DisplayLastEditDate")
            retData.EditorFirstName = rawdata.Item("EditorFName")
            retData.EditorLastName = rawdata.Item("EditorLName")
            retData.PhysicalPath = rawdata.Item("PhysicalPath")
            retData.LogicalPath = rawdata.Item("LogicalPath")
            retData.DefaultXslt = rawdata.Item("DefaultXslt")
            retData.DesignStyleSheet = rawdata.Item("DesignStyleSheet")
            retData.PackageXslt = rawdata.Item("PackageXslt")
            retData.PackageDisplayXslt = rawdata.Item("PackageDisplayXslt")
            ' Example: with default_xml_id 5, a row whose collectionId is 5 sets IsDefault to
            ' True. When the argument is omitted it is 0, so only a row with Id 0 is flagged. Any
            ' other Id leaves IsDefault at its initial value.
            If (retData.Id = default_xml_id) Then
                retData.IsDefault = True
            End If
            ' FieldList is copied after the default check, but nothing here depends on that order.
            retData.FieldList = rawdata.Item("FieldList")
        End If
        Return retData
    End Function

    ''' <summary>
    ''' Maps one permission row into a UserPermissionData. The result is scoped to either a folder
    ''' or a content item, and to either a user or a group. A Nothing or empty table skips all
    ''' mapping, so the returned object keeps its defaults and every flag stays False.
    ''' </summary>
    Public Function ConvertCollectionToPermissionData(ByRef permissionObj As Hashtable) As PermissionData
        Dim rslt As New UserPermissionData()
        If Not permissionObj Is Nothing AndAlso permissionObj.Count > 0 Then
            ' The folder branch is taken only for a numeric folder id that is not -1. Example:
            ' FolderId 12 sets FolderId to 12 and leaves ContentId unset. A value of -1 or a
            ' non-numeric value falls through to ContentId instead, and a missing "ContentId"
            ' entry converts to 0 there.
            If (EkFunctions.IsNumeric(permissionObj("FolderId")) AndAlso (permissionObj("FolderID") <> (-1))) Then
                'you will want to set folder id
                rslt.FolderId = Convert.ToInt64(permissionObj("FolderId"))
            Else
                rslt.ContentId = Convert.ToInt64(permissionObj("ContentId"))
            End If

            ' The user branch needs a numeric UserID other than 0 or -1. Example: UserID 0 is
            ' treated as a group entry, so GroupId comes from "UserGroupID". If that entry is
            ' missing, GroupId becomes 0.
            If (EkFunctions.IsNumeric(permissionObj("UserID")) AndAlso (permissionObj("UserID") <> 0 And permissionObj("UserID") <> (-1))) Then
                rslt.UserId = Convert.ToInt64(permissionObj("UserID"))
                ' Name fields are optional; when a key is absent, the matching property is left
                ' untouched rather than cleared.
                If (EkFunctions.DoesKeyExist(permissionObj, "UserName")) Then
                    rslt.UserName() = permissionObj("UserName")
                End If
                If (EkFunctions.DoesKeyExist(permissionObj, "DisplayUserName")) Then
                    rslt.DisplayUserName = permissionObj("DisplayUserName")
                End If
                ' Membership uses a nonzero test, so a value of 2 counts as True. This differs
                ' from the permission flags below, which need exactly 1.
                rslt.IsMembershipUser = EkFunctions.DoesKeyExist(permissionObj, "MembershipUser") AndAlso Convert.ToInt32(permissionObj("MembershipUser")) <> 0
            Else
                rslt.GroupId = Convert.ToInt64(permissionObj("UserGroupID"))
                If (EkFunctions.DoesKeyExist(permissionObj, "UserGroupName")) Then
                    rslt.GroupName = permissionObj("UserGroupName")
                End If
                If (EkFunctions.DoesKeyExist(permissionObj, "DisplayUserGroupName")) Then
                    rslt.DisplayGroupName = permissionObj("DisplayUserGroupName")
                End If
                If (EkFunctions.DoesKeyExist(permissionObj, "UserGroupDomain")) Then
                    rslt.GroupDomain = permissionObj("UserGroupDomain")
                End If
            End If
            ' Domain is read after the user/group choice, so it is applied in both branches,
            ' separately from GroupDomain.
            If (EkFunctions.DoesKeyExist(permissionObj, "Domain")) Then
                rslt.Domain = permissionObj("Domain")
            End If

            ' Every flag follows one rule: the key must exist and its value must convert to the
            ' integer 1. Example: 1 gives True, while 0, 2 or a missing key give False. A
            ' non-numeric string makes Convert.ToInt32 throw. The DirectCast reaches members
            ' declared on the PermissionData base type.
            DirectCast(rslt, PermissionData).CanAdd = EkFunctions.DoesKeyExist(permissionObj, "Add") AndAlso Convert.ToInt32(permissionObj("Add")) = 1
            DirectCast(rslt, PermissionData).CanAddFolders = EkFunctions.DoesKeyExist(permissionObj, "AddFolders") AndAlso Convert.ToInt32(permissionObj("AddFolders")) = 1
            DirectCast(rslt, PermissionData).CanAddTask = EkFunctions.DoesKeyExist(permissionObj, "CanIAddTask") AndAlso Convert.ToInt32(permissionObj("CanIAddTask")) = 1
            DirectCast(rslt, PermissionData).CanAddToFileLib = EkFunctions.DoesKeyExist(permissionObj, "AddToFileLib") AndAlso Convert.ToInt32(permissionObj("AddToFileLib")) = 1
            DirectCast(rslt, PermissionData).CanAddToHyperlinkLib = EkFunctions.DoesKeyExist(permissionObj, "AddToHyperlinkLib") AndAlso Convert.ToInt32(permissionObj("AddToHyperlinkLib")) = 1
            DirectCast(rslt, PermissionData).CanAddToImageLib = EkFunctions.DoesKeyExist(permissionObj, "AddToImageLib") AndAlso Convert.ToInt32(permissionObj("AddToImageLib")) = 1
            ' CanAddToQuicklinkLib takes its value from the "Edit" entry. CanEdit itself comes
            ' from "CanIEdit" further down, so the two flags can differ.
            DirectCast(rslt, PermissionData).CanAddToQuicklinkLib = EkFunctions.DoesKeyExist(permissionObj, "Edit") AndAlso Convert.ToInt32(permissionObj("Edit")) = 1
            DirectCast(rslt, PermissionData).CanApprove = EkFunctions.DoesKeyExist(permissionObj, "CanIApprove") AndAlso Convert.ToInt32(permissionObj("CanIApprove")) = 1
            DirectCast(rslt, PermissionData).CanBreakPending = EkFunctions.DoesKeyExist(permissionObj, "BreakPending") AndAlso Convert.ToInt32(permissionObj("BreakPending")) = 1
            DirectCast(rslt, PermissionData).CanCreateTask = EkFunctions.DoesKeyExist(permissionObj, "CreateTask") AndAlso Convert.ToInt32(permissionObj("CreateTask")) = 1
            DirectCast(rslt, PermissionData).CanDecline = EkFunctions.DoesKeyExist(permissionObj, "CanIDecline") AndAlso Convert.ToInt32(permissionObj("CanIDecline")) = 1
            DirectCast(rslt, PermissionData).CanDelete = EkFunctions.DoesKeyExist(permissionObj, "Delete") AndAlso Convert.ToInt32(permissionObj("Delete")) = 1
            DirectCast(rslt, PermissionData).CanDeleteFolders = EkFunctions.DoesKeyExist(permissionObj, "DeleteFolders") AndAlso Convert.ToInt32(permissionObj("DeleteFolders")) = 1
            DirectCast(rslt, PermissionData).CanDeleteTask = EkFunctions.DoesKeyExist(permissionObj, "CanIDeleteTask") AndAlso Convert.ToInt32(permissionObj("CanIDeleteTask")) = 1
            DirectCast(rslt, PermissionData).CanDestructTask = EkFunctions.DoesKeyExist(permissionObj, "DestructTask") AndAlso Convert.ToInt32(permissionObj("DestructTask")) = 1
            DirectCast(rslt, PermissionData).CanEdit = EkFunctions.DoesKeyExist(permissionObj, "CanIEdit") AndAlso Convert.ToInt32(permissionObj("CanIEdit")) = 1
            DirectCast(rslt, PermissionData).CanEditApprovals = EkFunctions.DoesKeyExist(permissionObj, "EditApprovals") AndAlso Convert.ToInt32(permissionObj("EditApprovals")) = 1
            DirectCast(rslt, PermissionData).CanEditCollections = EkFunctions.DoesKeyExist(permissionObj, "CanIEditCollections") AndAlso Convert.ToInt32(permissionObj("CanIEditCollections")) = 1
            DirectCast(rslt, PermissionData).CanEditFolders = EkFunctions.DoesKeyExist(permissionObj, "EditFolders") AndAlso Convert.ToInt32(permissionObj("EditFolders")) = 1
            DirectCast(rslt, PermissionData).CanEditProperties = EkFunctions.DoesKeyExist(permissionObj, "EditProperties") AndAlso Convert.ToInt32(permissionObj("EditProperties")) = 1
            DirectCast(rslt, PermissionData).CanEditQLinks = EkFunctions.DoesKeyExist(permissionObj, "EditQlinks") AndAlso Convert.ToInt32(permissionObj("EditQlinks")) = 1
            ' The source key is "CanIEditSubmitted", and it sets the property named CanEditSumit.
            DirectCast(rslt, PermissionData).CanEditSumit = EkFunctions.DoesKeyExist(permissionObj, "CanIEditSubmitted") AndAlso Convert.ToInt32(permissionObj("CanIEditSubmitted")) = 1
            DirectCast(rslt, PermissionData).CanEditSummary = EkFunctions.DoesKeyExist(permissionObj, "CanIEditSummary") AndAlso Convert.ToInt32(permissionObj("CanIEditSummary")) = 1
            DirectCast(rslt, PermissionData).CanHistory = EkFunctions.DoesKeyExist(permissionObj, "CanIHistory") AndAlso Convert.ToInt32(permissionObj("CanIHistory")) = 1
            DirectCast(rslt, PermissionData).CanMetadataComplete = EkFunctions.DoesKeyExist(permissionObj, "MetadataComplete") AndAlso Convert.ToInt32(permissionObj("MetadataComplete")) = 1
            DirectCast(rslt, PermissionData).CanOverwriteLib = EkFunctions.DoesKeyExist(permissionObj, "OverwriteLib") AndAlso Convert.ToInt32(permissionObj("OverwriteLib")) = 1
            DirectCast(rslt, PermissionData).CanPreview = EkFunctions.DoesKeyExist(permissionObj, "CanIPreview") AndAlso Convert.ToInt32(permissionObj("CanIPreview")) = 1
            DirectCast(rslt, PermissionData).CanPublish = EkFunctions.DoesKeyExist(permissionObj, "CanIPublish") AndAlso Convert.ToInt32(permissionObj("CanIPublish")) = 1
            DirectCast(rslt, PermissionData).CanRedirectTask = EkFunctions.DoesKeyExist(permissionObj, "CanIRedirectTask") AndAlso Convert.ToInt32(permissionObj("CanIRedirectTask")) = 1
            DirectCast(rslt, PermissionData).CanRestore = EkFunctions.DoesKeyExist(permissionObj, "Restore") AndAlso Convert.ToInt32(permissionObj("Restore")) = 1
            DirectCast(rslt, PermissionData).CanSeeProperty = EkFunctions.DoesKeyExist(permissionObj, "SeeProperties") AndAlso Convert.ToInt32(permissionObj("SeeProperties")) = 1
            ' The row key is spelled "TransverseFolder"; a row that uses any other spelling leaves
            ' CanTraverseFolders False.
            DirectCast(rslt, PermissionData).CanTraverseFolders = EkFunctions.DoesKeyExist(permissionObj, "TransverseFolder") AndAlso Convert.ToInt32(permissionObj("TransverseFolder")) = 1
            ' CanView is driven by the "ReadOnly" entry. IsReadOnly is a separate flag read from
            ' "IsReadOnly", so the two are set independently.
            DirectCast(rslt, PermissionData).CanView = EkFunctions.DoesKeyExist(permissionObj, "ReadOnly") AndAlso Convert.ToInt32(permissionObj("ReadOnly")) = 1

            ' Role and state flags use the same exists-and-equals-1 rule as the permissions above.
            DirectCast(rslt, PermissionData).IsAdmin = EkFunctions.DoesKeyExist(permissionObj, "IsAdmin") AndAlso Convert.ToInt32(permissionObj("IsAdmin")) = 1
            DirectCast(rslt, PermissionData).IsCollections = EkFunctions.DoesKeyExist(permissionObj, "Collections") AndAlso Convert.ToInt32(permissionObj("Collections")) = 1
            DirectCast(rslt, PermissionData).IsLoggedIn = EkFunctions.DoesKeyExist(permissionObj, "IsLoggedIn") AndAlso Convert.ToInt32(permissionObj("IsLoggedIn")) = 1
            DirectCast(rslt, PermissionData).IsReadOnly = EkFunctions.DoesKeyExist(permissionObj, "IsReadOnly") AndAlso Convert.ToInt32(permissionObj("IsReadOnly")) = 1
            DirectCast(rslt, PermissionData).IsReadOnlyLib = EkFunctions.DoesKeyExist(permissionObj, "IsReadOnlyLib") AndAlso Convert.ToInt32(permissionObj("IsReadOnlyLib")) = 1
        End If
        ' The object is a UserPermissionData returned as its PermissionData base. Callers must
        ' cast it back to reach UserId, GroupId, the names and IsMembershipUser.
        Return rslt

    End Function
#End Region
End Class
