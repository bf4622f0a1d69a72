' Handles content workflow: submitting content or a delete request into approval, publishing
' content, and setting, resetting or listing approval-chain state. pSubmit checks task and content
' status, writes the new state to the save table and content record, calls pInitApprovalChain to
' position the chain and then pApprove with "SubmitRequest". Folder-level resets go through
' ReSetApprovalStatev2_0 into pResetApprovalChainRecursion, which walks inherited content and
' subfolders and calls ReInitApprovalChainv2_0 per item, which in turn calls pInitApprovalChain.
' Approval state moves between these methods as string-keyed Collections such as ContentID,
' FolderID, UserID and BeginningOfChain.
Option Strict Off
Option Explicit On

Imports System
Imports Jallavik.Cms
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Properties"
#Region "  CallerID"
#End Region
#End Region

#Region "Actions--submit,approve, locking"
    ''' <summary>
    ''' Submits one item for approval (or for deletion when RequestType is "Delete") or publishes it
    ''' when RequestType is "Publish". ContObj must hold ContentID, FolderID, RequestType and
    ''' BeginningOfChain, and may hold OriginalFolderID. Returns True only when open tasks already
    ''' exist and SetContentState succeeds. The full submit path and the publish path both return
    ''' False.
    ''' </summary>
    Friend Function pSubmit(ByVal ContObj As Collection) As Boolean
        Dim strMessage As String
        ' Nothing assigned to a Boolean is False, so every path that does not set boolRet returns
        ' False.
        Dim boolRet As Boolean = Nothing

        Dim AuthInfo As New Collection
        Dim StateInfo As New Collection
        Dim CInfo As New Collection

        Dim RW As EkContentRW
        Dim cntInfo As Collection
        Dim cntID, fldID, lngLastApproverID As Long
        Dim strRequestType, strQuery As String
        Dim bBeginningOfChain As Boolean

        Dim UserRW As New DataIO.EkUserRW(m_RequestInfo)
        Dim tTask As EkTask
        Dim otask As EkTask
        Dim otasks As EkTasks
        Dim ntasks As Integer
        Dim iCnt As Integer
        Dim tArray() As String
        Dim OriginalFolderId As Long = -1
        Dim [cType] As Common.EkEnumeration.CMSContentType = Common.EkEnumeration.CMSContentType.Content
        Dim CollContent As New Collection
        Try
            cntID = CType(ContObj("ContentID"), Long)
            [cType] = CType(GetContentType(ContObj("ContentID")), Common.EkEnumeration.CMSContentType)
            fldID = CType(ContObj("FolderID"), Long)
            strRequestType = CType(ContObj("RequestType"), String)
            bBeginningOfChain = CType(ContObj("BeginningOfChain"), Boolean)
            RW = New EkContentRW(m_RequestInfo)

            ' A catalog entry with orders and only one language version cannot be deleted. If
            ' another language version exists, the delete request goes on.
            If ((strRequestType = "Delete" AndAlso [cType] = Common.EkEnumeration.CMSContentType.CatalogEntry) AndAlso RW.IsOrdered(cntID) > 0 AndAlso RW.GetEntryLanguageCount(cntID) = 1) Then
                Throw (New Exception(GetMessage("lbl err ordered products cannot be deleted")))
            End If


            tTask = New EkTask(m_RequestInfo)
            ' GetTaskIDs gives a comma-separated ID string. An empty or blank string means the
            ' item has no tasks and the task block is skipped.
            Dim temp As String = DirectCast(RW, DataIO.EkModuleRW).GetTaskIDs(cntID, -1, -1, 1, False)
            tArray = Split(temp, ",")
            If Not (temp.Trim = "") Then
                If UBound(tArray) >= 0 Then
                    ' Called once for each of the states 1, 2, 3, 4 and 6, each paired with 5, for
                    ' the caller and this content.
                    tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 1, 5, False)
                    tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 2, 5, False)
                    tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 3, 5, False)
                    tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 4, 5, False)
                    tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 6, 5, False)
                    Dim activeTask As Integer = 0
                    ' After the updates, re-reads the tasks and counts those still in state 1, 2,
                    ' 3, 4 or 6.
                    otasks = tTask.GetTasks(cntID, -1, -1, 1, "", 0, Nothing, "")
                    For iCnt = 1 To otasks.Count
                        otask = otasks.Item(iCnt)
                        If otask.State = 1 Or otask.State = 2 Or _
                            otask.State = 3 Or otask.State = 4 Or _
                            otask.State = 6 Then
                            activeTask = activeTask + 1
                        End If
                    Next
                    ' If any such task remains, a non-delete submit only marks the content "T" and
                    ' returns without touching the approval chain. This check lowercases and trims
                    ' the request type, but the other checks compare it exactly with "Delete".
                    If activeTask > 0 AndAlso Not (strRequestType.Trim.ToLower = "delete") Then
                        'The content status was already changed.
                        If (Not SetContentState(cntID, "T")) Then
                            Return False
                        Else
                            Return True
                        End If
                    End If
                End If
            End If

            cntInfo = RW.GetContentStatus(cntID)
            If Not cntInfo Is Nothing Then

                'Get User Info
                If CStr(cntInfo("ContentStatus")) = "T" _
                    Or CStr(cntInfo("ContentStatus")) = "I" _
                    Or CStr(cntInfo("ContentStatus")) = "S" _
                    Or ((CStr(cntInfo("ContentStatus")) = "A" Or CStr(cntInfo("ContentStatus")) = "M") And (strRequestType = "Delete")) Then

                    ' Only the internal admin ID passes True as the third argument when loading
                    ' the author's user record.
                    If m_iCallerId = EkConstants.InternalAdmin Then
                        AuthInfo = UserRW.GetUserByID(m_iCallerId, False, True)
                    Else
                        AuthInfo = UserRW.GetUserByID(m_iCallerId, False, False)
                    End If

                    ' Published content ("A"), or an "I" item on a delete request, is first copied
                    ' into an editable row marked "I". The local status is then changed to "I" so
                    ' the state collection built below carries it.
                    If CStr(cntInfo("ContentStatus")) = "A" Or (CStr(cntInfo("ContentStatus")) = "I" AndAlso strRequestType = "Delete" AndAlso 5 = "5") Then
                        'clear the data from advanced to staging table
                        'if folder is deleted then content need to be check put
                        RW.CreateEditableContent(m_iCallerId, cntID, "I")
                        cntInfo.Remove("ContentStatus")
                        cntInfo.Add("I", "ContentStatus")
                    End If

                    ' Deletes skip the check that required metadata is complete. Other requests
                    ' fail when CurrentMetaComplete is False.
                    If Not (strRequestType = "Delete") Then
                        If (cntInfo.Item("CurrentMetaComplete") = False) Then
                            Throw (New Exception(GetMessage("com: meta fields incomplete")))
                        End If
                    End If

                    'Set Content State to submit
                    StateInfo = Nothing
                    ' StateInfo is set to Nothing above and read after SetEditContentState, so
                    ' that call is what fills it from this collection.
                    Dim dStateInfo As New Collection
                    dStateInfo.Add(cntID, "ContentID")
                    dStateInfo.Add(CStr(cntInfo("ContentStatus")), "ContentStatus")
                    dStateInfo.Add(m_iCallerId, "UserID")
                    dStateInfo.Add(AuthInfo.Item("FirstName"), "EditorFname")
                    dStateInfo.Add(AuthInfo.Item("LastName"), "EditorLname")
                    dStateInfo.Add(Date.UtcNow, "LastEditDate")
                    RW.SetEditContentState(dStateInfo, StateInfo)
                    StateInfo.Remove("ContentStatus")

                    ' "M" marks a pending delete and "S" a submitted edit. This replaces whatever
                    ' status SetEditContentState returned.
                    If strRequestType = "Delete" Then
                        StateInfo.Add("M", "ContentStatus")
                    Else
                        StateInfo.Add("S", "ContentStatus")
                    End If

                    'supress image tag from the ContentHtml field
                    If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(StateInfo, "AssetID")) Then
                        If (Not IsNothing(StateInfo.Item("AssetID"))) AndAlso _
                                (StateInfo.Item("AssetID") <> "") Then
                            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(StateInfo, "ContentHtml")) Then 'For Untag XML
                                If (StateInfo.Item("ContentType") = 104) Then
                                    StateInfo.Remove("ContentHtml")
                                    StateInfo.Add(StateInfo.Item("MediaText"), "ContentHtml")

                                Else
                                    StateInfo.Remove("ContentHtml")
                                    StateInfo.Add("", "ContentHtml")
                                End If
                            End If
                        End If
                    End If
                    ' The save table row is written while the editor's ID and names are still
                    ' present. They are blanked before the content record is updated.
                    RW.InsertIntoSaveTbl(StateInfo)
                    StateInfo.Remove("UserID")
                    StateInfo.Remove("EditorFname")
                    StateInfo.Remove("EditorLname")
                    StateInfo.Add("", "UserID")
                    StateInfo.Add("", "EditorFname")
                    StateInfo.Add("", "EditorLname")
                    RW.MultiProcessed = Me.MultiProcessed
                    ' The content record loaded here is passed to both SetContentState and
                    ' pInitApprovalChain, so pInitApprovalChain does not load it again.
                    Dim baseContentById As Collection = RW.GetContentByID(cntID, False, False, True)
                    RW.SetContentState(StateInfo, baseContentById)
                    ' BeginningOfChain is added for pInitApprovalChain, which uses it to decide
                    ' whether the chain restarts at index 1.
                    StateInfo.Add(bBeginningOfChain, "BeginningOfChain")
                    StateInfo.Remove("UserID")
                    StateInfo.Remove("EditorFname")
                    StateInfo.Remove("EditorLname")
                    Me.pInitApprovalChain(StateInfo, baseContentById)
                    Dim args As Jallavik.Cms.ContentData = New Jallavik.Cms.ContentData()
                    args.ContType = [cType]
                    args.LanguageId = m_RequestInfo.ContentLanguage
                    args.DateModified = DateTime.UtcNow
                    ' OriginalFolderID is optional. Without it, pApprove receives -1.
                    If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContObj, "OriginalFolderID")) Then
                        OriginalFolderId = CType(ContObj("OriginalFolderID"), Long)
                    End If
                    Me.pApprove(cntID, "SubmitRequest", OriginalFolderId, args, "")

                    boolRet = False ' end of submit
                    ' After approval, tasks are updated again for states 2, 3, 4 and 6. State 1 is
                    ' not included this time.
                    tTask = New EkTask(m_RequestInfo)
                    temp = DirectCast(RW, DataIO.EkModuleRW).GetTaskIDs(cntID, -1, -1, 1, False)
                    tArray = Split(temp, ",")
                    If Not (temp.Trim = "") Then
                        If UBound(tArray) >= 0 Then
                            tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 2, 5, False)
                            tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 3, 5, False)
                            tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 4, 5, False)
                            tTask.UpdateStForUsrCntPrevSt(m_iCallerId, cntID, 6, 5, False)
                        End If
                    End If
                    RW = Nothing

                ElseIf strRequestType = "Publish" AndAlso (CStr(cntInfo("ContentStatus")) = "A" Or CStr(cntInfo("ContentStatus")) = "O" Or CStr(cntInfo("ContentStatus")) = "I" Or CStr(cntInfo("ContentStatus")) = "S" Or CStr(cntInfo("ContentStatus")) = "T") Then

                    ' Publish path order: load the content, check it out, save the loaded copy,
                    ' check it in, then submit for publication. The save and check-in depend on
                    ' the checkout made just before them.
                    CollContent = GetContentByIDv2_0(cntID)
                    CheckContentOutv2_0(cntID)
                    SaveContentv2_0(CollContent)
                    CheckIn(cntID, "")
                    SubmitForPublicationv2_0(cntID, fldID, "")

                Else ' Incorrect state for call
                    Throw (New Exception(GetMessage("com: incorrect state for call")))
                End If

            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clears the local references on every exit, including after an exception.
            cntInfo = Nothing
            AuthInfo = Nothing
            StateInfo = Nothing
            RW = Nothing
        End Try
        Return boolRet
    End Function


    ''' <summary>
    ''' Re-initialises approval chains for every content item in folderID that inherits its
    ''' settings, then recurses into each inherited child folder. Non-inherited folders and
    ''' everything below them are left alone. The return value is never set, so it is False.
    ''' </summary>
    Private Function pResetApprovalChainRecursion(ByRef CallerID As Long, ByVal folderID As Long) As Boolean
        Dim ContentRW As DataIO.EkContentRW
        Dim ApprovalList As Collection
        Dim Childrow As Collection
        Dim dt As Collection
        Dim drow As Collection
        Dim HirRow As Collection
        Dim row As Collection = New Collection
        Dim ContentList As Collection = New Collection
        Dim List As String
        Try
            ContentRW = New EkContentRW(m_RequestInfo)

            ContentList = ContentRW.GetAllChildContentInfov2_0(folderID, "id", Common.EkEnumeration.CMSContentType.AllTypes, True)

            List = ""
            ' Builds a comma list of inherited item IDs with a leading comma. For example, items 5
            ' and 9 give ",5,9", and trimming one character gives "5,9". With no inherited items
            ' the list stays empty and is still passed to GetApprovalStateByIdv2_0.
            For Each row In ContentList
                If row.Item("Inherited") Then
                    List = List & "," & row("ID")
                End If
            Next row

            If Len(List) Then
                List = Right(List, Len(List) - 1)
            End If
            ApprovalList = ContentRW.GetApprovalStateByIdv2_0(List)

            ContentList = Nothing
            row = Nothing

            If ApprovalList.Count Then
                For Each Childrow In ApprovalList
                    HirRow = New Collection()

                    HirRow.Add(Childrow("ContentID"), "ContentID")
                    ' The folder being processed is passed as FolderID, because
                    ' ReInitApprovalChainv2_0 needs it for the new approval state.
                    HirRow.Add(folderID, "FolderID")

                    ReInitApprovalChainv2_0(HirRow)
                    HirRow = Nothing
                Next

            End If
            Childrow = Nothing
            ApprovalList = Nothing
            ' Child folders are read only after this folder's content is handled, so recursion
            ' runs depth-first from the top folder down.
            dt = DirectCast(ContentRW, DataIO.EkLibraryRW).GetAllChildContentFoldersv2_0(folderID, "id")

            For Each drow In dt
                If drow.Item("Inherited") Then
                    pResetApprovalChainRecursion(CallerID, drow("ID"))
                End If
            Next


        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentRW = Nothing
            ApprovalList = Nothing
            Childrow = Nothing
            dt = Nothing
            drow = Nothing
            HirRow = Nothing
            row = Nothing
            ContentList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds one item's approval state so the chain resumes at the last recorded approver. cObj1
    ''' must hold ContentID and FolderID.
    ''' </summary>
    Private Function ReInitApprovalChainv2_0(ByVal cObj1 As Collection) As Boolean
        Dim RW As EkContentRW
        Dim tCol As Collection
        Dim tInfo66 As Collection = New Collection

        Dim ContID, NewApprover, tmpPrevApproverID As Long
        Dim LastIndex As Long
        Dim AppArray() As String

        Try
            ContID = cObj1("ContentID")
            RW = New EkContentRW(m_RequestInfo)

            'Make sure the approval is set
            tCol = GetApprovalInfov2_0(ContID, "content")
            ' An empty approval chain is first passed through pApprove before the state is read
            ' again.
            If (CLng(tCol("ApprovalChainSizes")) = 0) Then
                pApprove(ContID, "", -1, Nothing, "")
            End If

            'Reinitialize it to the first approver
            tCol = Nothing
            tCol = RW.GetApprovalState(ContID)
            If tCol.Count Then
                ' ApprovedIDs is a comma list in approval order. For "12,34,56", LastIndex is 2,
                ' the new approver is 56 and the previous approver is 34. With a single entry the
                ' previous approver is 0. An empty list restarts the chain with the caller as
                ' approver.
                If CStr(tCol.Item("ApprovedIDs")) <> "" Then
                    AppArray = Split(CStr(tCol.Item("ApprovedIDs")), ",")
                    LastIndex = UBound(AppArray)
                    NewApprover = CType(AppArray(LastIndex), Long)
                    tInfo66.Add(False, "BeginningOfChain")
                    If LastIndex > 0 Then
                        tmpPrevApproverID = CType(AppArray(LastIndex - 1), Long)
                    Else
                        tmpPrevApproverID = 0
                    End If
                Else
                    NewApprover = m_iCallerId
                    tInfo66.Add(True, "BeginningOfChain")
                End If

                tInfo66.Add(ContID, "ContentID")
                tInfo66.Add(cObj1("FolderID"), "FolderID")
                tInfo66.Add(NewApprover, "UserID")

                ' The old approval status is deleted before pInitApprovalChain writes a new one.
                RW.DeleteApprovalStatus(ContID)


                ' BaseContentById is omitted, so pInitApprovalChain loads the content record
                ' itself.
                pInitApprovalChain(tInfo66, )
                ' When not at the start of the chain, approval is replayed if the caller can
                ' approve or a previous approver was recorded.
                If tInfo66.Item("BeginningOfChain") = False Then
                    If CanIv2_0(ContID, "content").Item("CanIApprove") Then
                        pApprove(ContID, "", -1, Nothing, "")
                    ElseIf Not (tmpPrevApproverID = 0) Then
                        pApprove(ContID, "", -1, Nothing, "")
                    End If
                End If
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            RW = Nothing
            tCol = Nothing
            tInfo66 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a fresh approval state for cObj1's ContentID and FolderID. It resets to chain index 1
    ''' when ApprovalMethod is 1 with a non-empty chain, when BeginningOfChain is True, or when the
    ''' caller's position is 0 with a non-empty chain. Otherwise, for a non-empty chain, it sets the
    ''' index to the caller's position. An empty chain writes nothing. The result is always False.
    ''' </summary>
    Private Function pInitApprovalChain(ByVal cObj1 As Collection, Optional ByRef BaseContentById As Collection = Nothing) As Boolean
        Dim NewState, tmpCol As Collection
        Dim NewApprover As Collection
        Dim PersistentApprover As Long
        Dim RW As EkContentRW

        Dim PrevApprovers As New Collection
        Try
            RW = New EkContentRW(m_RequestInfo)
            tmpCol = GetApprovalInfov2_0(cObj1("ContentID"), "Content")

            Dim ContentById As Collection = BaseContentById
            ' A record passed in by the caller is reused. Otherwise the content is loaded here.
            If (BaseContentById Is Nothing) Then
                ContentById = GetContentByIDv2_0(cObj1.Item("ContentID"))
            End If

            If (CLng(ContentById("ApprovalMethod")) = 1 And CLng(tmpCol("ApprovalChainSizes")) <> 0) Or CBool(cObj1("BeginningOfChain")) Or (CLng(tmpCol("CallerPostion")) = 0 And CLng(tmpCol("ApprovalChainSizes")) <> 0) Then
                NewState = pGetApprovalState(cObj1("ContentID"))
                PrevApprovers.Add(NewState("CurrentApprover"), "CurrentApprover")
                PrevApprovers.Add(NewState("CurrentApproverType"), "CurrentApproverType")
                PrevApprovers.Add("", "ApprovedList")
                PrevApprovers.Add("Initilize", "RequestType")
                PrevApprovers.Add(1, "ChainIndex")
                PrevApprovers.Add(CLng(cObj1("ContentID")), "ContentID")
                PrevApprovers.Add(CLng(cObj1("FolderID")), "FolderID")
                ' A True result from SetApprovalStatev2_0 is treated as failure and raised as
                ' error 1.
                If RW.SetApprovalStatev2_0(PrevApprovers) Then
                    Err.Raise(1, "")
                End If
            ElseIf Not (CLng(tmpCol("ApprovalChainSizes")) = 0) Then
                NewState = RW.GetItemApprovals(cObj1("ContentID"), "Content") 'Get all approvals for the item.
                ' The caller's chain position is used as the key into the item's approval list.
                ' For example, position 3 takes the third approver.
                NewApprover = NewState.Item(CLng(tmpCol("CallerPostion"))) 'Grab the person belonging to the position the caller is in.

                ' An empty UserGroupID means the approver at this position is a user. Otherwise
                ' the group ID is stored with type "UserGroup".
                If CStr(NewApprover.Item("UserGroupID")).Length = 0 Then 'Check to see if we got a person or group.
                    PrevApprovers.Add(CLng(NewApprover.Item("UserID")), "CurrentApprover") 'Save person.
                    PrevApprovers.Add("User", "CurrentApproverType")
                Else
                    PrevApprovers.Add(CLng(NewApprover.Item("UserGroupID")), "CurrentApprover") 'Save group.
                    PrevApprovers.Add("UserGroup", "CurrentApproverType")
                End If

                PrevApprovers.Add("", "ApprovedList") 'No one has approved it yet.
                PrevApprovers.Add("Initilize", "RequestType")
                PrevApprovers.Add(CLng(tmpCol("CallerPostion")), "ChainIndex") 'Move it to the position of the caller.
                PrevApprovers.Add(CLng(cObj1("ContentID")), "ContentID")
                PrevApprovers.Add(CLng(cObj1("FolderID")), "FolderID")
                If RW.SetApprovalStatev2_0(PrevApprovers) Then
                    Err.Raise(1, "")
                End If
            Else
                PrevApprovers = Nothing
                RW = Nothing
            End If
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            NewState = Nothing
            tmpCol = Nothing
            NewApprover = Nothing
            PrevApprovers = Nothing
            RW = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Only the exact lowercase "folder" takes the recursive folder path. Any other value treats
    ''' ItemID as a content ID. If the item has approval state, it is re-initialised with the
    ''' ContentID from the first state row and the item's own folder.
    ''' </summary>
    Private Function ReSetApprovalStatev2_0(ByVal ItemID As Long, ByVal RequestType As String) As Boolean
        'Resets the approval status of a folder or content to the first person in the chain
        Dim RW As EkContentRW
        Dim CurState, ItemInfo As Collection
        Dim ReInitProp As Collection
        Try
            If RequestType = "folder" Then
                pResetApprovalChainRecursion(m_iCallerId, ItemID)
            Else ' Its either an individual content or all content ina  folder
                RW = New EkContentRW(m_RequestInfo)
                CurState = RW.GetApprovalStateByIdv2_0(ItemID)
                If CurState.Count Then
                    ItemInfo = RW.GetContentByID(ItemID, False, False, True)

                    ReInitProp = New Collection
                    ReInitProp.Add(CurState(1)("ContentID"), "ContentID")
                    ReInitProp.Add(ItemInfo("FolderID"), "FolderID")
                    ReInitApprovalChainv2_0(ReInitProp)
                    ReInitProp = Nothing

                End If
            End If
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            RW = Nothing
            CurState = Nothing
            ItemInfo = Nothing
            ReInitProp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the request for the caller's approval list in one folder. The request holds the
    ''' caller's group IDs as a comma list, the caller's ID, and the IDs of all content in the
    ''' folder, inherited or not. The caller must pass the IsLoggedIn permission check.
    ''' </summary>
    Public Function GetApprovalListForFolderv2_0(ByVal FldID As Long) As Collection

        ' Purpose:          Gets the approval list based on folder ID

        Dim RW As EkContentRW
        Dim I, K As Collection
        Dim ContList As New Collection
        Dim GroupIDList As String = Nothing
        Dim i1 As Long
        Dim UserRW As New DataIO.EkUserRW(m_RequestInfo)
        Dim tmpUserGroupIDs As Collection
        Dim row As Collection = New Collection
        Dim ContentList As Collection = New Collection

        GetApprovalListForFolderv2_0 = Nothing
        Try
            If IsAllowed(0, 0, "folder", "IsLoggedIn", 0) = False Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If

            RW = New EkContentRW(m_RequestInfo)

            'Get the user groups this user belongs to
            tmpUserGroupIDs = UserRW.GetGroupsUserIsInv2_0(m_iCallerId, "UserGroupID")
            ' For groups 3 and 7 the list becomes "3,7". A user in no groups sends an empty
            ' UserGroupList.
            If (tmpUserGroupIDs.Count <> 0) Then
                i1 = 1
                For Each K In tmpUserGroupIDs
                    If (i1 = 1) Then
                        GroupIDList = CStr(K.Item("UserGroupID"))
                    Else
                        GroupIDList = GroupIDList & "," & CStr(K.Item("UserGroupID"))
                    End If
                    i1 += 1
                Next
                ContList.Add(GroupIDList, "UserGroupList")
            Else
                ContList.Add("", "UserGroupList")
            End If

            ContList.Add(m_iCallerId, "UserID")


            tmpUserGroupIDs = Nothing
            K = Nothing

            ContentList = RW.GetAllChildContentInfov2_0(FldID, "id", Common.EkEnumeration.CMSContentType.AllTypes, True)

            Dim List As String = ""
            ' The same leading-comma trim as in the recursive reset is used here, but every item
            ' is included. An empty folder sends an empty ContentIDs value.
            For Each row In ContentList
                List = List & "," & row("ID")
            Next row

            If Len(List) Then
                List = Right(List, Len(List) - 1)
            End If
            ContList.Add(List, "ContentIDs")

            'restricting the approval list based on the folder they have permissions
            Return RW.GetMyApprovalListv2_0(ContList)


        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContList = Nothing
            RW = Nothing
            K = Nothing
            tmpUserGroupIDs = Nothing
            row = Nothing
            ContentList = Nothing
        End Try
    End Function

#End Region


End Class
