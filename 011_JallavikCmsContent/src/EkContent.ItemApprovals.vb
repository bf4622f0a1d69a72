#Region "Imports"

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.DataIO
Imports System.Linq
Imports System.Web.HttpContext
Imports Jallavik.Cms.Interfaces.Context

#End Region

#Region "EkContent"

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Members"
#End Region
#Region "Public functions"

#Region "Item Inheritance V2_0"

    '---------------------------------------------------------------
    '   Procedure code: ek_cContent_DB_v2_0.vb.EnableItemInheritance()
    '   Date:   10/28/2007
    '   
    '   Description: Enable item inheritance
    '
    '   Parameter(s): 
    '
    '       ItemObj:    Collection containing all of the values
    '                   that should be updated
    '   
    '       ItemObj("ItemID")           - ID of the folder
    '
    '   Return value(s): Boolean
    '---------------------------------------------------------------
    Public Function EnableItemInheritancev2_0(ByVal ItemObj As Collection) As Boolean

        ' Switches a folder or content item to inherit permissions, approvers and the private
        ' setting from the folder above it. The caller must be an admin on the item or hold the
        ' folder-admin role. The folder to inherit from is resolved first, the item's own
        ' permissions and approvers are captured, inheritance is set, and only then are the
        ' captured entries deleted. RequestType "folder" in any case selects folder handling, and
        ' any other value is treated as content. The Boolean returned is the result of whichever
        ' write ran last.
        Dim ContentDB As EkContentRW
        Dim Hash As New Hashtable
        Dim OneHash As Hashtable
        Dim iCounter As Integer
        Dim ApprovalObj As New Collection
        Dim OneObj As Collection
        Dim retval As Boolean
        Dim ParentID As Long
        Dim ItemID As Long
        Dim RequestType As String
        Dim Approvalname As String
        Dim folderObj As New Collection
        Dim bAllowed As Boolean = False
        Dim CLang As Integer

        Try

            ' The request's content language is saved here because it is set to -1 for several
            ' reads and writes below.
            CLang = m_RequestInfo.ContentLanguage
            ItemID = CType(ItemObj.Item("ItemID"), Long)
            RequestType = ItemObj.Item("RequestType")
            Approvalname = ItemObj.Item("Approvalname")
            ' Folders are checked against folder role membership and everything else against
            ' content role membership. IsAdmin on the item itself is accepted for both.
            If "folder" = RequestType.ToLower() Then
                bAllowed = (IsAllowed(ItemID, 0, RequestType, "IsAdmin", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                bAllowed = (IsAllowed(ItemID, 0, RequestType, "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If
            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            ContentDB = New EkContentRW(m_RequestInfo)


            ' Get the parent folder for a content block
            If LCase(RequestType) = "folder" Then
                folderObj = ContentDB.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                folderObj = ContentDB.GetContentByID(ItemID, False, False, True)
                ' Content rows hold their container under FolderID. Copying it under the key
                ' ParentID lets the next line read ParentID the same way for both kinds; for a
                ' folder, ParentID is the folder's own parent.
                folderObj.Add(folderObj("FolderID"), "ParentID")
            End If
            ' folderObj now describes the folder directly above the item: the container of a
            ' content item, or the parent of a folder.
            folderObj = ContentDB.GetFolderInfov2_0(folderObj("ParentID"), True, False, False)

            ' If that folder itself inherits, the item is pointed at the folder it inherits from,
            ' not at the inheriting folder. Example: an item in folder 20, which inherits from
            ' folder 5, gets ParentID 5; if folder 20 does not inherit, ParentID is 20.
            If CBool(folderObj("Inherited")) Then
                ParentID = folderObj("InheritedFrom")
            Else
                ParentID = folderObj("FolderID")
            End If

            ' The item's current user and group permissions are captured before inheritance is
            ' switched on. The loop further down deletes exactly these entries, so this read must
            ' come first.
            Hash = (New EkSiteRW(m_RequestInfo)).GetItemPermissions("", "", ItemID, 0, RequestType, False)

            'if the folder language is All, get the permission with language, otherwise there could be mixed.
            m_RequestInfo.ContentLanguage = -1
            ' Approvers are likewise captured before inheritance changes. The caller's language is
            ' restored straight away so the inheritance writes below run under it.
            ApprovalObj = ContentDB.GetItemApprovals(ItemID, RequestType)
            m_RequestInfo.ContentLanguage = CLang

            ' The before and after hooks bracket the inheritance write.
            ContentDB.OnBeforeUpdateItemInheritance(ItemID, RequestType, True)
            retval = ContentDB.SetItemInheritancev2_0(ItemID, RequestType, ParentID)
            ContentDB.OnAfterUpdateItemInheritance(ItemID, RequestType, True)

            ' Receives the same resolved ParentID that was just passed to SetItemInheritancev2_0.
            ContentDB.UpdateFolderApprovalMethod(ItemID, 0, ParentID)

            ' The private setting is copied from the resolved ParentID folder: it is enabled if
            ' that folder is private and disabled otherwise.
            folderObj = ContentDB.GetFolderInfov2_0(ParentID, True, False, False)
            If CBool(folderObj("PrivateContent")) Then
                retval = ContentDB.EnableItemPrivateSettingv2_0(ItemID, RequestType, True)
            Else
                retval = ContentDB.DisableItemPrivateSettingv2_0(ItemID, RequestType)
            End If


            'Delete all user and usergroup permisssions
            iCounter = 0

            ' Entries are read by integer keys 0 to Count-1, so three captured permissions are
            ' read at keys 0, 1 and 2. retval is overwritten on each pass.
            For iCounter = 0 To Hash.Count - 1
                OneHash = CType(Hash.Item(iCounter), Hashtable)
                retval = ContentDB.DeleteItemPermission(OneHash)
            Next

            'Delete all approvers
            For Each OneObj In ApprovalObj
                ' Each captured approver is deleted with the language at -1, the same setting used
                ' when they were read.
                m_RequestInfo.ContentLanguage = -1
                retval = ContentDB.DeleteItemApprovalv2_0(OneObj)
            Next

            m_RequestInfo.ContentLanguage = CLang

            ' Only folders run InheritanceRecursionv2_0, again under language -1, and for folders
            ' its result becomes the return value. Content items end after the deletions.
            If LCase(RequestType) = "folder" Then
                m_RequestInfo.ContentLanguage = -1
                retval = InheritanceRecursionv2_0(ItemID, ParentID, 2)
                m_RequestInfo.ContentLanguage = CLang
            End If
            Return retval
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs on success and on failure alike, so the shared request language never stays at
            ' -1 after this call.
            m_RequestInfo.ContentLanguage = CLang
            ContentDB = Nothing
            Hash = Nothing
            OneHash = Nothing
            ApprovalObj = Nothing
            folderObj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the approvers of an item after checking that the caller has ReadOnly access to it.
    ''' Display names are added by pGetItemApprovalsv2_0. ItemObj needs ItemID and RequestType.
    ''' </summary>
    Public Function GetItemApprovalsv2_0(ByVal ItemObj As Collection) As Collection

        Dim retval As New Collection
        Dim ItemID As Long
        Dim RequestType As String

        Try
            ItemID = CType(ItemObj.Item("ItemID"), Long)
            RequestType = ItemObj.Item("RequestType")

            If Not (IsAllowed(ItemID, 0, RequestType, "ReadOnly", 0)) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            Return pGetItemApprovalsv2_0(ItemID, RequestType)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Loads the item's approvers and adds DisplayUserName and DisplayUserGroupName to each row.
    ''' When the site's ADIntegration variable is 0, or the row's domain is empty, the bare name is
    ''' used; otherwise the name is written as name@domain. Example: UserName editor with Domain hq
    ''' shows as editor@hq when integration is on.
    ''' </summary>
    Private Function pGetItemApprovalsv2_0(ByVal ItemID As Long, ByVal RequestType As String) As Collection
        Dim retval As New Collection
        Dim Site As New Jallavik.Cms.Site.EkSite(m_RequestInfo)
        Dim ApprovalIntegration As Long
        Dim Approval As New Collection

        Try
            retval = New EkContentRW(m_RequestInfo).GetItemApprovals(ItemID, RequestType)

            ApprovalIntegration = CType(Site.GetSiteVariables()("ADIntegration"), Long)

            For Each Approval In retval
                ' Or evaluates both operands, so every row must hold Domain and UserGroupDomain as
                ' strings even when integration is off. Adding a display key fails if the row
                ' already has it, because Collection keys must be unique.
                If ApprovalIntegration = 0 Or CType(Approval("Domain"), String).Length = 0 Then
                    Approval.Add(CType(Approval("UserName"), String), "DisplayUserName")
                Else
                    Approval.Add(CType(Approval("UserName"), String) & "@" & CType(Approval("Domain"), String), "DisplayUserName")
                End If
                If ApprovalIntegration = 0 Or CType(Approval("UserGroupDomain"), String).Length = 0 Then
                    Approval.Add(CType(Approval("UserGroupName"), String), "DisplayUserGroupName")
                Else
                    Approval.Add(CType(Approval("UserGroupName"), String) & "@" & CType(Approval("UserGroupDomain"), String), "DisplayUserGroupName")
                End If
            Next

            Return retval
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Approval = Nothing
            retval = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the approvers not yet assigned to an item and adds the same display names as
    ''' pGetItemApprovalsv2_0. Access needs IsAdmin, checked with type users, or the folder-admin
    ''' role. An item that inherits its settings is refused with an error.
    ''' </summary>
    Public Function GetAllUnassignedItemApprovalsv2_0(ByVal ItemObj As Collection) As Collection
        Dim retval As New Collection
        Dim oContentRW As EkContentRW
        Dim ExtractedLocationHash As New Collection
        Dim ApprovalIntegration As Long
        Dim Approval As New Collection
        Dim ItemID As Long
        Dim RequestType As String
        Dim bAllowed As Boolean = False
        Try
            ItemID = CType(ItemObj.Item("ItemID"), Long)
            RequestType = ItemObj.Item("RequestType")
            If "folder" = RequestType.ToLower() Then
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If
            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            oContentRW = New EkContentRW(m_RequestInfo)
            If LCase(RequestType) = "folder" Then
                ExtractedLocationHash = oContentRW.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                ExtractedLocationHash = oContentRW.GetContentByID(ItemID, False, False, True)
            End If

            ' Inheriting items are rejected before any list is read.
            If CBool(ExtractedLocationHash.Item("Inherited")) Then
                Throw (New Exception(GetMessage("com: approvals cannot be retrieved")))
            End If

            retval = oContentRW.GetAllUnassignedItemApprovalsv2_0(ItemID, RequestType)

            ' This read passes the caller id and False to GetSiteVariables, unlike the
            ' parameterless call in pGetItemApprovalsv2_0.
            ApprovalIntegration = CType(((New Jallavik.Cms.Site.EkSite(m_RequestInfo)).GetSiteVariables(m_iCallerId, False)("ADIntegration")), Long)

            For Each Approval In retval
                If ApprovalIntegration = 0 Or CType(Approval("Domain"), String).Length = 0 Then
                    Approval.Add(CType(Approval("UserName"), String), "DisplayUserName")
                Else
                    Approval.Add(CType(Approval("UserName"), String) & "@" & CType(Approval("Domain"), String), "DisplayUserName")
                End If
                If ApprovalIntegration = 0 Or CType(Approval("UserGroupDomain"), String).Length = 0 Then
                    Approval.Add(CType(Approval("UserGroupName"), String), "DisplayUserGroupName")
                Else
                    Approval.Add(CType(Approval("UserGroupName"), String) & "@" & CType(Approval("UserGroupDomain"), String), "DisplayUserGroupName")
                End If
            Next

            Return retval
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            retval = Nothing
            oContentRW = Nothing
            ExtractedLocationHash = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Public entry point. It always runs the permission check by passing bypass False.
    ''' </summary>
    Public Function EnableItemPrivateSettingv2_0(ByVal ItemObj As Collection) As Boolean
        Return EnableItemPrivateSettingv2_0(ItemObj, False)
    End Function

    ' bypass skips the permission check, for internal callers that made their own.
    Private Function EnableItemPrivateSettingv2_0(ByVal ItemObj As Collection, ByVal bypass As Boolean) As Boolean

        Dim ContentDB As EkContentRW
        Dim retval As Boolean
        Dim ExtractedLocationHash As New Collection
        Dim ItemID As Long
        Dim RequestType As String
        Dim bAllowed As Boolean = False

        Try
            ItemID = CType(ItemObj.Item("ItemID"), Long)
            RequestType = ItemObj.Item("RequestType")
            If bypass Then
                bAllowed = True
            ElseIf "folder" = RequestType.ToLower() Then
                ' Folders also accept EditFolders permission on the folder itself. Content accepts
                ' only IsAdmin or the folder-admin role.
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsAllowed(ItemID, 0, "folder", "EditFolders", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If


            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            ContentDB = New EkContentRW(m_RequestInfo)

            If LCase(RequestType) = "folder" Then
                ExtractedLocationHash = ContentDB.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                ExtractedLocationHash = ContentDB.GetContentByID(ItemID, False, False, True)
            End If

            ' An inheriting item has its private setting copied from its parent by
            ' EnableItemInheritancev2_0, so changing it directly is refused.
            If CBool(ExtractedLocationHash.Item("Inherited")) Then
                Throw (New Exception(GetMessage("com: cannot enable private content")))
            End If

            ' The hooks bracket the write and receive True here; the disable path passes False.
            ContentDB.OnBeforeUpdatePrivateSetting(ItemID, RequestType, True)
            retval = ContentDB.EnableItemPrivateSettingv2_0(ItemID, RequestType, False)
            ContentDB.OnAfterUpdatePrivateSetting(ItemID, RequestType, True)
            Return retval
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentDB = Nothing
            ExtractedLocationHash = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Public entry point. It always runs the permission check by passing bypass False.
    ''' </summary>
    Public Function DisableItemPrivateSettingv2_0(ByVal ItemObj As Collection) As Boolean
        Return DisableItemPrivateSettingv2_0(ItemObj, False)
    End Function

    ' bypass skips the permission check, for internal callers that made their own.
    Private Function DisableItemPrivateSettingv2_0(ByVal ItemObj As Collection, ByVal bypass As Boolean) As Boolean

        Dim ContentDB As EkContentRW
        Dim retval As Boolean
        Dim ExtractedLocationHash As New Collection
        Dim ItemID As Long
        Dim RequestType As String
        Dim bAllowed As Boolean = False

        Try
            ItemID = CType(ItemObj.Item("ItemID"), Long)
            RequestType = ItemObj.Item("RequestType")
            If bypass Then
                bAllowed = True
            ElseIf "folder" = RequestType.ToLower() Then
                ' The rules match the enable path: folders also accept EditFolders.
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsAllowed(ItemID, 0, "folder", "EditFolders", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If

            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            ContentDB = New EkContentRW(m_RequestInfo)
            If LCase(RequestType) = "folder" Then
                ExtractedLocationHash = ContentDB.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                ExtractedLocationHash = ContentDB.GetContentByID(ItemID, False, False, True)
            End If

            If CBool(ExtractedLocationHash.Item("Inherited")) Then
                Throw (New Exception(GetMessage("com: cannot disable private content")))
            End If

            ContentDB.OnBeforeUpdatePrivateSetting(ItemID, RequestType, False)
            retval = ContentDB.DisableItemPrivateSettingv2_0(ItemID, RequestType)
            ContentDB.OnAfterUpdatePrivateSetting(ItemID, RequestType, False)
            Return retval
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentDB = Nothing
            ExtractedLocationHash = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds a user or group as the last approver of a folder or content item. A numeric FolderID
    ''' selects the folder; otherwise ContentID is used. ItemObj must hold the FolderID, ContentID,
    ''' UserID and UserGroupID keys, since each one is read. Items that inherit are refused.
    ''' </summary>
    Public Function AddItemApprovalv2_0(ByVal ItemObj As Collection) As Boolean

        Dim params As New Collection
        Dim ContentDB As EkContentRW
        Dim Approvals As New Collection
        Dim ExtractedLocationHash As New Collection
        Dim ItemID As Long
        Dim RequestType As String
        Dim bAllowed As Boolean = False

        Try
            params.Add(ItemObj.Item("FolderID"), "FolderID")
            params.Add(ItemObj.Item("ContentID"), "ContentID")
            params.Add(ItemObj.Item("UserID"), "UserID")
            params.Add(ItemObj.Item("UserGroupID"), "UserGroupID")

            If EkFunctions.IsNumeric(params.Item("FolderID")) = True Then
                RequestType = "folder"
                ItemID = CType(params.Item("FolderID"), Long)
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                RequestType = "content"
                ItemID = CType(params.Item("ContentID"), Long)
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If

            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            ContentDB = New EkContentRW(m_RequestInfo)

            If LCase(RequestType) = "folder" Then
                ExtractedLocationHash = ContentDB.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                ExtractedLocationHash = ContentDB.GetContentByID(ItemID, False, False, True)
            End If

            If CBool(ExtractedLocationHash.Item("Inherited")) Then
                Throw (New Exception(GetMessage("com: approvals cannot be added")))
            End If

            ' The new approver goes at the end. With three approvers already present it gets
            ' ApprovalOrder 4, and with none it gets 1.
            Approvals = ContentDB.GetItemApprovals(ItemID, RequestType)
            params.Add(Approvals.Count + 1, "ApprovalOrder")

            Return ContentDB.AddItemApprovalv2_0(params)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentDB = Nothing
            Approvals = Nothing
            params = Nothing
            ExtractedLocationHash = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes one approver, renumbers the ones left and re-evaluates the item's approval state.
    ''' Unlike add and reorder, the IsAdmin check here uses the item's own type, folder or content,
    ''' rather than users.
    ''' </summary>
    Public Function DeleteItemApprovalv2_0(ByVal ApprovalObj As Collection) As Boolean

        Dim params As New Collection
        Dim ContentDB As EkContentRW
        Dim Approvals As New Collection
        Dim ExtractedLocationHash As New Collection
        Dim ItemID As Long
        Dim RequestType As String
        Dim OrderCount As Long
        Dim bAllowed As Boolean = False

        Try
            params.Add(ApprovalObj.Item("UserID"), "UserID")
            params.Add(ApprovalObj.Item("UserGroupID"), "UserGroupID")
            params.Add(ApprovalObj.Item("FolderID"), "FolderID")
            params.Add(ApprovalObj.Item("ContentID"), "ContentID")

            If EkFunctions.IsNumeric(params.Item("FolderID")) = True Then
                RequestType = "folder"
                ItemID = CType(params.Item("FolderID"), Long)
                bAllowed = (IsAllowed(ItemID, 0, RequestType, "IsAdmin", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                RequestType = "content"
                ItemID = CType(params.Item("ContentID"), Long)
                bAllowed = (IsAllowed(ItemID, 0, RequestType, "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If

            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            ContentDB = New EkContentRW(m_RequestInfo)

            If LCase(RequestType) = "folder" Then
                ExtractedLocationHash = ContentDB.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                ExtractedLocationHash = ContentDB.GetContentByID(ItemID, False, False, True)
            End If

            ' Inheriting items keep their parent's approvers, so nothing is deleted for them.
            If CBool(ExtractedLocationHash.Item("Inherited")) Then
                Throw (New Exception(GetMessage("com: approvals cannot be deleted")))
            End If

            'remove approval
            ContentDB.DeleteItemApprovalv2_0(params)

            'set new approval order
            Approvals = ContentDB.GetItemApprovals(ItemID, RequestType)
            ' The remaining approvers are renumbered 1..n in the order GetItemApprovals returns
            ' them, closing the gap. Orders 1, 2, 3 with 2 removed become 1 and 2. The params
            ' variable is reused as the loop row because the delete above has already consumed its
            ' earlier contents.
            OrderCount = 0

            For Each params In Approvals
                ' The old order key is removed first because a Collection cannot take a second
                ' value under the same key.
                params.Remove("ApprovalOrder")
                OrderCount = OrderCount + 1

                params.Add(OrderCount, "ApprovalOrder")
                ContentDB.UpdateItemApprovalv2_0(params)
            Next

            'Check the status of whether to set approval or not
            ReSetApprovalStatev2_0(ItemID, RequestType)

            ' Success returns False as well; failures go through the exception handler.
            Return False

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentDB = Nothing
            Approvals = Nothing
            params = Nothing
            ExtractedLocationHash = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the order of an item's approvers from the comma-separated ApprovalOrder string, one
    ''' kind.id token per approver, and then re-evaluates the approval state. The same permission
    ''' rules apply as when adding an approver.
    ''' </summary>
    Public Function UpdateApprovalOrderv2_0(ByVal ApprovalObj As Collection) As Boolean
        Dim params As New Collection
        Dim OneObj As New Collection
        Dim ContentDB As EkContentRW
        Dim ItemID As Long
        Dim RequestType As String
        Dim Orders() As String
        Dim OneOrder() As String
        Dim OrderCount As Long
        Dim arCount As Long
        Dim bAllowed As Boolean = False

        Try
            params.Add(ApprovalObj.Item("FolderID"), "FolderID")
            params.Add(ApprovalObj.Item("ContentID"), "ContentID")

            If EkFunctions.IsNumeric(params.Item("FolderID")) = True Then
                RequestType = "folder"
                ItemID = CType(params.Item("FolderID"), Long)
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            Else
                RequestType = "content"
                ItemID = CType(params.Item("ContentID"), Long)
                bAllowed = (IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False))
            End If

            If (bAllowed = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            ' Example: user.12,group.7 gives user 12 order 1 and group 7 order 2. A token whose
            ' first part is not exactly user is treated as a group, and the id is the part after
            ' the last dot.
            Orders = Split(ApprovalObj.Item("ApprovalOrder"), ",")
            OrderCount = 0

            ContentDB = New EkContentRW(m_RequestInfo)

            For arCount = LBound(Orders) To UBound(Orders)
                OneOrder = Split(Orders(arCount), ".")
                If OneOrder(LBound(OneOrder)) = "user" Then
                    params.Add(OneOrder(UBound(OneOrder)), "UserID")
                    params.Add("", "UserGroupID")
                Else
                    params.Add("", "UserID")
                    params.Add(OneOrder(UBound(OneOrder)), "UserGroupID")
                End If
                ' OrderCount follows the position of the token in the list, starting at 1.
                OrderCount = OrderCount + 1

                params.Add(OrderCount, "ApprovalOrder")
                ContentDB.UpdateItemApprovalv2_0(params)

                ' The per-token keys are removed after each update so the next token can add them
                ' again. FolderID and ContentID stay in params for every update.
                params.Remove("ApprovalOrder")
                params.Remove("UserID")
                params.Remove("UserGroupID")
            Next

            'Check the status of whether to set approval or not
            ReSetApprovalStatev2_0(ItemID, RequestType)

            ' Success returns False as well, as in DeleteItemApprovalv2_0.
            Return False

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            params = Nothing
            ContentDB = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the history list of a content item after checking that the caller has ReadOnly
    ''' access to it.
    ''' </summary>
    Public Function GetHistoryListv2_0(ByVal cId As Long) As Collection
        Dim retval As Collection = Nothing
        Try
            If Not (IsAllowed(cId, 0, "content", "ReadOnly", 0)) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            retval = New EkContentRW(m_RequestInfo).GetHistoryList(cId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return retval
    End Function

#End Region

#End Region
End Class

#End Region
