' Builds per-user permission flags for a content item, folder, collection or task list, and loads
' the staged, editable copy of a content item. CanIv2_0 runs a chain of independent RequestType
' checks. "content" first adds flags from site permissions and the item's status letter. "folder"
' and "content" then add publish and decline flags from the approval chain, and "content" adds an
' approve flag. "collections" and "tasks" add flags through IsAllowed. Each key can be added to a
' Collection only once, so a flag that has to change is removed and then re-added.
' GetStagedContByIDv2_0 checks read permission before loading, then rewrites multimedia HTML and
' adds a display name.
Imports Jallavik.Cms.Common

Partial Public Class EkContent

#Region "helper methods"

    ''' <summary>
    ''' Returns a Collection keyed by flag name, such as "CanIEdit", "ContentState" or
    ''' "CanIPublish". Which keys are present depends on RequestType and, for content, on the status
    ''' letter, so callers must not assume that every key exists.
    ''' </summary>
    Public Function CanIv2_0(ByVal cId As Long, ByVal RequestType As String) As Collection

        Dim RetData As New Collection
        Dim sContentInfo As Jallavik.Cms.DataIO.EkContentRW = Nothing
        Dim sSiteApi As Jallavik.Cms.Site.EkSite = Nothing
        Dim mdType As New Collection
        Dim mdTypes As New Collection
        Dim collInfo As Collection = Nothing
        Dim ctInfo As Collection = Nothing
        Dim permissions As Hashtable = Nothing
        Dim ctResults As Collection = Nothing
        Dim approversInfo As Collection = Nothing
        Dim taxo As Collection = Nothing
        ' CurrentUserPosition is the caller's place in the approval chain, and 0 is treated below
        ' as "not in the chain". ApprovalChainLen 0 means the item has no approvers.
        Dim CurrentUserPosition As Long = 0
        Dim ApprovalChainLen As Long = 0

        Try
            sSiteApi = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
            ' This comparison is case-sensitive, unlike the LCase checks further down, so only the
            ' exact string "content" builds the status flags here and the approve flag later.
            If (RequestType = "content") Then
                permissions = sSiteApi.GetPermissions(cId, 0, "content")
                ctInfo = GetContentStatev2_0(cId)
                ' When no state row is found, the result is an empty Collection with no keys at
                ' all, and no approval or publish lookups are made.
                If (IsNothing(ctInfo) OrElse ctInfo.Count = 0) Then
                    Return RetData
                End If
                ' History and properties are offered only to a user with ReadOnly who is not
                ' flagged InMembership.
                If (permissions("ReadOnly") And Not (permissions("InMembership"))) Then
                    RetData.Add(True, "CanIHistory")
                    RetData.Add(True, "SeeProperties")
                Else
                    RetData.Add(False, "CanIHistory")
                    RetData.Add(False, "SeeProperties")
                End If
                ' These are defaults. Later steps replace them with Remove followed by Add,
                ' because Collection.Add throws on a key that is already present.
                RetData.Add(False, "CanIEditSubmitted")
                RetData.Add(permissions("IsAdmin"), "IsAdmin")
                RetData.Add(False, "BreakPending")
                RetData.Add(False, "ViewOnly")

                ' Private content is judged from the folder's flag when the item inherits its
                ' settings, and from the item's own flag otherwise. ViewOnly becomes true only
                ' when the user can read but has none of Edit, Delete or Restore.
                If ((CBool(ctInfo("Inherited")) And CBool(ctInfo("FolderPrivateContent"))) Or (Not CBool(ctInfo("Inherited")) And CBool(ctInfo("PrivateContent")))) Then
                    If (permissions("ReadOnly") And Not (permissions("Edit")) And Not (permissions("Delete")) And Not (permissions("Restore"))) Then
                        RetData.Remove("ViewOnly")
                        RetData.Add(True, "ViewOnly")
                    End If
                End If
                ' IsSearchable is copied only when the state row carries it, so the key may be
                ' missing from the result.
                If (EkFunctions.DoesKeyExist(ctInfo, "IsSearchable")) Then
                    RetData.Add(ctInfo("IsSearchable"), "IsSearchable")
                End If

                Select Case CStr(ctInfo("ContentStatus"))
                    Case "A"
                        If (permissions("Edit")) Then
                            RetData.Add(True, "CanIEdit")
                            RetData.Add(False, "CanIEditSummary")
                            RetData.Add(False, "CanIPreview")
                        Else
                            RetData.Add(False, "CanIEdit")
                            RetData.Add(False, "CanIPreview")
                            RetData.Add(False, "CanIEditSummary")
                        End If
                        If (permissions("Delete")) Then
                            RetData.Add(True, "CanIDelete")
                        Else
                            RetData.Add(False, "CanIDelete")
                        End If
                        If (permissions("Restore")) Then
                            RetData.Add(True, "CanIRestore")
                        Else
                            RetData.Add(False, "CanIRestore")
                        End If
                        RetData.Add("", "UserName")
                        RetData.Add("Published", "ContentState")
                    Case "O"
                        ' On checked-out content, only the user who holds the checkout
                        ' (CurrentUserID equals the caller) can be granted edit, preview, summary
                        ' editing and restore. Everyone else gets false for all four.
                        If (CLng(ctInfo("CurrentUserID")) = m_iCallerId) Then
                            If (permissions("Edit")) Then
                                RetData.Add(True, "CanIEdit")
                                RetData.Add(True, "CanIPreview")
                                RetData.Add(True, "CanIEditSummary")
                            Else
                                RetData.Add(False, "CanIEdit")
                                RetData.Add(False, "CanIPreview")
                                RetData.Add(False, "CanIEditSummary")
                            End If
                            If (permissions("Restore")) Then
                                RetData.Add(True, "CanIRestore")
                            Else
                                RetData.Add(False, "CanIRestore")
                            End If
                            RetData.Add(ctInfo("CurrentMetaComplete"), "MetadataComplete")
                        Else
                            RetData.Add(False, "CanIEdit")
                            RetData.Add(False, "CanIPreview")
                            RetData.Add(False, "CanIRestore")
                            RetData.Add(False, "CanIEditSummary")
                        End If
                        RetData.Add(False, "CanIDelete")
                        RetData.Add("CheckedOut", "ContentState")
                        RetData.Add(ctInfo("CurrentEditorFname") & " " & ctInfo("CurrentEditorLname"), "UserName")

                    Case "I", "T"
                        If (permissions("Edit")) Then
                            RetData.Add(True, "CanIEdit")
                            RetData.Add(True, "CanIPreview")
                            RetData.Add(False, "CanIEditSummary")
                        Else
                            RetData.Add(False, "CanIEdit")
                            RetData.Add(False, "CanIPreview")
                            RetData.Add(False, "CanIEditSummary")
                        End If
                        If (permissions("Delete")) Then
                            RetData.Add(True, "CanIDelete")
                        Else
                            RetData.Add(False, "CanIDelete")
                        End If
                        If (permissions("Restore")) Then
                            RetData.Add(True, "CanIRestore")
                        Else
                            RetData.Add(False, "CanIRestore")
                        End If
                        RetData.Add(ctInfo("CurrentMetaComplete"), "MetadataComplete")

                        RetData.Add(ctInfo("CurrentEditorFname") & " " & ctInfo("CurrentEditorLname"), "UserName")
                        RetData.Add("CheckedIn", "ContentState")
                    Case "S"
                        ' While content is submitted, its submitter with Edit may still edit and
                        ' preview it. Any other user with ReadOnly may preview it but never edit
                        ' it.
                        If (CLng(ctInfo("CurrentUserID")) = m_iCallerId) Then
                            If (permissions("Edit")) Then
                                RetData.Add(True, "CanIEdit")
                                RetData.Add(True, "CanIPreview")
                                RetData.Add(False, "CanIEditSummary")
                            Else
                                RetData.Add(False, "CanIEdit")
                                RetData.Add(False, "CanIPreview")
                                RetData.Add(False, "CanIEditSummary")
                            End If
                            If (permissions("Restore")) Then
                                RetData.Add(True, "CanIRestore")
                            Else
                                RetData.Add(False, "CanIRestore")
                            End If
                        Else
                            RetData.Add(False, "CanIEdit")
                            If (permissions("ReadOnly")) Then
                                RetData.Add(True, "CanIPreview")
                            Else
                                RetData.Add(False, "CanIPreview")
                            End If
                            RetData.Add(False, "CanIRestore")
                            RetData.Add(False, "CanIEditSummary")
                        End If
                        RetData.Add(ctInfo("CurrentMetaComplete"), "MetadataComplete")
                        RetData.Add(False, "CanIDelete")
                        RetData.Add(ctInfo("CurrentEditorFname") & " " & ctInfo("CurrentEditorLname"), "UserName")
                        RetData.Add("SubmittedForPublish", "ContentState")
                    Case "M"
                        If (CLng(ctInfo("CurrentUserID")) = m_iCallerId) Then
                            If (permissions("Edit")) Then
                                RetData.Add(True, "CanIEdit")
                                RetData.Add(True, "CanIPreview")
                                RetData.Add(False, "CanIEditSummary")
                            Else
                                RetData.Add(False, "CanIEdit")
                                RetData.Add(False, "CanIPreview")
                                RetData.Add(False, "CanIEditSummary")
                            End If
                            If (permissions("Restore")) Then
                                RetData.Add(True, "CanIRestore")
                            Else
                                RetData.Add(False, "CanIRestore")
                            End If
                        Else
                            RetData.Add(False, "CanIEdit")
                            RetData.Add(False, "CanIPreview")
                            RetData.Add(False, "CanIRestore")
                            RetData.Add(False, "CanIEditSummary")
                        End If
                        RetData.Add(ctInfo("CurrentMetaComplete"), "MetadataComplete")
                        RetData.Add(False, "CanIDelete")
                        RetData.Add(ctInfo("CurrentEditorFname") & " " & ctInfo("CurrentEditorLname"), "UserName")
                        RetData.Add("SubmittedForDelete", "ContentState")
                    ' For a pending-date item, editing starts as false. An admin, or the user
                    ' recorded as CurrentUserID, may break the pending state, and that user also
                    ' regains CanIEdit if they hold Edit. This branch adds no UserName or
                    ' MetadataComplete key.
                    Case "P"
                        RetData.Add(False, "CanIEdit")
                        If (permissions("Edit")) Then
                            RetData.Add(True, "CanIPreview")
                        Else
                            RetData.Add(False, "CanIPreview")
                        End If
                        RetData.Add(False, "CanIRestore")
                        RetData.Add(False, "CanIEditSummary")
                        RetData.Add(False, "CanIDelete")
                        RetData.Add("PendingDate", "ContentState")
                        ' RetData("IsAdmin") reads back the value copied from permissions when the
                        ' defaults were set.
                        If (RetData("IsAdmin") Or (CLng(ctInfo("CurrentUserID")) = m_iCallerId)) Then
                            RetData.Remove("BreakPending")
                            RetData.Add(True, "BreakPending")
                            If (permissions("Edit")) Then
                                RetData.Remove("CanIEdit")
                                RetData.Add(True, "CanIEdit")
                            End If
                        End If
                    ' Status D lets only an admin break the pending state, and it never grants
                    ' edit or preview.
                    Case "D"
                        RetData.Add(False, "CanIEdit")
                        RetData.Add(False, "CanIPreview")
                        RetData.Add(False, "CanIRestore")
                        RetData.Add(False, "CanIEditSummary")
                        RetData.Add(False, "CanIDelete")
                        RetData.Add("PendingDate", "ContentState")
                        If (RetData.Item("IsAdmin")) Then
                            RetData.Remove("BreakPending")
                            RetData.Add(True, "BreakPending")
                        End If
                        RetData.Add(ctInfo("CurrentMetaComplete"), "MetadataComplete")

                    ' An unrecognised status adds no CanIDelete and no MetadataComplete key.
                    Case Else
                        RetData.Add(False, "CanIEdit")
                        RetData.Add(False, "CanIEditSummary")
                        RetData.Add(False, "CanIPreview")
                        RetData.Add(False, "CanIRestore")
                        RetData.Add("", "UserName")
                        RetData.Add("Unknown", "ContentState")
                End Select

            End If

            If (LCase(RequestType) = "folder" Or LCase(RequestType) = "content") Then

                ' The approval lookup runs for both folders and content. Its result is also used
                ' by the approve check further down, which depends on this block having run first.
                approversInfo = GetApprovalInfov2_0(cId, RequestType)
                CurrentUserPosition = approversInfo("CallerPostion")
                ApprovalChainLen = approversInfo("ApprovalChainSizes")

                sContentInfo = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                If (LCase(RequestType) = "content") Then
                    ' taxo is fetched only to read ApprovalMethod for the publish test below.
                    ' Content and folders use different loaders.
                    taxo = sContentInfo.GetContentByID(cId, False, False, True)
                ElseIf LCase(RequestType) = "folder" Then
                    taxo = sContentInfo.GetFolderInfov2_0(cId, False, False, False)
                End If

                ' Worked cases: with no chain (length 0), publish is always allowed. With a chain
                ' of 3 and the caller at position 3, publish is allowed. At position 1 of 3,
                ' publish is allowed only if ApprovalMethod is 0 (the parallel case). At position
                ' 0 of 3, publish is denied.
                If (ApprovalChainLen = 0) Then
                    RetData.Add(True, "CanIPublish")
                ElseIf (CurrentUserPosition = ApprovalChainLen Or _
                        (CurrentUserPosition <> 0 And (ApprovalChainLen = 1 Or _
                            taxo("ApprovalMethod") = 0))) Then
                    ' 1) If the user is the only member in the Approval Chain, Approve/Reject are automatically shown
                    ' 2) In the case of parallel approval, no matter which user is in this chain, Approve/Reject are shown till it
                    '    is approved by all the members in the approval chain
                    RetData.Add(True, "CanIPublish")
                Else
                    RetData.Add(False, "CanIPublish")
                End If
                ' Declining is offered whenever any approval chain exists, whatever the caller's
                ' position in it.
                If ApprovalChainLen = 0 Then
                    RetData.Add(False, "CanIDecline")
                Else
                    RetData.Add(True, "CanIDecline")
                End If
                ' For folders, metadata counts as complete unless some metadata type is required
                ' and has an empty default. For example, types with defaults "x" and "" that are
                ' both required give false.
                If (LCase(RequestType) = "folder") Then
                    mdTypes = sContentInfo.GetMetadataTypes("id", 0)
                    Dim fMetadataComplete As Boolean = True
                    For Each mdType In mdTypes
                        If (Len(mdType("MetaDefault")) = 0 And mdType("MetaRequired")) Then
                            fMetadataComplete = False
                        End If
                    Next
                    RetData.Add(fMetadataComplete, "MetadataComplete")
                End If

            End If
            ' Only submitted content (S or M) can be approved. All other states get CanIApprove
            ' false.
            If (RequestType = "content") Then
                If (CStr(ctInfo("ContentStatus")) = "S" Or CStr(ctInfo("ContentStatus")) = "M") Then
                    sContentInfo = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                    ctResults = sContentInfo.GetApprovalState(cId)
                    Dim AuthorIsReviewer As Boolean = False
                    ' Under ApprovalMethod 0, membership anywhere in the content's approval chain
                    ' is enough to approve.
                    If EkFunctions.DoesKeyExist(ctInfo, "ApprovalMethod") Then
                        If Not IsNothing("ApprovalMethod") Then
                            If CInt(ctInfo("ApprovalMethod")) = 0 Then
                                AuthorIsReviewer = pIsUserInContentApprovalChain(cId, m_iCallerId)
                            End If
                        End If
                    End If
                    ' The chain step comes from ctResults("ChainIndex"). For example, step 2 looks
                    ' up "UserIndex_2" in approversInfo, and a true value there means the caller
                    ' approves this step. A reviewer with Edit may also edit content that is still
                    ' in the S state.
                    If (approversInfo.Count <> 0 AndAlso ctResults.Count <> 0) Then
                        If (EkFunctions.DoesKeyExist(approversInfo, "UserIndex_" & ctResults("ChainIndex")) AndAlso approversInfo("UserIndex_" & ctResults("ChainIndex"))) _
                        Or AuthorIsReviewer Then
                            RetData.Add(True, "CanIApprove")
                            If (ctInfo("ContentStatus") = "S") And (permissions("Edit")) Then
                                RetData.Remove("CanIEditSubmitted")
                                RetData.Add(True, "CanIEditSubmitted")
                            End If

                        Else
                            RetData.Add(False, "CanIApprove")
                        End If
                    Else
                        RetData.Add(False, "CanIApprove")
                    End If
                Else
                    RetData.Add(False, "CanIApprove")
                End If

            End If

            ' Permission to edit a collection is checked against the folder that holds it. A
            ' collection that is not found gives false.
            If (LCase(RequestType) = "collections") Then
                sContentInfo = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                collInfo = sContentInfo.GetEcmCollectionByID(cId, 0, False, False, False, Nothing, False)
                If (collInfo.Count = 0) Then
                    sContentInfo = Nothing
                    RetData.Add(False, "CanIEditCollections")
                Else
                    If (IsAllowed(collInfo("FolderID"), 0, "Folder", "Collections", 0)) Then
                        RetData.Add(True, "CanIEditCollections")
                    Else
                        RetData.Add(False, "CanIEditCollections")
                    End If
                End If
                collInfo = Nothing
            End If
            ' Each task flag comes from its own IsAllowed check on cId with the "tasks" type.
            If (LCase(RequestType) = "tasks") Then
                If (IsAllowed(cId, 0, "tasks", "CreateTask", 0)) Then
                    RetData.Add(True, "CanIAddTask")
                Else
                    RetData.Add(False, "CanIAddTask")
                End If
                If (IsAllowed(cId, 0, "tasks", "RedirectTask", 0)) Then
                    RetData.Add(True, "CanIRedirectTask")
                Else
                    RetData.Add(False, "CanIRedirectTask")
                End If
                If (IsAllowed(cId, 0, "tasks", "DestructTask", 0)) Then
                    RetData.Add(True, "CanIDeleteTask")
                Else
                    RetData.Add(False, "CanIDeleteTask")
                End If
            End If

            Return RetData
        Catch ex As Exception
            ' Any failure is handed to EkException.ThrowException instead of returning partial
            ' flags.
            EkException.ThrowException(ex)
        Finally
            sContentInfo = Nothing
            ' Return has already taken the RetData reference, so clearing the local in Finally
            ' does not empty what the caller receives.
            RetData = Nothing
            approversInfo = Nothing
            ctInfo = Nothing
            permissions = Nothing
            taxo = Nothing
            sSiteApi = Nothing
            mdType = Nothing
            mdTypes = Nothing
            collInfo = Nothing

        End Try
    End Function

#End Region

#Region "Content Review Retrieval"

    ''' <summary>
    ''' Returns the editable version of a content item, or an empty Collection when nothing is
    ''' found. It throws when the caller lacks ReadOnly permission on the item.
    ''' </summary>
    Public Function GetStagedContByIDv2_0(ByVal ID As Int64) As Collection
        Dim result As New Collection
        Dim editors As New Collection
        Dim QRG As String = ""

        Try

            ' The permission check comes before any data is read, so a user without read access
            ' learns nothing about the item.
            If (Not (Me.IsAllowed(ID, 0, "content", "ReadOnly", 0))) Then
                Throw New Exception(Me.GetMessage("com: user does not have permission"))
            End If

            Dim sContInfo As Jallavik.Cms.DataIO.EkContentRW = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            result = sContInfo.GetContentToEdit(ID)
            sContInfo = Nothing
            If (result.Count = 0) Then
                Return result
            End If

            ' For multimedia items, the stored HTML is replaced by the markup that
            ' CreateMultimediaSnippetHtml builds from the item's XML.
            If result("ContentType") = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Multimedia Then
                Dim sTemp As String = String.Empty
                ' Keeps the text up to and including the first "</root>", which is 7 characters
                ' long. For "<root>a</root>xyz", IndexOf returns 7, so 14 characters are kept:
                ' "<root>a</root>".
                sTemp = result("ContentHTML").Substring(0, (result("ContentHTML").IndexOf("</root>") + 7))
                QRG = CreateMultimediaSnippetHtml(sTemp, ID, result("PrivateContent"))
                result.Remove("ContentHTML")
                result.Add(QRG.ToString(), "ContentHTML")
            End If

            ' Adds a formatted name built from the editor's UserName and Domain. The raw keys stay
            ' in place.
            result.Add(DisplayUserName(result("UserName"), result("Domain"), 0), "DisplayUserName")
            Dim cXmlConfigData As Collection = result("XmlConfiguration")
            ' cXmlConfigData refers to the same Collection object that result holds, so any change
            ' pCompleteXmlPaths makes to it is visible in the returned data.
            pCompleteXmlPaths(cXmlConfigData)
            Return result


        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function

#End Region

End Class
