' Checks content out for editing, undoes a checkout, loads content for the editor, builds the
' editor variable string, and filters child folders and content down to what the caller may see,
' as part of EkContent. Public methods first test the caller through IsAllowed or IsARoleMember,
' then hand the work to EkContentRW, EkTask, EkSite or EkSiteRW objects built from the shared
' m_RequestInfo. m_iCallerId identifies the acting user throughout. The editing load runs
' CheckContentOutv2_0, which runs pCheckContentOut before updating the caller's tasks, so content
' is checked out before it is read for editing. pUpdateMetadataFix only reshapes metadata input
' for other EkContent methods and touches nothing stored.
#Region "Imports"

Imports System.IO
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Search

#End Region

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Members"


#End Region
    ''' <summary>
    ''' Builds one keyed Collection per editable metadata entry, with the keys MetaTypeID,
    ''' ContentID, ContentLanguage and MetaText. Each input item is indexed by position: 1 is the
    ''' type ID and 2 is its own content ID. The text comes from key MetaText if present, else from
    ''' position 3. For example, item (5, "0", " abc ") with ContID "42" gives MetaTypeID 5,
    ''' ContentID 42, the request language and MetaText "abc". Entries whose type lookup returns an
    ''' empty collection, or whose type is not MetaEditable, are dropped without error.
    ''' </summary>
    Private Function pUpdateMetadataFix(ByVal cMetaObj As Object, Optional ByVal ContID As Object = "", Optional ByVal bForceContentIdChange As Boolean = False) As Collection
        'No permission check since it is called internally from AddContent, ImportContent and in EditContent function.
        Dim cMetaDetail As New Collection
        Dim cmetacoll As New Collection
        Dim tmpval
        Dim indx As Long
        Dim cmetapair As New Collection
        pUpdateMetadataFix = Nothing
        Try
            For indx = 1 To cMetaObj.Count()
                tmpval = cMetaObj.Item(indx)
                cMetaDetail = pGetMetadataTypeByID(tmpval(1)) ' don't want pubic because checks need to be done in calling function
                If cMetaDetail.Count() <> 0 Then
                    If cMetaDetail.Item("MetaEditable") Then
                        cmetapair.Add(CLng(tmpval(1)), "MetaTypeID")
                        ' ContID replaces the item's own content ID when forced or when the item's
                        ' ID is empty or "0". If ContID is also empty, the pair gets no ContentID
                        ' key at all.
                        If bForceContentIdChange = True Or CStr(tmpval(2)) = "" Or CStr(tmpval(2)) = "0" Then
                            If Not String.IsNullOrEmpty(ContID) Then
                                cmetapair.Add(CLng(ContID), "ContentID")
                            End If
                        Else
                            cmetapair.Add(CLng(tmpval(2)), "ContentID")
                        End If
                        cmetapair.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")
                        If (EkFunctions.DoesKeyExist(tmpval, "MetaText")) Then
                            cmetapair.Add(Trim(tmpval("MetaText")), "MetaText")
                        Else
                            cmetapair.Add(Trim(tmpval(3)), "MetaText")
                        End If
                        cmetacoll.Add(cmetapair)
                        ' A fresh Collection is needed for each entry, because the finished pair
                        ' is stored by reference in cmetacoll and adding the same keys again would
                        ' fail.
                        cmetapair = Nothing
                        cmetapair = New Collection
                    End If
                End If

            Next

            pUpdateMetadataFix = cmetacoll

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Moves content into the "O" state by branching on its current status letter. Each branch
    ''' writes any edit-side record first and the content row second. An "O" status held by another
    ''' user throws. Any other combination leaves the content unchanged, including a status or user
    ''' check that fails. The function returns False unless an exception is raised.
    ''' </summary>
    Private Function pCheckContentOut(ByVal ID As Long, Optional ByVal IsSearchable As System.Nullable(Of Integer) = Nothing) As Boolean
        'Does not have a dbtransaction due to not providing common functionality.
        pCheckContentOut = Nothing ' make sure exceptions are caught if a check in keeps us here
        Dim cContent As New Collection
        Dim cAuthorInfo As New Collection
        Dim cParams As New Collection
        Dim contLangID As Integer
        Dim oContentReader As EkContentRW
        Dim cContentStatus As Collection
        Dim oUser As EkUserRW
        Dim EditUser As Long
        Dim UserIsAdmin As Boolean
        Dim i As Integer
        Dim status As String
        Dim ModuleRw As EkModuleRW

        ModuleRw = New EkModuleRW(m_RequestInfo)

        Dim cColumns As List(Of Integer)

        oUser = New EkUserRW(m_RequestInfo)
        Try


            oContentReader = New EkContentRW(m_RequestInfo)
            oContentReader.MultiProcessed = Me.MultiProcessed
            cContentStatus = oContentReader.GetContentStatus(ID)

            If Not (cContentStatus Is Nothing) Then
                status = cContentStatus("ContentStatus")
                ' IsSearchable is carried inside cParams, so it reaches every SetEditContentState
                ' and SetContentState call below. It is added only when the caller supplied a
                ' value.
                If IsSearchable.HasValue Then
                    If (EkFunctions.DoesKeyExist(cParams, "IsSearchable")) Then
                        cParams.Remove("IsSearchable")
                    End If
                    cParams.Add(IsSearchable, "IsSearchable")
                End If

                ' For status "A", stale edit-form validation is deleted and an editable copy is
                ' created from the current content. The content row is then set to "O" with the
                ' user and editor name fields blank.
                If status = "A" Then
                    ModuleRw.DeleteEditFrmValidation(ID)
                    Call oContentReader.CreateEditableContent(m_iCallerId, ID, "A")
                    cParams.Add("O", "ContentStatus")
                    cParams.Add(ID, "ContentID")
                    cParams.Add("", "UserID")
                    cParams.Add("", "EditorFname")
                    cParams.Add("", "EditorLname")
                    oContentReader.SetContentState(cParams, Nothing)

                ElseIf status = "I" Or status = "T" Or status = "P" Then
                    ' For the internal admin caller the third argument to GetUserByID is True; for
                    ' every other caller it is False. The branches below repeat this.
                    If m_iCallerId = EkConstants.InternalAdmin Then
                        cAuthorInfo = oUser.GetUserByID(m_iCallerId, False, True)
                    Else
                        cAuthorInfo = oUser.GetUserByID(m_iCallerId, False, False)
                    End If
                    ' "P" is kept on the edit record, and "I" and "T" are both written as "I".
                    If status = "P" Then
                        cParams.Add(status, "ContentStatus")
                    Else
                        cParams.Add("I", "ContentStatus")
                    End If
                    cParams.Add(ID, "ContentID")
                    cParams.Add(m_iCallerId, "UserID")
                    cParams.Add(cAuthorInfo.Item("FirstName"), "EditorFname")
                    cParams.Add(cAuthorInfo.Item("LastName"), "EditorLname")
                    cParams.Add("", "LastEditDate")
                    oContentReader.SetEditContentState(cParams, Nothing)
                    ' cParams is reused for the content-row update. VB Collection keys cannot be
                    ' overwritten or duplicated, so ContentStatus and UserID are removed before
                    ' being re-added as "O" and blank. Doing this before SetEditContentState would
                    ' write "O" into the edit record instead.
                    cParams.Remove("ContentStatus")
                    cParams.Add("O", "ContentStatus")
                    cParams.Remove("UserID")
                    cParams.Add("", "UserID")
                    oContentReader.SetContentState(cParams, Nothing)

                ElseIf status = "S" And m_iCallerId = CLng(cContentStatus("CurrentUserID")) Then
                    ' Status "S" is handled only when the caller is the CurrentUserID on the
                    ' content. For any other user, the content is left as it is.
                    If m_iCallerId = EkConstants.InternalAdmin Then
                        cAuthorInfo = oUser.GetUserByID(m_iCallerId, False, True)
                    Else
                        cAuthorInfo = oUser.GetUserByID(m_iCallerId, False, False)
                    End If
                    cParams.Add("S", "ContentStatus")
                    cParams.Add(ID, "ContentID")
                    cParams.Add(m_iCallerId, "UserID")
                    cParams.Add(cAuthorInfo.Item("FirstName"), "EditorFname")
                    cParams.Add(cAuthorInfo.Item("LastName"), "EditorLname")
                    cParams.Add("", "LastEditDate")
                    oContentReader.SetEditContentState(cParams, Nothing)
                    cParams.Remove("ContentStatus")
                    cParams.Add("O", "ContentStatus")
                    cParams.Remove("UserID")
                    cParams.Add("", "UserID")
                    oContentReader.SetContentState(cParams, Nothing)

                ElseIf status = "M" And (m_iCallerId = CLng(cContentStatus("UserID")) Or m_iCallerId = EkConstants.InternalAdmin) Then
                    ' Status "M" is accepted from the content's UserID or from the internal admin.
                    ' The same edit-record-then-content-row sequence follows.
                    If m_iCallerId = EkConstants.InternalAdmin Then
                        cAuthorInfo = oUser.GetUserByID(m_iCallerId, False, True)
                    Else
                        cAuthorInfo = oUser.GetUserByID(m_iCallerId, False, False)
                    End If
                    cParams.Add("M", "ContentStatus")
                    cParams.Add(ID, "ContentID")
                    cParams.Add(m_iCallerId, "UserID")
                    cParams.Add(cAuthorInfo.Item("FirstName"), "EditorFname")
                    cParams.Add(cAuthorInfo.Item("LastName"), "EditorLname")
                    cParams.Add("", "LastEditDate")
                    oContentReader.SetEditContentState(cParams, Nothing)
                    cParams.Remove("ContentStatus")
                    cParams.Add("O", "ContentStatus")
                    cParams.Remove("UserID")
                    cParams.Add("", "UserID")
                    oContentReader.SetContentState(cParams, Nothing)


                ElseIf status = "O" And m_iCallerId <> CLng(cContentStatus("CurrentUserID")) Then
                    ' Checkout by a different current user is refused. A repeat checkout by the
                    ' same user falls through with no change.
                    Throw New Exception("com: content block in use")
                End If

            Else
                Throw New Exception("com: content data not found for ID:" & ID.ToString)
            End If

            ' All failures, including the missing-status case, surface through
            ' EkException.ThrowException rather than through the return value.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            oContentReader = Nothing
            cContentStatus = Nothing
            cAuthorInfo = Nothing
            cParams = Nothing
        End Try
    End Function
#Region "Checkin / Checkout"

    ''' <summary>
    ''' Checks permission, checks the content out, then updates the caller's tasks for this
    ''' content. Scheduled content (type 1111) is allowed for AdminFolderUsers members, admins, or holders
    ''' of Edit or AddToImageLib on the ID. Other content is allowed for AdminFolderUsers or MoveOrCopy
    ''' members, admins, or holders of Edit.
    ''' </summary>
    Public Function CheckContentOutv2_0(ByVal ID As Long, Optional ByVal IsSearchable As System.Nullable(Of Integer) = Nothing) As Boolean
        Const CONTENT_TYPE_SCHEDULED = 1111

        CheckContentOutv2_0 = Nothing

        Try
            Dim contentType As Long = 1

            ' The content type only chooses which permission rule applies below. The initial value
            ' of 1 is always replaced.
            contentType = GetContentType(ID)

            If contentType = CONTENT_TYPE_SCHEDULED Then
                If (
                    (
                        Not IsARoleMember(EkEnumeration.CmsRoleIds.AdminFolderUsers, m_RequestInfo.CallerId, False) AndAlso
                        Not IsAllowed(0, 0, "content", "IsAdmin", 0) AndAlso
                        Not IsAllowed(ID, 0, "content", "Edit", 0) AndAlso
                        Not IsAllowed(ID, 0, "content", "AddToImageLib", 0)
                    )) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            Else
                ' Throws only when every test fails. AndAlso and OrElse short-circuit, so the
                ' IsAllowed lookups run only when the caller is in neither role.
                If ((Not IsARoleMember(EkEnumeration.CmsRoleIds.AdminFolderUsers, m_RequestInfo.CallerId, False) AndAlso (Not IsARoleMember(EkEnumeration.CmsRoleIds.MoveOrCopy, m_RequestInfo.CallerId, False)) AndAlso Not ((IsAllowed(0, 0, "content", "IsAdmin", 0)) OrElse (IsAllowed(ID, 0, "content", "Edit", 0))))) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            End If


            ' The Boolean from pCheckContentOut is ignored. A refused checkout reaches the caller
            ' as an exception, and the task updates are skipped.
            pCheckContentOut(ID, IsSearchable)



            Dim tt As New EkTask(m_RequestInfo)
            'Deletes reviewer and approval task if exists.
            tt.UpdateStForUsrCntPrevSt(m_iCallerId, ID, 1, 2, False)
            tt.UpdateStForUsrCntPrevSt(m_iCallerId, ID, 3, 2, False)
            ' The method's result is whatever this last task update returns. The two earlier calls
            ' only take effect as side effects.
            CheckContentOutv2_0 = tt.UpdateStForUsrCntPrevSt(m_iCallerId, ID, 5, 6, False)


        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try


    End Function

    Public Function GetContentForEditingv2_0(ByVal ID As Long) As Collection
        'Does not have a dbtransaction

        GetContentForEditingv2_0 = Nothing
        Dim cContent As Collection
        Dim oContentReader As EkContentRW

        Try

            If Not (IsAllowed(ID, 0, "content", "Edit", 0)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            Dim cSite As EkSite = New EkSite(m_RequestInfo)
            ' The licence check is tied to the request's HostUrl. A False result skips the
            ' checkout and throws "com: license violation".
            Dim liccorrect As Boolean = cSite.GetCorrectInfo(m_RequestInfo.HostUrl)
            If liccorrect Then
                oContentReader = New EkContentRW(m_RequestInfo)

                ' Checks the content out with IsSearchable set to -1 before reading it. A True
                ' result from the task update is turned into an exception, so only a False result
                ' continues to the read.
                If CheckContentOutv2_0(ID, -1) Then
                    Throw New Exception()
                End If

                cContent = oContentReader.GetContentToEdit(ID)

                ' When the reader returns nothing, a default record is built with the same keys
                ' the editor expects. This lets callers read every key without checking whether it
                ' exists first.
                If cContent.Count = 0 Then
                    cContent.Add("", "ContentHtml")
                    cContent.Add("", "ContentTitle")
                    cContent.Add("", "Comment")
                    cContent.Add("", "ContentTeaser")
                    cContent.Add("", "StyleSheet")
                    cContent.Add("0", "FolderID")  'used for template use
                    cContent.Add("", "GoLive")     'used for template use
                    cContent.Add("", "EndDate")    'used for template use
                    cContent.Add("", "ContentLanguage") ' to get a language id
                    cContent.Add(New Collection, "ContentMetadata")
                    cContent.Add(New Collection, "XmlConfiguration")
                    cContent.Add("", "CurrentContentStatus")
                    cContent.Add(0, "NumberOfSaves")
                    cContent.Add("", "Path")
                    cContent.Add("", "Quicklink")
                    cContent.Add(False, "LockedContentLink")
                Else
                    If ((cContent("ContentType") = EkEnumeration.CMSContentType.PrivateContent) AndAlso cContent("PrivateContent") = 1) Then
                        'replace path
                        Dim contentHtml As String

                        ' Use private asset path in content html.
                        contentHtml = CType(cContent("ContentHtml"), String)
                        ' Only asset paths directly after a double quote, as in HTML attribute
                        ' values, are rewritten. For example, with AssetPath "/assets/" and
                        ' SitePath "/", the text "/assets/a.jpg" inside quotes becomes
                        ' "/PrivateAssets/a.jpg".
                        contentHtml = contentHtml.Replace(Chr(34) & m_RequestInfo.AssetPath, Chr(34) & m_RequestInfo.SitePath & "PrivateAssets/")
                        ' A keyed Collection item cannot be replaced in place, so the old HTML is
                        ' removed and the new one added under the same key.
                        cContent.Remove("ContentHtml")
                        cContent.Add(contentHtml, "ContentHtml")
                    End If
                    ' Set all paths in xmlconfiguration items
                    Dim cXmlConfigs As Collection = cContent("XmlConfiguration")
                    pCompleteXmlPaths(cXmlConfigs)
                    ' StyleSheet and Path are added here, not replaced, so the reader's collection
                    ' must not already hold these keys or Add raises an error.
                    cContent.Add(oContentReader.GetStyleSheetByFolderId(cContent("FolderID")), "StyleSheet")
                    cContent.Add(GetFolderPath(cContent("FolderID")), "Path")
                End If
            Else
                'Failed license.
                Throw New Exception("com: license violation")
            End If
            Return cContent

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing the local variable here does not affect the caller, because the Return
            ' value was already taken before Finally runs.
            cContent = Nothing
            oContentReader = Nothing
        End Try
    End Function

    Public Function UndoCheckOutv2_0(ByVal cId As Long) As Boolean
        UndoCheckOutv2_0 = Nothing

        Try
            Dim contentStatusCollection As Collection
            Dim oContentReader As EkContentRW
            Dim isAdmin As Boolean
            Dim restoreToOriginalContentStatus As Boolean

            ' Undo needs Edit on the item, the "O" status, and either being its current user or
            ' holding users IsAdmin.
            If Not (IsAllowed(cId, 0, "content", "Edit", 0)) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            oContentReader = New EkContentRW(m_RequestInfo)

            contentStatusCollection = oContentReader.GetContentStatus(cId)
            If (CStr(contentStatusCollection("ContentStatus")) <> "O") Then
                Throw New Exception(GetMessage("com: content not in checkout state"))
            Else

                isAdmin = IsAllowed(cId, 0, "users", "IsAdmin", 0)

                If ((CLng(contentStatusCollection("CurrentUserID")) = m_iCallerId) Or isAdmin) Then

                    ' Remove edit item & put back to checked in state.
                    If (CStr(contentStatusCollection("PreviousContentStatus")) = "A") Then
                        ' The undo path depends on the status saved before checkout. "A" removes
                        ' the checkout through UnDoCheckContentOut, and every other earlier status
                        ' resets the pending edit through ResetContentEdit.
                        Call oContentReader.UnDoCheckContentOut(cId)
                    Else
                        Call oContentReader.ResetContentEdit(cId)
                    End If
                    ' False signals success, and every refusal is raised as an exception instead.
                    Return False

                Else
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function


#End Region

#Region "Editor CSS file"

    Public Function GetEditorVariablev2_0(ByVal ID As Long, ByVal Permission As Object) As String
        GetEditorVariablev2_0 = Nothing

        Dim output As String = ""
        Dim ObjectType As String = ""
        Dim checkDirtyPermission As Boolean = False
        checkDirtyPermission = True
        Dim oContReader As EkContentRW
        Dim oSiteReader As EkSiteRW
        Dim cSiteProperties As Hashtable
        Dim contentView As Boolean

        Try
            ' "update" maps to Edit on content, "tasks" skips the permission test entirely, and
            ' any other value maps to Add on folder. The comparison is case-insensitive through
            ' LCase.
            Select Case LCase(Permission)
                Case "update"
                    Permission = "Edit"
                    ObjectType = "content"
                Case Else
                    Select Case LCase(Permission)
                        ' for tasks we use edit permissions so allow access
                        ' change permission type to avoid confusion.
                        Case "tasks"
                            checkDirtyPermission = False
                        Case Else
                            Permission = "Add"
                            ObjectType = "folder"
                    End Select
            End Select
            ' Denial returns "0" instead of throwing, and so does any exception caught below, so
            ' callers must treat "0" as failure.
            If checkDirtyPermission Then
                If Not (IsAllowed(ID, 0, ObjectType, Permission, 0)) Then
                    Return "0"
                End If
            End If
            oContReader = New EkContentRW(m_RequestInfo)
            oSiteReader = New EkSiteRW(m_RequestInfo)
            Dim site As EkSite = New EkSite(m_RequestInfo)
            cSiteProperties = oSiteReader.GetSiteVariables()
            If (cSiteProperties.Count <> 0) Then
                ' The result is two byte arrays from GetEditorInternal, each decoded as UTF-8 and
                ' joined with a comma. It is built only when the site variables table has at least
                ' one entry, and is otherwise empty.
                output = System.Text.Encoding.UTF8.GetString(site.GetEditorInternal(0)) & "," & System.Text.Encoding.UTF8.GetString(site.GetEditorInternal(1))
            Else
                output = ""
            End If

            GetEditorVariablev2_0 = output
        Catch
            Return "0"
        Finally

        End Try

    End Function

#End Region


#Region "Get All Folders & Folders"

#Region "Get All Folders and Links - Public"


    Public Function GetAllViewableChildFoldersv2_0(ByVal FolderObj As Object) As Collection
        'this function does a filtering of child folders before passing to client.
        GetAllViewableChildFoldersv2_0 = Nothing
        Dim ParentID As Long
        Dim ContRW As EkLibraryRW
        Dim cTemp As New Collection
        Dim cFinal As New Collection
        Dim cDetail As New Collection
        Dim FolderId As Long
        Dim bTransFolder As Boolean
        Dim bReadOnlyFolder As Boolean
        Dim orderBy As String
        Try
            ' FolderObj must supply the ParentID and OrderBy keys, and they are passed straight to
            ' the child folder query.
            ParentID = FolderObj("ParentID")
            orderBy = FolderObj("OrderBy")

            ContRW = New EkContentRW(m_RequestInfo)
            cTemp = ContRW.GetAllChildContentFoldersv2_0(ParentID, orderBy)
            For Each cDetail In cTemp
                FolderId = cDetail("ID")
                ' A folder is kept if the caller may either traverse it or read it. For example,
                ' traverse without read keeps it with ReadOnly False, and neither right drops it.
                bTransFolder = IsAllowed(FolderId, 0, "folder", "TransverseFolder", 0)
                bReadOnlyFolder = IsAllowed(FolderId, 0, "folder", "ReadOnly", 0)
                'Add folder read only permission for the user.
                If bReadOnlyFolder = True Or bTransFolder = True Then
                    ' This adds a key to the folder's detail collection as returned by the query,
                    ' so calling Add again on the same item would fail with a duplicate key.
                    cDetail.Add(bReadOnlyFolder, "ReadOnly")
                    cFinal.Add(cDetail)
                End If
            Next cDetail

            GetAllViewableChildFoldersv2_0 = cFinal

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cFinal = Nothing
            cTemp = Nothing
            cDetail = Nothing
        End Try

    End Function

#End Region


#End Region
#Region "forms"

    <Obsolete("Use GetAllViewChildArchiveFormsInfov5_0")> _
    Public Function GetAllViewChildArchiveFormsInfoV4_2(ByVal contentObj As Object)

        ' Each obsolete wrapper only fixes the content type passed to
        ' GetAllViewableChildContentInfov2_0.
        Return GetAllViewableChildContentInfov2_0(contentObj, EkEnumeration.CMSContentType.ArchivesForms)
    End Function

    <Obsolete("Use GetAllViewArchiveContentInfov5_0 or GetContentList()")> _
    Public Function GetAllViewArchiveContentInfov4_5(ByVal contentObj As Object)
        Return GetAllViewableChildContentInfov2_0(contentObj, EkEnumeration.CMSContentType.ArchivesContent)
    End Function

    <Obsolete("Use GetAllViewableChildContentInfov5_0 or GetContentList()")> _
    Public Function GetAllViewableChildContentInfoV4_2(ByVal ContentObj As Collection) As Collection
        Dim cContent As Collection = GetAllViewableChildContentInfov2_0(ContentObj, EkEnumeration.CMSContentType.Content)
        Return cContent
    End Function

    <Obsolete("Use GetAllViewableChildFormsInfov5_0 or GetContentList()")> _
    Public Function GetAllViewableChildFormsInfoV4_2(ByVal ContentObj As Collection) As Collection
        Dim cContent As Collection = GetAllViewableChildContentInfov2_0(ContentObj, EkEnumeration.CMSContentType.Forms)
        Return cContent
    End Function

    <Obsolete("Use GetAllViewableChildContentInfov5_0 or GetContentList()")> _
    Public Function GetAllViewableChildContentInfov2_0(ByVal ContentObj As Collection, Optional ByVal ContentType As EkEnumeration.CMSContentType = -1) As Collection
        Dim cTempColl As New Collection
        Dim cContent As New Collection
        Dim xx As Long
        Dim contLangID As Long
        Dim folderID As Long
        Dim orderBy As String
        Dim orderByDirection As String
        Dim contentRW As EkContentRW
        Dim contentType1 As Integer
        Dim retColl As New Collection
        GetAllViewableChildContentInfov2_0 = Nothing

        Try

            ' The default of -1 is passed through as an integer, like any other type value.
            contentType1 = CType(ContentType, Integer)
            folderID = ContentObj.Item("FolderID")
            orderBy = ContentObj.Item("OrderBy")
            ' OrderByDirection is optional. When it is absent, the query receives Nothing for the
            ' direction.
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContentObj, "OrderByDirection")) Then
                orderByDirection = ContentObj.Item("OrderByDirection")
            End If
            contentRW = New EkContentRW(m_RequestInfo)
            contLangID = m_RequestInfo.ContentLanguage ' save language here.
            Dim bIsFolderRO As Boolean = IsAllowed(folderID, 0, "folder", "ReadOnly", 0)
            ' Only the presence of the FilterContentAssetType key matters, not its value, to turn
            ' on the fourth query flag.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ContentObj, "FilterContentAssetType") Then
                cTempColl = contentRW.GetAllChildContentInfov2_0(folderID, orderBy, contentType1, True, orderByDirection)
            Else
                cTempColl = contentRW.GetAllChildContentInfov2_0(folderID, orderBy, contentType1, False, orderByDirection)
            End If
            If cTempColl.Count <> 0 Then
                For xx = 1 To cTempColl.Count
                    Dim cLangdetail As New Collection
                    cLangdetail = cTempColl(xx)
                    ' In a folder the caller may read, inherited items are kept without a per-item
                    ' check. All other items need ReadOnly on the item itself.
                    If bIsFolderRO And cLangdetail.Item("Inherited") Then
                        retColl.Add(cLangdetail)
                    Else
                        ' The shared request language is switched to the item's own language
                        ' before its permission check, so each item is tested in its language. The
                        ' caller's language, saved before the loop, is put back once the loop
                        ' ends.
                        m_RequestInfo.ContentLanguage = CType(CLng(cLangdetail.Item("Language")), Integer)
                        If IsAllowed(cLangdetail.Item("ID"), 0, "content", "ReadOnly", 0) Then
                            retColl.Add(cLangdetail)
                        End If
                    End If
                Next
            End If

            m_RequestInfo.ContentLanguage = CType(contLangID, Integer)
            Return retColl

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
#End Region


End Class
