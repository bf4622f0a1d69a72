' Implements the permission-removal side of the content service: deleting a group's permissions,
' removing a group from approval chains, deleting one user's or group's permission on a folder or
' content item, and breaking permission inheritance. Each method creates an EkContentRW from
' m_RequestInfo and hands storage work to it, while the checks and ordering live here. Several
' methods change m_RequestInfo.ContentLanguage to work through approvals one language at a time,
' then restore the saved value, also in Finally blocks, because later calls on the same instance
' read that shared setting. DeletePermission builds the collection that DeleteItemPermissionv2_0
' consumes. Both inheritance-disabling methods finish folder work with InheritanceRecursionv2_0,
' which pushes the new inheritance source down the folder tree.
#Region "Imports"

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
#End Region

Partial Public Class EkContent
    Implements IPermission

#Region "Member Variables"

#End Region

#Region "DeleteGroupPermission"
    ''' <summary>
    ''' Removes every object permission held by the group, passing the UserGroup object type so the
    ''' data layer treats groupId as a group id, not a user id. A bare Throw after logging keeps the
    ''' original stack trace for the caller.
    ''' </summary>
    Public Sub DeleteGroupPermission(ByVal groupId As Long) _
        Implements IPermission.DeleteGroupPermission
        Try
            Dim contentRW As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            contentRW.DeleteObjectPermission(groupId, EkEnumeration.CMSObjectTypes.UserGroup)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally

        End Try
    End Sub

#End Region

#Region "RemoveGroupFromApprovalChains"

    ''' <summary>
    ''' The data layer returns the ids of content items whose approval chains reference the group,
    ''' and each id is passed to AdjustApprovalChain to re-evaluate that item's pending approval. An
    ''' empty result does nothing.
    ''' </summary>
    Public Sub RemoveGroupFromApprovalChains(ByVal groupId As Long) Implements IPermission.RemoveGroupFromApprovalChains
        ' Starts as an empty array (upper bound -1), so Length is zero until the data layer
        ' returns.
        Dim approvalChainsToUpdate(-1) As Long
        Dim index As Integer
        Try
            approvalChainsToUpdate = (New DataIO.EkContentRW(m_RequestInfo)).GetApprovalChainsAffectedByGroupDeletes(groupId)
            If (approvalChainsToUpdate.Length > 0) Then
                For index = 0 To approvalChainsToUpdate.Length - 1
                    ' The Boolean result is ignored; an exception on one item stops the loop, and
                    ' items already adjusted stay adjusted.
                    Me.AdjustApprovalChain(approvalChainsToUpdate(index), groupId)
                Next
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Thin wrapper: the data layer removes the group from folder-level approval chains; errors are
    ''' logged and rethrown.
    ''' </summary>
    Public Sub RemoveGroupFromFolderApprovalChains(ByVal groupId As Long) Implements IPermission.RemoveGroupFromFolderApprovalChains
        Try
            Call (New DataIO.EkContentRW(m_RequestInfo)).RemoveGroupFromFolderApprovalChains(groupId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the folder variant, but for approval chains set directly on content items.
    ''' </summary>
    Public Sub RemoveGroupFromContentApprovalChains(ByVal groupId As Long) Implements IPermission.RemoveGroupFromContentApprovalChains
        Try
            Call (New DataIO.EkContentRW(m_RequestInfo)).RemoveGroupFromContentApprovalChains(groupId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates one content item's pending approval after a group has left its chain. Only
    ''' statuses "S" and "M" are handled, and any other status throws. With no next approver left,
    ''' the item counts as fully approved: an "M" item is deleted, or marked pending deletion, and
    ''' an "S" item is published, or marked pending publish, depending on whether the go-live date
    ''' has passed. With a next approver left, the approval state is rewritten and that approver is
    ''' messaged. deleteContent is set False before the Try block ends.
    ''' </summary>
    Private Function AdjustApprovalChain(ByVal cId As Long, ByVal groupId As Long) As Boolean
        Dim cStat As Collection
        Dim RequestInfo As Collection = New Collection
        Dim deleteContent As Boolean
        Dim contentRW As DataIO.EkContentRW
        Dim ekXml As EkXmlIndexing
        Dim strXmlReplString As String = ""
        Dim lPhysicalId As Long = -1

        Try
            contentRW = New DataIO.EkContentRW(m_RequestInfo)
            ekXml = New EkXmlIndexing(m_RequestInfo)
            cStat = contentRW.GetContentStatus(cId)
            Dim dtGoLive As Date
            ' An empty CurrentGoLive means no scheduled date, so the current UTC time is used,
            ' which makes the later "UtcNow >= dtGoLive" checks true and the action immediate.
            If (Len(cStat("CurrentGoLive")) <> 0) Then
                dtGoLive = EkFunctions.ReadDbDate(cStat("CurrentGoLive"))
            Else
                dtGoLive = DateTime.UtcNow
            End If
            If (strXmlReplString <> "") Then
                LCase(strXmlReplString)
            End If
            Dim strStatus As String = cStat("ContentStatus")
            Dim result As Boolean
            Dim lEditor As Long = cStat("CurrentUserID")
            Dim lType As Integer = cStat("ContentType")
            Select Case strStatus
                Case "S", "M"
                    lEditor = cStat("CurrentUserID")
                    ' cStat is replaced by the approval state here, so content-status fields such
                    ' as ContentType and CurrentUserID have to be read before this line.
                    cStat = Nothing
                    cStat = pGetApprovalState(cId)
                    Dim lApprovalChainIndex As Long = cStat("ApprovalChainSizes")
                    Dim strApprovedUsers As String

                    ' An empty NextApprover means nobody in the chain is still waiting to approve.
                    If CStr(cStat("NextApprover")).Length = 0 Then

                        If strStatus = "M" Then
                            RequestInfo.Add(m_iCallerId, "UserID")
                            RequestInfo.Add(cId, "ContentID")

                            ' Go-live reached: the edit copy is loaded and deleted, then the
                            ' editor is notified. Otherwise the item is marked pending "Delete",
                            ' and the editor is notified only when SetContentPending returns
                            ' False.
                            If DateTime.UtcNow >= dtGoLive Then
                                ' RequestInfo is replaced by the loaded edit content, so the
                                ' UserID and ContentID entries added just above are not what
                                ' pDeleteContent receives.
                                RequestInfo = contentRW.GetEditContent(cId)
                                deleteContent = pDeleteContent(RequestInfo)
                                result = Me.pNotifyApprovalComplete(lEditor, cId, RequestInfo)
                                deleteContent = False
                            Else
                                result = contentRW.SetContentPending(cId, "Delete")
                                If Not result Then
                                    result = Me.pNotifyApprovalComplete(lEditor, cId, Nothing)
                                End If
                                RequestInfo = Nothing
                                contentRW = Nothing
                            End If
                        Else
                            RequestInfo.Add(m_iCallerId, "UserID")
                            RequestInfo.Add(cId, "ContentID")
                            If DateTime.UtcNow >= dtGoLive Then
                                ' Go-live reached: publish now. Only Content and Archive_Content
                                ' types are then indexed for search.
                                result = pPublish(cId, lPhysicalId, Nothing)
                                ' Index the content
                                If (lType = EkEnumeration.CMSContentType.Content Or lType = EkEnumeration.CMSContentType.Archive_Content) Then
                                    ekXml.IndexDoc(cId, False)
                                End If
                                ' Notification and the three task-state updates run only when
                                ' pPublish returns False and the type is not 1111; these updates
                                ' pass -1 as the user, unlike the scheduled branch below.
                                If Not (result) AndAlso Not (lType = 1111) Then
                                    result = Me.pNotifyApprovalComplete(lEditor, cId, Nothing)

                                    Dim oTask As New EkTask(m_RequestInfo)
                                    result = oTask.UpdateStForUsrCntPrevSt(-1, cId, 1, 7, False) ' Approval Request
                                    result = oTask.UpdateStForUsrCntPrevSt(-1, cId, 2, 7, False) ' Approved Request
                                    result = oTask.UpdateStForUsrCntPrevSt(-1, cId, 5, 7, True) 'Checkout
                                    deleteContent = False
                                End If
                            Else
                                ' Future go-live: the item is marked pending "Publish". When that
                                ' returns False, the editor is notified and the task states are
                                ' updated under the caller's id. If the last result is still
                                ' False, the item's approval status is deleted.
                                result = contentRW.SetContentPending(cId, "Publish")
                                If Not result Then
                                    result = Me.pNotifyApprovalComplete(lEditor, cId, Nothing)

                                    Dim oTask As New EkTask(m_RequestInfo)
                                    result = oTask.UpdateStForUsrCntPrevSt(m_iCallerId, cId, 1, 7, False) ' Approval Request
                                    result = oTask.UpdateStForUsrCntPrevSt(m_iCallerId, cId, 2, 7, False) ' Approved Request
                                    result = oTask.UpdateStForUsrCntPrevSt(m_iCallerId, cId, 5, 7, False) ' Checkout
                                End If
                                If Not (result) Then
                                    result = contentRW.DeleteApprovalStatus(cId)
                                End If
                            End If
                        End If
                    Else
                        ' An approver remains, so a fresh request is built from the current
                        ' approval state for SetApprovalStatev2_0.
                        RequestInfo.Add(m_iCallerId, "UserID")
                        RequestInfo.Add(cId, "ContentID")
                        RequestInfo.Add("Update", "RequestType")
                        If (CStr(cStat("ApprovedIDs")).Length = 0) Then
                            strApprovedUsers = ""
                        Else
                            strApprovedUsers = CStr(cStat("ApprovedIDs"))
                        End If
                        RequestInfo.Add(strApprovedUsers, "ApprovedIDs")
                        ' Collection.Add throws on a duplicate key, so any existing NextApprover
                        ' entry is removed before adding it.
                        If (EkFunctions.DoesKeyExist(RequestInfo, "NextApprover")) Then
                            RequestInfo.Remove("NextApprover")
                        End If
                        RequestInfo.Add(CLng(cStat("NextApprover")), "NextApprover")
                        RequestInfo.Add(CStr(cStat("NextApproverType")), "NextApproverType")
                        RequestInfo.Add(CLng(cStat("ChainIndex")), "ChainIndex")
                        result = contentRW.SetApprovalStatev2_0(RequestInfo)
                        ' Collection has no update by key, hence Remove then Add. The stored state
                        ' keeps the original ChainIndex, while the message gets it plus one (for
                        ' example, 2 becomes 3).
                        RequestInfo.Remove("ChainIndex")
                        RequestInfo.Add(CLng(cStat("ChainIndex")) + 1, "ChainIndex")
                        result = pSendApprovalMessage(RequestInfo, CStr(cStat("NextApproverType")), "")
                    End If
                Case Else
                    Throw New Exception(GetMessage("com: incorrect state for call"))
            End Select
            deleteContent = False
        Catch ex As Exception
            ' ThrowException handles the failure; Finally drops the references on every path.
            EkException.ThrowException(ex)
        Finally
            cStat = Nothing
            RequestInfo = Nothing
            contentRW = Nothing
        End Try
        Return deleteContent
    End Function

#End Region

#Region "IPermission.DeleteItemPermissionv2_0"

    ''' <summary>
    ''' PermObj carries FolderID, ContentID, UserID and UserGroupID, plus an optional
    ''' isMembershipUser. A numeric FolderID selects the folder path, otherwise ContentID is used.
    ''' The caller must be admin on the item through IsAllowed, belong to AdminUsers, hold
    ''' AdminFolderUsers for the item, or hold CommunityAdmin or MemberAdmin when isMembershipUser
    ''' is 1. Items that still inherit permissions are refused. Matching approvals are deleted
    ''' before the permission itself, and for folders this runs once per approval language.
    ''' </summary>
    Public Function DeleteItemPermissionv2_0(ByVal PermObj As Collection) As Boolean Implements IPermission.DeleteItemPermissionv2_0

        Dim dc As DataIO.EkContentRW
        Dim hshResults As New Collection
        Dim ApprovalInfo As New Collection
        Dim ResultItemID As Long
        Dim ResultTypeName As String
        Dim Approval As Boolean
        Dim AllApprovals As Collection
        Dim CurApprovalInfo As Collection
        Dim bGroupMember As Boolean = False
        Dim PreviousApprovalLanguage As Integer
        Dim HasProfileWrite As Boolean
        Dim IsMembershipUser As Integer = 0

        Try
            ' The caller's language is saved here and restored in Finally, even when the loop
            ' below throws partway through.
            PreviousApprovalLanguage = m_RequestInfo.ContentLanguage

            ' The flag is optional; a missing or Nothing entry leaves it 0, so the profile-role
            ' route to access is not used.
            If EkFunctions.DoesKeyExist(PermObj, "isMembershipUser") Then
                If PermObj.Item("isMembershipUser") IsNot Nothing Then
                    IsMembershipUser = PermObj.Item("isMembershipUser")
                End If
            End If

            ' Non-short-circuit Or, so both role lookups always run.
            HasProfileWrite = IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, m_RequestInfo.UserId, False) Or IsARoleMember(EkEnumeration.CmsRoleIds.MemberAdmin, m_RequestInfo.UserId, False)

            If EkFunctions.IsNumeric(PermObj.Item("FolderID")) Then
                ResultItemID = CType(PermObj.Item("FolderID"), Long)
                ResultTypeName = "folder"
                ' OrElse stops at the first check that passes, so the more expensive role lookups
                ' run only when earlier checks fail.
                bGroupMember = IsAllowed(ResultItemID, 0, ResultTypeName, "IsAdmin", 0) OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminUsers, m_RequestInfo.UserId, False) OrElse Me.IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ResultItemID, m_RequestInfo.CallerId, False) OrElse (HasProfileWrite And IsMembershipUser = 1)
            Else
                ResultItemID = CType(PermObj.Item("ContentID"), Long)
                ResultTypeName = "content"
                bGroupMember = IsAllowed(ResultItemID, 0, ResultTypeName, "IsAdmin", 0) OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminUsers, m_RequestInfo.UserId, False) OrElse Me.IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ResultItemID, m_RequestInfo.CallerId, False) OrElse (HasProfileWrite And IsMembershipUser = 1)
            End If

            If Not (bGroupMember) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                ' Keys "FolderId" and "ContentId" differ in case from later lookups such as
                ' "FolderID"; VB Collection keys are case-insensitive, so those lookups still find
                ' them.
                hshResults.Add(PermObj.Item("FolderID"), "FolderId")
                hshResults.Add(PermObj.Item("ContentID"), "ContentId")
                hshResults.Add(PermObj.Item("UserID"), "UserID")
                hshResults.Add(PermObj.Item("UserGroupID"), "UserGroupID")
                dc = New DataIO.EkContentRW(m_RequestInfo)
                If (EkFunctions.IsNumeric(hshResults.Item("FolderID"))) Then
                    ' A folder that still inherits has no permissions of its own to delete, so the
                    ' request is rejected until inheritance is disabled.
                    If (dc.GetFolderInfov2_0(ResultItemID, True, False, False)("Inherited")) Then
                        Throw New Exception(GetMessage("com: permissions cannot be deleted"))
                    Else
                        ' DeletePermission passes "" as UserID for group deletions, which sends
                        ' groups down the 0 branch.
                        If (CStr(PermObj.Item("UserID")).Length > 0) Then
                            AllApprovals = dc.GetDistinctApprovalLanguages(CLng(PermObj.Item("UserID")))
                        Else
                            'groups are tricky to deal with so let's delete all the access
                            AllApprovals = dc.GetDistinctApprovalLanguages(0)
                        End If
                        ' Count is used as a Boolean, where any nonzero count is True. Each row's
                        ' ApprovalLanguage is set as the current language so
                        ' DeleteItemApprovalv2_0 removes the approval in that language.
                        If (AllApprovals.Count) Then
                            For Each CurApprovalInfo In AllApprovals
                                Me.m_RequestInfo.ContentLanguage = CLng(CurApprovalInfo("ApprovalLanguage"))
                                Approval = Me.DeleteItemApprovalv2_0(hshResults)
                            Next
                        End If
                        ' The caller's language is restored before the permission delete, so the
                        ' delete and its before/after hooks run in the original language.
                        Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
                        dc.OnBeforeDeletePermission(hshResults)
                        Approval = dc.DeleteItemPermissionv2_0(hshResults)
                        dc.OnAfterDeletePermission(hshResults)
                    End If
                Else
                    If (dc.GetContentByID(ResultItemID, False, False, True)("Inherited")) Then
                        Throw New Exception(GetMessage("com: permissions cannot be deleted"))
                    Else
                        ' Content items get a single approval delete in the current language,
                        ' unlike the per-language loop for folders.
                        Approval = Me.DeleteItemApprovalv2_0(hshResults)
                        dc.OnBeforeDeletePermission(hshResults)
                        Approval = dc.DeleteItemPermissionv2_0(hshResults)
                        dc.OnAfterDeletePermission(hshResults)
                    End If

                End If
                Return Approval
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
            dc = Nothing
            hshResults = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the PermObj that DeleteItemPermissionv2_0 expects, with "" in the unused slots. For
    ''' example, group 12 on folder 40 gives UserID "", UserGroupID 12, FolderID 40 and ContentID
    ''' "". Any itemType other than Folder is treated as content, and the Boolean result is
    ''' discarded.
    ''' </summary>
    Public Sub DeletePermission(ByVal id As Long, ByVal IsGroupId As Boolean, ByVal itemId As Long, ByVal itemType As EkEnumeration.CMSObjectTypes) Implements IPermission.DeletePermission

        Try
            Dim PermissionObj As New Collection

            If (IsGroupId = False) Then
                PermissionObj.Add(id, "UserID")
                PermissionObj.Add("", "UserGroupID")
            Else
                PermissionObj.Add("", "UserID")
                PermissionObj.Add(id, "UserGroupID")
            End If

            If itemType = EkEnumeration.CMSObjectTypes.Folder Then
                PermissionObj.Add(itemId, "FolderID")
                PermissionObj.Add("", "ContentID")
            Else
                PermissionObj.Add("", "FolderID")
                PermissionObj.Add(itemId, "ContentID")
            End If

            Me.DeleteItemPermissionv2_0(PermissionObj)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "IPermission.DisableItemInheritancev2_0"
    ''' <summary>
    ''' ItemObj carries ItemID, RequestType ("folder" or content) and an optional Override. The
    ''' current, inherited permissions and approvals are read first, inheritance is disabled, and
    ''' the snapshot is written back as the item's own entries. Content then gets its earlier
    ''' approval method restored. Folders get InheritanceRecursionv2_0 over their subtree and
    ''' approval method 0.
    ''' </summary>
    Public Function DisableItemInheritancev2_0(ByVal ItemObj As Collection) As Boolean Implements IPermission.DisableItemInheritancev2_0
        Dim dc As DataIO.EkContentRW
        Dim hshResults As New Hashtable
        Dim tmpHashtable As New Hashtable
        Dim AllApprovals As New Collection
        Dim CurApprovalInfo As New Collection
        Dim ApprovalInfo As New Collection
        Dim Approval As Boolean
        Dim PreviousApprovalLanguage As Long
        Dim bGroupMember As Boolean = False
        Dim i As Integer
        Dim ItemID As Long
        Dim RequestType As String
        Dim containContentId As Boolean = False

        Try
            PreviousApprovalLanguage = m_RequestInfo.ContentLanguage
            ItemID = CLng(ItemObj.Item("ItemID"))
            RequestType = ItemObj.Item("RequestType")
            ' Override = True skips the permission check entirely.
            If (EkFunctions.DoesKeyExist(ItemObj, "Override") AndAlso (ItemObj.Item("Override") = True)) Then
                bGroupMember = True
            ElseIf "folder" = RequestType.ToLower Then
                bGroupMember = IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False)
            Else
                bGroupMember = IsAllowed(ItemID, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMemberForContent(EkEnumeration.CmsRoleIds.AdminFolderUsers, ItemID, m_RequestInfo.CallerId, False)
            End If

            If Not (bGroupMember) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            Else
                dc = New DataIO.EkContentRW(m_RequestInfo)
                If (LCase(RequestType) = "folder") Then
                    ApprovalInfo = dc.GetFolderInfov2_0(ItemID, True, False, False)
                Else
                    ApprovalInfo = dc.GetContentByID(ItemID, False, False, True)
                End If

                ' Permissions are copied for folders, and for content only when it is not a
                ' MultilingualCopy. Otherwise hshResults stays empty and only approvals are
                ' carried over.
                If (LCase(RequestType) = "folder" Or (LCase(RequestType) = "content" AndAlso Not ApprovalInfo.Item("ContentSubType") = EkEnumeration.CMSContentSubtype.MultilingualCopy)) Then
                    hshResults = (New DataIO.EkSiteRW(m_RequestInfo)).GetItemPermissions("", "", ItemID, 0, RequestType, False)
                End If

                ' Approvals are read with ContentLanguage set to -1. Each returned row carries its
                ' own ApprovalLanguage, which is applied when that row is added back below.
                Me.m_RequestInfo.ContentLanguage = -1
                AllApprovals = dc.GetItemApprovals(ItemID, RequestType)
                Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
                ' Permissions and approvals were captured above, before inheritance is disabled
                ' here, and are re-added only afterwards.
                dc.OnBeforeUpdateItemInheritance(ItemID, RequestType, False)
                Approval = dc.DisableItemInheritancev2_0(ItemID, RequestType)
                dc.OnAfterUpdateItemInheritance(ItemID, RequestType, False)

                ' Each entry is a Hashtable for one permission row. It is re-pointed at this item:
                ' FolderId becomes the folder id, or "" for content with ContentId set to the
                ' item.
                For i = 0 To hshResults.Count - 1
                    tmpHashtable = hshResults.Item(i)
                    tmpHashtable.Remove("FolderId")

                    If (LCase(RequestType) = "folder") Then
                        tmpHashtable.Add("FolderId", ItemID)
                        Approval = dc.AddItemPermission(tmpHashtable)
                    Else
                        tmpHashtable.Add("FolderId", "")
                        Dim contentId As Long = -1
                        ' The flag is declared outside the loop and never reset, so no rows are
                        ' added from the first row whose ContentId already equals ItemID onward.
                        ' Example for ItemID 55 with ContentIds 0, 55, 0: the first row is added
                        ' and the other two are skipped.
                        If (Long.TryParse(CStr(tmpHashtable("ContentId")), contentId) AndAlso contentId = ItemID) Then
                            containContentId = True
                        End If
                        tmpHashtable.Remove("ContentId")
                        tmpHashtable.Add("ContentId", ItemID)
                        If (Not containContentId) Then
                            Approval = dc.AddItemPermission(tmpHashtable)
                        End If
                    End If
                Next

                ' Each captured approval is re-pointed at this item and added in its own language,
                ' and the caller's language is restored after the loop.
                For Each CurApprovalInfo In AllApprovals
                    CurApprovalInfo.Remove("FolderID")
                    If (LCase(RequestType) = "folder") Then
                        CurApprovalInfo.Add(ItemID, "FolderID")
                    Else
                        CurApprovalInfo.Add("", "FolderID")
                        CurApprovalInfo.Remove("ContentID")
                        CurApprovalInfo.Add(ItemID, "ContentID")
                    End If
                    Me.m_RequestInfo.ContentLanguage = CLng(CurApprovalInfo("ApprovalLanguage"))
                    Approval = dc.AddItemApprovalv2_0(CurApprovalInfo)
                Next
                Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage

                'overwrite the approvalmethod to stop interventions
                If (LCase(RequestType) <> "folder") Then
                    ' Content gets back the approval method read before inheritance was disabled.
                    Approval = dc.UpdateContentApprovalMethod(ItemID, CLng(ApprovalInfo.Item("ApprovalMethod")))
                End If

                If (LCase(RequestType) = "folder") Then
                    Me.m_RequestInfo.ContentLanguage = -1
                    ' Level 1 tells the recursion not to mark the starting folder itself, since
                    ' that folder now holds its own permissions.
                    Approval = Me.InheritanceRecursionv2_0(ItemID, ItemID, 1)
                    Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
                End If

                'overwrite the approvalmethod to stop interventions
                If (LCase(RequestType) = "folder") Then
                    ' Folders end with approval method 0, set after the recursion has finished.
                    Approval = dc.UpdateFolderApprovalMethod(ItemID, 0)
                End If

                Return Approval
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
            dc = Nothing
            hshResults = Nothing
            tmpHashtable = Nothing
            AllApprovals = Nothing
            ApprovalInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same copy-then-disable sequence as the public method, without the permission check, the
    ''' before/after hooks, the MultilingualCopy filter and the ContentId check. Both folders and
    ''' content get their earlier approval method restored.
    ''' </summary>
    Private Function pDisableItemInheritancev2_0(ByVal ItemObj As Collection) As Boolean
        ' For internal Use - to be called by DisableItemInheritance only.
        Dim dc As DataIO.EkContentRW
        Dim hshResults As New Hashtable
        Dim tmpHashtable As New Hashtable
        Dim Approvals As New Collection
        Dim CurApprovalInfo As New Collection
        Dim ApprovalInfo As New Collection
        Dim Approval As Boolean
        Dim PreviousApprovalLanguage As Long
        Dim i As Integer
        Dim ItemID As Long
        Dim RequestType As String

        Try
            PreviousApprovalLanguage = m_RequestInfo.ContentLanguage
            ItemID = CLng(ItemObj.Item("ItemID"))
            RequestType = ItemObj.Item("RequestType")
            dc = New DataIO.EkContentRW(m_RequestInfo)
            If (LCase(RequestType) = "folder") Then
                ApprovalInfo = dc.GetFolderInfov2_0(ItemID, True, False, False)
            Else
                ApprovalInfo = dc.GetContentByID(ItemID, False, False, True)
            End If
            ' Inherited = 0 means the item already has its own permissions, so nothing is copied
            ' and True is returned.
            If (ApprovalInfo.Item("Inherited") = 0) Then
                Approval = True
            Else
                hshResults = (New DataIO.EkSiteRW(m_RequestInfo)).GetItemPermissions("", "", ItemID, 0, RequestType, False)

                Me.m_RequestInfo.ContentLanguage = -1
                Approvals = dc.GetItemApprovals(ItemID, RequestType)
                Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
                Approval = dc.DisableItemInheritancev2_0(ItemID, RequestType)

                For i = 0 To hshResults.Count - 1
                    tmpHashtable = hshResults.Item(i)
                    tmpHashtable.Remove("FolderId")
                    If (LCase(RequestType) = "folder") Then
                        tmpHashtable.Add("FolderId", ItemID)
                    Else
                        tmpHashtable.Add("FolderId", "")
                        tmpHashtable.Remove("ContentId")
                        tmpHashtable.Add("ContentId", ItemID)
                    End If
                    Approval = dc.AddItemPermission(tmpHashtable)

                Next

                For Each CurApprovalInfo In Approvals
                    CurApprovalInfo.Remove("FolderID")
                    If (LCase(RequestType) = "folder") Then
                        CurApprovalInfo.Add(ItemID, "FolderID")
                    Else
                        CurApprovalInfo.Add("", "FolderID")
                        CurApprovalInfo.Remove("ContentID")
                        CurApprovalInfo.Add(ItemID, "ContentID")
                    End If
                    Me.m_RequestInfo.ContentLanguage = CLng(CurApprovalInfo("ApprovalLanguage"))
                    Approval = dc.AddItemApprovalv2_0(CurApprovalInfo)
                Next
                Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
                If (LCase(RequestType) = "folder") Then
                    Approval = dc.UpdateFolderApprovalMethod(ItemID, CLng(ApprovalInfo.Item("ApprovalMethod")))
                Else
                    Approval = dc.UpdateContentApprovalMethod(ItemID, CLng(ApprovalInfo.Item("ApprovalMethod")))
                End If

                If (LCase(RequestType) = "folder") Then
                    Me.m_RequestInfo.ContentLanguage = -1
                    Approval = Me.InheritanceRecursionv2_0(ItemID, ItemID, 1)
                    Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
                End If

            End If

            Return Approval

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
            dc = Nothing
            hshResults = Nothing
            tmpHashtable = Nothing
            Approvals = Nothing
            ApprovalInfo = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Points every inheriting descendant of folderID at InheritedFrom. First, child content that
    ''' still inherits is updated, each under its own language. Then the folder itself is updated,
    ''' except at Level 1. Then each child folder that still inherits is visited with Level + 1. For
    ''' example, starting at folder 10, its content is updated, and child folder 11 is set to
    ''' inherit from 10 before its own children are visited. A subtree stops at the first folder
    ''' that does not inherit. Exceptions are caught here, the language is restored, and the
    ''' function returns its default of False.
    ''' </summary>
    Private Function InheritanceRecursionv2_0(ByVal folderID As Long, ByRef InheritedFrom As Long, ByVal Level As Long) As Boolean
        Dim ContentList As New Collection
        Dim FolderList As New Collection
        Dim ContentInfo As New Collection
        Dim FolderInfo As New Collection
        Dim mData As New Collection
        Dim dc As DataIO.EkContentRW
        Dim PreviousApprovalLanguage As Long

        Try
            PreviousApprovalLanguage = m_RequestInfo.ContentLanguage
            dc = New DataIO.EkContentRW(m_RequestInfo)
            ContentList = dc.GetAllChildContentInfov2_0(folderID, "title", EkEnumeration.CMSContentType.AllTypes, True)
            For Each ContentInfo In ContentList
                If (ContentInfo.Item("Inherited")) Then
                    Me.m_RequestInfo.ContentLanguage = ContentInfo.Item("Language")
                    dc.SetItemInheritancev2_0(ContentInfo.Item("ID"), "content", InheritedFrom)
                End If
            Next
            ' Restored after the loop because each inheriting content item switched the language
            ' to its own.
            Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
            mData = New Collection
            If (Level <> 1) Then
                dc.SetItemInheritancev2_0(folderID, "folder", InheritedFrom)
            End If
            ' The cast requires dc's runtime type to be an EkLibraryRW, which supplies the
            ' child-folder query.
            FolderList = DirectCast(dc, DataIO.EkLibraryRW).GetAllChildContentFoldersv2_0(folderID, "FolderID")
            For Each FolderInfo In FolderList
                If (FolderInfo("Inherited")) Then
                    InheritanceRecursionv2_0(FolderInfo("ID"), InheritedFrom, Level + 1)
                End If
            Next
            Return True
        Catch ex As Exception
            Me.m_RequestInfo.ContentLanguage = PreviousApprovalLanguage
        Finally
            ContentList = Nothing
            FolderList = Nothing
            ContentInfo = Nothing
            FolderInfo = Nothing
            mData = Nothing
            dc = Nothing
        End Try
    End Function
#End Region

End Class
