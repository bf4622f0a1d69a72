' Gates content editing, check-in and publishing on permission checks and on the status record
' read through EkContentRW.GetContentStatus, then hands the work to the EkContentRW data layer.
' Data moves in VB Collections keyed by string names, so callers and the data layer must agree on
' key spelling. Most methods create a fresh EkContentRW bound to m_RequestInfo, and their errors
' are passed to EkException.ThrowException. Check-in runs through CheckIn, which picks a behaviour
' by content type. pCheckContentIn builds the check-in state, merges stored asset keys through
' AddAssetInfo, and then applies the save, edit and content state calls in a fixed order.
#Region "Imports"

#End Region

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Members"
#End Region


#Region "Update Content Summary 2.0 throws exceptions"
    ''' <summary>
    ''' Updates title, teaser and folder only when the status is "O" or "I" and CurrentUserID equals
    ''' m_iCallerId. Content held by another user, or in any other status, is rejected. sObj must
    ''' hold ContentTitle, ContentTeaser, ContentID and FolderID, because a Collection lookup of a
    ''' missing key raises an error.
    ''' </summary>
    Public Function UpdateSummaryv2_0(ByVal sObj As Collection) As Boolean
        Dim retUpdateSummary As Boolean
        Dim cTemp As Collection
        Dim pcmsContent As Jallavik.Cms.DataIO.EkContentRW
        Dim cStateInfo As New Collection

        Try
            ' Check permissions
            If (Not IsAllowed(CType(sObj("ContentID"), Long), 0, "content", "Edit", 0)) Then
                Throw New Exception("com: no edit permission")
            End If
            pcmsContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            ' Convert input object into format as required from the database
            cStateInfo.Add(sObj("ContentTitle"), "ContentTitle")
            cStateInfo.Add(sObj("ContentTeaser"), "ContentTeaser")
            cStateInfo.Add(sObj("ContentID"), "ContentID")
            cStateInfo.Add(sObj("FolderID"), "FolderID")

            ' Get content status
            cTemp = pcmsContent.GetContentStatus(CType(sObj("ContentID"), Long))

            ' step 1) is the user allowed to update?
            If CType(cTemp("ContentStatus"), String) = "O" And (CType(cTemp("CurrentUserID"), Long) = m_iCallerId) Then
                retUpdateSummary = pcmsContent.UpdateSummary(cStateInfo)
            ElseIf CType(cTemp("ContentStatus"), String) = "I" And (CType(cTemp("CurrentUserID"), Long) = m_iCallerId) Then
                retUpdateSummary = pcmsContent.UpdateSummary(cStateInfo)
            Else
                Throw New Exception("com: content not checked to user")
            End If

        Catch ex As Exception
            ' Both the explicit throws above and any data-layer errors end up here. If
            ' ThrowException returns, the method returns retUpdateSummary, which is still False on
            ' these paths.
            EkException.ThrowException(ex)
        Finally
            cTemp = Nothing
            pcmsContent = Nothing
            cStateInfo = Nothing
        End Try

        Return retUpdateSummary
    End Function
#End Region

#Region "Get Content Summary to Edit 2.0 throws exceptions"
    ''' <summary>
    ''' For status "A" or "I", checks the content out to the caller before reading its summary. For
    ''' "O", it only reads, and only when the caller is the current holder. Either way, the folder's
    ''' style sheet is added under "StyleSheet" and the folder path under "Path".
    ''' </summary>
    Public Function GetSummaryToEditv2_0(ByVal cId As Long) As Collection
        Dim cTempStatus As Collection    ' Status
        Dim cTemp As Collection          ' Content
        Dim cStyleSheet As Collection    ' Style sheet
        Dim pcmsContent As Jallavik.Cms.DataIO.EkContentRW

        Try

            ' Check permissions
            If (Not IsAllowed(cId, 0, "content", "Edit", 0)) Then
                Throw New Exception(GetMessage("com: no edit permission"))
            End If

            pcmsContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            ' step1) get content status
            cTempStatus = pcmsContent.GetContentStatus(cId)

            ' Scratch collection for the style sheet. cStyleSheetls below refers to this same
            ' object, not a copy.
            cStyleSheet = New Collection

            ' The checkout in pCheckContentOut happens before the read, so the status has already
            ' changed even if the summary turns out to be empty.
            If (CType(cTempStatus("ContentStatus"), String) = "A" Or CType(cTempStatus("ContentStatus"), String) = "I") Then
                ' step 2) check in content
                pCheckContentOut(cId)

                ' step 3) get content summary        
                cTemp = pcmsContent.GetSummaryToEdit(cId)

                ' An empty summary yields an empty Collection rather than Nothing.
                If cTemp.Count <> 0 Then
                    Dim cStyleSheetls = cStyleSheet
                    cStyleSheetls.Add(pcmsContent.GetStyleSheetByFolderId(CType(cTemp("FolderID"), Long)), "StyleSheet")
                    cTemp.Add(cStyleSheetls("StyleSheet"), "StyleSheet")
                    cTemp.Add(GetFolderPath(CType(cTemp("FolderID"), Long)), "Path")
                    GetSummaryToEditv2_0 = cTemp
                Else
                    GetSummaryToEditv2_0 = New Collection
                End If

            ElseIf (CType(cTempStatus("ContentStatus"), String) = "O") And (CType(cTempStatus("CurrentUserID"), Long) = m_iCallerId) Then
                ' step 3) get content summary        
                cTemp = pcmsContent.GetSummaryToEdit(cId)

                ' This branch has no Count check, so the summary must contain FolderID for the
                ' lookup below to succeed.
                Dim cStyleSheetls = cStyleSheet
                cStyleSheetls.Add(pcmsContent.GetStyleSheetByFolderId(CType(cTemp("FolderID"), Long)), "StyleSheet")
                cTemp.Add(cStyleSheetls("StyleSheet"), "StyleSheet")
                cTemp.Add(GetFolderPath(CType(cTemp("FolderID"), Long)), "Path")
                GetSummaryToEditv2_0 = cTemp
            Else
                ' Reached for content held by another user or in a status other than "A", "I" or
                ' "O".
                Throw New Exception(GetMessage("com: cannot edit content"))
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cTempStatus = Nothing
            cTemp = Nothing
            cStyleSheet = Nothing
            pcmsContent = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Direct pass-through to the data layer with no permission check. The final Return 0 is
    ''' reached only if ThrowException returns normally.
    ''' </summary>
    Public Function GetContentIDForAssetID(ByVal assetID As String) As Long
        Try
            Return New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetContentIDForAssetID(assetID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Direct pass-through to the data layer for the given language, with no permission check.
    ''' </summary>
    Public Function GetAssetIDForContentID(ByVal contentId As Long, ByVal contentLanguage As Integer) As String
        Try
            Return New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetAssetIDForContentID(contentId, contentLanguage)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return 0
    End Function

#Region "Get Content 2.0 throws exceptions"
    ''' <summary>
    ''' Loads full content plus approval and display data. ID 0 skips the permission check. A
    ''' nonzero ID needs "ReadOnly" rights in the request's content language.
    ''' </summary>
    Public Function GetContentByIDv2_0(ByVal ID As Long) As Collection
        Dim cTemp As New Collection      ' Content
        Dim cApprovals As New Collection      'approvals
        Dim pcmsContent As Jallavik.Cms.DataIO.EkContentRW

        ' The result stays Nothing if the failure path returns without throwing.
        GetContentByIDv2_0 = Nothing
        Try

            ' Check permission
            If ((ID <> 0) AndAlso (Not IsAllowed(ID, m_RequestInfo.ContentLanguage, "content", "ReadOnly", 0))) Then
                ' The caller id is appended to the message. This call sits inside the Try, so
                ' anything ThrowException raises here is caught and passed to ThrowException again
                ' by the Catch below.
                EkException.ThrowException(New Exception(GetMessage("com: user does not have permission") & " Caller: " & CStr(m_RequestInfo.CallerId)))
            End If

            pcmsContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            cTemp = pcmsContent.GetContentByID(ID, True, True, True)
            If (cTemp.Count > 0) Then
                ' When pCheckGoLive returns 1, the record is fetched again so the merge below
                ' works on the data as it stands after that call.
                If pCheckGoLive(CType(cTemp("ContentStatus"), String), ID, cTemp("GoLive")) = 1 Then
                    cTemp = pcmsContent.GetContentByID(ID, True, True, True)
                End If
                ' Merge approval info:
                If (cTemp.Count > 0) Then
                    cApprovals = GetApprovalStatev2_0(ID)
                    ' Adds the four approver keys from GetApprovalStatev2_0. cTemp must not
                    ' already hold these keys, because Collection.Add rejects duplicates.
                    cTemp.Add(cApprovals("CurrentApprover"), "CurrentApprover")
                    cTemp.Add(cApprovals("CurrentApproverType"), "CurrentApproverType")
                    cTemp.Add(cApprovals("NextApprover"), "NextApprover")
                    cTemp.Add(cApprovals("NextApproverType"), "NextApproverType")
                    ' The XmlConfiguration entry is cast to a Collection and given to
                    ' pCompleteXmlPaths. No value is stored back, so any effect comes through that
                    ' collection object itself.
                    Dim colXmlConfig As Collection = cTemp("XmlConfiguration")
                    pCompleteXmlPaths(colXmlConfig)

                    cTemp.Add(DisplayUserName(CType(cTemp("UserName"), String), CType(cTemp("Domain"), String), 0), "DisplayUserName")
                End If
                ' End approvals
            End If
            GetContentByIDv2_0 = cTemp

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing cTemp does not affect the result, because the function's return value
            ' already holds its own reference to the collection.
            cTemp = Nothing
            cApprovals = Nothing
            pcmsContent = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' The -99 default is passed to the data layer unchanged. Any meaning it has is decided there.
    ''' </summary>
    Public Function GetJustTeaserByContentId(ByVal Id As Long, Optional ByVal intContentLanguage As Integer = -99) As String
        Dim teaserData As String = Nothing
        Try
            teaserData = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetJustTeaserByContentId(Id, intContentLanguage)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

        Return teaserData
    End Function
    ''' <summary>
    ''' metaData is never assigned, so Nothing is returned only when ThrowException returns
    ''' normally.
    ''' </summary>
    Public Function GetJustMetaDataByContIdMetaId(ByVal ContId As Long, ByVal MetaId As Long) As String
        Dim metaData As String = Nothing
        Try
            Return New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetJustMetaDataByContIdMetaId(ContId, MetaId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

        Return metaData
    End Function

    Function GetJustFolderIdByContentId(ByVal Id As Long) As Long
        Try
            ' Pre-set to 0 so that a failure path returning normally yields folder 0.
            GetJustFolderIdByContentId = 0
            GetJustFolderIdByContentId = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetJustFolderIdByContentId(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Describes the caller's place in the approval chain. ApprovalChainSizes holds the entry
    ''' count, UserIndex_i is True for each 1-based entry matching the caller, and CallerPostion
    ''' holds the last matching index. Example: for 3 entries, where entry 2 is the caller's user id
    ''' and entry 3 is a group the caller belongs to, the result is size 3, UserIndex_1 False,
    ''' UserIndex_2 and UserIndex_3 True, and CallerPostion 3.
    ''' </summary>
    Function GetApprovalInfov2_0(ByVal cId As Long, ByVal RequestType As String) As Collection
        Dim cTemp As Collection
        Dim newcTemp As Collection
        Dim cApprovalInfo As New Collection
        Dim cGroupsUserIsIn As Collection
        Dim nExpected As Long
        Dim i As Long
        Dim pcmsUser As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        Dim iUserId As Long

        GetApprovalInfov2_0 = Nothing
        Try
            cTemp = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetItemApprovals(cId, RequestType)
            nExpected = cTemp.Count
            ' An empty chain gets size 0, an empty ApprovalList, position 0 and a single
            ' UserIndex_0 flag. ApprovalList is added only in this case.
            If cTemp.Count = 0 Then
                cApprovalInfo.Add(0, "ApprovalChainSizes")
                cApprovalInfo.Add("", "ApprovalList")
                cApprovalInfo.Add(0, "CallerPostion")
                cApprovalInfo.Add(False, "UserIndex_0")
            Else
                cApprovalInfo.Add(nExpected, "ApprovalChainSizes")
                cApprovalInfo.Add(0, "CallerPostion")
                For i = 1 To nExpected
                    cApprovalInfo.Add(False, "UserIndex_" & (i))
                    newcTemp = cTemp.Item(i)
                    ' An empty UserGroupID marks a single-user approver. Otherwise the entry is a
                    ' group.
                    If (CType(newcTemp("UserGroupID"), String).Length = 0) Then
                        iUserId = CType(newcTemp("UserID"), Long)
                        If (m_RequestInfo.CallerId = iUserId) Then
                            ' A VB Collection cannot overwrite a key, so the entry is removed and
                            ' added again. The key is spelled "CallerPostion", and readers must
                            ' use that exact spelling.
                            cApprovalInfo.Remove("CallerPostion")
                            cApprovalInfo.Add(i, "CallerPostion")
                            cApprovalInfo.Remove("UserIndex_" & (i))
                            cApprovalInfo.Add(True, "UserIndex_" & (i))
                        End If
                    Else
                        ' This is a group, get the groups the user is in (if not already available)
                        cGroupsUserIsIn = pcmsUser.GetGroupsUserIsInv2_0(m_RequestInfo.CallerId, "UserGroupID")
                        ' look for this group in the collection
                        For Each cTemp2 As Collection In cGroupsUserIsIn
                            If ((CType(cTemp2("UserGroupID"), Long) = CType(newcTemp("UserGroupID"), Long)) And (nExpected)) Then
                                cApprovalInfo.Remove("CallerPostion")
                                cApprovalInfo.Add(i, "CallerPostion")
                                cApprovalInfo.Remove("UserIndex_" & (i))
                                cApprovalInfo.Add(True, "UserIndex_" & (i))
                            End If
                        Next
                    End If
                    newcTemp = Nothing
                Next
            End If
            ' Assigned before the Finally block runs, so clearing cApprovalInfo there does not
            ' empty the returned collection.
            GetApprovalInfov2_0 = cApprovalInfo
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cApprovalInfo = Nothing
            cTemp = Nothing
            newcTemp = Nothing
            cGroupsUserIsIn = Nothing
        End Try

    End Function

#Region "Get Content Status 2.0 throws exceptions"
    ''' <summary>
    ''' Returns the raw status collection without any permission check.
    ''' </summary>
    Public Function GetContentStatev2_0(ByVal cId As Long) As Collection
        Try
            Return New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetContentStatus(cId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

        Return Nothing
    End Function
#End Region

#Region "Publish Content 2.0 throws exceptions"
    Public Function PublishContentv2_0(ByVal cId As Long) As Boolean
        ' Defaults to an unforced publish.
        Return PublishContentv2_0(cId, False)
    End Function
    ''' <summary>
    ''' Requires "Edit" permission. Status "A" is rejected even when forced. An unforced call
    ''' accepts only status "S", while a forced call publishes from any other status. The result is
    ''' PublishContent's Boolean.
    ''' </summary>
    Public Function PublishContentv2_0(ByVal cId As Long, ByVal doforcePublish As Boolean) As Boolean
        Dim cTemp As New Collection
        Dim pcmsContent As Jallavik.Cms.DataIO.EkContentRW
        Dim sContStatus As String
        Dim retBoolValue As Boolean

        Try

            ' Check permissions
            If (Not IsAllowed(cId, 0, "content", "Edit", 0)) Then
                Throw New Exception(GetMessage("com: no publish rights"))
            End If

            pcmsContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            ' Check content status
            cTemp = pcmsContent.GetContentStatus(cId)
            sContStatus = CType(cTemp("ContentStatus"), String)

            ' 1) Already published?
            If sContStatus = "A" Then
                Throw New Exception(GetMessage("com: content already published"))
            End If

            ' 2) Check incoming status                    
            If Not (doforcePublish) Then
                If sContStatus = "S" Then

                    ' -1 and Nothing are passed to PublishContent as they are.
                    retBoolValue = pcmsContent.PublishContent(cId, -1, Nothing)

                Else

                    ' Cannot be in other state!
                    Throw New Exception(GetMessage("com: incorrect state for call"))

                End If
            Else
                ' Force content
                retBoolValue = pcmsContent.PublishContent(cId, -1, Nothing)
            End If

            ' 3) Can user publish directly? Get next approval
            If (retBoolValue) Then
                PublishContentv2_0 = True
            Else
                PublishContentv2_0 = False
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            pcmsContent = Nothing
        End Try
    End Function
#End Region

#Region "Check Content In 2.0 ThrowsExceptions"
    ''' <summary>
    ''' Checks content in for the holder, an admin, or a member of the CheckinApprovalUsers or
    ''' ApproveAliases role on the content's folder. Status "O" also clears approval status and
    ''' records an audit entry. Status "P" or "D" only moves to "I". Any other status throws. Both
    ''' success paths return False.
    ''' </summary>
    Friend Function pCheckContentIn(ByVal cContentInfo As Collection) As Boolean
        Dim pcmsContent As Jallavik.Cms.DataIO.EkContentRW
        Dim cTemp As Collection
        Dim cState As New Collection
        Dim cTemp2 As New Collection
        Dim bIsAdmin As Boolean
        Dim pcmsUser As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        Dim iId As Long = 0
        Dim sAssetFileName As String = ""

        Try

            ' Update cId with state Id
            iId = CType(cContentInfo("id"), Long)
            ' fix for case: 78160
            ' possible the ..GetContentByID returns the asset w/o the message to close the 
            ' existing file. In this case the file will not be moved from the user's TEMPBIN back
            ' into the appropriate Users' asset folder.
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cContentInfo, "asset_assetfilename")) Then
                sAssetFileName = CType(cContentInfo("asset_assetfilename"), String)
            End If
            ' users/admin get check in permissions
            bIsAdmin = IsAllowed(iId, 0, "users", "IsAdmin", 0)
            pcmsContent = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' Carries this object's MultiProcessed setting over to the data layer.
            pcmsContent.MultiProcessed = MultiProcessed
            cTemp = pcmsContent.GetContentStatus(iId)

            Dim iFolderId As Long = CType(cTemp("FolderID"), Long)
            ' OrElse skips the ApproveAliases check when the caller already holds the
            ' CheckinApprovalUsers role.
            Dim bIsRoleMember As Boolean = IsARoleMemberForFolder(Common.EkEnumeration.CmsRoleIds.CheckinApprovalUsers, iFolderId, m_RequestInfo.CallerId, False) OrElse IsARoleMemberForFolder(Common.EkEnumeration.CmsRoleIds.ApproveAliases, iFolderId, m_RequestInfo.CallerId, False)

            ' step 1) if state is OUT make it INT and update USER/DATE
            '         otherwise error
            If ((CType(cTemp("ContentStatus"), String) = "O") And _
                 ((CType(cTemp("CurrentUserID"), Long) = m_iCallerId) Or (bIsAdmin Or bIsRoleMember))) Then

                ' delete approval stuff
                pcmsContent.DeleteApprovalStatus(iId)
                ' Only for InternalAdmin is True passed as the third argument of GetUserByID.
                If (m_iCallerId = EkConstants.InternalAdmin) Then
                    cTemp2 = pcmsUser.GetUserByID(m_iCallerId, False, True)
                Else
                    cTemp2 = pcmsUser.GetUserByID(m_iCallerId, False, False)
                End If

                cState.Add(m_iCallerId, "UserID")
                cState.Add(iId, "ContentID")
                cState.Add(cTemp2("FirstName"), "EditorFname")
                cState.Add(cTemp2("LastName"), "EditorLname")
                cState.Add("I", "ContentStatus")
                ' Last-edit time is recorded in UTC.
                cState.Add(Date.UtcNow, "LastEditDate")

                ' Overwrites any asset keys in cState with the stored values. It must run before
                ' AssetFilename is replaced below so that the passed file name wins.
                AddAssetInfo(cState)


                ' save the content if directed
                ' fix for case: 78160
                ' possible the ..GetContentByID returns the asset w/o the message to close the 
                ' existing file. In this case the file will not be moved from the user's TEMPBIN back
                ' into the appropriate Users' asset folder.
                If (sAssetFileName <> "") Then
                    Dim cCurrentState As Collection
                    cCurrentState = pcmsContent.GetContentByID(iId, False, False, True)
                    ' The save state is filled from the stored record, with ContentText set to an
                    ' empty string and ContentHtml taken from storage.
                    cState.Add("I", "SaveContentStatus")
                    cState.Add("", "ContentText")
                    cState.Add(cCurrentState("ContentLanguage"), "ContentLanguage")
                    cState.Add(cCurrentState("FolderID"), "FolderID")
                    cState.Add(cCurrentState("ContentTitle"), "ContentTitle")
                    cState.Add(cCurrentState("ContentHtml"), "ContentHtml")
                    cState.Add(cCurrentState("Comment"), "Comment")
                    cState.Add(cCurrentState("GoLive"), "GoLive")
                    cState.Add(cCurrentState("EndDate"), "EndDate")
                    cState.Add(cCurrentState("EndDateAction"), "EndDateAction")
                    ' AddAssetInfo may already have added AssetFilename, and Collection.Add
                    ' rejects duplicate keys, so the old entry is removed first.
                    If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cState, "AssetFilename")) Then
                        cState.Remove("AssetFilename")
                    End If
                    cState.Add(sAssetFileName, "AssetFilename")
                    pcmsContent.SaveEditContent(cState)
                End If

                ' 3) set status to int/checkout datetime to zero values
                '    when saved the int/modified date to the zero value too. This will
                '    cause SQL to set it to its own default value.
                Dim cEditState As Collection = Nothing
                ' The state calls run in the order save, edit, audit, content. cEditState starts
                ' as Nothing and is then handed to AuditCheckIn.
                pcmsContent.SetSaveContentState(cState)
                pcmsContent.SetEditContentState(cState, cEditState)
                AuditCheckIn(iId, cEditState)
                pcmsContent.SetContentState(cState, Nothing)


            ElseIf ((CType(cTemp("ContentStatus"), String) = "P") Or (CType(cTemp("ContentStatus"), String) = "D")) _
                    And ((CType(cTemp("CurrentUserID"), Long) = m_iCallerId) Or (bIsAdmin Or bIsRoleMember)) Then
                ' Unlike the "O" branch, this path skips DeleteApprovalStatus, the InternalAdmin
                ' lookup variation and the audit entry.
                cTemp2 = pcmsUser.GetUserByID(m_iCallerId, False, False)
                cState.Add(m_iCallerId, "UserID")
                cState.Add(iId, "ContentID")
                cState.Add(cTemp2("FirstName"), "EditorFname")
                cState.Add(cTemp2("LastName"), "EditorLname")
                cState.Add("I", "ContentStatus")
                cState.Add(Date.UtcNow, "LastEditDate")
                AddAssetInfo(cState)

                ' SaveContent
                ' fix for case: 78160
                ' possible the ..GetContentByID returns the asset w/o the message to close the 
                ' existing file. In this case the file will not be moved from the user's TEMPBIN back
                ' into the appropriate Users' asset folder.
                If (sAssetFileName <> "") Then
                    Dim cCurrentState As Collection
                    cCurrentState = pcmsContent.GetContentByID(iId, False, False, True)
                    cState.Add("I", "SaveContentStatus")
                    cState.Add("", "ContentText")
                    cState.Add(cCurrentState("ContentLanguage"), "ContentLanguage")
                    cState.Add(cCurrentState("FolderID"), "FolderID")
                    cState.Add(cCurrentState("ContentTitle"), "ContentTitle")
                    cState.Add(cCurrentState("ContentHtml"), "ContentHtml")
                    cState.Add(cCurrentState("Comment"), "Comment")
                    cState.Add(cCurrentState("GoLive"), "GoLive")
                    cState.Add(cCurrentState("EndDate"), "EndDate")
                    cState.Add(cCurrentState("EndDateAction"), "EndDateAction")
                    If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cState, "AssetFilename")) Then
                        cState.Remove("AssetFilename")
                    End If
                    cState.Add(sAssetFileName, "AssetFilename")
                    pcmsContent.SaveEditContent(cState)
                End If

                ' 3) set status to int
                pcmsContent.SetSaveContentState(cState)
                pcmsContent.SetEditContentState(cState, Nothing)
                pcmsContent.SetContentState(cState, Nothing)
            Else
                ' wrong state
                Throw New Exception(GetMessage("com: content already checked in"))
            End If
            ' Both successful branches reach this line, so a normal return value is always False.
            Return False

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            pcmsContent = Nothing
            cTemp = Nothing
            cState = Nothing
            cTemp2 = Nothing
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Loads the stored record for cState("ContentID"). For each key in m_AssetInfoKeys found
    ''' there, it replaces that key in cState with the stored value. Keys missing from the stored
    ''' record leave cState unchanged for that key.
    ''' </summary>
    Private Sub AddAssetInfo(ByRef cState As Collection)
        Dim cCurrentState As Collection
        Dim i As Integer = 0
        Dim sCurrKey As String = ""

        Try
            cCurrentState = (New DataIO.EkContentRW(m_RequestInfo)).GetContentByID(CType(cState("ContentID"), Long), False, False, True)
            For i = 0 To Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys.Length - 1
                sCurrKey = Jallavik.Cms.Common.EkConstants.m_AssetInfoKeys(i)
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cCurrentState, sCurrKey) Then
                    ' Remove-then-Add is needed because a VB Collection cannot overwrite an
                    ' existing key.
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cState, sCurrKey) Then
                        cState.Remove(sCurrKey)
                    End If
                    cState.Add(cCurrentState(sCurrKey), sCurrKey)
                End If
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to CheckIn with the same arguments.
    ''' </summary>
    <Obsolete("Use CheckIn function instead")>
    Function CheckContentInv2_0(ByVal cId As Long, Optional ByVal AssetFileName As String = "") As Boolean
        CheckIn(cId, AssetFileName)
    End Function

    ''' <summary>
    ''' Dispatches by content type. Threaded discussions and all other types except catalog entries
    ''' go to their check-in behaviour objects along with the asset file name. Catalog entries go to
    ''' the manager from ObjectFactory, which receives no file name.
    ''' </summary>
    Public Function CheckIn(cId As Long, Optional ByVal AssetFileName As String = "") As Boolean

        Dim iTypeId As Long = 1

        ' The initial value 1 is always replaced by the looked-up type.
        iTypeId = Me.GetContentType(cId)

        If iTypeId = Common.EkEnumeration.CMSContentType.ThreadedDiscussion Then
            threadeddiscussionCheckinBehavior.CheckIn(cId, AssetFileName, Nothing)
        ElseIf iTypeId = Common.EkEnumeration.CMSContentType.CatalogEntry Then
            Dim CatalogEntryManager = Jallavik.Cms.ObjectFactory.GetCatalogEntry(m_RequestInfo)
            CatalogEntryManager.CheckIn(cId, Nothing)
        Else
            checkinBehavior.CheckIn(cId, AssetFileName, Nothing)
        End If
    End Function

End Class
