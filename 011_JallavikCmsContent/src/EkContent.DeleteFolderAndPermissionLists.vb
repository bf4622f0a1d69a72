' Deletes folders together with everything beneath them, and builds permission lists of users and
' groups for a folder or content item, with every entry point first checking the caller's rights.
' A folder delete goes from DeleteFolderById to DeleteContentFolderv2_0, which checks rights,
' switches the request language to -1 and confirms the folder exists. It then hands off to a
' recursive routine that clears child folders first, then content, then the folder's own records.
' The permission-list functions share one pattern: admin or PublishContent role check, a
' data-layer query, and, for Collection results, display names that include the domain when the
' ADIntegration site variable is set. The V4 and Cms/Membership wrappers only filter those results
' on a 0/1 membership flag.
Option Strict Off
Option Explicit On
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Extensions
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' True only for "on" or "true" in any letter case, or exactly "1"; Nothing and every other
    ''' value give False. For example "ON" gives True, while " 1" with a leading space or "yes"
    ''' gives False.
    ''' </summary>
    Private Function ValidateMetaInheritance(ByVal v As Object) As Boolean
        If (v Is Nothing) Then
            Return False
        End If
        If Convert.ToString(v).ToLower() = "on" OrElse Convert.ToString(v) = "1" OrElse Convert.ToString(v).ToLower() = "true" Then
            Return True
        End If
        Return False
    End Function

    '***************************************************************************************************
    '*** Folder Procedures

    Private Sub AddFolderSitemapPath(ByVal folderId As Int64, ByVal sitemapPath() As Common.SitemapPath)
        Try
            ' Passes straight to the data layer; any failure is routed through
            ' EkException.ThrowException like the other methods here.
            Dim dataIO As EkContentRW = New EkContentRW(m_RequestInfo)
            dataIO.AddFolderSitemapPath(folderId, sitemapPath)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the id in a Collection under the key "FolderID", the only key DeleteContentFolderv2_0
    ''' reads from its argument.
    ''' </summary>
    Public Function DeleteFolderById(ByVal Id As Int64) As Boolean
        Dim obj As Collection = New Collection
        Try
            obj.Add(Id, "FolderID")
            DeleteFolderById = DeleteContentFolderv2_0(obj)
            Exit Function
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the recursion's result. Callers need DeleteFolders permission on the folder, or, for
    ''' a task-type folder only, membership in the TaskView role.
    ''' </summary>
    Public Function DeleteContentFolderv2_0(ByVal FolderObj As Collection) As Boolean
        Dim obj As Collection = New Collection
        Dim objUsers As Collection = New Collection
        Dim objGroup As Collection = New Collection
        Dim bContentDeleted As Boolean
        Dim lFoldId As Int64
        Dim lParentID As Int64
        Dim lUserID As Int64
        Dim iLanguageId As Int64 = m_RequestInfo.ContentLanguage
        Dim iFolderType As Jallavik.Cms.Common.EkEnumeration.FolderType
        Try
            ' A missing "FolderID" key makes Collection.Item throw, which lands in the Catch
            ' below. The folder type is read here, before anything is deleted, because later steps
            ' depend on it.
            lFoldId = FolderObj.Item("FolderID")
            iFolderType = Me.GetFolderType(lFoldId)

            ' The role fallback checks m_RequestInfo.UserId, while the recursive delete and
            ' last-accessed update below use m_iCallerId.
            If Not (IsAllowed(lFoldId, 0, "folder", "DeleteFolders", 0)) Then
                If Not (iFolderType = Jallavik.Cms.Common.EkEnumeration.FolderType.TaskType AndAlso Me.IsARoleMember(Jallavik.Cms.Common.EkEnumeration.CmsRoleIds.TaskView, m_RequestInfo.UserId, False)) Then
                    Throw (New Exception(Me.GetMessage("com: user does not have permission")))
                End If
            End If

            ' The current content language is saved and replaced by -1 while the folder is
            ' read and deleted. It is put back when the call ends, whether or not the delete succeeds.
            iLanguageId = m_RequestInfo.ContentLanguage
            m_RequestInfo.ContentLanguage = -1
            obj = New EkContentRW(m_RequestInfo).GetFolderInfov2_0(lFoldId, True, False, False)

            ' An empty collection from the language-neutral read means no folder row exists, so
            ' nothing is deleted.
            If obj.Count = 0 Then
                Throw New Exception("com: folder does not exist")
            End If
            lParentID = obj.Item("ParentID")

            objGroup.Add(lFoldId, "FolderID")
            objGroup.Add(Jallavik.ASM.AssetConfig.ActionToPerform.actionDeleteFolder, "ActionToPerform")
            ' Deletes from this folder down. An exception from the recursion skips the calendar
            ' reset and the result assignment below.
            bContentDeleted = DeleteContentFolderRecursionv2_0(m_iCallerId, lFoldId)

            ' Calendar folders affect the licensed site count, so it is reset once the folder is
            ' gone.
            If iFolderType = EkEnumeration.FolderType.Calendar Then
                LicenseManager.LicenseManager.ResetSiteCount(RequestInformation)
            End If

            'if a user mamangement has been done then update the last sccessed date
            Try
                ' AndAlso short-circuits, so the session is touched only when HTTPS is "on",
                ' compliance mode is set and a valid context with a session exists. Any failure in
                ' this block is swallowed by the empty Catch and does not change the delete
                ' result.
                If RequestInformation.HttpsProtocol = "on" AndAlso RequestInformation.CommerceSettings.ComplianceMode AndAlso Common.EkFunctions.IsContextValid AndAlso System.Web.HttpContext.Current.Session IsNot Nothing AndAlso Convert.ToBoolean(System.Web.HttpContext.Current.Session("ecmComplianceRequired")) Then
                    Dim userdataIO As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
                    userdataIO.UpdateLastAccessed(m_iCallerId)
                End If
            Catch ex As Exception

            End Try

            DeleteContentFolderv2_0 = bContentDeleted
            m_RequestInfo.ContentLanguage = iLanguageId
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Restores the saved language on both the success and the exception path, so the -1
            ' never leaks into later calls on the same request info.
            m_RequestInfo.ContentLanguage = iLanguageId
        End Try
    End Function

    Private Sub DeleteDirectory(ByVal path As String, ByVal dirPrefix As String)
        path = m_RequestInfo.PhysicalSitePath.TrimEnd(New Char() {"\"}) & "\" & dirPrefix & "\" & path.TrimStart(New Char() {"\"})
        Dim asd As New System.IO.DirectoryInfo(path)
        If asd.Exists Then
            asd.Delete(True)
        End If
    End Sub

    ''' <summary>
    ''' Works depth-first, so every subfolder is already gone when a folder's own rows are deleted.
    ''' CallerID is only passed on to deeper calls. Any exception stops the walk where it is. Child
    ''' folders already handled stay deleted, and this folder's later items and its own row are left
    ''' in place.
    ''' </summary>
    Private Function DeleteContentFolderRecursionv2_0(ByRef CallerID As Int64, ByVal folderID As Int64) As Boolean
        Dim dataIO As EkContentRW
        Dim iCurrentID As Int64
        Dim objGroup As Collection = New Collection
        Dim objContents As Collection = New Collection
        Dim objFolders As Collection = New Collection
        Dim taskDataIO As New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
        Dim sTaskID As String
        Dim bCheckLocale As Boolean = False

        Try
            dataIO = New EkContentRW(m_RequestInfo)
            Dim childFolderList As List(Of Int64) = dataIO.GetChildFolderList(folderID)
            For Each i As Long In childFolderList
                DeleteContentFolderRecursionv2_0(CallerID, i) ' do child folders fisrt
            Next

            ' Calendar references to this folder are cleared with Nothing before its content is
            ' removed.
            taskDataIO.UpdateCalendarFolderID(folderID, Nothing)

            Dim folderContentList As List(Of ContentData) = dataIO.GetFolderContentList(folderID)
            For Each contData As ContentData In folderContentList
                iCurrentID = contData.Id
                ' A product that has orders and exists in only one language blocks the whole
                ' delete. The same product with a second language entry is deleted.
                If ((contData.ContType = Common.EkEnumeration.CMSContentType.Products) AndAlso _
                        (dataIO.IsOrdered(contData.Id) > 0) AndAlso (dataIO.GetEntryLanguageCount(contData.Id) = 1)) Then
                    Throw (New Exception(Me.GetMessage("lbl err ordered products cannot be deleted")))
                End If
                ' Per item, the order is: library entries, task links and tasks, then the content
                ' itself.
                dataIO.DeleteLibraryItemByContentID(contData.Id)
                ' Task ids come back as one string from the module data-layer view of the same
                ' object and are passed as-is to both task calls.
                sTaskID = CType(dataIO, Jallavik.Cms.DataIO.EkModuleRW).GetTaskIDs(contData.Id, -1, -1, 1, False)
                Dim taskRW As New EkTask(m_RequestInfo)
                taskRW.UnAssignContentForTasks(CStr(sTaskID), contData.Id)
                taskRW.DeleteTasks(CStr(sTaskID), Common.EkEnumeration.EntityType.Task, True)

                dataIO.DeleteContent(contData.Id, True)
            Next

            ' Folder 0 has its child folders and content cleared, but its sitemap path, library
            ' folder and folder row are kept.
            If folderID <> 0 Then
                ' Runs under the language set by the caller; from DeleteContentFolderv2_0 that is
                ' -1.
                dataIO.DeleteFolderSitemapPath(folderID, m_RequestInfo.ContentLanguage)

                Dim esl As New Jallavik.Cms.Library.EkLibrary(m_RequestInfo)
                esl.DeleteFSlibFolder(folderID)

                dataIO.DeleteContentFolderv2_0(folderID)
            End If

            DeleteContentFolderRecursionv2_0 = True
            Exit Function
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            dataIO = Nothing
        End Try
    End Function


#Region "Permissions"
#Region "Get Ordered Item Permission"
    ''' <summary>
    ''' Expects the keys "UserID", "ItemID", "RequestType" and "UserGroupList". A RequestType of
    ''' "folder" in any case checks the folder role; any other value checks the content role. The
    ''' caller must be an admin or hold PublishContent on the item.
    ''' </summary>
    Public Function GetOrderedItemPermissionsv2_0(ByVal cPermObj As Collection) As Collection
        Dim objPermission As Collection = New Collection
        Dim obj As Collection = New Collection
        Dim _userID As Long
        Dim _itemID As Long
        Dim _requestType As String
        Dim _userGroupList As String
        Dim objUserGroup As Collection = New Collection
        Dim domainConfigSetting As Long
        Dim bPermision As Boolean = False

        Try
            ' A non-numeric UserID such as "abc" becomes 0 instead of failing the conversion.
            If EkFunctions.IsNumeric(cPermObj("UserID")) Then
                _userID = CType(cPermObj("UserID"), Long)
            Else
                _userID = 0
            End If
            _itemID = CType(cPermObj("ItemID"), Long)
            _requestType = CType(cPermObj("RequestType"), String)
            _userGroupList = CType(cPermObj("UserGroupList"), String)


            '' check to see if user is an admin or role member of the subject content & folder
            If ("folder" = _requestType.ToLower()) Then
                bPermision = (IsAllowed(_itemID, 0, "users", "IsAdmin", 0) OrElse (IsARoleMemberForFolder(Common.EkEnumeration.CmsRoleIds.PublishContent, _itemID, m_RequestInfo.CallerId, False)))
            Else
                bPermision = (IsAllowed(_itemID, 0, "users", "IsAdmin", 0) OrElse (IsARoleMemberForContent(Common.EkEnumeration.CmsRoleIds.PublishContent, _itemID, m_RequestInfo.CallerId, False)))
            End If

            If Not (bPermision) Then
                Throw New Exception(Me.GetMessage("com: user does not have permission"))
            End If

            objPermission = New EkContentRW(m_RequestInfo).GetOrderedItemPermissionsv2_0(_userID, _userGroupList, _itemID, _requestType)

            domainConfigSetting = New EkSite(m_RequestInfo).GetSiteVariables(m_iCallerId, False).Item("ADIntegration")


            ' Each row gets "DisplayUserName" and "DisplayUserGroupName". With ADIntegration set
            ' and a non-empty domain, the name becomes name@domain, for example "editor" and
            ' "sales" give "editor@sales"; otherwise the plain name is used. Because Or evaluates
            ' both sides, the domain fields must be strings even when integration is off.
            For Each obj In objPermission
                If ((domainConfigSetting = False) Or CType(obj("Domain"), String).Length = 0) Then
                    ' Collection.Add throws if a row already carries these keys, so rows must
                    ' arrive without display names.
                    obj.Add(CType(obj("UserName"), String), "DisplayUserName")
                Else
                    obj.Add(CType(obj("UserName"), String) & "@" & CType(obj("Domain"), String), "DisplayUserName")
                End If
                If ((domainConfigSetting = False) Or CType(obj("UserGroupDomain"), String).Length = 0) Then
                    obj.Add(CType(obj("UserGroupName"), String), "DisplayUserGroupName")
                Else
                    obj.Add(CType(obj("UserGroupName"), String) & "@" & CType(obj("UserGroupDomain"), String), "DisplayUserGroupName")
                End If
            Next

            Return objPermission
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Keeps only rows whose MemberShipUser is 1. Every row goes through the same permission check
    ''' and display-name step as GetOrderedItemPermissionsv2_0.
    ''' </summary>
    Public Function GetMemShpOrderedItemPermissionsV4(ByVal cPermObj As Collection) As Collection
        Dim objPermission As New Collection
        Dim obj As Collection = Nothing

        Try
            Dim permissionList As Collection = GetOrderedItemPermissionsv2_0(cPermObj)
            If (permissionList.Count <> 0) Then
                For Each obj In permissionList
                    If obj("MemberShipUser") = 1 Then
                        objPermission.Add(obj)
                    End If
                Next
            End If
            Return objPermission
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' The complement of the membership variant: keeps rows whose MemberShipUser is 0. With no
    ''' declared return type the result is typed Object. Clearing locals in Finally does not clear
    ''' the returned collection, because the function's return variable keeps its own reference.
    ''' </summary>
    Public Function GetCmsOrderedItemPermissionsV4(ByVal cPermObj As Collection)
        Dim objPermission As Collection = New Collection
        Dim objOrdPermission As Collection
        Dim obj As Collection
        Try
            objOrdPermission = Me.GetOrderedItemPermissionsv2_0(cPermObj)
            If (objOrdPermission.Count <> 0) Then
                For Each obj In objOrdPermission
                    If (obj("MemberShipUser") = 0) Then
                        objPermission.Add(obj)
                    End If
                Next
            End If
            GetCmsOrderedItemPermissionsV4 = objPermission
            Exit Function
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objOrdPermission = Nothing
            objPermission = Nothing
        End Try
    End Function

#End Region
#Region "GetAllUnAssignedPermission V4 version"


    ''' <summary>
    ''' Rows with a numeric UserGroupID are treated as groups and kept when MemberShipGroup is 1.
    ''' Other rows are treated as users and kept when MemberShipUser is 1.
    ''' </summary>
    <Obsolete("Use GetMembershipUnassignedPermissionList")> Public Function GetAllUnassignedMemShpPermByItemV4(ByVal ItemObj As Collection) As Collection
        Dim objPermission As Collection = New Collection
        Dim objUnassignedPermission As Collection
        Dim obj As Collection
        Try
            objUnassignedPermission = Me.GetAllUnassignedPermissionsByItemv2_0(ItemObj)
            If objUnassignedPermission.Count <> 0 Then
                For Each obj In objUnassignedPermission
                    If EkFunctions.IsNumeric(obj("UserGroupID")) Then
                        If obj("MemberShipGroup") = 1 Then
                            objPermission.Add(obj)
                        End If
                    ElseIf obj("MemberShipUser") = 1 Then
                        objPermission.Add(obj)
                    End If
                Next
            End If
            GetAllUnassignedMemShpPermByItemV4 = objPermission
            Exit Function
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objUnassignedPermission = Nothing
            objPermission = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fixes the user type to MemberUser; the full overload applies the same permission and
    ''' inheritance checks.
    ''' </summary>
    Public Function GetMembershipUnassignedPermissionList(ByVal itemId As Long, ByVal requestType As String, ByVal pagingInfo As Jallavik.Cms.PagingInfo) As List(Of Jallavik.Cms.UserGroupData)
        Return GetUnassignedPermissionList(itemId, requestType, Common.EkEnumeration.UserTypes.MemberUser, pagingInfo)
    End Function

    ''' <summary>
    ''' Same group-versus-user split as the membership variant, but it keeps rows whose flag is 0.
    ''' </summary>
    <Obsolete("Use GetCmsUnassignedPermissionList")> Public Function GetAllCmsUnassignedPermByItemV4(ByVal ItemObj) As Collection
        Dim objPermission As Collection = New Collection
        Dim objUnassignedPermission As Collection
        Dim obj As Collection
        Try
            objUnassignedPermission = Me.GetAllUnassignedPermissionsByItemv2_0(ItemObj)
            If (objUnassignedPermission.Count <> 0) Then
                For Each obj In objUnassignedPermission
                    If (EkFunctions.IsNumeric(obj("UserGroupID"))) Then
                        If ((obj("MemberShipGroup") = 0)) Then
                            objPermission.Add(obj)
                        End If
                    Else
                        If (obj("MemberShipUser") = 0) Then
                            objPermission.Add(obj)
                        End If
                    End If
                Next
            End If
            GetAllCmsUnassignedPermByItemV4 = objPermission
            Exit Function
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objUnassignedPermission = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Fixes the user type to CmsUser; otherwise identical to the membership variant.
    ''' </summary>
    Public Function GetCmsUnassignedPermissionList(ByVal itemId As Long, ByVal requestType As String, ByVal pagingInfo As Jallavik.Cms.PagingInfo) As List(Of Jallavik.Cms.UserGroupData)
        Return GetUnassignedPermissionList(itemId, requestType, Common.EkEnumeration.UserTypes.CmsUser, pagingInfo)
    End Function

    ''' <summary>
    ''' Reads "ItemID" and "RequestType", checks the same admin or PublishContent rights, then loads
    ''' the folder or content record.
    ''' </summary>
    <Obsolete("Use GetUnassignedPermissionList")> Public Function GetAllUnassignedPermissionsByItemv2_0(ByVal ItemObj As Collection) As Collection
        Dim dataIO As EkContentRW
        Dim objPermission As Collection = New Collection
        Dim objUserInfo As Collection = New Collection
        Dim obj As Collection = New Collection
        Dim domainConfigSetting As Long
        Dim lItemId As Long
        Dim lUID As Long
        Dim sItemType As String
        Dim bPermision As Boolean = False

        Try
            lUID = CType(ItemObj("ItemID"), Long)
            sItemType = CType(ItemObj("RequestType"), String)


            '' check to see if user is an admin or role member of the subject content & folder
            If ("folder" = sItemType.ToLower()) Then
                bPermision = (IsAllowed(lUID, 0, "users", "IsAdmin", 0) OrElse (IsARoleMemberForFolder(Common.EkEnumeration.CmsRoleIds.PublishContent, lUID, m_RequestInfo.CallerId, False)))
            Else
                bPermision = (IsAllowed(lUID, 0, "users", "IsAdmin", 0) OrElse (IsARoleMemberForContent(Common.EkEnumeration.CmsRoleIds.PublishContent, lUID, m_RequestInfo.CallerId, False)))
            End If

            If Not (bPermision) Then
                Throw New Exception(Me.GetMessage("com: user does not have permission"))
            End If

            dataIO = New EkContentRW(m_RequestInfo)

            If (LCase(sItemType) = "folder") Then
                objUserInfo = dataIO.GetFolderInfov2_0(lUID, True, False, False)
            Else
                objUserInfo = dataIO.GetContentByID(lUID, False, False, True)
            End If

            ' Items that inherit permissions are rejected. Unassigned entries are only listed for
            ' items holding their own permission set, and the record must carry an "Inherited"
            ' value.
            If (CType(objUserInfo.Item("Inherited"), Boolean) = True) Then
                Throw (New Exception(Me.GetMessage("com: permissions cannot be accessed")))
            End If

            objPermission = dataIO.GetAllUnassignedPermissionsByItemv2_0(lUID, sItemType)
            domainConfigSetting = New EkSite(m_RequestInfo).GetSiteVariables(m_iCallerId, False).Item("ADIntegration")
            ' Reuses objUserInfo as the loop variable because the item record is no longer needed.
            ' The display-name rules match GetOrderedItemPermissionsv2_0.
            For Each objUserInfo In objPermission
                If ((domainConfigSetting = False) Or CType(objUserInfo("Domain"), String).Length = 0) Then
                    objUserInfo.Add(CType(objUserInfo("UserName"), String), "DisplayUserName")
                Else
                    objUserInfo.Add(CType(objUserInfo("UserName"), String) & "@" & CType(objUserInfo("Domain"), String), "DisplayUserName")
                End If
                If ((domainConfigSetting = False) Or CType(objUserInfo("UserGroupDomain"), String).Length = 0) Then
                    objUserInfo.Add(CType(objUserInfo("UserGroupName"), String), "DisplayUserGroupName")
                Else
                    objUserInfo.Add(CType(objUserInfo("UserGroupName"), String) & "@" & CType(objUserInfo("UserGroupDomain"), String), "DisplayUserGroupName")
                End If
            Next
            GetAllUnassignedPermissionsByItemv2_0 = objPermission
            Exit Function
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            dataIO = Nothing
            objPermission = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the filter "All".
    ''' </summary>
    Public Function GetUnassignedPermissionList(ByVal itemId As Long, ByVal requestType As String, ByVal userGroupType As Jallavik.Cms.Common.EkEnumeration.UserTypes, ByVal pagingInfo As Jallavik.Cms.PagingInfo) As List(Of Jallavik.Cms.UserGroupData)
        Return GetUnassignedPermissionList(itemId, requestType, userGroupType, pagingInfo, "All")
    End Function

    ''' <summary>
    ''' Same rights and inheritance checks as the Collection version, but returns typed
    ''' UserGroupData. No display names are built here; paging and filtering are passed through to
    ''' the data layer.
    ''' </summary>
    Public Function GetUnassignedPermissionList(ByVal itemId As Long, ByVal requestType As String, ByVal userGroupType As Jallavik.Cms.Common.EkEnumeration.UserTypes, ByVal pagingInfo As Jallavik.Cms.PagingInfo, ByVal FilterType As String) As List(Of Jallavik.Cms.UserGroupData)
        Dim itemPermissionData As List(Of Jallavik.Cms.UserGroupData) = New List(Of Jallavik.Cms.UserGroupData)()
        Dim objUserInfo As Collection = New Collection
        Dim dataIO As EkContentRW
        Dim bPermision As Boolean = False

        Try
            '' check to see if user is an admin or role member of the subject content & folder
            If ("folder" = requestType.ToLower()) Then
                bPermision = (IsAllowed(itemId, 0, "users", "IsAdmin", 0) OrElse (IsARoleMemberForFolder(Common.EkEnumeration.CmsRoleIds.PublishContent, itemId, m_RequestInfo.CallerId, False)))
            Else
                bPermision = (IsAllowed(itemId, 0, "users", "IsAdmin", 0) OrElse (IsARoleMemberForContent(Common.EkEnumeration.CmsRoleIds.PublishContent, itemId, m_RequestInfo.CallerId, False)))
            End If

            If Not (bPermision) Then
                Throw New Exception(Me.GetMessage("com: user does not have permission"))
            End If

            dataIO = New EkContentRW(m_RequestInfo)

            If (LCase(requestType) = "folder") Then
                objUserInfo = dataIO.GetFolderInfov2_0(itemId, True, False, False)
            Else
                objUserInfo = dataIO.GetContentByID(itemId, False, False, True)
            End If

            ' An inheriting item is rejected before any query runs, so paging is never applied to
            ' it.
            If (CType(objUserInfo.Item("Inherited"), Boolean) = True) Then
                Throw (New Exception(Me.GetMessage("com: permissions cannot be accessed")))
            End If

            itemPermissionData = dataIO.GetUnassignedPermissionList(itemId, requestType, userGroupType, pagingInfo, FilterType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return itemPermissionData
    End Function
#End Region
#End Region
End Class
